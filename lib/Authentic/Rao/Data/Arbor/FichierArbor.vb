Imports System.IO
Imports System.Text
Imports Authentic.Rao.Arbor

Namespace Authentic.Rao.Data.Arbor

    ''' <summary>
    ''' Le fichier d'une trame (Arbor\NATURE_SOUSNATURE.txt), au format que lit aussi le moteur RaoC (lib/RaoC/README.md) :
    ''' un enregistrement par ligne, champs séparés par "|", blancs de tête ignorés, "#" en tête de ligne de commentaire ;
    ''' ISO-8859-1, ou UTF-8 si le fichier en est.
    '''     PARTIE|libellé
    '''     MENU|NOM|question[~aide]|condition|incompatibilité
    '''     REP|libellé|condition|incompatibilité|condition auto|incompatibilité auto
    '''     CLAUSE|/S/REPERTOIRE/NOM|condition|incompatibilité
    '''     INDEX|code|type|sous-type|classe|question
    '''     FININDEX
    ''' </summary>
    Public Class FichierArbor

        ''' <param name="pFichier">Le fichier de la trame.</param>
        ''' <param name="pBible">La bible qui reçoit les clauses de la trame.</param>
        Public Sub New(ByVal pFichier As FileInfo, ByVal pBible As Global.Authentic.Rao.Bible.Bible)
            Fichier = pFichier
            Bible = pBible
        End Sub

        Public ReadOnly Property Fichier As FileInfo

        Public ReadOnly Property Bible As Global.Authentic.Rao.Bible.Bible

        ''' <summary>Lit la trame ; un MENU hors de toute PARTIE, une REP sans MENU, une CLAUSE sans MENU, ou un type inconnu lève InvalidDataException.</summary>
        Public Function Load() As Global.Authentic.Rao.Arbor.Arbor
            Dim lArbor As New Global.Authentic.Rao.Arbor.Arbor
            Dim lPartie As Partie = Nothing
            Dim lIndex As Index = Nothing
            Dim lMenu As Menu = Nothing
            Dim lReponse As ReponseMenu = Nothing
            Dim lNumLigne As Integer = 0

            For Each lLigne As String In LireTexte().Split({vbLf}, StringSplitOptions.None)
                lNumLigne += 1
                lLigne = lLigne.TrimStart().TrimEnd(ControlChars.Cr)
                If lLigne = "" OrElse lLigne.StartsWith("#") Then Continue For
                Dim lChamps As String() = lLigne.Split("|"c)
                Select Case lChamps(0).Trim().ToUpperInvariant()
                    Case "PARTIE"
                        lPartie = New Partie(lArbor.Parties.Count + 1, Champ(lChamps, 1))
                        lArbor.Parties.Add(lPartie)
                        lIndex = Nothing
                        lMenu = Nothing
                    Case "INDEX"
                        If lPartie Is Nothing Then Throw Erreur(lNumLigne, "INDEX hors de toute PARTIE")
                        lIndex = New Index(Champ(lChamps, 1), Champ(lChamps, 5))
                        lPartie.PartieElements.Add(lIndex)
                        lMenu = Nothing
                    Case "FININDEX"
                        lIndex = Nothing
                        lMenu = Nothing
                    Case "MENU"
                        If lPartie Is Nothing Then Throw Erreur(lNumLigne, "MENU hors de toute PARTIE")
                        lMenu = New Menu(Champ(lChamps, 1), Champ(lChamps, 2))
                        lReponse = Nothing
                        If lIndex IsNot Nothing Then lIndex.Menus.Add(lMenu) Else lPartie.PartieElements.Add(lMenu)
                    Case "REP"
                        If lMenu Is Nothing Then Throw Erreur(lNumLigne, "REP sans MENU")
                        lReponse = New ReponseMenu(lMenu.Reponses.Count + 1, Champ(lChamps, 1))
                        lMenu.Reponses.Add(lReponse)
                    Case "CLAUSE"
                        If lMenu Is Nothing Then Throw Erreur(lNumLigne, "CLAUSE sans MENU")
                        Dim lClause As Global.Authentic.Rao.Bible.Clause = ClauseDe(Champ(lChamps, 1), lNumLigne)
                        If lReponse IsNot Nothing Then lReponse.Clauses.Add(lClause) Else lMenu.Clauses.Add(lClause)
                    Case Else
                        Throw Erreur(lNumLigne, "enregistrement inconnu " & lChamps(0))
                End Select
            Next
            Return lArbor
        End Function

        ''' <summary>"/S/REPERTOIRE/NOM" : la clause REPERTOIRE:NOM de la bible.</summary>
        Private Function ClauseDe(ByVal pChemin As String, ByVal pNumLigne As Integer) As Global.Authentic.Rao.Bible.Clause
            Dim lParties As String() = pChemin.Split({"/"c, "\"c}, StringSplitOptions.RemoveEmptyEntries)
            If lParties.Length < 3 Then Throw Erreur(pNumLigne, "clause attendue sous la forme /S/REPERTOIRE/NOM : " & pChemin)
            Return Bible.GetOrAddClauseQualifiee(lParties(lParties.Length - 2) & ":" & lParties(lParties.Length - 1))
        End Function

        Private Shared Function Champ(ByVal pChamps As String(), ByVal pRang As Integer) As String
            If pRang >= pChamps.Length Then Return ""
            Return pChamps(pRang).Trim()
        End Function

        Private Function Erreur(ByVal pNumLigne As Integer, ByVal pMessage As String) As InvalidDataException
            Return New InvalidDataException(Fichier.Name & ", ligne " & pNumLigne & " : " & pMessage)
        End Function

        ''' <summary>Le texte du fichier : UTF-8 s'il en est, ISO-8859-1 sinon.</summary>
        Private Function LireTexte() As String
            Dim lOctets As Byte() = File.ReadAllBytes(Fichier.FullName)
            Try
                Return New UTF8Encoding(False, True).GetString(lOctets).TrimStart(ChrW(&HFEFF))
            Catch ex As DecoderFallbackException
                Return Encoding.GetEncoding(28591).GetString(lOctets)
            End Try
        End Function

    End Class

End Namespace
