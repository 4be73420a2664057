' Holds a list of F_etiquette written as repeated F_etiquette elements directly under the
' enclosing element.
Imports System.Xml.Serialization

<XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class Tab_F_etiquette

    <XmlElement("F_etiquette", GetType(F_etiquette))> Public Item() As F_etiquette

End Class
