Namespace Authentic.Rao.Bible

    ''' <summary>
    ''' La bible : la bibliothèque des clauses, rangées par répertoire. Une clause s'y nomme "REPERTOIRE:NOM" (nom qualifié) ;
    ''' son fichier est CLE\REPERTOIRE\NOM.ext sous la racine de la bible, CLE étant la première lettre du répertoire.
    ''' </summary>
    Public Class Bible

        Private ReadOnly mRepertoires As New Dictionary(Of String, RepertoireClauses)(StringComparer.OrdinalIgnoreCase)

        Public ReadOnly Property Repertoires As IEnumerable(Of RepertoireClauses)
            Get
                Return mRepertoires.Values
            End Get
        End Property

        ''' <summary>Le répertoire de ce nom, ajouté à la bible s'il n'y est pas.</summary>
        Public Function GetOrAddRepertoire(ByVal pNom As String) As RepertoireClauses
            Dim lRepertoire As RepertoireClauses = Nothing
            If Not mRepertoires.TryGetValue(pNom, lRepertoire) Then
                lRepertoire = New RepertoireClauses(pNom)
                mRepertoires.Add(pNom, lRepertoire)
            End If
            Return lRepertoire
        End Function

        ''' <summary>La clause de nom qualifié "REPERTOIRE:NOM", ajoutée à la bible (avec son répertoire) si elle n'y est pas.</summary>
        Public Function GetOrAddClauseQualifiee(ByVal pNomQualifie As String) As Clause
            Dim lSep As Integer = pNomQualifie.IndexOf(":"c)
            If lSep <= 0 OrElse lSep = pNomQualifie.Length - 1 Then
                Throw New ArgumentException("Nom de clause qualifié attendu (REPERTOIRE:NOM) : " & pNomQualifie, NameOf(pNomQualifie))
            End If
            Return GetOrAddRepertoire(pNomQualifie.Substring(0, lSep)).GetOrAddClause(pNomQualifie.Substring(lSep + 1))
        End Function

    End Class

End Namespace
