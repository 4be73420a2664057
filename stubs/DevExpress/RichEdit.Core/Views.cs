// Stand-in for DevExpress.RichEdit.Core's views and ruler options (DevExpress.XtraRichEdit): the
// members RaoVB calls. The RichEditControl of DevExpress.XtraRichEdit shows its document in a
// page-based view.
namespace DevExpress.XtraRichEdit
{
    public enum RichEditRulerVisibility { Auto, Visible, Hidden }

    public abstract class RichEditView
    {
        /// <summary>The zoom level, 1 being 100 %.</summary>
        public float ZoomFactor { get; set; } = 1;
    }

    public abstract class PageBasedRichEditView : RichEditView
    {
        /// <summary>How many pages the document takes.</summary>
        public abstract int PageCount { get; }
    }

    public class RulerOptions
    {
        public RichEditRulerVisibility Visibility { get; set; }
    }
}
