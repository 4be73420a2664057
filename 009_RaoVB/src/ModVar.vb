Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' The deed's variable routines, which their callers name as ModVar (GetVariable, AjoutVarDtRep,
''' CtrlDtRep, GenererDtRepActe, WriteVarToRep and the gNew*VarRep tables).
''' In a document a variable is what ReplaceVarRtf writes: its name in hidden brackets ("[:V_6.1]"),
''' then a field whose result is the value shown, then the name again. The DtRep file (type 24)
''' holds the values typed in the deed, one "&lt;NAME.i&gt;value&lt;/NAME.i&gt;" a line (a value may
''' run over several lines), names without their ":", ISO-8859-1.
''' </summary>
Partial Module ModVar

    Private log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModVar))

    ''' <summary>
    ''' The last DtRep that CtrlDtRep found whole: WriteVarToRep rebuilds the file from it when the
    ''' file on disk is damaged. A line that is no variable is kept with an empty name.
    ''' </summary>
    Public gNewNbVarRep As Integer = 0
    Public gNewTabNomVarRep() As String = New String() {}
    Public gNewTabValVarRep() As String = New String() {}

    ''' <summary>
    ''' Set while RaoVB writes DtRep itself, so that the DtRep watcher does not reload it.
    ''' </summary>
    Public WritingVarToRep As Boolean = False

    ''' <summary>
    ''' The variable initialisation rules (Cible takes the value of Source at the same index, in
    ''' Clause or in every clause); Nothing while no rule is loaded.
    ''' </summary>
    Public gTabInitialisationVariables As List(Of Authentic.Data.Rao.Parametrage.InitVariable)

    ''' <summary>One variable of a document: its marker name, its field code and its result.</summary>
    Private Class VarDoc
        Public Nom As String
        Public Code As String
        Public Debut As Integer
        Public Fin As Integer
        Public Valeur As String
    End Class

#Region "Lecture des variables"

    ''' <summary>
    ''' The value the engine gives the variable (DtRep, then the fiches, then DtVar); "" when it
    ''' knows none.
    ''' </summary>
    Public Function GetVariable(ByVal aNomVar As String) As String
        Dim lNom() As String = {aNomVar}
        Dim lEtat(0) As String
        Dim lVal(0) As String
        Dim lId(0) As String
        VBGetTabVarFromC(lNom, lEtat, lVal, lId, 1, 1)
        If lVal.Length > 0 AndAlso lVal(0) IsNot Nothing Then Return lVal(0)
        Return ""
    End Function

    ''' <summary>The open document of that name, Nothing when Word has none.</summary>
    Private Function DocumentNomme(ByVal aDocName As String) As Word.Document
        If gMonWord Is Nothing Then Return Nothing
        For Each lDoc As Word.Document In gMonWord.Documents
            If String.Equals(lDoc.Name, aDocName, StringComparison.OrdinalIgnoreCase) Then Return lDoc
        Next
        Return Nothing
    End Function

    ''' <summary>The variables of a Word document, in the order of the text.</summary>
    Private Function LireVarDoc(ByVal aDoc As Word.Document) As List(Of VarDoc)
        Dim lVars As New List(Of VarDoc)
        If aDoc Is Nothing Then Return lVars
        Dim lTexte As String = aDoc.Content.Text
        For Each m As Match In Regex.Matches(lTexte, "\[([^\[\]\r\u0013\u0014\u0015]+)\]\u0013([^\u0013\u0014\u0015]*)\u0014([^\u0013\u0015]*)\u0015")
            lVars.Add(New VarDoc With {.Nom = m.Groups(1).Value, .Code = m.Groups(2).Value, .Debut = m.Groups(3).Index,
                                       .Fin = m.Groups(3).Index + m.Groups(3).Length, .Valeur = m.Groups(3).Value})
        Next
        Return lVars
    End Function

    ''' <summary>The variables of a document's RTF: the hidden "[NAME]" before each field.</summary>
    Private Function LireVarRtf(ByVal aRtf As String) As List(Of VarDoc)
        Dim lVars As New List(Of VarDoc)
        For Each m As Match In Regex.Matches(aRtf, "\[([^\[\]{}\\\s]+)\]\}?\s*(?=\{\\field)")
            Dim lDebut As Integer = aRtf.IndexOf("{\fldrslt", m.Index + m.Length)
            If lDebut < 0 Then Continue For
            Dim lFin As Integer = FinSequenceRtf(aRtf, lDebut)
            If lFin < 0 Then Continue For
            Dim lCode As String = aRtf.Substring(m.Index + m.Length, lDebut - m.Index - m.Length)
            Dim lLien As Match = Regex.Match(lCode, "HYPERLINK\s+""([^""]*)""")
            Dim lValeur As String = FiltreRtfRichTextBox("{\rtf1\ansi\ansicpg1252\deff0\deflang1036{\fonttbl{\f0\fswiss\fcharset0 Arial;}}" & aRtf.Substring(lDebut, lFin - lDebut + 1) & "}")
            lVars.Add(New VarDoc With {.Nom = m.Groups(1).Value, .Code = If(lLien.Success, "HYPERLINK """ & lLien.Groups(1).Value & """", lCode),
                                       .Debut = lDebut, .Fin = lFin + 1, .Valeur = lValeur.TrimEnd(ChrW(10), ChrW(13))})
        Next
        Return lVars
    End Function

    ''' <summary>The variables of the RTF when one is given, else of the open document named.</summary>
    Private Function LireVariables(ByVal aDocRtf As String, ByVal aDocName As String) As List(Of VarDoc)
        If Not String.IsNullOrEmpty(aDocRtf) Then Return LireVarRtf(aDocRtf)
        Return LireVarDoc(DocumentNomme(aDocName))
    End Function

    ''' <summary>The id a field carries after "&amp;code=", "" without one.</summary>
    Private Function CodeDuChamp(ByVal aCode As String) As String
        Dim m As Match = Regex.Match(aCode, "&code=([^""&]*)")
        Return If(m.Success, m.Groups(1).Value, "")
    End Function

    Private Function MemeNom(ByVal a As String, ByVal b As String) As Boolean
        Return String.Equals(a.TrimStart(":"c), b.TrimStart(":"c), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The variables of the document, each name once: name, state (1), value shown and the id its
    ''' field carries, in the order of VBGetTabVarFromC. The arrays are Nothing when there is none.
    ''' </summary>
    Public Sub VarFromDoc(ByVal aDocName As String, ByRef aTabNomVar() As String, ByRef aTabEtatVar() As String,
                          ByRef aTabValVar() As String, ByRef aTabIdVar() As String)
        aTabNomVar = Nothing : aTabEtatVar = Nothing : aTabValVar = Nothing : aTabIdVar = Nothing
        Dim lVars As List(Of VarDoc) = Uniques(LireVarDoc(DocumentNomme(aDocName)))
        If lVars.Count = 0 Then Exit Sub
        aTabNomVar = lVars.Select(Function(v) v.Nom).ToArray()
        aTabEtatVar = lVars.Select(Function(v) "1").ToArray()
        aTabValVar = lVars.Select(Function(v) v.Valeur).ToArray()
        aTabIdVar = lVars.Select(Function(v) CodeDuChamp(v.Code)).ToArray()
    End Sub

    Private Function Uniques(ByVal aVars As List(Of VarDoc)) As List(Of VarDoc)
        Dim lVus As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Return aVars.Where(Function(v) lVus.Add(v.Nom)).ToList()
    End Function

    ''' <summary>
    ''' The variables of the document (of aDocRtf when it is given), each name once, with the value
    ''' the document shows, the field code and the index; aOnlyDeuxPoints = 1 keeps the fiche
    ''' variables (":") only. aNbVar is their number.
    ''' </summary>
    Public Sub GetVarFromDoc(ByRef aDocRtf As String, ByVal aDocName As String, ByRef aNbVar As Integer,
                             ByRef aTabNomVar() As String, ByRef aTabValVar() As String, ByRef aTabLibVar() As String,
                             ByRef aTabIdxVar() As String, ByVal aDoublons As Integer, ByVal aOnlyDeuxPoints As Integer, ByVal aAvecMontants As Integer)
        Dim lVars As List(Of VarDoc) = LireVariables(aDocRtf, aDocName)
        If aDoublons = 0 Then lVars = Uniques(lVars)
        If aOnlyDeuxPoints = 1 Then lVars = lVars.Where(Function(v) v.Nom.StartsWith(":")).ToList()
        If aAvecMontants = 0 Then lVars = lVars.Where(Function(v) Not v.Nom.StartsWith("*")).ToList()
        aNbVar = lVars.Count
        aTabNomVar = lVars.Select(Function(v) v.Nom).ToArray()
        aTabValVar = lVars.Select(Function(v) v.Valeur).ToArray()
        aTabLibVar = lVars.Select(Function(v) v.Code).ToArray()
        aTabIdxVar = lVars.Select(Function(v) v.Nom.Substring(v.Nom.LastIndexOf(".") + 1)).ToArray()
    End Sub

    ''' <summary>
    ''' The origins of title (B_800), effets relatifs (B_900) and furniture table (V_700) of the
    ''' document, each name once as it is written there: value shown, id of the field and kind
    ''' (ORI, EFF, MOB).
    ''' </summary>
    Public Sub VarEffOriFromDoc(ByVal aDocRtf As String, ByVal aDocName As String, ByRef aCodeVar() As String,
                                ByRef aLibVar() As String, ByRef aIdtVar() As String, ByRef aTypeVar() As String)
        Dim lVars As List(Of VarDoc) = Uniques(LireVariables(aDocRtf, aDocName)).Where(
            Function(v) v.Nom.IndexOf("B_800") > 0 OrElse v.Nom.IndexOf("B_900") > 0 OrElse v.Nom.IndexOf("V_700") > 0).ToList()
        aCodeVar = lVars.Select(Function(v) v.Nom).ToArray()
        aLibVar = lVars.Select(Function(v) v.Valeur).ToArray()
        aIdtVar = lVars.Select(Function(v) CodeDuChamp(v.Code)).ToArray()
        aTypeVar = lVars.Select(Function(v) If(v.Nom.IndexOf("B_800") > 0, "ORI", If(v.Nom.IndexOf("B_900") > 0, "EFF", "MOB"))).ToArray()
    End Sub

#End Region

#Region "Mise à jour du document"

    ''' <summary>
    ''' Puts new values into the variables of the open document aDocName after a fiche changed
    ''' (FicToRao.txt aFicTxt), a drafting or an edit: a variable in state 2 (changed), or any when
    ''' aMajAddLien = 1, is rewritten; another only where the document shows a different value; one
    ''' the engine does not know (state 0) is left. A value that is RTF (origins of title, furniture
    ''' table) is pasted. aMajDoc is 1 from every caller.
    ''' </summary>
    Public Sub MajDocAfterMonteFic(ByVal aDocName As String, ByVal aFicTxt As String, ByVal aTabNomVar() As String,
                                   ByVal aTabEtatVar() As String, ByVal aTabValVar() As String, ByVal aTabIdVar() As String,
                                   ByVal aMajDoc As Integer, ByVal aMajAddLien As Integer)
        WriteTrace("  MajDocAfterMonteFic " & aDocName & " " & aFicTxt)
        If aTabNomVar Is Nothing Then Exit Sub
        Dim lDoc As Word.Document = DocumentNomme(aDocName)
        If lDoc Is Nothing Then Exit Sub

        ' Every change is listed first, then made from the end of the text back, so the positions
        ' still to change do not move.
        Dim lChangements As New List(Of KeyValuePair(Of VarDoc, String))
        Dim lVars As List(Of VarDoc) = LireVarDoc(lDoc)
        For i As Integer = 0 To aTabNomVar.Length - 1
            If String.IsNullOrEmpty(aTabNomVar(i)) Then Continue For
            Dim lEtat As String = If(aTabEtatVar IsNot Nothing AndAlso i < aTabEtatVar.Length, aTabEtatVar(i), "")
            Dim lValeur As String = If(aTabValVar IsNot Nothing AndAlso i < aTabValVar.Length, aTabValVar(i), Nothing)
            If lValeur Is Nothing Then Continue For
            lValeur = lValeur.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
            For Each lVar As VarDoc In lVars.Where(Function(v) MemeNom(v.Nom, aTabNomVar(i)))
                If lEtat <> "0" AndAlso (aMajAddLien = 1 OrElse lEtat = "2" OrElse lVar.Valeur <> lValeur) Then
                    lChangements.Add(New KeyValuePair(Of VarDoc, String)(lVar, lValeur))
                End If
            Next
        Next
        For Each lChangement In lChangements.OrderByDescending(Function(c) c.Key.Debut)
            Dim lResultat As Word.Range = lDoc.Range(lChangement.Key.Debut, lChangement.Key.Fin)
            If lChangement.Value.StartsWith("{") OrElse lChangement.Value.StartsWith("\") Then
                If gStrDebClause Is Nothing Then VBInitRtf()
                lResultat.Select()
                PutToClipRtf(lDoc.Name, lDoc.ActiveWindow, gStrDebClause & lChangement.Value & "}", lChangement.Key.Nom, 0)
            Else
                lResultat.Text = lChangement.Value
            End If
        Next
    End Sub

    ''' <summary>
    ''' Names in the active document the DtRep file of the deed (its "DtRep" document variable),
    ''' which the add-in's variable macros read and write.
    ''' </summary>
    Public Sub AddVarDtRepInDoc()
        Dim lDtRep As String = ""
        VBGetNameLocal(lDtRep, gpxGlo, A0PT_DTREP)
        EcrireVarDoc(gMonWord.ActiveDocument, "DtRep", lDtRep.Substring(lDtRep.LastIndexOf("\") + 1), True)
    End Sub

    ''' <summary>
    ''' Records in the active document the Bible version the deed is drafted in
    ''' ("VersionBibleHisto"): aForce = 1 replaces a version already recorded, 0 keeps it.
    ''' </summary>
    Public Sub AddVarVersionBibleHistoInDoc(ByVal aForce As Integer)
        EcrireVarDoc(gMonWord.ActiveDocument, "VersionBibleHisto", gVersionBibleHisto, aForce = 1)
    End Sub

    Private Sub EcrireVarDoc(ByVal aDoc As Word.Document, ByVal aNom As String, ByVal aValeur As String, ByVal aRemplacer As Boolean)
        Try
            Dim lVariable As Word.Variable = Nothing
            If Not Authentic.Word.WordHelper.TryGetOrAddVariable(aDoc, aNom, lVariable) Then Exit Sub
            If aRemplacer OrElse Authentic.Word.WordHelper.GetValue(lVariable) = "" Then
                Authentic.Word.WordHelper.SetValue(lVariable, If(aValeur, ""))
            End If
        Catch ex As Exception
            WriteTrace("Echec variable de document " & aNom & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Word's MODIFIERVAR: opens the variables tab on the variable named, ready to type its value.
    ''' </summary>
    Public Sub ModifierVariable(ByVal aNomVar As String)
        WriteTrace("  ModifierVariable " & aNomVar)
        If gwNewRao.OngletVar1.Visible = False Then
            gwNewRao.btnOngletVariables.Selectionner(True)
        End If
        For Each lItem As ListViewItem In gwNewRao.OngletVar1.lvListeVariables.Items
            If MemeNom(lItem.Text, aNomVar) Then
                lItem.Selected = True
                lItem.EnsureVisible()
                Exit For
            End If
        Next
        gwNewRao.Activate()
        gwNewRao.OngletVar1.tbTexteVariable.Focus()
    End Sub

#End Region

#Region "DtRep"

    ''' <summary>The entries of a DtRep-like file: (name, value), a name Nothing for a plain line.</summary>
    Private Function LireRep(ByVal aFichier As String, ByRef aEntrees As List(Of KeyValuePair(Of String, String))) As Boolean
        aEntrees = New List(Of KeyValuePair(Of String, String))
        If Not File.Exists(aFichier) Then Return False
        Dim lLignes() As String = GetFic(aFichier).Replace(vbCrLf, vbLf).Split(ChrW(10))
        Dim i As Integer = 0
        While i < lLignes.Length
            Dim lLigne As String = lLignes(i)
            If lLigne.StartsWith("<") AndAlso Not lLigne.StartsWith("</") AndAlso lLigne.IndexOf(">") > 1 Then
                Dim lNom As String = lLigne.Substring(1, lLigne.IndexOf(">") - 1)
                Dim lFin As String = "</" & lNom & ">"
                Dim lValeur As String = lLigne.Substring(lLigne.IndexOf(">") + 1)
                ' A value runs over the following lines up to its closing tag; a file that ends
                ' before it is damaged.
                While lValeur.IndexOf(lFin) < 0
                    i += 1
                    If i >= lLignes.Length Then Return False
                    lValeur &= vbCrLf & lLignes(i)
                End While
                aEntrees.Add(New KeyValuePair(Of String, String)(lNom, lValeur.Substring(0, lValeur.IndexOf(lFin))))
            ElseIf lLigne.Trim() <> "" Then
                aEntrees.Add(New KeyValuePair(Of String, String)(Nothing, lLigne))
            End If
            i += 1
        End While
        Return True
    End Function

    Private Function FichierRep() As String
        Dim lFichier As String = ""
        VBGetNameLocal(lFichier, gpxGlo, A0PT_DTREP)
        Return lFichier
    End Function

    ''' <summary>
    ''' 1 when the local DtRep is whole (present, every value closed), which is then kept in the
    ''' gNew*VarRep tables; 0 otherwise.
    ''' </summary>
    Public Function CtrlDtRep() As Integer
        Dim lEntrees As List(Of KeyValuePair(Of String, String)) = Nothing
        If Not LireRep(FichierRep(), lEntrees) Then
            WriteTrace("  CtrlDtRep : DtRep absent ou incomplet")
            Return 0
        End If
        gNewNbVarRep = lEntrees.Count
        gNewTabNomVarRep = lEntrees.Select(Function(e) If(e.Key, "")).ToArray()
        gNewTabValVarRep = lEntrees.Select(Function(e) e.Value).ToArray()
        Return 1
    End Function

    ''' <summary>
    ''' Writes aNb entries into a DtRep file: aPath\aNomFic, the local DtRep when they are empty
    ''' (they then receive its folder and name). An entry with an empty name is a plain line.
    ''' </summary>
    Public Sub WriteVarToRep(ByRef aPath As String, ByRef aNomFic As String, ByVal aNb As Integer, ByVal aTabNom() As String, ByVal aTabVal() As String)
        If aPath = "" OrElse aNomFic = "" Then
            Dim lFichier As String = FichierRep()
            aPath = lFichier.Substring(0, lFichier.LastIndexOf("\"))
            aNomFic = lFichier.Substring(lFichier.LastIndexOf("\") + 1)
        End If
        Dim lTexte As New StringBuilder
        For i As Integer = 0 To Math.Min(aNb, aTabNom.Length) - 1
            If aTabNom(i) = "" Then
                lTexte.Append(aTabVal(i) & vbCrLf)
            Else
                lTexte.Append("<" & aTabNom(i) & ">" & aTabVal(i) & "</" & aTabNom(i) & ">" & vbCrLf)
            End If
        Next
        WritingVarToRep = True
        Try
            SetFic(aPath.TrimEnd("\"c) & "\" & aNomFic, lTexte.ToString())
        Finally
            WritingVarToRep = False
        End Try
    End Sub

    ''' <summary>
    ''' Sets the values of the variables named (":" dropped) in the local DtRep, adding those it
    ''' lacks, and has the engine read it again.
    ''' </summary>
    Public Sub AjoutVarDtRep(ByVal aTabNomVar() As String, ByVal aTabValVar() As String)
        Dim lEntrees As List(Of KeyValuePair(Of String, String)) = Nothing
        If Not LireRep(FichierRep(), lEntrees) AndAlso File.Exists(FichierRep()) Then
            ' A damaged file is rebuilt from its last whole state.
            lEntrees = Enumerable.Range(0, gNewNbVarRep).Select(Function(i) New KeyValuePair(Of String, String)(If(gNewTabNomVarRep(i) = "", Nothing, gNewTabNomVarRep(i)), gNewTabValVarRep(i))).ToList()
        End If
        For i As Integer = 0 To aTabNomVar.Length - 1
            If String.IsNullOrEmpty(aTabNomVar(i)) Then Continue For
            Dim lNom As String = aTabNomVar(i).TrimStart(":"c)
            Dim lValeur As String = If(i < aTabValVar.Length AndAlso aTabValVar(i) IsNot Nothing, aTabValVar(i), "")
            Dim lPos As Integer = lEntrees.FindIndex(Function(e) e.Key IsNot Nothing AndAlso String.Equals(e.Key, lNom, StringComparison.OrdinalIgnoreCase))
            If lPos >= 0 Then
                lEntrees(lPos) = New KeyValuePair(Of String, String)(lEntrees(lPos).Key, lValeur)
            Else
                lEntrees.Add(New KeyValuePair(Of String, String)(lNom, lValeur))
            End If
        Next
        Dim lPath As String = ""
        Dim lNomFic As String = ""
        WriteVarToRep(lPath, lNomFic, lEntrees.Count, lEntrees.Select(Function(e) If(e.Key, "")).ToArray(), lEntrees.Select(Function(e) e.Value).ToArray())
        CtrlDtRep()
        VBCGetDtRep(gpxGlo)
    End Sub

    ''' <summary>Sets one variable of the local DtRep (see AjoutVarDtRep).</summary>
    Public Sub MajVarDtRep(ByVal aNomVar As String, ByVal aValVar As String)
        AjoutVarDtRep(New String() {aNomVar}, New String() {aValVar})
    End Sub

    ''' <summary>
    ''' Brings the local DtRep in line with the deed aDocRtf: each variable DtRep already holds
    ''' (only aNomVar when it is given) takes the value the deed shows.
    ''' </summary>
    Public Sub MajDtRep(ByVal aDocRtf As String, ByVal aNomVar As String)
        WriteTrace("  MajDtRep")
        Dim lEntrees As List(Of KeyValuePair(Of String, String)) = Nothing
        If Not LireRep(FichierRep(), lEntrees) Then Exit Sub
        Dim lNoms As New List(Of String)
        Dim lValeurs As New List(Of String)
        For Each lVar As VarDoc In Uniques(LireVarRtf(aDocRtf))
            If aNomVar <> "" AndAlso Not MemeNom(lVar.Nom, aNomVar) Then Continue For
            If lEntrees.Any(Function(e) e.Key IsNot Nothing AndAlso MemeNom(e.Key, lVar.Nom)) Then
                lNoms.Add(lVar.Nom)
                lValeurs.Add(lVar.Valeur)
            End If
        Next
        If lNoms.Count > 0 Then AjoutVarDtRep(lNoms.ToArray(), lValeurs.ToArray())
    End Sub

    ''' <summary>
    ''' Writes the deed's own DtRep (DtRepActe_n.txt: the DtRep entries, signature dates included,
    ''' with the values the deed aDocName shows) and sends it to the deed's folder on the server.
    ''' </summary>
    Public Sub GenererDtRepActe(ByVal aDocName As String)
        WriteTrace("  GenererDtRepActe " & aDocName)
        Dim lEntrees As List(Of KeyValuePair(Of String, String)) = Nothing
        LireRep(FichierRep(), lEntrees)
        For Each lVar As VarDoc In Uniques(LireVarDoc(DocumentNomme(aDocName)))
            Dim lNom As String = lVar.Nom.TrimStart(":"c)
            Dim lPos As Integer = lEntrees.FindIndex(Function(e) e.Key IsNot Nothing AndAlso String.Equals(e.Key, lNom, StringComparison.OrdinalIgnoreCase))
            If lPos >= 0 Then
                lEntrees(lPos) = New KeyValuePair(Of String, String)(lEntrees(lPos).Key, lVar.Valeur.Replace(vbCr, vbCrLf))
            Else
                lEntrees.Add(New KeyValuePair(Of String, String)(lNom, lVar.Valeur.Replace(vbCr, vbCrLf)))
            End If
        Next
        Dim lPath As String = "C:\Pelvimex\Authentic\Fichiers"
        Dim lNomFic As String = GetDtRepActeName()
        WriteVarToRep(lPath, lNomFic, lEntrees.Count, lEntrees.Select(Function(e) If(e.Key, "")).ToArray(), lEntrees.Select(Function(e) e.Value).ToArray())
        SDosFileSendFtp(lNomFic)
    End Sub

#End Region

#Region "Verbes"

    ''' <summary>
    ''' EDITVAR: opens the deed in Word and the variable editor on it; when the deed changed, its
    ''' values go into DtRep and the deed and DtRep are sent back to the server.
    ''' </summary>
    Public Sub EditeVariable()
        WriteTrace("EditeVariable")
        LitParam(gpxGlo, 1)
        InitGlo(1)
        InitRaoDataProvider()
        DocRecupFtp()
        DtRepRecupFtp()
        VBCGetDtRep(gpxGlo)
        VBInitRtf()

        ' Argument 1, a signature date or "BLOCAGE", opens the deed read-only.
        VBGetActeSigne()
        Dim lFichier As String = ""
        VBGetNameLocal(lFichier, gpxGlo, A0PT_DTACTE)
        CreateApplicationWord()
        gActe0Doc = OpenDocSecure(gMonWord, lFichier, gIsActeSigne = 1)
        gActe0Win = gActe0Doc.ActiveWindow
        gDocName = gActe0Doc.Name
        gDocNameOri = gDocName
        gActe0Doc.Activate()
        AddVarDtRepInDoc()
        gMonWord.Run("WordStartCancelSave", gDocName, Process.GetCurrentProcess.Id)
        Dim lTexteAvant As String = gActe0Doc.Content.Text

        gwDialVar = New FenSaisieVar
        ' Once shown (its list loaded), the window stands on the first variable.
        AddHandler gwDialVar.Shown, Sub() gwDialVar.Activer()
        gwDialVar.ShowDialog()

        gMonWord.Run("WordStopCancelSave", gDocName, Process.GetCurrentProcess.Id)
        If gIsActeSigne = 0 AndAlso gActe0Doc.Content.Text <> lTexteAvant Then
            gMonWord.Run("NewRepVar")
            ContentSaveSecure(gActe0Doc)
            CopyFic("C:\Pelvimex\Authentic\Fichiers\" & gDocNameOri, "C:\Pelvimex\Authentic\Fichiers\SAV_" & gDocNameOri)
            SDosFileSendRenameFtp("SAV_" & gDocNameOri, gDocNameOri)
            KillSecure("C:\Pelvimex\Authentic\Fichiers\SAV_" & gDocNameOri)
            DtRepSendFtp()
        End If
        CloseDocSecure(gActe0Doc, False)
        DeBlocageActe(gDocNameOri)
        If gMonWord.Documents.Count = 0 Then CType(gMonWord, Word._Application).Quit(Word.WdSaveOptions.wdDoNotSaveChanges)
        VBGloCleanPoste()
        DeInitGlo()
    End Sub

    ''' <summary>
    ''' VARACTE: exports the deed's own variables (V_) as its last drafting left them, valued by the
    ''' engine (DtRep, then the other fiches, then DtVar), into the deed-variables fiche (type 26,
    ''' VarActe_n.txt), which is sent back to the deed's folder.
    ''' </summary>
    Public Sub VarActe()
        WriteTrace("VarActe")
        LitParam(gpxGlo, 1)
        InitGlo(1)
        InitRaoDataProvider()
        DtVarRecupFtp()
        VBCGetDtVar(gpxGlo, 0)
        DtRepRecupFtp()
        VBCGetDtRep(gpxGlo)

        ' The previous export is one of the engine's fiches: read, then left out of the engine (which
        ' loads its fiches again), so that it hides no value of the last drafting (DtVar).
        Dim lFichier As String = ""
        VBGetNameLocal(lFichier, gpxGlo, A0PT_VARACTE)
        Dim lEntrees As List(Of KeyValuePair(Of String, String)) = Nothing
        LireRep(lFichier, lEntrees)
        KillSecure(lFichier)

        Dim lNom(0), lEtat(0), lVal(0), lId(0) As String
        VBGetTabVarFromStartRao(lNom, lEtat, lVal, lId)
        If lNom.Length > 0 Then VBGetTabVarFromC(lNom, lEtat, lVal, lId, 1, 1)
        For i As Integer = 0 To lNom.Length - 1
            Dim lNomVar As String = If(lNom(i), "").TrimStart(":"c)
            If Not lNomVar.StartsWith("V_") OrElse String.IsNullOrEmpty(lVal(i)) Then Continue For
            Dim lPos As Integer = lEntrees.FindIndex(Function(e) e.Key IsNot Nothing AndAlso String.Equals(e.Key, lNomVar, StringComparison.OrdinalIgnoreCase))
            If lPos >= 0 Then
                lEntrees(lPos) = New KeyValuePair(Of String, String)(lEntrees(lPos).Key, lVal(i))
            Else
                lEntrees.Add(New KeyValuePair(Of String, String)(lNomVar, lVal(i)))
            End If
        Next
        Dim lPath As String = lFichier.Substring(0, lFichier.LastIndexOf("\"))
        Dim lNomFic As String = lFichier.Substring(lFichier.LastIndexOf("\") + 1)
        WriteVarToRep(lPath, lNomFic, lEntrees.Count, lEntrees.Select(Function(e) If(e.Key, "")).ToArray(), lEntrees.Select(Function(e) e.Value).ToArray())
        FileSendFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_VARACTE)
        VBGloCleanPoste()
        DeInitGlo()
    End Sub

#End Region

End Module
