' XML-serialized record of two strings, f_produit and f_renouvellement, with a root element in no
' namespace.
Imports System.Xml.Serialization

<System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class F_depotacte_renouvellementType

    Public f_produit As String

    Public f_renouvellement As String
End Class
