Namespace Authentic.Portail.Data

    ''' <summary>
    ''' Un dossier client tel que le portail le donne (JSON du service des dossiers).
    ''' </summary>
    Public Class DossierPortail

        Public Property id As Long

        ''' <summary>Le container du serveur de fichiers qui range le dossier ("Container1").</summary>
        Public Property container As String

        ''' <summary>Le répertoire du dossier dans son container ("Dossier2").</summary>
        Public Property repertoire As String

    End Class

End Namespace
