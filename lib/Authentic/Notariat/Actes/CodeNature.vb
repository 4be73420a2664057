Namespace Authentic.Notariat.Actes

    ''' <summary>
    ''' Le code d'une nature d'acte : la nature et la sous-nature qui nomment sa trame ("SUCC" et "4" : Arbor\SUCC_4.txt),
    ''' et la référence de nature (RefNat du Fparam, "VIC") qui choisit son paramétrage juridique.
    ''' </summary>
    Public Class CodeNature

        Public Property Nature As String = ""

        Public Property SousNature As String = ""

        Public Property Reference As String = ""

        ''' <summary>"NATURE_SOUSNATURE", ou la nature seule sans sous-nature.</summary>
        Public ReadOnly Property NatureSousNature As String
            Get
                If String.IsNullOrEmpty(SousNature) Then Return Nature
                Return Nature & "_" & SousNature
            End Get
        End Property

    End Class

End Namespace
