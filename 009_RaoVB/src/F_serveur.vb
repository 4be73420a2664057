' Holds three text fields written as plain XML elements named after the fields.
Imports System.Xml.Serialization

<XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class F_serveur

    Public f_serveur_nom As String
    Public f_serveur_log As String
    Public f_serveur_paswd As String

End Class
