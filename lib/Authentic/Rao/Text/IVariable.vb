Namespace Authentic.Rao.Text

    ''' <summary>Une variable placée dans un texte riche.</summary>
    Public Interface IVariable(Of T)

        ''' <summary>Le nom de la variable, sans indice (":V_6", ":1H_3", "*CV9"...).</summary>
        ReadOnly Property Name As String

        ''' <summary>False pour une variable masquée dans la clause.</summary>
        ReadOnly Property Visible As Boolean

        ''' <summary>Le contenu par défaut écrit dans la clause, Nothing s'il n'y en a pas.</summary>
        ReadOnly Property Content As IReadOnlyRichText(Of T)

    End Interface

End Namespace
