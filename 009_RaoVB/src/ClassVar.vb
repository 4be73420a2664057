''' <summary>
''' ClassVar has no members; beside it, Variables and Var let XmlSerializer map a Variables root
''' whose TabVar list holds Var elements, each pairing a Nom attribute with its text.
''' </summary>
Public Class ClassVar

End Class

<System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class Variables

    <System.Xml.Serialization.XmlArrayAttribute("TabVar"), _
     System.Xml.Serialization.XmlArrayItemAttribute("Var")> _
    Public TabVar() As Var

End Class

Public Class Var

    <System.Xml.Serialization.XmlAttributeAttribute("Nom")> _
    Public Nom As String

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Text As String

End Class
