Namespace Authentic.Rao.Bible

    ''' <summary>
    ''' Une clause de la bible, dans son répertoire.
    ''' </summary>
    Public Class Clause

        Friend Sub New(ByVal pRepertoire As RepertoireClauses, ByVal pNom As String)
            Repertoire = pRepertoire
            Nom = pNom
        End Sub

        Public ReadOnly Property Repertoire As RepertoireClauses

        Public ReadOnly Property Nom As String

        ''' <summary>"REPERTOIRE:NOM".</summary>
        Public ReadOnly Property NomQualifie As String
            Get
                Return Repertoire.Nom & ":" & Nom
            End Get
        End Property

        ''' <summary>Le chemin du fichier de la clause sous la racine d'une bible, sans extension : "S\SDP\SDP".</summary>
        Public ReadOnly Property CheminRelatif As String
            Get
                Return System.IO.Path.Combine(Repertoire.Cle, Repertoire.Nom, Nom)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return NomQualifie
        End Function

    End Class

End Namespace
