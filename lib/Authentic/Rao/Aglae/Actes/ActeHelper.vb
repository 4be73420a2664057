Imports Authentic.Rao.IO.Text.RichText
Imports Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup
Imports Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup

Namespace Authentic.Rao.Aglae.Actes

    ''' <summary>
    ''' Les parties d'un acte Aglaé construites depuis les fichiers de données de l'acte.
    ''' </summary>
    Public Module ActeHelper

        ''' <summary>Largeurs (twips) des colonnes du tableau du mobilier : la désignation, la valeur.</summary>
        Private Const cLargeurDesignation As Integer = 6500
        Private Const cLargeurValeur As Integer = 2500

        ''' <summary>
        ''' Ajoute à la fin de la dernière section le tableau du mobilier (mobilier.csv) : une ligne encadrée par élément,
        ''' {désignation, valeur}, la valeur suivie de " €" (la cellule reste vide sans valeur) ; la ligne TOTAL en gras.
        ''' </summary>
        Public Sub AppendTableauMobilierV700(ByVal rtf As RichTextFormat, ByVal lignes As String()())
            Dim lSection As SectionGroup = If(rtf.Document.Sections.LastOrDefault(), rtf.Document.AppendSection())
            Dim lTableau As TableParagraph = lSection.AppendTableParagraph()
            For Each lLigne As String() In lignes
                Dim lRang As TableParagraph.Row = lTableau.AppendRow()
                Dim lTotal As Boolean = lLigne(0).Trim().ToUpperInvariant() = "TOTAL"
                AjouterCellule(lRang, lLigne(0), cLargeurDesignation, ParagraphFormattingGroup.AlignmentKind.Left, lTotal)
                AjouterCellule(lRang, If(lLigne(1) <> "", lLigne(1) & " €", ""), cLargeurValeur, ParagraphFormattingGroup.AlignmentKind.Right, lTotal)
            Next
        End Sub

        Private Sub AjouterCellule(ByVal pRang As TableParagraph.Row, ByVal pTexte As String, ByVal pLargeur As Integer,
                                   ByVal pAlignement As ParagraphFormattingGroup.AlignmentKind, ByVal pGras As Boolean)
            Dim lCellule As TableParagraph.Cell = pRang.AppendCell()
            Dim lFormat As TableParagraph.CellFormattingGroup = lCellule.CellFormat.Copy()
            lFormat.Width = pLargeur
            lFormat.TopBorder = New Border(Border.LineKind.SingleLine, Nothing)
            lFormat.LeftBorder = New Border(Border.LineKind.SingleLine, Nothing)
            lFormat.BottomBorder = New Border(Border.LineKind.SingleLine, Nothing)
            lFormat.RightBorder = New Border(Border.LineKind.SingleLine, Nothing)
            lCellule.CellFormat = lFormat
            Dim lTexte As FormattingGroup = lCellule.LeadingFormat.Copy()
            lTexte.ParagraphFormatting.Alignment = pAlignement
            If pGras Then lTexte.CharacterFormatting.Bold = True
            lCellule.LeadingFormat = lTexte
            lCellule.AppendText(pTexte)
        End Sub

    End Module

End Namespace
