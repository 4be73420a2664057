Imports System.Xml.Serialization

Namespace Authentic.Windows

    ''' <summary>
    ''' Les utilisateurs d'un fichier de blocage d'acte (BL_&lt;acte&gt;.xml sur le serveur) : le premier
    ''' est le poste qui tient l'acte.
    ''' </summary>
    Public Class UserGroup

        <XmlElement("User")>
        Public User As User()

    End Class

End Namespace
