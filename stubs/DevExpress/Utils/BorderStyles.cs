// Stand-in for DevExpress.Utils' BorderStyles: the border styles of the editors (RaoVB's RichEdit
// controls), with the values the programs use. RichEditControl draws them as WinForms borders.
namespace DevExpress.XtraEditors.Controls
{
    public enum BorderStyles { Default, Simple }
}
