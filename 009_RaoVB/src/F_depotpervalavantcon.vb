' Maps one F_depotpervalavantcon record to XML as five text elements. Its date is kept as plain
' text, so it is neither parsed nor checked.
Imports System.Xml.Serialization

<XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class F_depotpervalavantcon

    Public f_depotpervalavantcon_dossier As String
    Public f_depotpervalavantcon_acte As String
    Public f_depotpervalavantcon_copie As String
    Public f_depotpervalavantcon_date_acte As String
    Public f_depotpervalavantcon_id_mes As String

End Class
