' Maps one F_depotrequisition record to XML as three text elements named after its fields.
Imports System.Xml.Serialization

<XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class F_depotrequisition

    Public f_depotrequisition_crpcen As String
    Public f_depotrequisition_dossier As String
    Public f_depotrequisition_fichier As String

End Class
