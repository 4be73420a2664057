Imports System.Xml.Serialization

Namespace Authentic.Windows

    ''' <summary>Un utilisateur du journal des accès, et ses accès, le plus récent en premier.</summary>
    Public Class Utilisateur

        Public User As String
        Public Machine As String
        Public Profil As String

        <XmlElement("Proc")>
        Public Proc As Proc()

    End Class

End Namespace
