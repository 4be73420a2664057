' Maps one F_depotperval record to XML as four text elements named after its fields.
' Tab_F_depotperval repeats it.
Imports System.Xml.Serialization

<XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class F_depotperval

    Public f_depotperval_dossier As String
    Public f_depotperval_fichier As String
    Public f_depotperval_acte As String
    Public f_depotperval_copie As String

End Class
