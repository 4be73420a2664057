' XML-serialized record of two strings, f_produit and f_inscription, with a root element in no
' namespace.
Imports System.Xml.Serialization

<System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class F_depotacte_inscription2007Type

    Public f_produit As String

    Public f_inscription As String
End Class
