Namespace Authentic.Rao.Bible

    ''' <summary>
    ''' Un répertoire de la bible ("SDP") et ses clauses ; sa clé est la première lettre de son nom, qui nomme le dossier qui le contient.
    ''' </summary>
    Public Class RepertoireClauses

        Private ReadOnly mClauses As New Dictionary(Of String, Clause)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal pNom As String)
            Nom = pNom
        End Sub

        Public ReadOnly Property Nom As String

        ''' <summary>Le dossier de la bible qui range ce répertoire : "S" pour "SDP".</summary>
        Public ReadOnly Property Cle As String
            Get
                Return Nom.Substring(0, 1)
            End Get
        End Property

        Public ReadOnly Property Clauses As IEnumerable(Of Clause)
            Get
                Return mClauses.Values
            End Get
        End Property

        Public Function GetOrAddClause(ByVal pNom As String) As Clause
            Dim lClause As Clause = Nothing
            If Not mClauses.TryGetValue(pNom, lClause) Then
                lClause = New Clause(Me, pNom)
                mClauses.Add(pNom, lClause)
            End If
            Return lClause
        End Function

    End Class

End Namespace
