Namespace Authentic.Rao.Variables

    ''' <summary>
    ''' Une variable de l'acte, connue par son nom sans indice (":V_6", ":1B_608_3", "*CV9"...).
    ''' Une variable peut être l'élément d'une collection (un lot d'immeuble dans la variable
    ''' indexée ":1B_608_@") : voir <see cref="SetIndexation"/>.
    ''' </summary>
    Public Class Variable

        Friend Sub New(ByVal nom As String)
            Me.Nom = nom
        End Sub

        Public ReadOnly Property Nom As String

        ''' <summary>La variable indexée dont celle-ci est un élément, Nothing sinon.</summary>
        Public ReadOnly Property VariableIndexee As Variable

        ''' <summary>La position de la variable dans sa variable indexée, -1 sinon.</summary>
        Friend ReadOnly Property Position As Integer = -1

        Public ReadOnly Property IsVariableIndexee As Boolean
            Get
                Return VariableIndexee IsNot Nothing
            End Get
        End Property

        ''' <summary>Fait de la variable l'élément <paramref name="position"/> de <paramref name="variableIndexee"/>.</summary>
        Public Sub SetIndexation(ByVal variableIndexee As Variable, ByVal position As Integer)
            _VariableIndexee = variableIndexee
            _Position = position
        End Sub

        Public Overrides Function ToString() As String
            Return Nom
        End Function

    End Class

End Namespace
