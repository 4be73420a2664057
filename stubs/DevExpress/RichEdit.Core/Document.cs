// Stand-in for DevExpress.RichEdit.Core's document API (DevExpress.XtraRichEdit.API.Native): the
// members RaoVB calls on a RichEditControl's document. A position is a character offset in the
// document's text; DevExpress.XtraRichEdit's RichEditControl implements Document.
namespace DevExpress.XtraRichEdit.API.Native
{
    public enum ParagraphAlignment { Left, Right, Center, Justify }
    public enum ParagraphFirstLineIndent { None, Indented }
    /// <summary>KeepSourceFormatting keeps the inserted text's styles; MatchDestinationFormatting (the default) drops them.</summary>
    public enum InsertOptions { KeepSourceFormatting, MatchDestinationFormatting }

    public interface DocumentPosition
    {
        int ToInt();
    }

    public interface DocumentRange
    {
        DocumentPosition Start { get; }
        DocumentPosition End { get; }
        int Length { get; }
    }

    public interface CharacterPropertiesBase
    {
        string FontName { get; set; }
        float? FontSize { get; set; }
    }

    public interface ParagraphPropertiesBase
    {
        ParagraphAlignment? Alignment { get; set; }
        ParagraphFirstLineIndent? FirstLineIndentType { get; set; }
    }

    public interface Document
    {
        /// <summary>The whole document.</summary>
        DocumentRange Range { get; }
        DocumentRange Selection { get; set; }
        DocumentPosition CaretPosition { get; set; }
        string RtfText { get; set; }
        CharacterPropertiesBase DefaultCharacterProperties { get; }
        ParagraphPropertiesBase DefaultParagraphProperties { get; }
        DocumentRange CreateRange(DocumentPosition start, int length);
        DocumentRange InsertRtfText(DocumentPosition pos, string rtfText);
        DocumentRange InsertRtfText(DocumentPosition pos, string rtfText, InsertOptions insertOptions);
        string GetRtfText(DocumentRange range);
        void Delete(DocumentRange range);
        void BeginUpdate();
        void EndUpdate();
    }
}
