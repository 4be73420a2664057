Namespace Authentic.Portail.Data

    ''' <summary>
    ''' Un acte tel que le portail le donne (JSON du service des actes).
    ''' </summary>
    Public Class ActePortail

        Public Property id As String

        ''' <summary>Le dossier client de l'acte.</summary>
        Public Property dossierId As Long

        ''' <summary>Le répertoire du sous-dossier qui range l'acte dans son dossier ("Sous3").</summary>
        Public Property sousDossier As String

        ''' <summary>Vide tant que l'acte n'est pas signé.</summary>
        Public Property dateSignature As Date?

    End Class

End Namespace
