' Splits a Word document into one RTF file per clause. The document is opened through Word
' automation and its full RTF is taken from the clipboard. Each clause is found by an "o  " or "x
' " marker followed by a number, and its body is cut out. The body is rewritten so that bookmarked
' fields become hyperlink variables, then written with a shared header into a folder named after
' the input file. Clause names are made unique through lListeNomClause, which also feeds a sorted
' report written next to the input.
Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports System.Collections
Imports Microsoft.Office.Interop.Word
Imports System.Windows.Forms
Public Class BibleMangusta

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Names already given to clauses in the current run; reset on each click and sorted for the
    ''' report.
    ''' </summary>
    Dim lListeNomClause As New ArrayList
    ''' <summary>
    ''' Whole-document RTF read from the clipboard; after the header is extracted, its line breaks
    ''' are removed so the marker searches work on a single line.
    ''' </summary>
    Dim BlocRtf As String
    ''' <summary>
    ''' Document prefix up to the header group, with margins and the first style entry rewritten; it
    ''' starts every clause file.
    ''' </summary>
    Dim EnteteRtf As String
    ''' <summary>
    ''' Opening paragraph written after the header in each clause file; its hidden (\v) group
    ''' carries the [CLAUSE] marker before the clause body.
    ''' </summary>
    Dim ClauseRtf As String = "\pard\plain \qj \fi720\li0\ri0\widctlpar\tx-312\tx1105\tx2522\tx3939\tx5356\tx6774\tx8191\tx9608\tx11026\aspalpha\aspnum\faauto\adjustright\rin0\lin0\itap0\pararsid12918570 \rtlch\fcs1 \af0\afs24\alang1025 \ltrch\fcs0 \fs24\lang1036\langfe1036\cgrid\langnp1036\langfenp1036 {\v\insrsid15676367 [CLAUSE]}{\insrsid6839954 \par }"
    ''' <summary>
    ''' Variable template: a HYPERLINK field whose \o tooltip is ___LIEN_VAR___ and whose visible
    ''' result is ___TEXTE_VAR___, framed by two hidden [___NOM_VAR___] markers; String.Replace
    ''' fills every occurrence of each placeholder.
    ''' </summary>
    Dim VariableRtf As String = "{\v\insrsid12918570 [___NOM_VAR___]}{\field\fldedit{\*\fldinst {\insrsid12918570\charrsid12918570  HYPERLINK ""monlien.doc"" \\o ""___LIEN_VAR___"" }{\insrsid5469812\charrsid12918570 }}{\fldrslt {\cs15\cf2\insrsid12918570\charrsid12918570 ___TEXTE_VAR___}}}{\v\insrsid12918570 [___NOM_VAR___]}"
    ''' <summary>
    ''' Amount variant: the same field appears twice, once with *L markers and once, in parentheses,
    ''' with *C markers, and both share one name and one tooltip.
    ''' </summary>
    Dim VariableChiffreRtf As String = "{\v\insrsid6570470 [*L___NOM_VAR___]}{\field\fldedit{\*\fldinst {\insrsid6570470\charrsid6570470  HYPERLINK ""monlien.doc"" \\o ""___LIEN_VAR___"" }{\insrsid4656881\charrsid6570470 }}{\fldrslt {\cs15\cf2\insrsid6570470\charrsid6570470 ___TEXTE_VAR___}}}{\v\insrsid6570470 [*L___NOM_VAR___]}{\insrsid5526878  (}{\v\insrsid6570470 [*C___NOM_VAR___]}{\field\fldedit{\*\fldinst {\insrsid6570470\charrsid6570470  HYPERLINK ""monlien.doc"" \\o ""___LIEN_VAR___"" }{\insrsid4656881\charrsid6570470 }}{\fldrslt {\cs15\cf2\insrsid6570470\charrsid6570470 ___TEXTE_VAR___}}}{\v\insrsid6570470 [*C___NOM_VAR___]}{\insrsid6570470  \'80)}"

    Dim cFileIn As String
    Dim cDirOut As String
    Dim cWord As Microsoft.Office.Interop.Word.Application
    Dim cDoc As Document

    Private Sub btnValider_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnValider.Click
        If System.IO.File.Exists(tbFileIn.Text) = False Then
            MsgBox("Fichier non trouvé")
            Exit Sub
        End If

        Me.lListeNomClause = New ArrayList
        Try
            Me.cFileIn = Me.tbFileIn.Text
            ' Output folder is the input's folder plus its base name, e.g. folder\lib.doc gives
            ' folder\lib\.
            Me.cDirOut = (Path.GetDirectoryName(Me.tbFileIn.Text) & Convert.ToString("\")) & Path.GetFileNameWithoutExtension(Me.tbFileIn.Text) & Convert.ToString("\")
            Directory.CreateDirectory(Me.cDirOut)
            ' A new Word instance is created on every click because TraiterFichierMangusta quits
            ' it in its Finally block.
            Me.cWord = CType(CreateObject("Word.Application", ""), Microsoft.Office.Interop.Word.Application)
            Me.TraiterFichierMangusta()
            MsgBox("Traitement terminé")

        Catch ex As Exception
            ' Any failure, including the exception rethrown while reading the document, ends the
            ' run here with its message.
            MsgBox("Traitement à echoué : " & ex.Message)
        End Try


    End Sub

    Private Sub TraiterFichierMangusta()
        'A / Convertir Rtf
        Me.cDoc = Nothing
        Try
            Me.cDoc = Me.cWord.Documents.Open(cFileIn)
            ' The whole story is selected and copied so that the clipboard holds the document as
            ' RTF for GetClipRtf.
            Me.cWord.Selection.HomeKey(Microsoft.Office.Interop.Word.WdUnits.wdStory, False)
            Me.cWord.Selection.EndKey(WdUnits.wdStory, True)
            Me.cWord.Selection.Copy()
            Me.BlocRtf = ModVB.GetClipRtf()
        Catch ex As Exception
            Throw
        Finally
            ' The document is closed and Word quit whether the copy succeeded or not.
            If Me.cDoc IsNot Nothing Then Me.cDoc.Close()
            Me.cWord.Quit()
        End Try
        'B / Lister les clauses : Entete ou X :
        Me.EnteteRtf = Me.GetEnteteRtf(BlocRtf)
        ' RTF readers ignore CR/LF, so removing them keeps the content unchanged and lets the
        ' searches below match text that was split across lines.
        BlocRtf = BlocRtf.Replace(ControlChars.NewLine, "")
        ' MathMin treats -1 as not found, so this is the first marker of either kind, or -1 when
        ' there is none.
        Dim nFirstIndex As Integer = Me.MathMin(Me.BlocRtf.IndexOf("o  "), Me.BlocRtf.IndexOf("x  "))
        Dim nDebNum As Integer
        Dim nFinNum As Integer
        Dim nFinSequence As Integer
        Dim nNumClause As String
        Dim nIndex As Integer
        Dim cSequence As String

        Do While nFirstIndex > -1
            ' The clause number runs from just after the three marker characters up to the \~
            ' control word, e.g. "x  12345\~" gives "12345".
            nDebNum = nFirstIndex + 3
            nFinNum = Me.BlocRtf.IndexOf("\~", nFirstIndex)
            nNumClause = Me.BlocRtf.Substring(nDebNum, nFinNum - nDebNum)
            ' The body starts right after the closing brace of the RTF group that contains the
            ' marker.
            nIndex = Me.BlocRtf.LastIndexOf("{", nFirstIndex)
            nIndex = ModRtf.FinSequenceRtf(BlocRtf, nIndex) + 1
            nDebNum = nIndex
            ' Following groups are added one at a time; the first group that contains \cf0 or
            ' \fs18 ends the clause and is not included, and nFinNum keeps the end of the last
            ' group taken.
            Do While True
                Try
                    nFinSequence = Me.BlocRtf.IndexOf("{", nDebNum)
                    nFinSequence = ModRtf.FinSequenceRtf(Me.BlocRtf, nFinSequence)
                    cSequence = Me.BlocRtf.Substring(nDebNum, nFinSequence - nDebNum + 1)
                    If cSequence.IndexOf("\cf0") > 0 Or cSequence.IndexOf("\fs18") > 0 Then
                        Exit Do
                    End If
                    nFinNum = nFinSequence
                    nDebNum = nFinSequence + 1
                Catch ex As Exception
                    ' A failed search, such as no "{" remaining, ends the body at the groups
                    ' collected so far.
                    MsgBox(ex.Message)
                    Exit Do
                End Try
            Loop
            nNumClause = Me.ControlerNomClause(nNumClause)

            Me.GenererClause(nNumClause, Me.BlocRtf.Substring(nIndex, nFinNum - nIndex + 1))
            ' The next search starts one character past the current marker, so a marker that lies
            ' inside a body is found too.
            nFirstIndex = Me.MathMin(Me.BlocRtf.IndexOf("o  ", nFirstIndex + 1), Me.BlocRtf.IndexOf("x  ", nFirstIndex + 1))
        Loop

        ' The report goes next to the input as <name>_rapport.txt, with one "<C>[FICHIER:name]"
        ' line per clause in sorted order.
        Dim oFileStream As New FileStream(Path.Combine(Path.GetDirectoryName(Me.cFileIn), Path.GetFileNameWithoutExtension(Me.cFileIn) & "_rapport.txt"), FileMode.Create, FileAccess.ReadWrite)
        Dim oStreamWriter As New StreamWriter(oFileStream)


        Me.lListeNomClause.Sort()
        For Each cNomClause As String In lListeNomClause
            oStreamWriter.WriteLine("<C>[FICHIER:" & cNomClause & "]")
        Next
        oStreamWriter.Close()
        Me.BlocRtf = CleanRTF.ModGenRTF.NettoyerRtf(Me.BlocRtf)

    End Sub

    ''' <summary>
    ''' Builds one clause file by normalising colours, indents and size, removing the hyperlinks
    ''' present on input, replacing each bookmark pair with a variable, trimming a trailing
    ''' paragraph, and then writing header, ClauseRtf and body.
    ''' </summary>
    Private Sub GenererClause(ByVal pNomClause As String, ByVal pRtf As String)
        Dim nRTF As String = pRtf

        ' Colours \cf2, \cf6 and \cf11 become \cf0, and \fs20 (10 pt in half-points) becomes \fs24
        ' (12 pt).
        nRTF = nRTF.Replace("\cf2\", "\cf0\")

        ' Each pattern needs a backslash right after the digits, so "\\li\d*\\" does not match
        ' "\lin0\"; this is why \lin has its own pattern.
        nRTF = System.Text.RegularExpressions.Regex.Replace(nRTF, "\\fi\d*\\", "\fi720\")
        nRTF = System.Text.RegularExpressions.Regex.Replace(nRTF, "\\li\d*\\", "\li0\")
        nRTF = System.Text.RegularExpressions.Regex.Replace(nRTF, "\\lin\d*\\", "\lin0\")
        nRTF = nRTF.Replace("\cf6\", "\cf0\")
        nRTF = nRTF.Replace("\fs20\", "\fs24\")
        nRTF = nRTF.Replace("\cf11\", "\cf0\")
        ' Hyperlinks are removed before the bookmark pass, so the only HYPERLINK fields left are
        ' those inserted from the templates.
        nRTF = RemoveAllHyperlinkRtfEtSouligne(nRTF)

        Dim nNumVariable As Integer = 1
        Dim nDebValeur As Integer

        ' Each pass removes one bookmark start/end pair, or skips a bookmark that could not be
        ' handled, and the search then goes on from the current position.
        nDebValeur = nRTF.IndexOf("{\*\bkmkstart")

        Dim nFinValeur As Integer, nFinRtf As Integer, nFinRtfFin As Integer, nDebRecherche As Integer
        Dim nRtfVariable As String
        Dim nRtfVariableFin As String
        Dim nLienVariableTexte As String
        Dim nNomVariable As String


        ' The end group is found by changing bkmkstart to bkmkend in the exact start-group text,
        ' so the names must match character for character; the text between the two groups is the
        ' variable's text.
        Do While nDebValeur >= 0
            ' If a step fails before the removal, the search goes on one character later, which
            ' skips this bookmark.
            nDebRecherche = nDebValeur + 1
            Try

                nFinRtf = ModRtf.FinSequenceRtf(nRTF, nDebValeur)
                nRtfVariable = nRTF.Substring(nDebValeur, nFinRtf - nDebValeur + 1)

                nRtfVariableFin = nRtfVariable.Replace("bkmkstart", "bkmkend")

                nFinValeur = nRTF.IndexOf(nRtfVariableFin)
                If nFinValeur = -1 Then
                    Throw New Exception("Fin de variable Mangusta non trouvée")
                Else
                    nFinRtfFin = ModRtf.FinSequenceRtf(nRTF, nFinValeur)
                End If
                'On doit avoir un rtfTexte commencent par le # marquant la variable
                Dim nDebIdx As Integer = nFinRtf + 1
                Dim nFinIdx As Integer = nFinValeur - 1
                If (nDebIdx = -1) Or (nFinIdx = -1) Then Throw New Exception("Variable Mangusta sans # ???")
                nLienVariableTexte = nRTF.Substring(nDebIdx, nFinIdx - nDebIdx + 1)

                'On supprime la variable Mangusta [balise d'ouverture ...fin de bkmk start
                nRTF = nRTF.Remove(nDebValeur, nFinRtfFin - nDebValeur + 1)
                ' The next search starts at the inserted text; no template contains bkmkstart, so
                ' the next bookmark is the next one found.
                nDebRecherche = nDebValeur

                'On ajoute la variable Avance
                'Un hyperliens par variable
                'Un Affichage  : __@@@[__NOM_VARIABLE]
                'le nom de la variable avance ; Nom de la fiche + index variable
                nNomVariable = pNomClause & nNumVariable.ToString.PadLeft(2, "0"c)

                ' Placeholder texts get the generated name as both marker and tooltip, and every
                ' variable displays @@@.
                If nLienVariableTexte = "###" Or nLienVariableTexte = "[#]" Then
                    Dim nNouvVariableRtf As String = Me.VariableRtf
                    nNouvVariableRtf = nNouvVariableRtf.Replace("___NOM_VAR___", nNomVariable)
                    nNouvVariableRtf = nNouvVariableRtf.Replace("___LIEN_VAR___", nNomVariable)
                    nNouvVariableRtf = nNouvVariableRtf.Replace("___TEXTE_VAR___", "@@@")
                    nRTF = nRTF.Insert(nDebValeur, nNouvVariableRtf)
                ElseIf nLienVariableTexte = "#dt_acte#" Then
                    Dim nNouvVariableRtf As String = Me.VariableRtf
                    ' The date text gets the fixed marker :V_41, and the generated name is kept
                    ' only as the tooltip.
                    nNouvVariableRtf = nNouvVariableRtf.Replace("___NOM_VAR___", ":V_41")
                    nNouvVariableRtf = nNouvVariableRtf.Replace("___LIEN_VAR___", nNomVariable)
                    nNouvVariableRtf = nNouvVariableRtf.Replace("___TEXTE_VAR___", "@@@")
                    nRTF = nRTF.Insert(nDebValeur, nNouvVariableRtf)
                ElseIf nLienVariableTexte = "#CHIFFRES EN LETTRES (XXX XXX XXX.XX EUROS)#" Or nLienVariableTexte = "#xxx xxx xxx.xx euros#" Then
                    Dim nNouvVariableRtf As String = Me.VariableChiffreRtf
                    nNouvVariableRtf = nNouvVariableRtf.Replace("___NOM_VAR___", nNomVariable)
                    nNouvVariableRtf = nNouvVariableRtf.Replace("___LIEN_VAR___", nNomVariable)
                    nNouvVariableRtf = nNouvVariableRtf.Replace("___TEXTE_VAR___", "@@@")
                    nRTF = nRTF.Insert(nDebValeur, nNouvVariableRtf)
                ElseIf nLienVariableTexte = "#Article n°##" Then
                    'gérée a la main soit un paramètre d'accession soit un hyperlien fichier gérant la concaténation
                    nRTF = nRTF
                ElseIf nLienVariableTexte.StartsWith("[") Then
                    ' Bracketed text is kept as plain text with "---" in place of "[" and its
                    ' first "]" removed, e.g. [Nom] becomes ---Nom.
                    nRTF = nRTF.Insert(nDebValeur, "---" & nLienVariableTexte.Substring(1, nLienVariableTexte.Length - 1))
                    Dim n As Integer = nRTF.IndexOf("]", nDebValeur)
                    If n >= 0 Then nRTF = nRTF.Remove(n, 1)
                Else
                    ' Any other text becomes the tooltip of a generic variable.
                    Dim nNouvVariableRtf As String = Me.VariableRtf
                    nNouvVariableRtf = nNouvVariableRtf.Replace("___NOM_VAR___", nNomVariable)
                    nNouvVariableRtf = nNouvVariableRtf.Replace("___LIEN_VAR___", nLienVariableTexte)
                    nNouvVariableRtf = nNouvVariableRtf.Replace("___TEXTE_VAR___", "@@@")
                    nRTF = nRTF.Insert(nDebValeur, nNouvVariableRtf)
                End If
            Catch ex As Exception

                ' The counter still advances after a failure, so numbering follows the order of
                ' the bookmarks.
                MsgBox("Variable Mangusta non gérée dans " & pNomClause & " a l'index de variable " & CStr(nNumVariable) & "  -> " & ex.Message)
            End Try

            'suivante
            nNumVariable = nNumVariable + 1
            nDebValeur = nRTF.IndexOf("{\*\bkmkstart", nDebRecherche)
        Loop

        ' vérifier si le dernier truc n'est pas lié à l'enregistrement
        '...\par \par }
        If nRTF.EndsWith("\par \par }") Then
            ' Drops one trailing paragraph by removing the last six characters, "\par }", and
            ' closing again, e.g. "...\par \par }" becomes "...\par }".
            nRTF = nRTF.Substring(0, nRTF.Length - 6) & "}"
        Else
            ' Otherwise the group holding the last " \par" is taken, extended back to just after
            ' the previous closing brace, and removed when it ends in " \par }" preceded by three
            ' numeric characters, e.g. "{\f1 123 \par }".
            Dim i As Integer = nRTF.LastIndexOf(" \par")
            If i > -1 Then
                Dim j As Integer = nRTF.LastIndexOf("{", i)
                If j > -1 Then
                    Dim k As Integer = ModRtf.FinSequenceRtf(nRTF, j)
                    j = nRTF.LastIndexOf("}", j) + 1
                    If j > -1 Then

                        Dim nSequenceURtf As String = nRTF.Substring(j, k - j + 1)
                        If nSequenceURtf.EndsWith(" \par }") Then
                            Dim m As Integer = nSequenceURtf.LastIndexOf(" \par }")

                            If IsNumeric(nSequenceURtf.Substring(m - 3, 3)) Then
                                nRTF = nRTF.Remove(j, nSequenceURtf.Length)
                            End If
                        End If

                    End If
                End If
            End If

        End If
        ' The final brace closes the outer group that the header opens, since the header is taken
        ' from index 0 of the document.
        Dim nSortieRtf As String = Me.EnteteRtf & Me.ClauseRtf & nRTF & "}"
        nSortieRtf = CleanRTF.ModGenRTF.NettoyerRtf(nSortieRtf)

        ' Each clause file is named after the clause in the output folder and replaces any
        ' existing file.
        Dim oFileStream As New FileStream(Me.cDirOut & "\" & pNomClause & ".rtf", FileMode.Create)
        Dim oStreamWriter As New StreamWriter(oFileStream)
        oStreamWriter.Write(nSortieRtf)
        oStreamWriter.Close()

    End Sub

    ''' <summary>
    ''' Minimum of two IndexOf results where -1 means not found, e.g. (-1, 40) gives 40 and (-1, -1)
    ''' gives -1.
    ''' </summary>
    Private Function MathMin(ByVal pX As Integer, ByVal pY As Integer) As Integer
        If pX = -1 Then Return pY
        If pY = -1 Then Return pX
        Return Math.Min(pX, pY)
    End Function

    ''' <summary>
    ''' Takes the document RTF up to the character just before "{\header" and adjusts it so it can
    ''' open every clause file.
    ''' </summary>
    Private Function GetEnteteRtf(ByVal BlocRtf As String) As String
        'On récupère une entete valide pour les clauses de la biblioteque
        Dim nIndexDeb As Integer = 0
        Dim nIndexFin As Integer = 0

        'On cherche le début de la section Header de mangusta
        nIndexFin = BlocRtf.IndexOf("{\header")
        Dim EnteteRtf As String = BlocRtf.Substring(nIndexDeb, nIndexFin - nIndexDeb - 1)

        'passage de mangusta  en pixels/ points / 26 -> twips  ( 20 twip par points)
        EnteteRtf = System.Text.RegularExpressions.Regex.Replace(EnteteRtf, "\\margl\d*\\", "\margl1417\")
        EnteteRtf = System.Text.RegularExpressions.Regex.Replace(EnteteRtf, "\\margr\d*\\", "\margr1417\")
        EnteteRtf = System.Text.RegularExpressions.Regex.Replace(EnteteRtf, "\\margt\d*\\", "\margt1417\")
        EnteteRtf = System.Text.RegularExpressions.Regex.Replace(EnteteRtf, "\\margb\d*\\", "\margb1417\")

        'la comme pour les headers, on a potentiellement un stylesheet local
        'on récupère la première entrée
        Dim nStyleSheet As Integer = EnteteRtf.IndexOf("\stylesheet")
        ' The first group after \stylesheet is the first style entry; its \cf2 becomes \cf0, and
        ' every copy of that entry in the header is replaced.
        nIndexDeb = EnteteRtf.IndexOf("{", nStyleSheet)
        nIndexFin = ModRtf.FinSequenceRtf(EnteteRtf, nIndexDeb)
        Dim cStyleBml As String = EnteteRtf.Substring(nIndexDeb, nIndexFin - nIndexDeb + 1)
        Dim cStyleAvc As String = cStyleBml
        cStyleAvc = cStyleAvc.Replace("\cf2\", "\cf0\")
        cStyleAvc = cStyleAvc.Replace("\cf2\", "\cf0\")
        EnteteRtf = EnteteRtf.Replace(cStyleBml, cStyleAvc)

        Return EnteteRtf
    End Function


    ''' <summary>
    ''' Replaces every HYPERLINK field with the content of its \fldrslt group with underlining
    ''' removed, so the visible text stays and the link goes.
    ''' </summary>
    Public Function RemoveAllHyperlinkRtfEtSouligne(ByVal BlocRtf As String) As String
        'Mangusta en ingestion word donne beaucoup d'hyperlinks
        'ces hyperliens sont souvent du type :
        'nom du document, pour renvoyer sur le document original, il a  la cible de l'hyperliens et un texte souligné en bleu auquels on supprimera le nom du doc
        Dim nIndexDebFinChamp As Integer, nIndexDeb As Integer, nIndexfin As Integer
        Dim nIndexDebTexte As Integer, nIndexFinTexte As Integer
        Dim cTexteAvecUl As String, cTexteSansUl As String
        Dim oBldr As System.Text.StringBuilder

        'attention écriture partie droite de l'hyperliens entouré de guillemets -> a sauter..
        nIndexDeb = BlocRtf.LastIndexOf("HYPERLINK")
        ' The search runs from the last field backwards, so a replacement never shifts the
        ' positions still to be searched.
        Do While nIndexDeb > 0 'pour que chaine trouve et que ce ne soit pas le premier carac
            nIndexDebFinChamp = BlocRtf.LastIndexOf("{\field", nIndexDeb)
            nIndexfin = ModRtf.FinSequenceRtf(BlocRtf, nIndexDebFinChamp)
            nIndexDebTexte = BlocRtf.IndexOf("{\fldrslt", nIndexDeb)
            nIndexFinTexte = ModRtf.FinSequenceRtf(BlocRtf, nIndexDebTexte)
            ' Skips the ten characters "{\fldrslt" plus the character that follows, and stops
            ' before the group's closing brace.
            cTexteAvecUl = BlocRtf.Substring(nIndexDebTexte + 10, nIndexFinTexte - nIndexDebTexte - 10)
            cTexteSansUl = cTexteAvecUl.Replace("\ul\", "\")
            oBldr = New System.Text.StringBuilder(BlocRtf)
            oBldr.Remove(nIndexDebFinChamp, nIndexfin - nIndexDebFinChamp + 1)
            oBldr.Insert(nIndexDebFinChamp, cTexteSansUl)

            BlocRtf = oBldr.ToString
            ' The search continues before the field just replaced.
            nIndexDeb = BlocRtf.LastIndexOf("HYPERLINK", nIndexDebFinChamp - 1)
        Loop
        Return BlocRtf
    End Function

    ''' <summary>
    ''' Returns a name of up to six characters not yet used in this run, and records it in
    ''' lListeNomClause.
    ''' </summary>
    Private Function ControlerNomClause(ByVal pNomClause As String) As String
        'prerequis : nomclause est un extrait de pstano
        'contrôle pr renvoyer un bon nom pour le plan et les X
        'Toutes les situations :
        'Rien 
        '5 
        '6 ko -> rejet
        '10 ko -> rejet
        '11 1@ -> seulement 10 premiers caractères OK
        'Les ref sans doublons. à cocher sur le rapport de conversion

        Dim c6 As String = Nothing
        Select Case pNomClause.Length
            ' A short name is kept if new, otherwise a digit 0-9 is appended, e.g. 12345 taken
            ' gives 123450.
            Case Is < 6
                If lListeNomClause.Contains(pNomClause) = False Then
                    c6 = pNomClause
                Else
                    MsgBox("doublon de clause " & pNomClause)
                    For i As Integer = 0 To 9
                        If lListeNomClause.Contains(pNomClause & i.ToString) = False Then
                            c6 = pNomClause & i.ToString : Exit For
                        End If
                    Next
                End If
            ' A six-character name already taken has its last character replaced by a digit, e.g.
            ' ABCDEF gives ABCDE0.
            Case Is = 6
                If lListeNomClause.Contains(pNomClause) = False Then
                    c6 = pNomClause
                Else
                    MsgBox("doublon de clause " & pNomClause)
                    For i As Integer = 0 To 9
                        If lListeNomClause.Contains(pNomClause.Substring(0, 5) & i.ToString) = False Then
                            c6 = pNomClause.Substring(0, 5) & i.ToString : Exit For
                        End If
                    Next
                End If
            ' Longer names are cut to six characters, e.g. ABCDEFGH gives ABCDEF; if that is taken
            ' the sixth becomes a digit, with no duplicate message.
            Case Else
                Dim c6X As String = pNomClause.Substring(0, 6)
                If lListeNomClause.Contains(c6X) = False Then
                    c6 = c6X
                Else

                    For i As Integer = 0 To 9
                        If lListeNomClause.Contains(c6X.Substring(0, 5) & i.ToString) = False Then
                            c6 = c6X.Substring(0, 5) & i.ToString : Exit For
                        End If
                    Next
                End If

        End Select
        lListeNomClause.Add(c6)
        Return c6

    End Function

    ''' <summary>
    ''' Lets the user pick the input file; the chosen path goes into tbFileIn, which
    ''' btnValider_Click reads.
    ''' </summary>
    Private Sub btnParcourrir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim o As New OpenFileDialog
        o.InitialDirectory = "C:\Fichorga\"
        o.ShowHelp = True
        If o.ShowDialog(Me) = DialogResult.OK Then
            Me.tbFileIn.Text = o.FileName
        End If
    End Sub

End Class
