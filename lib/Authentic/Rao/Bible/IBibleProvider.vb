Namespace Authentic.Rao.Bible

    ''' <summary>
    ''' Une source de clauses : la bible qu'elle remplit, et le fichier (de type T) du contenu d'une clause.
    ''' </summary>
    Public Interface IBibleProvider(Of T)

        ReadOnly Property Bible As Bible

        ''' <summary>Le fichier de la clause, Nothing si la source ne l'a pas.</summary>
        Function LoadClause(ByVal pClause As Clause) As T

    End Interface

End Namespace
