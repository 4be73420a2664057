Imports System.Drawing
Imports Authentic.Rao.Aglae.Text
Imports Authentic.Rao.Aglae.Text.RichText
Imports Authentic.Rao.IO.Text
Imports Authentic.Rao.IO.Units
Imports Authentic.Rao.Text
Imports AglaeStyle = Authentic.Rao.Aglae.Text.RichText.Style
Imports StyleGroup = Authentic.Rao.IO.Text.RichText.RichTextFormat.HeaderGroup.StyleSheetGroup.StyleGroup
Imports DocumentGroup = Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup
Imports TextParagraph = Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.TextParagraph
Imports AlignmentKind = Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind

Namespace Authentic.Rao.IO.Text.RichText

    ''' <summary>
    ''' Assemble des clauses AGLAE (textes riches aux styles <see cref="BasicTextStyle"/>) en un
    ''' document RTF, clause après clause, puis le rend par <see cref="Convert"/>.
    ''' Chaque clause commence un paragraphe, précédée de son sous-titre (un champ
    ''' "ADDIN sous-titre \* MERGEFORMAT" qui la repère dans Word) et de sa note (texte rouge) ;
    ''' les styles sont ceux de la feuille chargée par <see cref="LoadStyleSheet"/>.
    ''' </summary>
    Public Class RichTextToRtfConverter

        Public Enum VariableConversionMode
            ''' <summary>
            ''' Une variable devient, comme dans les clauses RTF, son identifiant en texte
            ''' "[:V_6.1]", un champ HYPERLINK "cible" \o "identifiant" dont le résultat est sa
            ''' valeur, puis de nouveau "[:V_6.1]".
            ''' </summary>
            Links
        End Enum

        Private ReadOnly _mode As VariableConversionMode
        Private ReadOnly _visibleSubTitles As Boolean
        Private ReadOnly _visibleFootNotes As Boolean
        Private ReadOnly _visibleMarkers As Boolean
        Private _styleSheet As StyleSheet
        Private _referenceStyleSheet As StyleSheet
        Private _firstStyleNumber As Integer
        Private _rtf As RichTextFormat
        Private ReadOnly _groupes As New Dictionary(Of AglaeStyle, StyleGroup)
        Private ReadOnly _signetsEnAttente As New List(Of String)

        ''' <param name="visibleSubTitles">False : l'instruction du champ de sous-titre est en texte masqué.</param>
        ''' <param name="visibleFootNotes">False : la note de la clause est en texte masqué.</param>
        ''' <param name="visibleVariableMarkers">False : les identifiants "[...]" des variables sont en texte masqué.</param>
        Public Sub New(ByVal mode As VariableConversionMode, ByVal visibleSubTitles As Boolean, ByVal visibleFootNotes As Boolean, ByVal visibleVariableMarkers As Boolean)
            _mode = mode
            _visibleSubTitles = visibleSubTitles
            _visibleFootNotes = visibleFootNotes
            _visibleMarkers = visibleVariableMarkers
            Reset()
        End Sub

        ''' <summary>True : les styles du RTF sont écrits comme dérivés du style Normal (\sbasedon).</summary>
        Public Property UseLinkedStyles As Boolean

        ''' <summary>
        ''' Prend la feuille de styles des clauses et recommence un document vide ; les styles y
        ''' sont numérotés à partir de <paramref name="firstStyleNumber"/>, Normal le premier.
        ''' </summary>
        Public Sub LoadStyleSheet(ByVal styleSheet As StyleSheet, ByVal firstStyleNumber As Integer)
            _styleSheet = styleSheet
            _firstStyleNumber = firstStyleNumber
            Reset()
        End Sub

        ''' <summary>La feuille où prendre, par leur nom, les styles d'une clause que la feuille chargée n'a pas.</summary>
        Public Sub SetReferenceStyleSheet(ByVal styleSheet As StyleSheet)
            _referenceStyleSheet = styleSheet
        End Sub

        Private Sub Reset()
            _rtf = New RichTextFormat(vbCrLf)
            _groupes.Clear()
            _signetsEnAttente.Clear()
            If _styleSheet Is Nothing Then Return
            Dim normal = _styleSheet.GetStyle("Normal")
            If normal IsNot Nothing Then Groupe(normal)
            For Each st In _styleSheet.Styles
                Groupe(st)
            Next
        End Sub

        ''' <summary>Le style RTF d'un style AGLAE, ajouté à la feuille du document au premier emploi.</summary>
        Private Function Groupe(ByVal st As AglaeStyle) As StyleGroup
            Dim g As StyleGroup = Nothing
            If _groupes.TryGetValue(st, g) Then Return g
            Dim feuille = _rtf.Header.StyleSheet
            g = feuille.AddStyle(st.Name, st.IsCharacterStyle, _firstStyleNumber + feuille.Styles.Count)
            _groupes(st) = g
            Dim f = st.EffectiveFont()
            If f.Name IsNot Nothing Then g.CharacterFormatting.FontInfo = New RichTextFormat.HeaderGroup.FontInfo(f.Name)
            g.CharacterFormatting.Size = f.Size
            g.CharacterFormatting.Bold = f.Bold
            g.CharacterFormatting.Italic = f.Italic
            g.CharacterFormatting.Underline = f.Underline
            g.CharacterFormatting.Color = f.Color
            If Not st.IsCharacterStyle Then
                Dim p = st.EffectiveParagraph()
                If p.FirstLineIndentation.HasValue Then g.ParagraphFormatting.FirstLineIndentation = TwipEx.FromCentimeter(p.FirstLineIndentation.Value).Valeur
                If p.LeftIndentation.HasValue Then g.ParagraphFormatting.LeftIndentation = TwipEx.FromCentimeter(p.LeftIndentation.Value).Valeur
                If p.Alignment.HasValue Then g.ParagraphFormatting.Alignment = CType(CInt(p.Alignment.Value), AlignmentKind)
            End If
            If UseLinkedStyles AndAlso g.Name <> "Normal" Then g.BasedOn = feuille.GetStyle("Normal")
            Return g
        End Function

        ''' <summary>
        ''' Le style RTF du style d'une clause : le même style, sinon celui de ce nom dans la feuille
        ''' chargée, puis dans la feuille de référence, sinon Normal.
        ''' </summary>
        Private Function GroupeDe(ByVal st As AglaeStyle) As StyleGroup
            If st IsNot Nothing Then
                If _groupes.ContainsKey(st) Then Return _groupes(st)
                Dim meme = If(_styleSheet?.GetStyle(st.Name), _referenceStyleSheet?.GetStyle(st.Name))
                If meme IsNot Nothing Then Return Groupe(meme)
            End If
            Dim normal = _styleSheet?.GetStyle("Normal")
            Return If(normal Is Nothing, _rtf.Header.StyleSheet.BuiltInStyles.Normal, Groupe(normal))
        End Function

        Private Function Section() As DocumentGroup.SectionGroup
            Return If(_rtf.Document.Sections.LastOrDefault(), _rtf.Document.AppendSection())
        End Function

        Private Function NouveauParagraphe(ByVal format As DocumentGroup.FormattingGroup) As TextParagraph
            Dim p As New TextParagraph(format)
            Section().Paragraphs.Add(p)
            For Each nom In _signetsEnAttente
                p.Elements.Add(New DocumentGroup.BookmarkElement(nom, True))
            Next
            _signetsEnAttente.Clear()
            Return p
        End Function

        ''' <summary>Le signet commence avec le prochain paragraphe ajouté.</summary>
        Public Sub BeginBookmark(ByVal name As String)
            _signetsEnAttente.Add(name)
        End Sub

        ''' <summary>Le signet finit avec le dernier paragraphe de texte ajouté (il n'est pas écrit si rien n'a été ajouté depuis son début).</summary>
        Public Sub EndBookmark(ByVal name As String)
            If _signetsEnAttente.Remove(name) Then Return
            Dim p = _rtf.Document.Sections.SelectMany(Function(s) s.Paragraphs).OfType(Of TextParagraph).LastOrDefault()
            If p Is Nothing Then p = NouveauParagraphe(New DocumentGroup.FormattingGroup(GroupeDe(Nothing)))
            p.Elements.Add(New DocumentGroup.BookmarkElement(name, False))
        End Sub

        ''' <summary>Un saut de section : ce qui suit est dans une nouvelle section.</summary>
        Public Sub AppendSection()
            Section()
            _rtf.Document.AppendSection()
        End Sub

        ''' <summary>Ajoute un paragraphe de ce texte, en Normal, masqué (marque de fin comprise) si <paramref name="hidden"/>.</summary>
        Public Sub AppendText(ByVal text As String, ByVal hidden As Boolean)
            Dim f As New DocumentGroup.FormattingGroup(GroupeDe(Nothing))
            If hidden Then f.CharacterFormatting.Visible = False
            NouveauParagraphe(f).Elements.Add(New DocumentGroup.TextElement(text, f.Copy()))
        End Sub

        Public Sub AppendRichText(ByVal subTitle As String, ByVal footNote As String, ByVal text As IReadOnlyRichText(Of BasicTextStyle),
                                  ByVal idCallback As VariableIdCallback, ByVal uriCallback As VariableUriCallback(Of BasicTextStyle),
                                  ByVal evaluationCallback As VariableEvaluationCallback(Of BasicTextStyle), ByVal context As ContextEvaluation)
            AppendRichText(subTitle, footNote, text, If(idCallback Is Nothing, Nothing, New IdProvider(idCallback)), uriCallback, evaluationCallback, context)
        End Sub

        ''' <summary>
        ''' Ajoute une clause : son sous-titre et sa note s'ils ne sont pas Nothing, puis ses
        ''' paragraphes. Chaque variable prend l'identifiant, la cible et la valeur que donnent les
        ''' rappels (à défaut : son nom, "monlien.doc" et son texte par défaut). Le contexte est
        ''' interrogé pour chaque variable : "variable.fisc" = "oui" garde le texte par défaut (la
        ''' valeur viendra du calcul), "variable.nom" = "oui" la met en gras, et une variable
        ''' "variable.tele@cte" d'un document "document.tele@ctable" prend le style de variable
        ''' télé@cte. Sans texte (Nothing), seuls le sous-titre et la note sont ajoutés, dans un
        ''' paragraphe masqué.
        ''' </summary>
        Public Sub AppendRichText(ByVal subTitle As String, ByVal footNote As String, ByVal text As IReadOnlyRichText(Of BasicTextStyle),
                                  ByVal idProvider As IVariableIdProvider, ByVal uriCallback As VariableUriCallback(Of BasicTextStyle),
                                  ByVal evaluationCallback As VariableEvaluationCallback(Of BasicTextStyle), ByVal context As ContextEvaluation)
            Dim tete As New List(Of DocumentGroup.InlineElement)
            Dim masque As New DocumentGroup.FormattingGroup(GroupeDe(Nothing))
            masque.CharacterFormatting.Visible = False
            If subTitle IsNot Nothing Then
                Dim f = masque.Copy()
                f.CharacterFormatting.Visible = _visibleSubTitles
                tete.Add(New DocumentGroup.FieldElement("ADDIN " & subTitle & " \* MERGEFORMAT", f))
                tete.Add(New DocumentGroup.FieldElement(Nothing, f))
            End If
            If footNote IsNot Nothing Then
                Dim f = masque.Copy()
                f.CharacterFormatting.Visible = _visibleFootNotes
                f.CharacterFormatting.Color = Color.Red
                tete.Add(New DocumentGroup.TextElement(footNote, f))
            End If

            If text Is Nothing OrElse text.Paragraphs.Count = 0 Then
                NouveauParagraphe(masque).Elements.AddRange(tete)
                Return
            End If
            For Each para In text.Paragraphs
                Dim p = NouveauParagraphe(New DocumentGroup.FormattingGroup(GroupeDe(para.Style?.Style)))
                p.Elements.AddRange(tete)
                tete.Clear()
                For Each e In para.Elements
                    Dim v = TryCast(e, IVariable(Of BasicTextStyle))
                    If v Is Nothing Then
                        p.Elements.Add(New DocumentGroup.TextElement(DirectCast(e, TextRun(Of BasicTextStyle)).Text, FormatTexte(p, e.Style, Nothing)))
                    Else
                        p = AppendVariable(p, v, e.Style, text, idProvider, uriCallback, evaluationCallback, context)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' La mise en forme d'un texte du paragraphe <paramref name="p"/> : le style du
        ''' paragraphe, puis (jusqu'au niveau de styles combinés de la feuille) son style de
        ''' caractère, puis ses attributs directs.
        ''' </summary>
        Private Function FormatTexte(ByVal p As TextParagraph, ByVal style As BasicTextStyle, ByVal styleCaractere As AglaeStyle) As DocumentGroup.FormattingGroup
            Dim f As New DocumentGroup.FormattingGroup(p.LeadingFormat.Style)
            Dim c = f.CharacterFormatting
            If style?.Style IsNot Nothing AndAlso style.Style.IsCharacterStyle Then styleCaractere = style.Style
            If styleCaractere IsNot Nothing AndAlso If(_styleSheet?.MaxLevelCombinedStyles, 1) >= 2 Then
                Dim g = GroupeDe(styleCaractere)
                c.CompleteFrom(g.CharacterFormatting)
            End If
            If style IsNot Nothing Then
                If style.Bold Then c.Bold = True
                If style.Italic Then c.Italic = True
                If style.Underline Then c.Underline = True
                If Not style.Visible Then c.Visible = False
            End If
            Return f
        End Function

        Private Function AppendVariable(ByVal p As TextParagraph, ByVal v As IVariable(Of BasicTextStyle), ByVal style As BasicTextStyle, ByVal text As IReadOnlyRichText(Of BasicTextStyle),
                                        ByVal idProvider As IVariableIdProvider, ByVal uriCallback As VariableUriCallback(Of BasicTextStyle),
                                        ByVal evaluationCallback As VariableEvaluationCallback(Of BasicTextStyle), ByVal context As ContextEvaluation) As TextParagraph
            Dim id As String = If(idProvider?.GetVariableId(v.Name), v.Name)
            Dim cible As Uri = uriCallback?.Invoke(v)
            Dim oui = Function(question As String, nom As String) context IsNot Nothing AndAlso context(question, text, nom) = "oui"
            Dim styleVariable As AglaeStyle = If(oui("document.tele@ctable", Nothing) AndAlso oui("variable.tele@cte", v.Name),
                                                 PelvimexStyleSheet.VariableTeleacte, PelvimexStyleSheet.Variable)
            styleVariable = If(_styleSheet?.GetStyle(styleVariable.Name), styleVariable)
            Dim fVar = FormatTexte(p, style, styleVariable)
            If oui("variable.nom", v.Name) Then fVar.CharacterFormatting.Bold = True
            If Not v.Visible Then fVar.CharacterFormatting.Visible = False
            Dim fMarque = FormatTexte(p, Nothing, Nothing)
            fMarque.CharacterFormatting.Visible = _visibleMarkers

            p.Elements.Add(New DocumentGroup.TextElement("[" & id & "]", fMarque))
            p.Elements.Add(New DocumentGroup.FieldElement("HYPERLINK """ & If(cible?.OriginalString, "monlien.doc") & """ \o """ & id & """", fVar))
            If evaluationCallback Is Nothing OrElse oui("variable.fisc", v.Name) Then
                p.Elements.Add(New DocumentGroup.TextElement(If(RichTextToTextConverter.ToText(v.Content).Value, ""), fVar.Copy()))
            Else
                p = AppendValeur(p, evaluationCallback(v.Name, v.Content), fVar)
            End If
            p.Elements.Add(New DocumentGroup.FieldElement(Nothing, fVar))
            p.Elements.Add(New DocumentGroup.TextElement("[" & id & "]", fMarque.Copy()))
            Return p
        End Function

        ''' <summary>
        ''' Ajoute la valeur d'une variable : son premier paragraphe à la suite de
        ''' <paramref name="p"/>, les suivants et ses tableaux après lui ; ses textes prennent la
        ''' mise en forme de la variable pour ce qu'ils ne fixent pas. Rend le paragraphe où la
        ''' suite s'écrit.
        ''' </summary>
        Private Function AppendValeur(ByVal p As TextParagraph, ByVal valeur As RichTextFormat, ByVal fVar As DocumentGroup.FormattingGroup) As TextParagraph
            If valeur Is Nothing Then Return p
            Dim hote = p.LeadingFormat
            Dim courant As TextParagraph = p
            Dim paragraphes = valeur.Document.Sections.SelectMany(Function(s) s.Paragraphs).ToList()
            For i = 0 To paragraphes.Count - 1
                Dim tp = TryCast(paragraphes(i), TextParagraph)
                If tp Is Nothing Then
                    Section().Paragraphs.Add(paragraphes(i))
                    courant = Nothing
                    Continue For
                End If
                If i > 0 OrElse courant Is Nothing Then
                    Dim f = tp.LeadingFormat.Copy()
                    f.Style = If(_rtf.Header.StyleSheet.GetStyle(f.Style?.Name), hote.Style)
                    courant = NouveauParagraphe(f)
                End If
                For Each e In tp.Elements
                    Dim te = TryCast(e, DocumentGroup.TextElement)
                    If te Is Nothing Then
                        courant.Elements.Add(e)
                    Else
                        Dim f = te.Format.Copy()
                        f.Style = courant.LeadingFormat.Style
                        f.CharacterFormatting.CompleteFrom(fVar.CharacterFormatting)
                        courant.Elements.Add(New DocumentGroup.TextElement(te.Value, f))
                    End If
                Next
            Next
            Return If(courant, NouveauParagraphe(hote.Copy()))
        End Function

        ''' <summary>Le document assemblé depuis le dernier appel ; le convertisseur recommence un document vide.</summary>
        Public Function Convert() As RichTextFormat
            Dim r = _rtf
            Reset()
            Return r
        End Function

        Private Class IdProvider
            Implements IVariableIdProvider

            Private ReadOnly _callback As VariableIdCallback

            Public Sub New(ByVal callback As VariableIdCallback)
                _callback = callback
            End Sub

            Public Function GetVariableId(ByVal variableName As String) As String Implements IVariableIdProvider.GetVariableId
                Return _callback(variableName)
            End Function
        End Class

    End Class

End Namespace
