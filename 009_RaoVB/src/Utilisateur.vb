Imports System.Xml.Serialization

''' <summary>
''' One user of Access.xml; Proc holds the openings, newest first, at most 50.
''' </summary>
Public Class Utilisateur

    Public User As String
    Public Machine As String
    Public Profil As String
    <XmlElement("Proc")> Public Proc() As Proc

End Class
