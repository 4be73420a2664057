' Holds a list of F_depotacte written as repeated F_depotacte elements with no wrapper of their
' own.
Imports System.Xml.Serialization

<XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class Tab_F_depotacte

    <XmlElement("F_depotacte", GetType(F_depotacte))> Public Item() As F_depotacte

End Class
