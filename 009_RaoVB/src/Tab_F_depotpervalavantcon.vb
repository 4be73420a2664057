' Holds a list of F_depotpervalavantcon written as repeated F_depotpervalavantcon elements with no
' wrapper.
Imports System.Xml.Serialization

<XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class Tab_F_depotpervalavantcon

    <XmlElement("F_depotpervalavantcon", GetType(F_depotpervalavantcon))> Public Item() As F_depotpervalavantcon

End Class
