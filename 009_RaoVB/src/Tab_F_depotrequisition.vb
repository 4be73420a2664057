' Holds a list of F_depotrequisition written as repeated F_depotrequisition elements with no
' wrapper.
Imports System.Xml.Serialization

<XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class Tab_F_depotrequisition

    <XmlElement("F_depotrequisition", GetType(F_depotrequisition))> Public Item() As F_depotrequisition

End Class
