' Collects clause documents into one shared RTF converter, resolves each clause's variables
' through a per-clause generated-variable dictionary, and writes the accumulated RTF to one of
' three places: a file, a text writer, or the active Word document through the clipboard. The
' constructor used picks the place. Every addition first runs CheckBuffer. CheckBuffer flushes
' when the clause count passes the limit or when the global menu/index no longer matches the last
' clause, and it reopens the "Sel" bookmark through InitBuffer. Each flush closes the bookmark,
' converts, reloads the style sheet and resets _NbClause and _InitIsDone, so the next addition
' starts a fresh block.
Imports System.IO
Imports System.Text
Imports Authentic.Rao.IO.Text.RichText

Imports Authentic.Rao.Text
Imports Authentic.Rao.Aglae.Text.RichText

Imports Authentic.Rao.Moteur
Imports Authentic.Rao.Variables
Imports Authentic.Rao.Data.Variables

Imports Authentic.Rao.Data.Variables.Notariat
Imports Authentic.Rao.Data.Variables.Notariat.Actes
Imports Authentic.Rao.Text.ReadOnlyRichTextHelper
Imports Authentic.Rao.Aglae.IO.Text.RichText
Imports Authentic.Rao.Aglae.Text.RichText.PelvimexStyleSheet
Imports Authentic.Rao.IO.Text

Imports Authentic.Rao.Aglae.Text
Imports Authentic.Rao.Aglae.IO.Text

Imports Authentic.Utile

Imports Microsoft.Office.Interop.Word

Public Class ClassAglaeBuffer
    ''' <summary>
    ''' Converter reused across flushes. It accumulates every appended clause until Convert, and its
    ''' style sheet is reloaded after each conversion so the next block starts from the same setup.
    ''' </summary>
    Public richTxtToRtf As RichTextToRtfConverter
    ''' <summary>
    ''' Clause limit read by CheckBuffer. Only the parameterless constructor sets it. Nothing (file,
    ''' writer and StringBuilder constructors) turns off the size-based flush, so those buffers
    ''' flush only on a menu/index change, an error or an explicit call.
    ''' </summary>
    Private _MaxClause As Integer?
    ''' <summary>
    ''' Items appended since the last flush. AddToBuffer and AddNewSection increment it after a
    ''' successful append, and each flush resets it to 0. At 0 the flush methods write nothing.
    ''' </summary>
    Private _NbClause As Integer
    ''' <summary>
    ''' Global last menu/index captured by InitBuffer when a block opens. AglaeBufferToDoc uses them
    ''' to place the cursor before pasting the block.
    ''' </summary>
    Private _NewLastMenuRaoBuff As String
    Private _NewLastIndexRaoBuff As Integer
    ''' <summary>
    ''' Menu/index of the last clause added. CheckBuffer compares them with the globals to decide
    ''' whether the open block must be flushed before another one starts.
    ''' </summary>
    Private _NewCurentMenuRaoBuff As String
    Private _NewCurentIndexRaoBuff As Integer
    ''' <summary>
    ''' Read by AglaeBufferToDoc. When it is 1 and the caller passes aDoRepVar, the Word macro runs
    ''' after the paste, and the value then goes back to 0.
    ''' </summary>
    Private _BufferCalculFiscIn As Integer = 0

    ''' <summary>
    ''' Built by InitBuffer and handed to the reader in the Stream overload of AddToBuffer. It stays
    ''' Nothing until the first CheckBuffer.
    ''' </summary>
    Private _bufferStylesManager As IStylesManager(Of Authentic.Rao.Aglae.Text.RichText.Style) = Nothing
    ''' <summary>
    ''' True while a "Sel" bookmark is open in the converter. Each flush sets it to False so that
    ''' the next CheckBuffer opens a new bookmark.
    ''' </summary>
    Private _InitIsDone As Boolean = False
    ''' <summary>
    ''' At most one destination is set, by the constructor. CheckBuffer and the error path test
    ''' FileBuffer first, then TextWriterBuffer, and otherwise send the block to Word.
    ''' </summary>
    Private FileBuffer As FileInfo
    Private TextWriterBuffer As TextWriter
    Public Property AglaeBufferCalculFiscIn() As Integer
        Get
            AglaeBufferCalculFiscIn = _BufferCalculFiscIn
        End Get
        Set(ByVal pBufferCalculFiscIn As Integer)
            _BufferCalculFiscIn = pBufferCalculFiscIn
        End Set
    End Property

    ''' <summary>
    ''' Word-destination buffer and the only constructor with a clause limit. With a limit of 15,
    ''' the 17th addition sees a count of 16 &gt; 15 and flushes first, so a block holds at most 16
    ''' items.
    ''' </summary>
    Public Sub New()
        'constructeur pour les modeles
        PelvimexStyleSheet.StyleSheet.MaxLevelCombinedStyles = 2 '276426 ajout : besoin de ce combinedstyle pour avoir la bonne couleur
        ' Variables are converted as links, linked styles are off, and the application style sheet
        ' is both the loaded and the reference sheet. Every constructor repeats this same setup.
        richTxtToRtf = New RichTextToRtfConverter(RichTextToRtfConverter.VariableConversionMode.Links, False, False, False)
        richTxtToRtf.UseLinkedStyles = False
        richTxtToRtf.LoadStyleSheet(gRaoAglaeProvider.StyleSheet, 0)
        richTxtToRtf.SetReferenceStyleSheet(gRaoAglaeProvider.StyleSheet)
        _NbClause = 0

        If System.Windows.Forms.SystemInformation.ComputerName = "WS-DEV2" Then
            _MaxClause = 20
        ElseIf Authentic.Utile.Design.Developpeur.swalle.IsCurrent Then
            _MaxClause = 20
        Else
            _MaxClause = 15
        End If

    End Sub
    ''' <summary>
    ''' File destination with no clause limit. The RTF is written by AglaeBufferToFile.
    ''' </summary>
    Public Sub New(ByVal fiBuffer As FileInfo)
        FileBuffer = fiBuffer
        PelvimexStyleSheet.StyleSheet.MaxLevelCombinedStyles = 2 '276426 ajout : besoin de ce combinedstyle pour avoir la bonne couleur
        richTxtToRtf = New RichTextToRtfConverter(RichTextToRtfConverter.VariableConversionMode.Links, False, False, False)
        richTxtToRtf.UseLinkedStyles = False
        richTxtToRtf.LoadStyleSheet(gRaoAglaeProvider.StyleSheet, 0)
        richTxtToRtf.SetReferenceStyleSheet(gRaoAglaeProvider.StyleSheet)
        _NbClause = 0
        _MaxClause = Nothing
    End Sub
    ''' <summary>
    ''' Writer destination with no clause limit. AglaeBufferToTextWriter saves each flushed block
    ''' into this writer.
    ''' </summary>
    Public Sub New(ByVal twBuffer As TextWriter)
        TextWriterBuffer = twBuffer
        PelvimexStyleSheet.StyleSheet.MaxLevelCombinedStyles = 2 '276426 ajout : besoin de ce combinedstyle pour avoir la bonne couleur
        richTxtToRtf = New RichTextToRtfConverter(RichTextToRtfConverter.VariableConversionMode.Links, False, False, False)
        richTxtToRtf.UseLinkedStyles = False
        richTxtToRtf.LoadStyleSheet(gRaoAglaeProvider.StyleSheet, 0)
        richTxtToRtf.SetReferenceStyleSheet(gRaoAglaeProvider.StyleSheet)
        _NbClause = 0
        _MaxClause = Nothing
    End Sub
    ''' <summary>
    ''' Wraps the builder in a StringWriter, so flushed RTF reaches the caller's StringBuilder
    ''' through the TextWriter path.
    ''' </summary>
    Public Sub New(ByVal strBlder As StringBuilder)
        TextWriterBuffer = New StringWriter(strBlder)
        PelvimexStyleSheet.StyleSheet.MaxLevelCombinedStyles = 2 '276426 ajout : besoin de ce combinedstyle pour avoir la bonne couleur
        richTxtToRtf = New RichTextToRtfConverter(RichTextToRtfConverter.VariableConversionMode.Links, False, False, False)
        richTxtToRtf.UseLinkedStyles = False
        richTxtToRtf.LoadStyleSheet(gRaoAglaeProvider.StyleSheet, 0)
        richTxtToRtf.SetReferenceStyleSheet(gRaoAglaeProvider.StyleSheet)
        _NbClause = 0
        _MaxClause = Nothing
    End Sub

    ''' <summary>
    ''' Opens a block. The styles manager and the "Sel" bookmark are created once per block. If that
    ''' step throws, the error is swallowed and _InitIsDone stays False, so the next CheckBuffer
    ''' tries again. The global menu/index are recorded on every call, even when the block is
    ''' already open.
    ''' </summary>
    Private Sub InitBuffer()
        Try
            If Not (_InitIsDone) Then
                _bufferStylesManager = New CachedStylesManager(Of Authentic.Rao.Aglae.Text.RichText.Style)(gRaoAglaeProvider.StyleSheet, Nothing)
                richTxtToRtf.BeginBookmark("Sel")
                _InitIsDone = True
            End If
        Catch ex As Exception
        End Try
        _NewLastMenuRaoBuff = gNewLastMenuRao
        _NewLastIndexRaoBuff = gNewLastIndexRao
    End Sub
    ''' <summary>
    ''' Runs before each addition, and the order of its two steps matters. A size flush leaves
    ''' _InitIsDone False, so the second step only reopens a block instead of also comparing menus.
    ''' A size flush into Word passes aDoRepo False, so the cursor is not moved to the latest clause
    ''' name.
    ''' </summary>
    Private Sub CheckBuffer()
        Dim _TooMuchClause As Boolean = False
        If _MaxClause IsNot Nothing Then
            _TooMuchClause = _NbClause > _MaxClause
        End If
        If _TooMuchClause Then
            If Not (FileBuffer Is Nothing) Then
                AglaeBufferToFile()
            ElseIf Not (TextWriterBuffer Is Nothing) Then
                AglaeBufferToTextWriter()
            Else
                AglaeBufferToDoc(True, False, False)
            End If
        End If

        If Not (_InitIsDone) Then
            InitBuffer()
        Else
            ' Example: the last clause was menu "A" index 2, and the globals now hold "A" and 3.
            ' The open block is flushed, and InitBuffer records "A"/3 as the new block's starting
            ' position.
            If gNewLastMenuRao <> _NewCurentMenuRaoBuff Or Not (gNewLastIndexRao = _NewCurentIndexRaoBuff) Then
                If Not (FileBuffer Is Nothing) Then
                    AglaeBufferToFile()
                ElseIf Not (TextWriterBuffer Is Nothing) Then
                    AglaeBufferToTextWriter()
                Else
                    AglaeBufferToDoc(True, True, False)
                End If
                InitBuffer()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The styles manager used by the reader exists only after CheckBuffer, so that call must come
    ''' first. If it flushed, the delegate's own CheckBuffer then meets an empty block and writes
    ''' nothing more.
    ''' </summary>
    Public Sub AddToBuffer(ByVal aFrtStream As Stream, ByVal aFileName As String, ByVal aNomMenu As String, ByVal aiIndexe As Integer, ByVal abMemo As Integer, ByVal aIsStrCadastre As Integer, ByVal aSaisieLibre As Boolean, ByVal aIdxLot As String)
        CheckBuffer()

        Dim r As New DalvanexRichText.Reader(Of BasicTextStyle)(Nothing, _bufferStylesManager, vbCrLf)
        r.LoadDocument(aFrtStream, Nothing)
        AddToBuffer(r.Document, aFileName, aNomMenu, aiIndexe, abMemo, aIsStrCadastre, aSaisieLibre, aIdxLot)
    End Sub
    ''' <summary>
    ''' Main path. It records the clause's menu/index, resolves its variables into generated
    ''' variables, fills their values and entity ids from the arrays returned by VBGetTabVarFromC,
    ''' builds four callbacks bound to this clause's dictionary, and appends the clause. Any
    ''' exception flushes what is already buffered and is rethrown as a new exception.
    ''' </summary>
    Public Sub AddToBuffer(ByVal docFrt As IRichText(Of BasicTextStyle), ByVal aFileName As String, ByVal aNomMenu As String, ByVal aiIndexe As Integer, ByVal abMemo As Integer, ByVal aIsStrCadastre As Integer, ByVal aSaisieLibre As Boolean, ByVal aIdxLot As String)
        CheckBuffer()
        Try
            _NewCurentMenuRaoBuff = aNomMenu
            _NewCurentIndexRaoBuff = aiIndexe
            '---------------------------------------
            '-- Ajout de variables subtitues #new
            Dim lstVariables As IEnumerable(Of Authentic.Rao.Text.IVariable(Of BasicTextStyle))
            Dim lstReal As New List(Of String)
            ' Suffix used only to deduplicate names. Index 0 is treated as 1, so a variable "X"
            ' gives "X.1" for index 0 or 1 and "X.3" for index 3.
            Dim numInd As String = IIf(aiIndexe = 0, ".1", "." & aiIndexe.ToString)
            ' A fresh dictionary per clause, so generated variables of different clauses do not
            ' mix inside this method.
            Dim bufferVarDic As New DictionnaireGenere(DictionnaireVariables)
            Dim lstVariables_Buffer As New HashSet(Of VariableGeneree)
            'ajout de la variable generee dans le dictionnaire
            lstVariables = GetVariables(docFrt)
            For Each var As Authentic.Rao.Text.Variable(Of BasicTextStyle) In lstVariables
                If Not lstReal.Contains(var.Name & numInd) Then
                    lstReal.Add(var.Name & numInd)
                    Dim realvar As Authentic.Rao.Variables.Variable = bufferVarDic.Dictionnaire.GetOrAddVariable(var.Name)
                    ' Lot variables: the indexed form takes its index from aIdxLot. Integer.Parse
                    ' throws when that is not a number, and the Catch below then handles it. A
                    ' non-indexed lot variable gets its indexation from the name and position
                    ' returned by AsLotImmeubleIndexe. The callbacks below repeat this resolution.
                    If VariableHelper.IsLotImmeubleIndexe(realvar) Then
                        Dim id As Integer = Integer.Parse(aIdxLot)
                        realvar = bufferVarDic.Dictionnaire.GetOrAddVariable(realvar, id)
                    ElseIf VariableHelper.IsLotImmeuble(realvar, Nothing) AndAlso Not realvar.IsVariableIndexee Then
                        Dim PosIdxLot As Integer = -1
                        Dim nomVar As String = VariableHelper.AsLotImmeubleIndexe(realvar, PosIdxLot)
                        Dim realIdx As Authentic.Rao.Variables.Variable = bufferVarDic.Dictionnaire.GetOrAddVariable(nomVar)
                        realvar.SetIndexation(realIdx, PosIdxLot)
                    End If

                    ' Same 0-to-1 rule as numInd, so the generated variable's index matches the
                    ' deduplication key.
                    Dim varG As VariableGeneree = bufferVarDic.GetOrAddVariableGeneree(realvar, CInt(IIf(aiIndexe = 0, 1, aiIndexe)))
                    lstVariables_Buffer.Add(varG)
                    'Si existe montant mobilier 
                    If realvar Is Authentic.Rao.Data.Variables.Notariat.Actes.Acte.MontantMobilierModifiable Then
                        varG = bufferVarDic.GetOrAddVariableGeneree(Authentic.Rao.Data.Variables.Notariat.Actes.Acte.MontantMobilier, CInt(IIf(aiIndexe = 0, 1, aiIndexe)))
                        lstVariables_Buffer.Add(varG)
                    ElseIf realvar Is Authentic.Rao.Data.Variables.Notariat.Actes.Acte.MontantMobilierEnLettresModifiable Then
                        varG = bufferVarDic.GetOrAddVariableGeneree(Authentic.Rao.Data.Variables.Notariat.Actes.Acte.MontantMobilierEnLettres, CInt(IIf(aiIndexe = 0, 1, aiIndexe)))
                        lstVariables_Buffer.Add(varG)
                    End If
                End If
            Next
            '### remplacement du callBack par le nouveau
            Dim tabVarGene() As String = lstVariables_Buffer.Select(Function(vg) vg.Variable.Nom & "." & vg.Index.Valeur.ToString).ToArray()
            Dim tabVarRepMem(tabVarGene.Length) As String
            Dim tabVarRepval(tabVarGene.Length) As String
            Dim tabVarRepEntite(tabVarGene.Length) As String

            Dim Ecb As VariableEvaluationCallback(Of BasicTextStyle) = Nothing
            Dim Ucb As VariableUriCallback(Of BasicTextStyle) = Nothing
            Dim Icb As VariableIdCallback = Nothing
            Dim CtxtCLVb As ContextEvaluation = Nothing
            ' With no variables in the clause, the lookup is skipped and all callbacks stay
            ' Nothing.
            If lstReal.Count > 0 Then
                VBGetTabVarFromC(tabVarGene, tabVarRepMem, tabVarRepval, tabVarRepEntite, 1, 1)
                ' When tabVarGene holds more entries than the clause's own distinct names, the
                ' entries from position lstReal.Count onward are resolved and generated in the
                ' same way.
                If tabVarGene.Length > lstReal.Count Then
                    For i = lstReal.Count To tabVarGene.Length - 1
                        Dim var As Authentic.Rao.Variables.Variable = bufferVarDic.Dictionnaire.GetOrAddVariable(tabVarGene(i).Substring(0, tabVarGene(i).IndexOf(".")))
                        If VariableHelper.IsLotImmeubleIndexe(var) Then
                            Dim id As Integer = Integer.Parse(aIdxLot)
                            var = bufferVarDic.Dictionnaire.GetOrAddVariable(var, id)
                        ElseIf VariableHelper.IsLotImmeuble(var, Nothing) AndAlso Not var.IsVariableIndexee Then
                            Dim PosIdxLot As Integer = -1
                            Dim nomVar As String = VariableHelper.AsLotImmeubleIndexe(var, PosIdxLot)
                            Dim realIdx As Authentic.Rao.Variables.Variable = bufferVarDic.Dictionnaire.GetOrAddVariable(nomVar)
                            var.SetIndexation(realIdx, PosIdxLot)
                        End If
                        Dim varG As VariableGeneree = bufferVarDic.GetOrAddVariableGeneree(var, CInt(IIf(aiIndexe = 0, 1, aiIndexe)))
                        lstVariables_Buffer.Add(varG)
                    Next
                End If
                '#Task 31058
                '## ajout des variables générées qui ne proviennent pas du frt (montant mobilier...)
                Dim lstAjouter As New HashSet(Of VariableGeneree)
                ' Each entry is split at its first dot: "X.3" gives name "X" and index 3. A
                ' non-numeric part makes Integer.Parse throw into the Catch.
                For i = 0 To tabVarGene.Length - 1
                    Dim ctstrcplmlist As String = tabVarGene(i).Substring(0, tabVarGene(i).IndexOf("."))
                    Dim ctstrNumlist As Integer = Integer.Parse(tabVarGene(i).Substring(tabVarGene(i).IndexOf(".") + 1))
                    Dim VarG As VariableGeneree = bufferVarDic.GetOrAddVariableGeneree(ctstrcplmlist, ctstrNumlist)
                    'REPVAR simple saisi 
                    If (tabVarRepMem(i) = 1 OrElse tabVarRepMem(i) = 2) Or tabVarRepMem(i) = 3 Then
                        VarG.Value = tabVarRepval(i)
                        ' When a non-modifiable amount receives a value and its modifiable
                        ' counterpart is still empty, the counterpart is seeded with the same
                        ' value and queued to be sent back.
                        If VarG.Variable Is Authentic.Rao.Data.Variables.Notariat.Actes.Acte.MontantMobilier Then
                            Dim montmb As VariableGeneree = bufferVarDic.GetVariableGeneree(Authentic.Rao.Data.Variables.Notariat.Actes.Acte.MontantMobilierModifiable, CInt(IIf(aiIndexe = 0, 1, aiIndexe)))
                            If String.IsNullOrEmpty(montmb.Value) Then
                                montmb.Value = VarG.Value
                                lstAjouter.Add(montmb)
                            End If
                        ElseIf VarG.Variable Is Authentic.Rao.Data.Variables.Notariat.Actes.Acte.MontantMobilierEnLettres Then
                            Dim montmbl As VariableGeneree = bufferVarDic.GetVariableGeneree(Authentic.Rao.Data.Variables.Notariat.Actes.Acte.MontantMobilierEnLettresModifiable, CInt(IIf(aiIndexe = 0, 1, aiIndexe)))
                            If String.IsNullOrEmpty(montmbl.Value) Then
                                montmbl.Value = VarG.Value
                                lstAjouter.Add(montmbl)
                            End If
                        End If
                    End If

                    VarG.IdEntite = tabVarRepEntite(i)
                Next
                '## ajout OFF
                If Not lstAjouter.IsEmpty Then
                    Dim VgListe(lstAjouter.Count - 1) As String
                    Dim repListe(lstAjouter.Count - 1) As String
                    Dim jj As Integer = 0
                    For Each iVarG As VariableGeneree In lstAjouter
                        VgListe(jj) = iVarG.Variable.Nom & "." & iVarG.Index.Valeur.ToString
                        repListe(jj) = iVarG.Value
                        jj += 1
                    Next
                    AjoutVarDtRep(VgListe, repListe)
                End If

                InitTabVarTele()
                ' Value callback: resolves the name exactly as above against this clause's
                ' dictionary and index, then asks the provider for the value, passing the file,
                ' menu and lot index.
                Ecb = Function(varName, defaultContent)
                          Dim realvar As Authentic.Rao.Variables.Variable = bufferVarDic.Dictionnaire.GetOrAddVariable(varName)
                          If VariableHelper.IsLotImmeubleIndexe(realvar) Then
                              Dim id As Integer = Integer.Parse(aIdxLot)
                              realvar = bufferVarDic.Dictionnaire.GetOrAddVariable(realvar, id)
                          ElseIf VariableHelper.IsLotImmeuble(realvar, Nothing) AndAlso Not realvar.IsVariableIndexee Then
                              Dim PosIdxLot As Integer = -1
                              Dim nomVar As String = VariableHelper.AsLotImmeubleIndexe(realvar, PosIdxLot)
                              Dim realIdx As Authentic.Rao.Variables.Variable = bufferVarDic.Dictionnaire.GetOrAddVariable(nomVar)
                              realvar.SetIndexation(realIdx, PosIdxLot)
                          End If
                          Dim varG As VariableGeneree = bufferVarDic.GetOrAddVariableGeneree(realvar, CInt(IIf(aiIndexe = 0, 1, aiIndexe)))
                          Return gRaoAglaeProvider.EvaluateAglaeVarValue(varG, defaultContent, aFileName, aNomMenu, 1, 0, False, aIdxLot)
                      End Function
                ' Link callback: same resolution, then the provider builds the variable's link.
                Ucb = Function(var)
                          Dim realvar As Authentic.Rao.Variables.Variable = bufferVarDic.Dictionnaire.GetOrAddVariable(var.Name)
                          If VariableHelper.IsLotImmeubleIndexe(realvar) Then
                              Dim id As Integer = Integer.Parse(aIdxLot)
                              realvar = bufferVarDic.Dictionnaire.GetOrAddVariable(realvar, id)
                          ElseIf VariableHelper.IsLotImmeuble(realvar, Nothing) AndAlso Not realvar.IsVariableIndexee Then
                              Dim PosIdxLot As Integer = -1
                              Dim nomVar As String = VariableHelper.AsLotImmeubleIndexe(realvar, PosIdxLot)
                              Dim realIdx As Authentic.Rao.Variables.Variable = bufferVarDic.Dictionnaire.GetOrAddVariable(nomVar)
                              realvar.SetIndexation(realIdx, PosIdxLot)
                          End If
                          Dim varG As VariableGeneree = bufferVarDic.GetOrAddVariableGeneree(realvar, CInt(IIf(aiIndexe = 0, 1, aiIndexe)))
                          Return gRaoAglaeProvider.EvaluateAglaeVarLink(var, varG, False)
                      End Function
                ' Id callback: same resolution, then the provider returns the variable's id for
                ' this lot index.
                Icb = Function(varName)
                          Dim realvar As Authentic.Rao.Variables.Variable = bufferVarDic.Dictionnaire.GetOrAddVariable(varName)
                          If VariableHelper.IsLotImmeubleIndexe(realvar) Then
                              Dim id As Integer = Integer.Parse(aIdxLot)
                              realvar = bufferVarDic.Dictionnaire.GetOrAddVariable(realvar, id)
                          ElseIf VariableHelper.IsLotImmeuble(realvar, Nothing) AndAlso Not realvar.IsVariableIndexee Then
                              Dim PosIdxLot As Integer = -1
                              Dim nomVar As String = VariableHelper.AsLotImmeubleIndexe(realvar, PosIdxLot)
                              Dim realIdx As Authentic.Rao.Variables.Variable = bufferVarDic.Dictionnaire.GetOrAddVariable(nomVar)
                              realvar.SetIndexation(realIdx, PosIdxLot)
                          End If
                          Dim varG As VariableGeneree = bufferVarDic.GetOrAddVariableGeneree(realvar, CInt(IIf(aiIndexe = 0, 1, aiIndexe)))
                          Return gRaoAglaeProvider.EvaluateAglaeVarId(varG, False, aIdxLot)
                      End Function
                ' Answers four property queries with "oui" or "non". Any other property, or a
                ' missing variable name for the three variable properties, returns Nothing.
                CtxtCLVb = Function(prperty, document, varName)
                               If prperty = "document.tele@ctable" Then
                                   Return If(IsNatureTeleacte(), "oui", "non")
                               ElseIf prperty = "variable.tele@cte" AndAlso Not String.IsNullOrEmpty(varName) Then
                                   Dim realvar As Authentic.Rao.Variables.Variable = bufferVarDic.Dictionnaire.GetOrAddVariable(varName)
                                   ' A variable is in the teleacte set when it is listed itself
                                   ' or, for an indexed variable, when its base variable is
                                   ' listed. A Nothing dictionary gives False through ?. and
                                   ' IsTrue, so the answer is "non".
                                   If DictionnaireVariablesTeleacte?.Contains(realvar).IsTrue() Then
                                       Return "oui"
                                   ElseIf realvar.IsVariableIndexee AndAlso DictionnaireVariablesTeleacte?.Contains(realvar.VariableIndexee).IsTrue() Then
                                       Return "oui"
                                   Else
                                       Return "non"
                                   End If
                               ElseIf prperty = "variable.nom" AndAlso Not String.IsNullOrEmpty(varName) Then
                                   ' "oui" only when the NomGras setting is not "0", the variable
                                   ' passes IsDeuxPoints, the first command argument is "RAO" or
                                   ' "SPROD", and one of the listed person checks holds.
                                   If GetAuthenticConfig("NomGras") <> "0" Then
                                       Dim realvar As Authentic.Rao.Variables.Variable = bufferVarDic.Dictionnaire.GetOrAddVariable(varName)
                                       If VariableHelper.IsLotImmeubleIndexe(realvar) Then
                                           Dim id As Integer = Integer.Parse(aIdxLot)
                                           realvar = bufferVarDic.Dictionnaire.GetOrAddVariable(realvar, id)
                                       ElseIf VariableHelper.IsLotImmeuble(realvar, Nothing) AndAlso Not realvar.IsVariableIndexee Then
                                           Dim PosIdxLot As Integer = -1
                                           Dim nomVar As String = VariableHelper.AsLotImmeubleIndexe(realvar, PosIdxLot)
                                           Dim realIdx As Authentic.Rao.Variables.Variable = bufferVarDic.Dictionnaire.GetOrAddVariable(nomVar)
                                           realvar.SetIndexation(realIdx, PosIdxLot)
                                       End If
                                       If VariableHelper.IsDeuxPoints(realvar) AndAlso (gCmdArgs(0) = "RAO" OrElse gCmdArgs(0) = "SPROD") AndAlso (VariableHelper.IsMonsieur(realvar, 6) OrElse VariableHelper.IsMadame(realvar, 6) OrElse VariableHelper.IsPersonneMorale(realvar, 5) OrElse VariableHelper.IsPartenaireMonsieur(realvar, 6) OrElse VariableHelper.IsPartenaireMadame(realvar, 6)) Then
                                           Return "oui"
                                       Else
                                           Return "non"
                                       End If
                                   Else
                                       Return "non"
                                   End If
                               ElseIf prperty = "variable.fisc" AndAlso Not String.IsNullOrEmpty(varName) Then
                                   Dim realvar As Authentic.Rao.Variables.Variable = bufferVarDic.Dictionnaire.GetOrAddVariable(varName)
                                   If VariableHelper.IsLotImmeubleIndexe(realvar) Then
                                       Dim id As Integer = Integer.Parse(aIdxLot)
                                       realvar = bufferVarDic.Dictionnaire.GetOrAddVariable(realvar, id)
                                   ElseIf VariableHelper.IsLotImmeuble(realvar, Nothing) AndAlso Not realvar.IsVariableIndexee Then
                                       Dim PosIdxLot As Integer = -1
                                       Dim nomVar As String = VariableHelper.AsLotImmeubleIndexe(realvar, PosIdxLot)
                                       Dim realIdx As Authentic.Rao.Variables.Variable = bufferVarDic.Dictionnaire.GetOrAddVariable(nomVar)
                                       realvar.SetIndexation(realIdx, PosIdxLot)
                                   End If
                                   Return If(VariableHelper.IsFISC(realvar), "oui", "non")
                               Else
                                   Return Nothing
                               End If
                           End Function

            End If
            ' Without a file name the clause is appended with no subtitle or note. Example: file
            ' "ab/c/d.frt", menu "M", index 2 gives subtitle "M-2-ab\c\d.frt" and note
            ' "{c:d.frt}". A name shorter than three characters makes Substring throw.
            If String.IsNullOrEmpty(aFileName) Then
                richTxtToRtf.AppendRichText(Nothing, Nothing, docFrt, Icb, Ucb, Ecb, CtxtCLVb)
            Else
                Dim SousTitre As String = aNomMenu & "-" & aiIndexe & "-" & aFileName.Replace("/", "\")
                Dim NoteDeBas As String = "{" & aFileName.Substring(3).Replace("/", ":") & "}"
                richTxtToRtf.AppendRichText(SousTitre, NoteDeBas, docFrt, Icb, Ucb, Ecb, CtxtCLVb)
            End If
            ' Counted only after a successful append, so a failed clause does not move toward the
            ' limit.
            _NbClause = _NbClause + 1
        Catch ex As Exception
            ' The message box is shown only outside production, while the trace is written in
            ' every environment. The flush then writes out the clauses buffered before the failing
            ' one.
            If (Authentic.Outils.ConfigurationManager.Configuration.Environment <> Authentic.Outils.EnvironmentKind.MiseEnProduction) Then
                MsgBoxTrace("Impossible d'intégrer la clause :" & aFileName & vbCrLf & ex.ToString)
            End If
            WriteTrace("-------------- ****** ERREUR FICHIER FRT *******---------")
            WriteTrace(ex.Message)
            WriteTrace(ex.StackTrace)
            WriteTrace("-------------- *********************************---------")

            If Not (FileBuffer Is Nothing) Then
                AglaeBufferToFile()
            ElseIf Not (TextWriterBuffer Is Nothing) Then
                AglaeBufferToTextWriter()
            Else
                AglaeBufferToDoc(True, True, False)
            End If
            Throw New Exception("Pb frt. Utilisation de la clause en Rtf.")
        End Try
    End Sub
    ''' <summary>
    ''' Appends an empty marker named "menu-index-." with no callbacks. It counts as a clause and
    ''' becomes the current menu/index like any other clause.
    ''' </summary>
    Public Sub AddToBuffer(ByVal aNomMenu As String, ByVal aiIndexe As Integer)
        CheckBuffer()
        _NewCurentMenuRaoBuff = aNomMenu
        _NewCurentIndexRaoBuff = aiIndexe
        Dim Name As String = aNomMenu & "-" & aiIndexe & "-."
        richTxtToRtf.AppendRichText(Name, Nothing, Nothing, CType(Nothing, IVariableIdProvider), Nothing, Nothing, Nothing)
        _NbClause = _NbClause + 1
    End Sub

    ''' <summary>
    ''' A section break also counts toward the clause limit.
    ''' </summary>
    Public Sub AddNewSection()
        CheckBuffer()
        richTxtToRtf.AppendSection()
        _NbClause = _NbClause + 1
    End Sub

    ''' <summary>
    ''' Runs only when the provider is activated. With pending clauses it closes the bookmark, adds
    ''' trailing text, converts, saves the RTF to a string and pastes it into the act document.
    ''' Depending on the flags it also positions the cursor before the paste, runs the macro and
    ''' repositions after it. With nothing pending only the macro branch can run.
    ''' </summary>
    Public Sub AglaeBufferToDoc(ByVal aSetMenuPos As Boolean, ByVal aDoRepo As Boolean, ByVal aDoRepVar As Boolean)
        If gRaoAglaeProvider.Activated = True Then
            If _NbClause > 0 Then
                richTxtToRtf.EndBookmark("Sel")
                richTxtToRtf.AppendText("NE PAS SUPPRIMER", True)
                ' Reset before conversion, so the next CheckBuffer opens a new block whatever
                ' happens after this point.
                _NbClause = 0 : _InitIsDone = False
                Dim rtfTemp As RichTextFormat = richTxtToRtf.Convert()

                ' Reloads the style sheet so the converter is ready for the next block.
                richTxtToRtf.LoadStyleSheet(gRaoAglaeProvider.StyleSheet, 0)

                Dim bufferSaveOptions As New RichTextFormat.SaveOptions()
                ' Formatting properties are saved with the style sheet, so the pasted RTF keeps
                ' its own formatting.
                bufferSaveOptions.StyleSheetSaveOptions.SaveFormattingProperties = True

                Dim str As StringWriter = New StringWriter()
                rtfTemp.Save(str, bufferSaveOptions)
                Dim s As String = str.ToString()
                ' On two specific machine names a copy of the RTF is also written to a local file;
                ' any failure there is ignored.
                If System.Windows.Forms.SystemInformation.ComputerName = "WS-DEV1" OrElse System.Windows.Forms.SystemInformation.ComputerName = "WS-DEV2" Then
                    Try
                        Dim bufRtfSS As New FileInfo("c:\temp\buffer-rao.rtf")
                        FileEx.SetContent(bufRtfSS, s, False)
                    Catch ex As Exception
                    End Try
                End If

                Authentic.Utile.Design.Developpeur.swalle.Done(Authentic.Utile.DateTimeEx.August(2019, 28), Nothing, Nothing)
                ' Places the cursor after the clause recorded when the block opened, so the paste
                ' lands at that position.
                If aSetMenuPos = True Then NewPosAfterClauseName(gActe0Doc, _NewLastMenuRaoBuff, _NewLastIndexRaoBuff)

                Call NewPutToClipRtf(gActe0Doc.Name, gActe0Win, s, "ClassAglaeBuffer")
                If aDoRepVar = True AndAlso Me.AglaeBufferCalculFiscIn = 1 Then
                    ' The selection is captured before the macro and restored after it, so the
                    ' macro's cursor moves do not change where later blocks are pasted.
                    Dim selrg As Microsoft.Office.Interop.Word.Range = gMonWord.Selection.Range
                    ActiveUserWindow()
                    System.Windows.Forms.Application.DoEvents()
                    gMonWord.Run("NewRepVar")
                    selrg.Select()
                    AglaeBufferCalculFiscIn = 0
                End If
                ' Then moves the cursor to follow the latest clause named in the globals.
                If aDoRepo = True Then NewPosAfterClauseName(gActe0Doc, gNewLastMenuRao, gNewLastIndexRao)
            Else
                ' With no pending clauses, the macro and the following repositioning still run
                ' when requested.
                If aDoRepVar = True AndAlso Me.AglaeBufferCalculFiscIn = 1 Then
                    Dim selrg As Microsoft.Office.Interop.Word.Range = gMonWord.Selection.Range
                    ActiveUserWindow()
                    System.Windows.Forms.Application.DoEvents()
                    gMonWord.Run("NewRepVar")
                    selrg.Select()
                    AglaeBufferCalculFiscIn = 0
                    If aDoRepo = True Then NewPosAfterClauseName(gActe0Doc, gNewLastMenuRao, gNewLastIndexRao)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' File flush: the same close, convert and reload steps, then the RTF is written to FileBuffer.
    ''' It adds no trailing text and does no cursor handling.
    ''' </summary>
    Public Sub AglaeBufferToFile()
        If _NbClause > 0 Then
            richTxtToRtf.EndBookmark("Sel")
            _NbClause = 0 : _InitIsDone = False
            Dim rtfTemp As RichTextFormat = richTxtToRtf.Convert()
            richTxtToRtf.LoadStyleSheet(gRaoAglaeProvider.StyleSheet, 0)
            Dim bufferSaveOptions As New RichTextFormat.SaveOptions()
            bufferSaveOptions.StyleSheetSaveOptions.SaveFormattingProperties = True
            rtfTemp.SaveAs(FileBuffer, bufferSaveOptions)
            ' On two specific machine names the written file is also copied to a local path;
            ' failures are ignored.
            If System.Windows.Forms.SystemInformation.ComputerName = "WS-DEV1" OrElse System.Windows.Forms.SystemInformation.ComputerName = "WS-DEV2" Then
                Try
                    Dim bufRtfSS As New FileInfo("c:\temp\buffer-rao.rtf")
                    FileEx.CopyTo(FileBuffer, bufRtfSS, True)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writer flush: the same steps, with the RTF saved into TextWriterBuffer, or into the caller's
    ''' StringBuilder when that constructor was used.
    ''' </summary>
    Public Sub AglaeBufferToTextWriter()
        If _NbClause > 0 Then
            richTxtToRtf.EndBookmark("Sel")
            _NbClause = 0 : _InitIsDone = False
            Dim rtfTemp As RichTextFormat = richTxtToRtf.Convert()
            richTxtToRtf.LoadStyleSheet(gRaoAglaeProvider.StyleSheet, 0)
            Dim bufferSaveOptions As New RichTextFormat.SaveOptions()
            bufferSaveOptions.StyleSheetSaveOptions.SaveFormattingProperties = True
            rtfTemp.Save(TextWriterBuffer, bufferSaveOptions)
        End If
    End Sub
End Class
