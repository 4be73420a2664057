' XML-serialized record of three strings, f_type, f_produit and f_regularisation, with a root
' element in no namespace.
Imports System.Xml.Serialization

<System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class F_depotacte_regularisationType

    Public f_type As String

    Public f_produit As String

    Public f_regularisation As String
End Class
