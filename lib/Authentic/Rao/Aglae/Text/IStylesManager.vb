Namespace Authentic.Rao.Aglae.Text

    ''' <summary>Donne le style d'un nom lu dans un texte (une clause .frt par exemple).</summary>
    Public Interface IStylesManager(Of TStyle)

        ''' <summary>Le style de ce nom, Nothing s'il est inconnu.</summary>
        Function GetStyle(ByVal name As String) As TStyle

    End Interface

End Namespace
