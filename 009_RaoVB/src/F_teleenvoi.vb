' Forms the root of the outgoing document. It holds an F_serveur block, three text fields, four
' lists of deposit records and a wrapped list of F_etiquette entries.
Imports System.Xml.Serialization
<XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class F_teleenvoi

    <XmlElement("F_serveurftp")> Public F_serveurftp As F_serveur
    <XmlElement("f_arcrpcen")> Public f_arcrpcen As String
    <XmlElement("f_demvirement")> Public f_demvirement As String
    <XmlElement("f_avopere")> Public f_avopere As String
    ''' <summary>
    ''' The field element and its item elements share one name, giving
    ''' &lt;F_depotacte&gt;&lt;F_depotacte&gt;…&lt;/F_depotacte&gt;&lt;/F_depotacte&gt;. A Nothing
    ''' field omits the outer element.
    ''' </summary>
    <XmlElement("F_depotacte")> Public F_depotacte As Tab_F_depotacte
    <XmlElement("F_depotrequisition")> Public F_depotrequisition As Tab_F_depotrequisition
    <XmlElement("F_depotperval")> Public F_depotperval As Tab_F_depotperval
    <XmlElement("F_depotpervalavantcon")> Public F_depotpervalavantcon As Tab_F_depotpervalavantcon
    ''' <summary>
    ''' XmlArray and XmlArrayItem with one name give the same nested shape as the Tab_ lists above,
    ''' without a wrapper class.
    ''' </summary>
    <XmlArray("F_etiquette"), XmlArrayItem("F_etiquette")> Public F_etiquette() As F_etiquette

End Class
