' Decides once per instance whether AGLAE style management applies to the current Word document,
' records that choice in the document variable "AglaeActive", injects the AGLAE style sheet into a
' document, and turns generated variables into rich-text values, ids and relative links. The
' result of Activated is cached in m_Activated. Computing it may write to the document and set
' ModAglae.AglaeIsActive, so DocManager and ModDalvanex must be supplied at construction. The
' Evaluate functions read shared global state such as gCmdArgs, gTabInitialisationVariables and
' the calculation tables. EvaluateAglaeVarLink also writes to those tables, which changes what
' later link evaluations of amount variables return.
Option Explicit On
Option Infer On

Imports System.IO
Imports System.Runtime.InteropServices
Imports Authentic.Rao
Imports Authentic.Rao.Aglae
Imports Authentic.Rao.Aglae.Text
Imports Authentic.Rao.Aglae.Text.RichText
Imports Authentic.Rao.Data.Variables.Notariat
Imports Authentic.Rao.Data.Variables
Imports Authentic.Rao.IO
Imports Authentic.Rao.IO.Text.RichText
Imports Authentic.Rao.Moteur
Imports Authentic.Rao.Text
Imports Common.Logging

Public Class RaoAglaeProvider

    ''' <summary>
    ''' Written to only by the Catch in AglaeInsertStyles.
    ''' </summary>
    Private log As ILog = LogManager.GetLogger(GetType(RaoAglaeProvider))

    ''' <summary>
    ''' A shared constructor runs once, before the first instance is created or any shared member is
    ''' used, so the application configuration is loaded before either constructor runs.
    ''' </summary>
    Shared Sub New()
        Authentic.Configuration.AppConfig.Configuration.Load()
    End Sub

    ''' <summary>
    ''' Set only by the version-based constructor; it stays Nothing when the forceActive constructor
    ''' is used.
    ''' </summary>
    Private VersionJuridique As Version

    ''' <summary>
    ''' Used when activation depends on the legal version. m_ForceActivated stays False here, so in
    ''' SPROD or TPROD mode an instance built this way is never activated.
    ''' </summary>
    Public Sub New(versionJuri As Version, wordMngr As Authentic.Word.WordManager, docMngr As Authentic.Word.DocManager, pModDalvanex As Authentic.Rao.Word.ModDalvanex.ModDalvanex)
        VersionJuridique = versionJuri
        Me.WordManager = wordMngr
        Me.DocManager = docMngr
        Me.ModDalvanex = pModDalvanex
        ' ModAglae is Nothing whenever pModDalvanex is Nothing.
        Me.ModAglae = Me.ModDalvanex?.ModAglae
        _styleSheet = FichorgaStyleSheet.StyleSheet
    End Sub

    ''' <summary>
    ''' Read only in the SPROD/TPROD branch of Activated; other command modes ignore it.
    ''' </summary>
    Private m_ForceActivated As Boolean = False

    ''' <summary>
    ''' Used when activation is imposed by the caller. It only takes effect when gCmdArgs(0) is
    ''' "SPROD" or "TPROD".
    ''' </summary>
    Public Sub New(ByVal forceActive As Boolean, wordMngr As Authentic.Word.WordManager, docMngr As Authentic.Word.DocManager, pModDalvanex As Authentic.Rao.Word.ModDalvanex.ModDalvanex)
        m_ForceActivated = forceActive
        Me.WordManager = wordMngr
        Me.DocManager = docMngr
        Me.ModDalvanex = pModDalvanex
        Me.ModAglae = Me.ModDalvanex?.ModAglae
        _styleSheet = FichorgaStyleSheet.StyleSheet
    End Sub

    Private Property WordManager As Authentic.Word.WordManager
    Private Property DocManager As Authentic.Word.DocManager
    Private Property ModDalvanex As Authentic.Rao.Word.ModDalvanex.ModDalvanex
    Private Property ModAglae As Authentic.Rao.Word.ModDalvanex.ModAglae

    ''' <summary>
    ''' Evaluated lazily on first read only. Later reads return the cached value even if the
    ''' document variable or the option files change afterwards.
    ''' </summary>
    Public ReadOnly Property Activated As Boolean
        Get
            ' The value is preset to False so that any branch that decides nothing, such as a
            ' missing DocManager, ends as not activated.
            If Not m_Activated.HasValue Then
                m_Activated = False

                Authentic.Utile.Design.Developpeur.ppancrace.ToDo("Utiliser le ArboProvider ")

                'Utilisation depuis le 19/06/2018 pour tous les actes en aglae
                ' Deploiement ultérieur par Nature. dans le cas où on active al nature
                If gCmdArgs(0) = "RAO" Then
                    ' RAO mode needs the legal version to reach J20_19_06 and the opt-out marker
                    ' file NO_RAO_GESTION_STYLES.txt to be absent. Otherwise "false" is stamped
                    ' into the document.
                    If Me.VersionJuridique >= Authentic.Outils.Versions.J20_19_06 AndAlso Not System.IO.File.Exists("C:\Fichorga\Authentic\Options\NO_RAO_GESTION_STYLES.txt") Then
                        Dim versionJuriDeploiement As Version = Nothing
                        ' Support de la date d'entrée en vigueur lors du versionning juridique des natures
                        Authentic.Outils.Actes.Aglae.VersionDeploiementNature.TryGetVersionJuridiqueDeploiement(gActe.Nature.Code, versionJuriDeploiement)
                        If versionJuriDeploiement IsNot Nothing AndAlso Me.VersionJuridique >= versionJuriDeploiement Then
                            ' Even for a deployed nature, the opt-in marker file
                            ' RAO_GESTION_STYLES.txt must exist.
                            If System.IO.File.Exists("C:\Fichorga\Authentic\Options\RAO_GESTION_STYLES.txt") Then
                                ' Without a DocManager no variable can be read or written, so
                                ' m_Activated stays at the preset False.
                                If Me.DocManager IsNot Nothing Then
                                    Dim aglaeVar As Microsoft.Office.Interop.Word.Variable = Nothing
                                    ' A variable already in the document decides the result, so
                                    ' reopening an act keeps its earlier state. Only the exact
                                    ' value "true" activates it.
                                    If Me.DocManager.TryGetVariable("AglaeActive", aglaeVar) Then
                                        If aglaeVar.Value = "true" Then
                                            m_Activated = True
                                            If Me.ModAglae IsNot Nothing Then Me.ModAglae.AglaeIsActive = True
                                            Dim act = Me.ModAglae?.AglaeIsActive
                                        Else
                                            m_Activated = False
                                        End If
                                    Else
                                        If gIsNewActe = True Then
                                            Me.AddVarAglaeActiveInDoc("true")
                                            m_Activated = True
                                            If Me.ModAglae IsNot Nothing Then Me.ModAglae.AglaeIsActive = True
                                            Dim act = Me.ModAglae?.AglaeIsActive
                                        Else
                                            m_Activated = False
                                            Me.AddVarAglaeActiveInDoc("false")
                                        End If
                                    End If
                                End If
                            Else
                                m_Activated = False
                                If Me.DocManager IsNot Nothing Then
                                    Me.AddVarAglaeActiveInDoc("false")
                                End If
                            End If
                        Else
                            m_Activated = False
                            If Me.DocManager IsNot Nothing Then
                                Me.AddVarAglaeActiveInDoc("false")
                            End If
                        End If
                    Else
                        m_Activated = False
                        If Me.DocManager IsNot Nothing Then
                            Me.AddVarAglaeActiveInDoc("false")
                        End If
                    End If
                ElseIf gCmdArgs(0) = "SPROD" OrElse gCmdArgs(0) = "TPROD" Then
                    ' Here the constructor's flag is the only input; version, nature and option
                    ' files are not consulted.
                    m_Activated = m_ForceActivated
                    If Me.DocManager IsNot Nothing Then
                        If m_Activated = True Then
                            Me.AddVarAglaeActiveInDoc("true")
                            If Me.ModAglae IsNot Nothing Then Me.ModAglae.AglaeIsActive = True
                            Dim act = Me.ModAglae?.AglaeIsActive
                        Else
                            Me.AddVarAglaeActiveInDoc("false")
                        End If
                    End If
                Else
                    'Pour les autres types d'appel, par défaut -- la gestion aglae n'est pas active
                    m_Activated = False
                    ' Any command mode other than RAO, SPROD or TPROD leaves management inactive
                    ' and records "false".
                    If Me.DocManager IsNot Nothing Then
                        Me.AddVarAglaeActiveInDoc("false")
                    End If
                End If
            End If
            Return m_Activated.Value
        End Get
    End Property
    ''' <summary>
    ''' Nothing means Activated has not been computed yet.
    ''' </summary>
    Private m_Activated As Boolean? = Nothing

    ''' <summary>
    ''' Creates or updates the "AglaeActive" document variable. aValVar is not reassigned, so
    ''' passing it ByRef changes nothing for the caller. Any exception is caught and dropped, so
    ''' callers such as Activated continue as if the write succeeded.
    ''' </summary>
    Public Sub AddVarAglaeActiveInDoc(ByRef aValVar As String)
        Try
            If Me.DocManager IsNot Nothing Then
                Dim getVariable As Microsoft.Office.Interop.Word.Variable = Nothing
                If Authentic.Word.WordHelper.TryGetOrAddVariable(Me.DocManager.Document, "AglaeActive", getVariable) Then
                    ' The value is written only when it differs, which avoids touching a variable
                    ' that already holds the value.
                    If Authentic.Word.WordHelper.GetValue(getVariable) <> aValVar Then
                        Authentic.Word.WordHelper.SetValue(getVariable, aValVar)
                    End If
                Else
                    ' Fallback when the helper cannot fetch or create the variable: the variable
                    ' is added straight to the Word collection.
                    Me.DocManager.Document.Variables.Add("AglaeActive", aValVar)
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub



    ''' <summary>
    ''' Gives the document the AGLAE styles, as the buffer's blocks carry them: an empty paragraph
    ''' with the style sheet is pasted at its start, then taken out again.
    ''' </summary>
    Public Sub AglaeInsertStyles(ByVal pDoc As Microsoft.Office.Interop.Word.Document)
        Try
            ' The converter is given the provider's style sheet both as the source and as the
            ' reference. The generated RTF header then carries the full style table, while the
            ' body holds only the empty text appended below.
            Dim lConvertisseur As New RichTextToRtfConverter(RichTextToRtfConverter.VariableConversionMode.Links, False, False, False)
            lConvertisseur.UseLinkedStyles = False
            lConvertisseur.LoadStyleSheet(Me.StyleSheet, 0)
            lConvertisseur.SetReferenceStyleSheet(Me.StyleSheet)
            ' An empty paragraph gives the RTF a body to paste; the styles travel in its header.
            lConvertisseur.AppendText("", False)
            Dim lOptions As New RichTextFormat.SaveOptions()
            ' Without formatting properties, the saved style entries would not carry their
            ' formatting.
            lOptions.StyleSheetSaveOptions.SaveFormattingProperties = True
            Dim lRtf As New StringWriter()
            lConvertisseur.Convert().Save(lRtf, lOptions)

            ' The content end is measured before the paste so that the inserted length can be
            ' computed afterwards.
            Dim lLongueur As Integer = pDoc.Content.End
            ' Collapsing the selection to position 0 makes the clipboard paste land at the start
            ' of the document.
            pDoc.Range(0, 0).Select()
            PutToClipRtf(pDoc.Name, pDoc.ActiveWindow, lRtf.ToString(), "Styles AGLAE", 0)
            ' Example: End is 120 before and 121 after the paste, so lAjout is 1 and Range(0, 1)
            ' is deleted. The styles stay in the document and the text does not. If nothing was
            ' added, nothing is deleted.
            Dim lAjout As Integer = pDoc.Content.End - lLongueur
            If lAjout > 0 Then pDoc.Range(0, lAjout).Delete()
        Catch ex As Exception
            log.Error("AglaeInsertStyles", ex)
        End Try
    End Sub

    Public ReadOnly Property StyleSheetManager As New StyleSheetManager

    Private _styleSheet As StyleSheet = Nothing

    ''' <summary>
    ''' Assigned only through _styleSheet in the constructors; the private setter is not called in
    ''' this class.
    ''' </summary>
    Public Property StyleSheet As StyleSheet
        Get
            Return _styleSheet
        End Get
        Private Set(value As StyleSheet)
            _styleSheet = value
        End Set
    End Property

    ''' <summary>
    ''' Copies the font name, size and first-line indent from an RTF Normal style into the adapted
    ''' Normal style of the given sheet. The parameter named StyleSheet hides the property of the
    ''' same name.
    ''' </summary>
    Public Sub ConvertStyleClause(normalRtfStyle As RichTextFormat.HeaderGroup.StyleSheetGroup.StyleGroup, StyleSheet As StyleSheet)
        Dim normalStyle = StyleSheet.GetStyleAdapteOf(FichorgaStyleSheet.Normal)
        ' The null-conditional chain leaves the font name unchanged when the RTF style has no
        ' character formatting or no font.
        If normalRtfStyle.CharacterFormatting?.FontInfo?.Name IsNot Nothing Then
            normalStyle.Font.Name = normalRtfStyle.CharacterFormatting.FontInfo.Name
        End If
        If normalRtfStyle.CharacterFormatting?.Size IsNot Nothing Then
            normalStyle.Font.Size = normalRtfStyle.CharacterFormatting.Size
        End If
        ' A missing indent is not left as it was: it is reset to the value of the adapted base
        ' style.
        If normalRtfStyle.ParagraphFormatting?.FirstLineIndentation Is Nothing Then
            normalStyle.Paragraph.FirstLineIndentation = normalStyle.Adapte.Paragraph.FirstLineIndentation
        Else
            ' The RTF indent is read as twips and converted to centimetres; for example, 567 twips
            ' gives about 1 cm, since 1440 twips make 2.54 cm.
            normalStyle.Paragraph.FirstLineIndentation = Units.TwipEx.AsCentimeter(Units.TwipEx.AsTwip(normalRtfStyle.ParagraphFormatting.FirstLineIndentation))
        End If
    End Sub


    ''' <summary>
    ''' Builds a one-section rich text holding the value of one generated variable. Special families
    ''' (V_800, V_900, V_700, cadastre) fill it through helpers; all other variables get a text
    ''' value chosen by precedence. Every exit passes through the FIN label.
    ''' </summary>
    Public Function EvaluateAglaeVarValue(variableGeneree As VariableGeneree, defaultContent As IReadOnlyRichText(Of BasicTextStyle), aFileName As String, aNomMenu As String, abMemo As Integer, aIsStrCadastre As Integer, aSaisieLibre As Boolean, aIdxLot As String) As RichTextFormat
        ' The document starts from a bare line break, so an early exit still returns a valid,
        ' otherwise empty rich text.
        Const cNewValue As String = vbCrLf
        Dim valueOfVariable As New RichTextFormat(cNewValue)
        Dim docSection As RichTextFormat.DocumentGroup.SectionGroup = valueOfVariable.Document.AppendSection()

        Dim sentry As String

        Dim vari As Authentic.Rao.Variables.Variable = variableGeneree.Variable
        Dim aForceTeleacte As Boolean = False

        ' With a null dictionary the null-conditional yields Nothing, which IsTrue treats as not
        ' contained.
        If ModTele.DictionnaireVariablesTeleacte?.Contains(vari).IsTrue Then
            'Paramétrage particulier pour les actes gérés par "Aglae" - ajout variable teleacte.
            'Les memmes variables sont equivalentes, on remplace le paramétrage teleacte par le notre indexé à 1.
            ' changement de variable pour teleacte
            ' CIVILITE_@2 --> CIVILITE_1.2
            ' par convention les variables contenant le caractère "_", doivent êtres ramenées à 1
            aForceTeleacte = True
        End If

        Dim is2Pts As Boolean = VariableHelper.IsDeuxPoints(vari)

        ' The index text is appended to source names, giving names such as "SRC.3" when looking up
        ' initialisation values.
        Dim varIdx As String = variableGeneree.Index.Valeur.ToString
        Dim varVal As String = String.Empty
        Dim varVal2 As String = String.Empty
        ' The default content is only the starting value; a rule value, the generated value or a
        ' special case below can replace it.
        If variableGeneree.Value Is Nothing Then
            sentry = RichTextToTextConverter.ToText(defaultContent).Value
            If sentry IsNot Nothing Then
                varVal = sentry
            End If
        End If

        Authentic.Utile.Design.Developpeur.swalle.ToDo("[e]")

        Dim NomVIn As String
        Dim TabRegleNewValue As List(Of Authentic.Data.Rao.Parametrage.InitVariable)
        Dim Reglenew As Authentic.Data.Rao.Parametrage.InitVariable

        ' For lot building variable 6, when ":S_72.1" is "N", the function returns the empty
        ' section at once and no text is added.
        If is2Pts AndAlso VariableHelper.IsLotImmeuble(vari, 6) AndAlso ModVar.GetVariable(":S_72.1") = "N" Then
            'enlever les batiments pour les autres lot que le premier dans le cas de la destination des locaux - règle b601/b606
            Authentic.Utile.Design.Developpeur.swalle.ToDo("Quel est la régle b601/b606?")
            GoTo FIN
        End If

        Try
            ' Initialisation rules: a rule applies when its Cible matches the variable name, or
            ' the amount name for amount-in-words variables. Its Clause must be "*" or map to
            ' aFileName. For example, a Clause of "A:B" becomes "/A/A/B". The loop does not stop
            ' at a match, so the last matching rule with a non-blank source wins.
            If gTabInitialisationVariables IsNot Nothing Then
                '---lecture du tableau des règles d'initialisation de variables de la ComboBox de variables
                NomVIn = vari.Nom
                If VariableHelper.IsMontantEnLettre(vari) Then
                    NomVIn = VariableHelper.AsMontant(vari)
                End If

                '---lecture du tableau des règles d'initialisation variables
                For Each Reglenew In gTabInitialisationVariables
                    '---test variable identique
                    If NomVIn = Reglenew.Cible Then
                        ' An empty Clause makes Substring throw. The Catch below then writes a
                        ' trace and ends the rule scan with whatever varVal2 holds.
                        Dim ClausePath As String = "/" & Reglenew.Clause.Substring(0, 1) & "/" & Reglenew.Clause.Replace(":", "/")
                        If Reglenew.Clause = "*" OrElse ClausePath = aFileName Then

                            '---test IDX identique
                            Dim FullVarSrc = Reglenew.Source & "." & varIdx
                            Dim varSrcVal = ModVar.GetVariable(FullVarSrc)
                            If Trim(varSrcVal) <> "" Then
                                varVal2 = varSrcVal
                                If VariableHelper.IsMontantEnLettre(vari) Then
                                    Dim partentiere As Integer = -1
                                    Dim partdecimal As Integer = -1
                                    ' Example: "1.234,05" splits on the comma into "1.234" and
                                    ' "05". Dots are removed, giving 1234 and 5, and the result is
                                    ' the words of 1234 with " EUROS ET " and the words of 5 with
                                    ' " CENTIMES". A value of 1 takes the singular form. A
                                    ' non-numeric part makes CInt throw, which is caught below.
                                    Dim create As String() = varSrcVal.Split(CChar(","))
                                    If create.Length > 1 Then
                                        partentiere = CInt(create(0).Replace(".", ""))
                                        partdecimal = CInt(create(1).Replace(".", ""))
                                    Else
                                        partentiere = CInt(create(0).Replace(".", ""))
                                    End If
                                    Dim varMontantEnLettre As String = ""
                                    If partentiere = 1 Then varMontantEnLettre &= Authentic.Utile.IntegerEx.EnLettres(partentiere).ToUpper() & " EURO"
                                    If partentiere > 1 Then varMontantEnLettre &= Authentic.Utile.IntegerEx.EnLettres(partentiere).ToUpper() & " EUROS"

                                    If partdecimal = 1 Then varMontantEnLettre &= " ET " & Authentic.Utile.IntegerEx.EnLettres(partdecimal).ToUpper() & " CENTIME"
                                    If partdecimal > 1 Then varMontantEnLettre &= " ET " & Authentic.Utile.IntegerEx.EnLettres(partdecimal).ToUpper() & " CENTIMES"
                                    varVal2 = varMontantEnLettre
                                End If
                            End If

                        End If
                    End If
                Next 'next Reglenew
            End If
        Catch ex As Exception
            WriteTrace("Echec de la fonction d'initialisation de variable : " & ex.Message)
        End Try

        ' For V_800 and V_900, the second character of the name is passed as the formality number.
        ' When the merge succeeds, FIN is reached without appending the default text.
        If is2Pts AndAlso VariableHelper.IsImmeuble(vari, 800) Then
            '----- Formatage spécifique pour les variables V_800 -- Origine de propriété de la première copropriété.
            '      Attention l'idx de la variable caractérise l'id de la formalité de l'immeuble.
            Dim numFrm As String = variableGeneree.Variable.Nom(1).ToString
            If ModEvt.MergeOriginePropriete(valueOfVariable, numFrm, variableGeneree.IdEntite, varIdx) Then
                GoTo FIN
            End If
            docSection.AppendText(varVal)
        ElseIf is2Pts AndAlso VariableHelper.IsImmeuble(vari, 900) Then
            '----- Formatage spécifique pour les variables V_900 -- Effet relatif de la première copropriété.
            '      Attention l'idx de la variable caractérise l'id de la formalité de l'immeuble.
            Dim numFrm As String = variableGeneree.Variable.Nom(1).ToString
            If ModEvt.MergeEffetRelatif(valueOfVariable, numFrm, variableGeneree.IdEntite, varIdx) Then
                GoTo Fin
            End If
            docSection.AppendText(varVal)
        ElseIf is2Pts AndAlso VariableHelper.IsActe(vari, 700) Then
            ' ici on va compléter le tableau mobilier
            ModEvt.BuildTableauMobilierV700(valueOfVariable)
        ElseIf is2Pts AndAlso (VariableHelper.IsImmeuble(vari, 41) OrElse VariableHelper.IsImmeuble(vari, 241)) Then

            If aIsStrCadastre = 1 Then
                Dim ret As IntPtr
                VBCGenCadastre(ret, gpxGlo, Val(variableGeneree.Variable.Nom(1)), variableGeneree.Index.Valeur)
                varVal = Marshal.PtrToStringAnsi(ret)
                Marshal.FreeCoTaskMem(ret)
                docSection.AppendText(varVal)
            Else
                ' Single-element arrays are filled by VBGetTabVarFromC for "name.index".
                ' GetCadastreFrt receives the first four characters of the name and the suffix ""
                ' for variable 41 or "2" for variable 241.
                Dim varIn(0 To 0) As String
                Dim rootIn(0 To 0) As String
                Dim nameIn(0 To 0) As String
                Dim itemIn(0 To 0) As String
                varIn(0) = vari.Nom & "." & variableGeneree.Index.Valeur.ToString
                VBGetTabVarFromC(varIn, rootIn, nameIn, itemIn, -1, 0)
                If VariableHelper.IsImmeuble(vari, 41) Then
                    GetCadastreFrt(valueOfVariable, varIn, rootIn, vari.Nom.Substring(0, 4), "", "." & variableGeneree.Index.Valeur.ToString)
                ElseIf VariableHelper.IsImmeuble(vari, 241) Then
                    GetCadastreFrt(valueOfVariable, varIn, rootIn, vari.Nom.Substring(0, 4), "2", "." & variableGeneree.Index.Valeur.ToString)
                End If

                ' Debug aid only: dumps the cadastre rich text to a file named after the index.
                If Authentic.Utile.Design.Developpeur.swalle.IsDebugging Then
                    valueOfVariable.SaveAs(New FileInfo("c:\temp\cadastre." & variableGeneree.Index.Valeur.ToString & ".rtf"))
                End If
            End If
        Else

            ' FISC and calculation variables keep the default content text, which then still goes
            ' through the "@@@" replacement and the append below.
            If VariableHelper.IsFISC(vari) Then
                Authentic.Utile.DebugEx.Nop()
            ElseIf VariableHelper.IsCalcul(vari) Then
                Authentic.Utile.Design.Developpeur.swalle.ToDo("mettre en place des objets 'macro' dans le richtext à la place des variables....")
            ElseIf vari.Nom = "VICD" Then
                ' ajout possibilité modification date de signature
                If gCmdArgs(0) = "SPROD" AndAlso String.IsNullOrEmpty(variableGeneree.Value) = True Then
                    varVal = ModVar.GetVariable(":V_6.1")
                End If
                If varVal = "---" Then
                    varVal = "                        "
                End If
            ElseIf VariableHelper.IsActe(vari, 10) AndAlso variableGeneree.Index.Valeur = 1 Then
                ' The first command argument after the mode gives the date; when it is empty,
                ' "---" is shown instead of an empty string.
                varVal = gCmdArgs(1)
                If varVal = "" Then
                    varVal = "---"
                Else
                    varVal = FormatDate(varVal)
                End If
            ElseIf VariableHelper.IsActe(vari, 41) AndAlso variableGeneree.Index.Valeur = 1 Then
                ' If the signature year cannot be computed, the raw generated value is used.
                Try
                    varVal = GetAnneeSignature()
                Catch ex As Exception
                    Authentic.Utile.Design.Developpeur.swalle.ToDo()
                    varVal = variableGeneree.Value
                End Try
                Authentic.Utile.Design.Developpeur.swalle.ToDo()
            ElseIf Not String.IsNullOrEmpty(varVal2) Then
                varVal = varVal2
            ElseIf Not String.IsNullOrEmpty(variableGeneree.Value) Then
                varVal = variableGeneree.Value
            Else
            End If

            ' For the listed building, study-constant and lot variables the "@@@" marker is
            ' dropped; for all others it becomes "---". With Or, every test is evaluated, not
            ' short-circuited.
            If is2Pts AndAlso (VariableHelper.IsImmeuble(vari, 2) Or VariableHelper.IsImmeuble(vari, 3) Or VariableHelper.IsImmeuble(vari, 112) Or VariableHelper.IsImmeuble(vari, 134) Or
                                   VariableHelper.IsConstanteEtude(vari, 12) Or VariableHelper.IsConstanteEtude(vari, 13) Or VariableHelper.IsConstanteEtude(vari, 14) Or VariableHelper.IsConstanteEtude(vari, 15) Or
                                   VariableHelper.IsLotImmeuble(vari, 603) Or VariableHelper.IsLotImmeuble(vari, 612)) Then
                '    ne pas remplacer le texte --> "@@@"
                varVal = varVal.Replace("@@@", String.Empty)
            Else
                '   remplacer le texte --> "@@@"
                varVal = varVal.Replace("@@@", "---")
            End If

            ' An empty value is replaced by one space with Visible set to False, so the section
            ' still holds a run of text that is hidden.
            If String.IsNullOrEmpty(varVal) _
        Then
                docSection.AppendText(" ").Text.Format.Complete(
                    Sub(fmt)
                        fmt.CharacterFormatting.Visible = False
                    End Sub)
            Else
                docSection.AppendText(varVal)
            End If
        End If

' Every early GoTo lands here and returns valueOfVariable in whatever state it has reached.
FIN:
        EvaluateAglaeVarValue = valueOfVariable
    End Function

    ''' <summary>
    ''' Builds the "name.index" id of a variable. For an indexed lot variable, "_@" is replaced by
    ''' "_" followed by aIdxLot; for example, "L_@5" with lot "3" and index 2 gives "L_35.2".
    ''' Without "_@", the lot is appended to the name. For V_800 and V_900 the first character of
    ''' the name is dropped.
    ''' </summary>
    Public Function EvaluateAglaeVarId(variableGeneree As VariableGeneree, aSaisieLibre As Boolean, aIdxLot As String) As String
        Dim aNomBkm As String
        Dim vari As Authentic.Rao.Variables.Variable = variableGeneree.Variable

        If VariableHelper.IsLotImmeubleIndexe(vari) Then
            If vari.Nom.Contains("_@") Then
                aNomBkm = vari.Nom.Replace("_@", "_" & aIdxLot) & "." & variableGeneree.Index.Valeur.ToString
            Else
                aNomBkm = vari.Nom & aIdxLot & "." & variableGeneree.Index.Valeur.ToString
            End If
        ElseIf VariableHelper.IsImmeuble(vari, 800) OrElse VariableHelper.IsImmeuble(vari, 900) Then
            aNomBkm = vari.Nom.Substring(1) & "." & variableGeneree.Index.Valeur.ToString
        Else
            aNomBkm = vari.Nom & "." & variableGeneree.Index.Valeur.ToString
        End If
        Return aNomBkm
    End Function

    ''' <summary>
    ''' Picks the relative link attached to a variable: "monlien.doc" by default, "calcul.doc" for
    ''' computed values, or a query-like string that carries the variable, entity type and entity
    ''' id.
    ''' </summary>
    Public Function EvaluateAglaeVarLink(var As IVariable(Of BasicTextStyle), variableGeneree As VariableGeneree, aSaisieLibre As Boolean) As Uri
        Dim vari As Authentic.Rao.Variables.Variable = variableGeneree.Variable

        Dim is2Pts As Boolean = VariableHelper.IsDeuxPoints(vari)
        Dim typeCode As String
        Dim varIdx As String = variableGeneree.Index.Valeur.ToString
        Dim aRacine As String = "monlien.doc"

        If vari.Nom = "VICD" Then
            aRacine = "&type=M&code=DateDeSignature"
            'mettre à jour la date de signature dans la variable globale CSIGNA (FDOS::CVSIGN)
        ElseIf is2Pts AndAlso Not VariableHelper.IsImmeuble(vari, 800) AndAlso Not VariableHelper.IsImmeuble(vari, 900) Then

            ' When aSaisieLibre is True, or the variable belongs to no listed category, no type
            ' code is assigned here.
            If Not aSaisieLibre Then
                If VariableHelper.IsDossier(vari, 8) OrElse VariableHelper.IsDossier(vari, 3) Then
                    ' --!! char(231) certains documents ont à la signature le partenaire représenté aussi CHANGER PAR TYPE=Z+type
                    typeCode = "&"
                ElseIf VariableHelper.IsActe(vari, 700) Then
                    typeCode = "&type=N&code=" & gNumActe
                ElseIf VariableHelper.IsImmeuble(vari) Then
                    typeCode = "&type=B&code=" & variableGeneree.IdEntite
                ElseIf VariableHelper.IsMonsieur(vari) OrElse VariableHelper.IsMadame(vari) OrElse VariableHelper.IsPersonneMorale(vari) OrElse VariableHelper.IsPartenaireMonsieur(vari) OrElse VariableHelper.IsPartenaireMadame(vari) Then
                    typeCode = "&type=I&code=" & variableGeneree.IdEntite
                ElseIf VariableHelper.IsIntervenant(vari) Then
                    typeCode = "&type=z&code=" & variableGeneree.IdEntite
                End If
            End If

            ' A link is built from "name.index" plus the type code only when a type code exists or
            ' the variable is an act variable. Otherwise the default "monlien.doc" is used.
            If Not String.IsNullOrEmpty(typeCode) OrElse VariableHelper.IsActe(vari) Then
                aRacine = variableGeneree.Variable.Nom & "." & variableGeneree.Index.Valeur.ToString & typeCode
            Else
                aRacine = "monlien.doc"
            End If

            ' Hidden variables carry "&visible=false" so that the consumer of the link can tell
            ' them apart.
            If Not var.Visible Then
                aRacine &= "&visible=false"
            End If
        ElseIf VariableHelper.IsFISC(vari) Then
            ' Marks the buffer as containing a fiscal or calculation value; this happens only when
            ' a link is evaluated.
            gAglaeBuffer.AglaeBufferCalculFiscIn = 1
            aRacine = "calcul.doc"
        ElseIf VariableHelper.IsCalcul(vari) Then
            aRacine = "calcul.doc"
            gAglaeBuffer.AglaeBufferCalculFiscIn = 1
            ' The variable text is looked up in gTabNumCalcul. On a match, a leading "$$$" is
            ' removed from the calculation name and the index is added to its ";" list unless
            ' already present. For example, "1;4;" with index 2 becomes "1;4;2;".
            Dim cvar As String = RichTextToTextConverter.ToText(var.Content).Value
            Dim vnumcalcul As Integer = Array.IndexOf(gTabNumCalcul, cvar)
            If vnumcalcul >= 0 Then
                If gTabVarCalcul(vnumcalcul).StartsWith("$$$") Then gTabVarCalcul(vnumcalcul) = gTabVarCalcul(vnumcalcul).Substring(3)
                Dim idx As String = variableGeneree.Index.Valeur.ToString
                Dim tIdx As String() = Authentic.Utile.StringEx.Split(gTabVarCalculIdx(vnumcalcul), ";")
                If Array.IndexOf(tIdx, idx) < 0 Then
                    gTabVarCalculIdx(vnumcalcul) = gTabVarCalculIdx(vnumcalcul) & idx & ";"
                End If
            End If
        ElseIf VariableHelper.IsMontant(vari) OrElse VariableHelper.IsMontantEnLettre(vari) Then
            Dim nMontantSub As Integer
            ' An amount is linked to "calcul.doc" only if the calculation branch above has already
            ' recorded its index, so calculation links must be evaluated before the matching
            ' amounts. The name is matched without its first two characters.
            nMontantSub = Array.IndexOf(gTabVarCalcul, vari.Nom.Substring(2))
            If nMontantSub >= 0 Then
                Dim IdxMtt() As String = Authentic.Utile.StringEx.Split(gTabVarCalculIdx(nMontantSub), ";")
                If Array.IndexOf(IdxMtt, varIdx) >= 0 Then
                    aRacine = "calcul.doc"
                Else
                    aRacine = "monlien.doc"
                End If
            Else
                aRacine = "monlien.doc"
            End If
        ElseIf is2Pts AndAlso (VariableHelper.IsImmeuble(vari, 800) OrElse VariableHelper.IsImmeuble(vari, 900)) Then
            ' V_800 and V_900 link to "calcul.doc" in TPROD mode. Otherwise they link to their
            ' entity id, which EvaluateAglaeVarValue uses to merge their content.
            If gCmdArgs IsNot Nothing AndAlso gCmdArgs.Length > 0 AndAlso gCmdArgs(0) = "TPROD" Then
                aRacine = "calcul.doc"
            Else
                aRacine = "&code=" & variableGeneree.IdEntite
            End If
        Else
            aRacine = "monlien.doc"
        End If

        ' UriKind.Relative accepts fragments such as "&code=..." that are not well-formed absolute
        ' addresses.
        Return New Uri(aRacine, UriKind.Relative)
    End Function

End Class
