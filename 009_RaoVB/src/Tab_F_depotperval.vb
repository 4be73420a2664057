' Holds a list of F_depotperval written as repeated F_depotperval elements with no wrapper.
Imports System.Xml.Serialization

<XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class Tab_F_depotperval

    <XmlElement("F_depotperval", GetType(F_depotperval))> Public Item() As F_depotperval

End Class
