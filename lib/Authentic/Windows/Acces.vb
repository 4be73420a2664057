Imports System.Xml.Serialization

Namespace Authentic.Windows

    ''' <summary>
    ''' Le journal des accès aux actes (Access.xml sur le serveur) : une entrée par utilisateur et
    ''' poste, chacune avec ses ouvertures et fermetures d'actes.
    ''' </summary>
    Public Class Acces

        <XmlElement("Utilisateur")>
        Public Utilisateurs As Utilisateur()

    End Class

End Namespace
