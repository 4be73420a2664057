Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop.Word

Namespace Authentic.Word

    ''' <summary>
    ''' Les macros du modèle Word du produit (RaoBase), que RaoVB lance par Application.Run : Word les
    ''' trouve ici par leur nom (voir stubs/Office/Word.cs) ; un premier paramètre Application reçoit
    ''' l'application qui les lance, les autres les arguments de Run.
    ''' Une clause du document commence par son champ ADDIN, de code "ADDIN MENU-n-\CHEMIN\NOM
    ''' \* MERGEFORMAT" (le nom de la clause est "MENU-n-\CHEMIN\NOM", "MENU-n-." marque un menu sans
    ''' clause), et court jusqu'au champ ADDIN suivant ou à la fin du document. Une variable est un
    ''' champ HYPERLINK dont l'adresse commence par son nom (":V_41.1&...") et dont le résultat est la
    ''' valeur ; la variable de document "DtRep" nomme le fichier des valeurs saisies
    ''' (Fichiers\&lt;DtRep&gt;, une ligne &lt;NOM.i&gt;valeur&lt;/NOM.i&gt; par variable, sans le ":").
    ''' </summary>
    Public Module RaoBase

        Private Const cFichiers As String = "C:\Pelvimex\Authentic\Fichiers\"

        ''' <summary>Documents dont RaoVB gère l'enregistrement, et l'impression, avec l'Id de son processus.</summary>
        Private ReadOnly cEnregistrementRao As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly cImpressionRao As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

#Region "Lecture du document"

        ''' <summary>Un champ du texte : son début (caractère 19), son séparateur (20, -1 sans résultat), sa fin (21).</summary>
        Friend Class Champ
            Public Debut, Separateur, Fin As Integer
            Public Code As String
        End Class

        Friend Class Clause
            Public Nom As String
            Public Debut, Corps, Fin As Integer
        End Class

        Friend Function Champs(ByVal pTexte As String) As List(Of Champ)
            Dim lChamps As New List(Of Champ)
            Dim lPile As New Stack(Of Champ)
            For i As Integer = 0 To pTexte.Length - 1
                Select Case AscW(pTexte(i))
                    Case 19
                        lPile.Push(New Champ With {.Debut = i, .Separateur = -1})
                    Case 20
                        If lPile.Count > 0 Then lPile.Peek().Separateur = i
                    Case 21
                        If lPile.Count > 0 Then
                            Dim lChamp As Champ = lPile.Pop()
                            lChamp.Fin = i
                            Dim lFinCode As Integer = If(lChamp.Separateur >= 0, lChamp.Separateur, i)
                            lChamp.Code = pTexte.Substring(lChamp.Debut + 1, lFinCode - lChamp.Debut - 1)
                            lChamps.Add(lChamp)
                        End If
                End Select
            Next
            lChamps.Sort(Function(a, b) a.Debut.CompareTo(b.Debut))
            Return lChamps
        End Function

        ''' <summary>Les clauses du document, dans l'ordre du texte.</summary>
        Friend Function Clauses(ByVal pDoc As Document) As List(Of Clause)
            Dim lTexte As String = pDoc.Content.Text
            Dim lClauses As New List(Of Clause)
            For Each lChamp As Champ In Champs(lTexte)
                Dim lCode As String = lChamp.Code.Trim()
                If lCode.StartsWith("ADDIN ", StringComparison.OrdinalIgnoreCase) Then
                    Dim lNom As String = lCode.Substring(6).Trim()
                    Dim lFinNom As Integer = lNom.IndexOf(" \*")
                    If lFinNom >= 0 Then lNom = lNom.Substring(0, lFinNom).Trim()
                    lClauses.Add(New Clause With {.Nom = lNom, .Debut = lChamp.Debut, .Corps = lChamp.Fin + 1})
                End If
            Next
            ' Le dernier paragraphe du document reste : une clause finit au plus avant lui.
            For i As Integer = 0 To lClauses.Count - 1
                lClauses(i).Fin = If(i < lClauses.Count - 1, lClauses(i + 1).Debut, Math.Max(lClauses(i).Corps, lTexte.Length - 1))
            Next
            Return lClauses
        End Function

        Private Function ClauseOcc(ByVal pDoc As Document, ByVal pNom As String, ByVal pOcc As Integer) As Clause
            Return Clauses(pDoc).Where(Function(c) String.Equals(c.Nom, pNom, StringComparison.OrdinalIgnoreCase)).ElementAtOrDefault(pOcc)
        End Function

        Private Function DuMenu(ByVal pDoc As Document, ByVal pMenu As String, ByVal pIndex As Integer) As List(Of Clause)
            Dim lDebut As String = pMenu & "-" & pIndex & "-"
            Return Clauses(pDoc).Where(Function(c) c.Nom.StartsWith(lDebut, StringComparison.OrdinalIgnoreCase)).ToList()
        End Function

        ''' <summary>Supprime du document les clauses données, de la dernière à la première.</summary>
        Private Sub Supprimer(ByVal pDoc As Document, ByVal pClauses As IEnumerable(Of Clause))
            For Each lClause As Clause In pClauses.OrderByDescending(Function(c) c.Debut)
                pDoc.Range(lClause.Debut, lClause.Fin).Delete()
            Next
        End Sub

        Private Function Selectionner(ByVal pDoc As Document, ByVal pDebut As Integer, ByVal pFin As Integer) As Integer
            pDoc.Activate()
            pDoc.Range(pDebut, pFin).Select()
            Return 1
        End Function

        Private Function DocumentNomme(ByVal pApp As Application, ByVal pNomDoc As String) As Document
            For Each lDoc As Document In pApp.Documents
                If String.Equals(lDoc.Name, pNomDoc, StringComparison.OrdinalIgnoreCase) Then Return lDoc
            Next
            Return pApp.ActiveDocument
        End Function

#End Region

#Region "Fenêtre, enregistrement et impression"

        ''' <summary>Le handle de la fenêtre active de Word ; 0 sans document ouvert.</summary>
        Public Function GetHwnd(ByVal pApp As Application) As Integer
            Try
                Return pApp.ActiveWindow.Hwnd
            Catch ex As Runtime.InteropServices.COMException
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' RaoVB (processus pId) gère l'enregistrement et l'impression du document. Dès lors, le modèle
        ''' annule la fermeture par l'utilisateur de l'acte (AC_) ou du produit (SP_, AV_) modifiables : RaoVB,
        ''' prévenu par le même événement, les enregistre et les ferme lui-même après WordStopCancelSave.
        ''' Les autres documents se ferment, RaoVB attend leur fermeture.
        ''' </summary>
        Public Sub WordStartCancelSave(ByVal pApp As Application, ByVal pNomDoc As String, ByVal pId As Integer)
            SyncLock cEnregistrementRao
                cEnregistrementRao(pNomDoc) = pId
                cImpressionRao(pNomDoc) = pId
                If cApplications.Add(pApp) Then AddHandler pApp.DocumentBeforeClose, AddressOf AvantFermeture
            End SyncLock
        End Sub

        Private ReadOnly cApplications As New HashSet(Of Application)

        Private Sub AvantFermeture(ByVal pDoc As Document, ByRef pAnnuler As Boolean)
            If CtrlRaoVbRunning(pDoc.Name) = 1 AndAlso Not pDoc.ReadOnly AndAlso {"AC_", "SP_", "AV_"}.Any(Function(p) pDoc.Name.StartsWith(p)) Then pAnnuler = True
        End Sub

        Public Sub WordStopCancelSave(ByVal pNomDoc As String, ByVal pId As Integer)
            SyncLock cEnregistrementRao
                cEnregistrementRao.Remove(pNomDoc)
            End SyncLock
        End Sub

        Public Sub WordStopCancelPrint(ByVal pNomDoc As String, ByVal pId As Integer)
            SyncLock cEnregistrementRao
                cImpressionRao.Remove(pNomDoc)
            End SyncLock
        End Sub

        ''' <summary>1 quand un RaoVB encore lancé gère le document de ce nom.</summary>
        Public Function CtrlRaoVbRunning(ByVal pNomDoc As String) As Integer
            Dim lId As Integer
            SyncLock cEnregistrementRao
                If Not cEnregistrementRao.TryGetValue(pNomDoc, lId) Then Return 0
            End SyncLock
            Try
                Return If(Process.GetProcessById(lId).HasExited, 0, 1)
            Catch ex As ArgumentException
                Return 0
            End Try
        End Function

        ''' <summary>Enregistre le document actif, qui reste ouvert.</summary>
        Public Sub RaoSaveAndOpen(ByVal pApp As Application)
            pApp.ActiveDocument.Save()
            pApp.ActiveDocument.Activate()
        End Sub

        ''' <summary>Imprime le document actif avec les réglages du dialogue ; rend le nombre de pages imprimées.</summary>
        Public Function ImprimerProdEnNoirParams(ByVal pApp As Application, ByVal pEtendue As Object, ByVal pPages As Object, ByVal pCopies As Object) As Integer
            Dim lCopies As Integer = If(pCopies Is Nothing OrElse pCopies.ToString() = "", 1, CInt(pCopies))
            Dim lDoc As Document = pApp.ActiveDocument
            lDoc.PrintOut(Range:=pEtendue, Copies:=lCopies, Pages:=pPages)
            Return NombrePages(lDoc) * lCopies
        End Function

        ''' <summary>Les pages du document, au format de l'impression.</summary>
        Private Function NombrePages(ByVal pDoc As Document) As Integer
            Dim lFichier As String = Path.GetTempFileName()
            Try
                pDoc.ExportAsFixedFormat(lFichier, WdExportFormat.wdExportFormatPDF)
                Return Regex.Matches(File.ReadAllText(lFichier), "/Type /Page\b").Count
            Finally
                File.Delete(lFichier)
            End Try
        End Function

        ''' <summary>Met le nombre de pages du document actif dans sa variable de document "NombrePages" (format 1 : en chiffres).</summary>
        Public Sub NombrePagesAutomatique(ByVal pApp As Application, ByVal pFormat As Integer)
            Dim lDoc As Document = pApp.ActiveDocument
            Dim lPages As String = NombrePages(lDoc).ToString()
            Dim lVariable As Variable = Nothing
            If WordHelper.TryGetOrAddVariable(lDoc, "NombrePages", lVariable) Then lVariable.Value = lPages
        End Sub

#End Region

#Region "Présentation du document"

        ''' <summary>1 quand le document actif est un acte du produit : il porte des clauses ou la variable DtRep.</summary>
        Public Function InitDocumentAuthentic(ByVal pApp As Application) As Integer
            Dim lDoc As Document = pApp.ActiveDocument
            Return If(Clauses(lDoc).Count > 0 OrElse FichierDtRep(lDoc) IsNot Nothing, 1, 0)
        End Function

        ''' <summary>Présente l'acte au notaire : balises cachées et codes de champ masqués (pMode 0), ou balises montrées.</summary>
        Public Sub DocumentAuthentic(ByVal pApp As Application, ByVal pMode As Integer)
            With pApp.ActiveWindow.View
                .ShowHiddenText = (pMode <> 0)
                .ShowFieldCodes = False
                .ShowAll = False
            End With
        End Sub

        ''' <summary>Filtre d'affichage : montre le texte caché (balises des clauses et des variables) du document actif.</summary>
        Public Sub FiltreGenapi(ByVal pApp As Application)
            pApp.ActiveWindow.View.ShowHiddenText = True
        End Sub

        Public Sub FiltreCytenor(ByVal pApp As Application)
            FiltreGenapi(pApp)
        End Sub

        Public Sub RaoOpenDlgFiltre(ByVal pApp As Application)
            FiltreGenapi(pApp)
        End Sub

        ''' <summary>Supprime tout le texte caché du document actif.</summary>
        Public Sub RemoveAllHidden(ByVal pApp As Application)
            Dim lDoc As Document = pApp.ActiveDocument
            Dim i As Integer = lDoc.Content.End - 1
            While i >= 0
                If lDoc.Range(i, i + 1).Font.Hidden <> 0 Then
                    Dim lDebut As Integer = i
                    While lDebut > 0 AndAlso lDoc.Range(lDebut - 1, lDebut).Font.Hidden <> 0
                        lDebut -= 1
                    End While
                    lDoc.Range(lDebut, i + 1).Delete()
                    i = lDebut
                End If
                i -= 1
            End While
        End Sub

        ''' <summary>Met la balise du produit, cachée, au début du document actif.</summary>
        Public Sub BaliseProduit(ByVal pApp As Application, ByVal pBalise As String)
            Dim lDebut As Range = pApp.ActiveDocument.Range(0, 0)
            lDebut.InsertBefore(pBalise)
            lDebut.Font.Hidden = 1
        End Sub

#End Region

#Region "Clauses"

        ''' <summary>Supprime l'occurrence pOcc (0 la première, 1 la seconde) de la clause ; 1 si elle existait.</summary>
        Public Function SupprimeClauseNameOcc(ByVal pApp As Application, ByVal pNom As String, ByVal pIndex As Integer, ByVal pOcc As Integer) As Integer
            Dim lClause As Clause = ClauseOcc(pApp.ActiveDocument, pNom, pOcc)
            If lClause Is Nothing Then Return 0
            Supprimer(pApp.ActiveDocument, {lClause})
            Return 1
        End Function

        ''' <summary>Copie l'occurrence pOcc de la clause, avec son champ ADDIN, dans le presse-papiers ; 1 si elle existe.</summary>
        Public Function GetContenuClauseOcc(ByVal pApp As Application, ByVal pNom As String, ByVal pOcc As Integer) As Integer
            Dim lClause As Clause = ClauseOcc(pApp.ActiveDocument, pNom, pOcc)
            If lClause Is Nothing Then Return 0
            pApp.ActiveDocument.Range(lClause.Debut, lClause.Fin).Copy()
            Return 1
        End Function

        Public Function GetContenuClause(ByVal pApp As Application, ByVal pNom As String) As Integer
            Return GetContenuClauseOcc(pApp, pNom, 0)
        End Function

        ''' <summary>Supprime les clauses de l'occurrence pIndex du menu.</summary>
        Public Function SupprimeClauseName(ByVal pApp As Application, ByVal pMenu As String, ByVal pIndex As Integer) As Integer
            Dim lClauses As List(Of Clause) = DuMenu(pApp.ActiveDocument, pMenu, pIndex)
            Supprimer(pApp.ActiveDocument, lClauses)
            Return If(lClauses.Count > 0, 1, 0)
        End Function

        ''' <summary>
        ''' Supprime les occurrences du menu indexé, comme RaoVB les retire de sa table : les
        ''' clauses "INDEX-0..." et "INDEX-n-..." et, après une occurrence n &gt; 0, les clauses
        ''' d'autres menus qui la suivent.
        ''' </summary>
        Public Sub SupprimeIndex(ByVal pApp As Application, ByVal pNomIndex As String)
            Dim lASupprimer As New List(Of Clause)
            Dim lDansIndex As Boolean = False
            For Each lClause As Clause In Clauses(pApp.ActiveDocument)
                If lClause.Nom.StartsWith(pNomIndex & "-0") Then
                    lDansIndex = False
                    lASupprimer.Add(lClause)
                ElseIf lClause.Nom.StartsWith(pNomIndex & "-") Then
                    lDansIndex = True
                    lASupprimer.Add(lClause)
                ElseIf lDansIndex Then
                    lASupprimer.Add(lClause)
                End If
            Next
            Supprimer(pApp.ActiveDocument, lASupprimer)
        End Sub

        ''' <summary>Supprime l'occurrence pNum du menu indexé et les clauses qui la suivent jusqu'à l'occurrence suivante.</summary>
        Public Sub SupprimeIndexNum(ByVal pApp As Application, ByVal pNomIndex As String, ByVal pNum As Integer)
            Dim lASupprimer As New List(Of Clause)
            Dim lDansIndex As Boolean = False
            For Each lClause As Clause In Clauses(pApp.ActiveDocument)
                If lClause.Nom.StartsWith(pNomIndex & "-" & pNum & "-") Then
                    lDansIndex = True
                    lASupprimer.Add(lClause)
                ElseIf lClause.Nom.StartsWith(pNomIndex & "-") Then
                    lDansIndex = False
                ElseIf lDansIndex Then
                    lASupprimer.Add(lClause)
                End If
            Next
            Supprimer(pApp.ActiveDocument, lASupprimer)
        End Sub

        ''' <summary>Supprime la clause pNom jusqu'au champ ADDIN de pSuivante (ou jusqu'à la fin de la clause).</summary>
        Public Function RaoSupprIntDp(ByVal pApp As Application, ByVal pNom As String, ByVal pSuivante As String) As Integer
            Dim lDoc As Document = pApp.ActiveDocument
            Dim lClause As Clause = ClauseOcc(lDoc, pNom, 0)
            If lClause Is Nothing Then Return 0
            Dim lSuivante As Clause = Nothing
            If Not String.IsNullOrEmpty(pSuivante) Then lSuivante = Clauses(lDoc).FirstOrDefault(Function(c) c.Debut > lClause.Debut AndAlso String.Equals(c.Nom, pSuivante, StringComparison.OrdinalIgnoreCase))
            lDoc.Range(lClause.Debut, If(lSuivante Is Nothing, lClause.Fin, lSuivante.Debut)).Delete()
            Return 1
        End Function

        Public Function RaoSupprIntDiv(ByVal pApp As Application, ByVal pNom As String, ByVal pSuivante As String) As Integer
            Return RaoSupprIntDp(pApp, pNom, pSuivante)
        End Function

        ''' <summary>Place le curseur devant le champ ADDIN de la première clause de l'occurrence du menu ; 1 si elle existe.</summary>
        Public Function PosBeforeAddIn(ByVal pDoc As Document, ByVal pMenu As String, ByVal pIndex As Integer) As Integer
            Dim lClauses As List(Of Clause) = DuMenu(pDoc, pMenu, pIndex)
            If lClauses.Count = 0 Then Return 0
            Return Selectionner(pDoc, lClauses(0).Debut, lClauses(0).Debut)
        End Function

        ''' <summary>Place le curseur après la dernière clause de l'occurrence du menu ; 1 si elle existe.</summary>
        Public Function PosAfterClauseName(ByVal pDoc As Document, ByVal pMenu As String, ByVal pIndex As Integer) As Integer
            Dim lClauses As List(Of Clause) = DuMenu(pDoc, pMenu, pIndex)
            If lClauses.Count = 0 Then Return 0
            Dim lFin As Integer = lClauses(lClauses.Count - 1).Fin
            Return Selectionner(pDoc, lFin, lFin)
        End Function

        ''' <summary>Place le curseur au champ ADDIN de l'occurrence du menu ; 1 si elle existe.</summary>
        Public Function RaoPosToMenu(ByVal pDoc As Document, ByVal pMenu As String, ByVal pIndex As Integer) As Integer
            Return PosBeforeAddIn(pDoc, pMenu, pIndex)
        End Function

        ''' <summary>Sélectionne le texte de la première clause de l'occurrence du menu ; 1 si elle existe.</summary>
        Public Function GotoClause(ByVal pDoc As Document, ByVal pMenu As String, ByVal pIndex As Integer) As Integer
            Dim lClauses As List(Of Clause) = DuMenu(pDoc, pMenu, pIndex)
            If lClauses.Count = 0 Then Return 0
            Return Selectionner(pDoc, lClauses(0).Corps, lClauses(0).Fin)
        End Function

        ''' <summary>Sélectionne la clause de ce nom complet : son champ ADDIN si pSelectAddin, son texte sinon.</summary>
        Public Function GotoMenuIndexClause(ByVal pDoc As Document, ByVal pNom As String, ByVal pSelectAddin As Boolean) As Integer
            Dim lClause As Clause = ClauseOcc(pDoc, pNom, 0)
            If lClause Is Nothing Then Return 0
            If pSelectAddin Then Return Selectionner(pDoc, lClause.Debut, lClause.Corps)
            Return Selectionner(pDoc, lClause.Corps, lClause.Fin)
        End Function

        ''' <summary>Colle le presse-papiers au curseur du document nommé ; 0 si le collage a eu lieu, 1 sinon.</summary>
        Public Function RaoPaste(ByVal pApp As Application, ByVal pNomDoc As String, ByVal pAnnuler As Integer) As Integer
            Try
                Dim lDoc As Document = DocumentNomme(pApp, pNomDoc)
                lDoc.Activate()
                lDoc.ActiveWindow.Selection.Paste()
                Return 0
            Catch ex As Runtime.InteropServices.COMException
                Return 1
            End Try
        End Function

        Public Function RaoPasteOri(ByVal pApp As Application, ByVal pNomDoc As String, ByVal pAnnuler As Integer) As Integer
            Return RaoPaste(pApp, pNomDoc, pAnnuler)
        End Function

        Public Function RaoPasteUserWindow(ByVal pApp As Application, ByVal pNomDoc As String, ByVal pAnnuler As Integer) As Integer
            Return RaoPaste(pApp, pNomDoc, pAnnuler)
        End Function

        Public Function RaoPaste2013Tab(ByVal pApp As Application, ByVal pNomDoc As String, ByVal pAnnuler As Integer) As Integer
            Return RaoPaste(pApp, pNomDoc, pAnnuler)
        End Function

#End Region

#Region "Recherche et champs"

        ''' <summary>Cherche depuis la sélection du document actif (et remplace si pRemplacement) ; rend le texte trouvé, "" sinon.</summary>
        Public Function RaoFind(ByVal pApp As Application, ByVal pTexte As String, ByVal pJokers As Boolean, ByVal pRemplacement As String,
                                ByVal pVersLaFin As Boolean, ByVal pBoucler As Integer, ByVal pCasse As Boolean, ByVal pMotEntier As Boolean) As String
            Dim lSelection As Selection = pApp.ActiveWindow.Selection
            Dim lFind As Find = lSelection.Find
            lFind.ClearFormatting()
            Dim lTrouve As Boolean
            If String.IsNullOrEmpty(pRemplacement) Then
                lTrouve = lFind.Execute(FindText:=pTexte, MatchCase:=pCasse, MatchWholeWord:=pMotEntier, MatchWildcards:=pJokers, Forward:=pVersLaFin, Wrap:=pBoucler)
            Else
                lTrouve = lFind.Execute(FindText:=pTexte, MatchCase:=pCasse, MatchWholeWord:=pMotEntier, MatchWildcards:=pJokers, Forward:=pVersLaFin, Wrap:=pBoucler,
                                        ReplaceWith:=pRemplacement, Replace:=WdReplace.wdReplaceOne)
            End If
            Return If(lTrouve, lSelection.Text, "")
        End Function

        ''' <summary>Remplit les champs "[NOM]" du document avec les valeurs données.</summary>
        Public Sub SProdFillTheFields(ByVal pDoc As Document, ByVal pNombre As Integer, ByVal pNoms As String(), ByVal pValeurs As String())
            For i As Integer = 0 To Math.Min(pNombre, pNoms.Length) - 1
                pDoc.Content.Find.Execute(FindText:="[" & pNoms(i) & "]", MatchWildcards:=False, ReplaceWith:=If(pValeurs(i), ""),
                                          Replace:=WdReplace.wdReplaceAll, Wrap:=WdFindWrap.wdFindContinue)
            Next
        End Sub

        ''' <summary>Remplace la sélection du document actif par la nouvelle adresse.</summary>
        Public Sub ExecuteModifierAdresse(ByVal pApp As Application, ByVal pAdresse As String)
            pApp.ActiveWindow.Selection.Text = pAdresse.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).TrimEnd(ChrW(13))
        End Sub

        ''' <summary>Un montant sous une seule forme : "1 234,50" et "1234.5" donnent "1 234,50" ; un texte qui n'est pas un nombre est rendu tel quel.</summary>
        Public Function DeformateEtReformateChiffre(ByVal pValeur As String) As String
            Dim lFr As CultureInfo = CultureInfo.GetCultureInfo("fr-FR")
            Dim lBrut As String = pValeur.Replace(" ", "").Replace(ChrW(160), "").Replace(ChrW(8239), "").Replace(".", ",").Replace("€", "")
            Dim lNombre As Decimal
            If Not Decimal.TryParse(lBrut, NumberStyles.Number, lFr, lNombre) Then Return pValeur
            Dim lFormat As New NumberFormatInfo With {.NumberGroupSeparator = " ", .NumberDecimalSeparator = ","}
            Return lNombre.ToString(If(lNombre = Decimal.Truncate(lNombre), "#,##0", "#,##0.00"), lFormat)
        End Function

#End Region

#Region "Variables"

        ''' <summary>Les champs variables du document : leur nom (":V_41.1") et le champ.</summary>
        Private Function Variables(ByVal pDoc As Document) As List(Of KeyValuePair(Of String, Champ))
            Dim lVariables As New List(Of KeyValuePair(Of String, Champ))
            For Each lChamp As Champ In Champs(pDoc.Content.Text)
                Dim m As Match = Regex.Match(lChamp.Code, "^\s*HYPERLINK\s+""(:[^""&]+)", RegexOptions.IgnoreCase)
                If m.Success Then lVariables.Add(New KeyValuePair(Of String, Champ)(m.Groups(1).Value, lChamp))
            Next
            Return lVariables
        End Function

        ''' <summary>Le fichier des valeurs saisies de l'acte, que nomme sa variable de document DtRep ; Nothing sans elle.</summary>
        Private Function FichierDtRep(ByVal pDoc As Document) As String
            For Each lVariable As Variable In pDoc.Variables
                If String.Equals(lVariable.Name, "DtRep", StringComparison.OrdinalIgnoreCase) AndAlso lVariable.Value <> "" Then Return cFichiers & lVariable.Value
            Next
            Return Nothing
        End Function

        Private Function LireValeurs(ByVal pFichier As String) As Dictionary(Of String, String)
            Dim lValeurs As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            If pFichier IsNot Nothing AndAlso File.Exists(pFichier) Then
                For Each m As Match In Regex.Matches(File.ReadAllText(pFichier, Text.Encoding.GetEncoding(28591)), "<([^<>/]+)>(.*?)</\1>", RegexOptions.Singleline)
                    lValeurs(m.Groups(1).Value) = m.Groups(2).Value.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
                Next
            End If
            Return lValeurs
        End Function

        ''' <summary>Met dans chaque champ variable du document actif la valeur que lui donne le fichier DtRep ; rend le nombre de champs changés.</summary>
        Public Function RéponseAuxVariablesAutomatique(ByVal pApp As Application, Optional ByVal pMode As Integer = 1) As Integer
            Dim lDoc As Document = pApp.ActiveDocument
            Dim lValeurs As Dictionary(Of String, String) = LireValeurs(FichierDtRep(lDoc))
            Dim lChanges As Integer = 0
            ' De la fin vers le début : un changement ne déplace pas les champs à traiter.
            For Each lVariable In Variables(lDoc).OrderByDescending(Function(v) v.Value.Debut)
                Dim lValeur As String = Nothing
                If Not lValeurs.TryGetValue(lVariable.Key.Substring(1), lValeur) Then Continue For
                Dim lChamp As Champ = lVariable.Value
                Dim lResultat As Range = If(lChamp.Separateur >= 0, lDoc.Range(lChamp.Separateur + 1, lChamp.Fin), Nothing)
                If lResultat IsNot Nothing AndAlso lResultat.Text <> lValeur Then
                    lResultat.Text = lValeur
                    lChanges += 1
                End If
            Next
            Return lChanges
        End Function

        Public Function RAVActualisationDesVariables(ByVal pApp As Application) As Integer
            Return RéponseAuxVariablesAutomatique(pApp, 1)
        End Function

        ''' <summary>Met à jour les champs variables, puis recache les balises "[NOM]" qui les entourent.</summary>
        Public Function RecalculWithHide(ByVal pApp As Application, ByVal pMode As Integer) As Integer
            Dim lChanges As Integer = RéponseAuxVariablesAutomatique(pApp, pMode)
            Dim lDoc As Document = pApp.ActiveDocument
            For Each lVariable In Variables(lDoc)
                Dim lNom As String = "[" & lVariable.Key.Substring(1) & "]"
                For Each lPosition As Integer In {lVariable.Value.Debut - lNom.Length, lVariable.Value.Fin + 1}
                    If lPosition >= 0 AndAlso lPosition + lNom.Length <= lDoc.Content.End Then
                        Dim lBalise As Range = lDoc.Range(lPosition, lPosition + lNom.Length)
                        If lBalise.Text = lNom AndAlso lBalise.Font.Hidden = 0 Then lBalise.Font.Hidden = 1
                    End If
                Next
            Next
            Return lChanges
        End Function

        ''' <summary>Après la rédaction : met à jour les variables de l'acte.</summary>
        Public Sub RAOTraitementPostRao(ByVal pApp As Application)
            RecalculWithHide(pApp, 1)
        End Sub

        ''' <summary>Écrit dans le fichier DtRep la valeur de chaque champ variable du document actif, en gardant les autres lignes.</summary>
        Public Sub NewRepVar(ByVal pApp As Application)
            Dim lDoc As Document = pApp.ActiveDocument
            Dim lFichier As String = FichierDtRep(lDoc)
            If lFichier Is Nothing Then Return
            Dim lValeurs As Dictionary(Of String, String) = LireValeurs(lFichier)
            Dim lTexte As String = lDoc.Content.Text
            For Each lVariable In Variables(lDoc)
                Dim lChamp As Champ = lVariable.Value
                If lChamp.Separateur >= 0 Then lValeurs(lVariable.Key.Substring(1)) = lTexte.Substring(lChamp.Separateur + 1, lChamp.Fin - lChamp.Separateur - 1)
            Next
            File.WriteAllText(lFichier, String.Concat(lValeurs.Select(Function(v) "<" & v.Key & ">" & v.Value.Replace(vbCr, vbCrLf) & "</" & v.Key & ">" & vbCrLf)),
                              Text.Encoding.GetEncoding(28591))
        End Sub

#End Region

#Region "Styles"

        ''' <summary>Le style de chaque paragraphe.</summary>
        Public Function GetStyles(ByVal pParagraphes As Paragraphs) As String()
            Return pParagraphes.Cast(Of Paragraph)().Select(Function(p) CStr(p.Style)).ToArray()
        End Function

        ''' <summary>Les styles de paragraphe du document actif.</summary>
        Public Function GetDocStyles(ByVal pApp As Application) As String()
            Return pApp.ActiveDocument.Styles.Cast(Of Style)().Select(Function(s) s.NameLocal).ToArray()
        End Function

        ''' <summary>Les styles des paragraphes de la sélection.</summary>
        Public Function GetSelectionStyles(ByVal pApp As Application) As String()
            Return GetStyles(pApp.ActiveWindow.Selection.Paragraphs).Distinct().ToArray()
        End Function

        ''' <summary>Donne le style pNouveau aux paragraphes de style pAncien du document actif.</summary>
        Public Sub ReplaceStyle(ByVal pApp As Application, ByVal pAncien As String, ByVal pNouveau As String)
            If String.IsNullOrEmpty(pNouveau) Then Return
            For Each lParagraphe As Paragraph In pApp.ActiveDocument.Paragraphs
                If CStr(lParagraphe.Style) = pAncien Then lParagraphe.Style = pNouveau
            Next
        End Sub

#End Region

    End Module

End Namespace
