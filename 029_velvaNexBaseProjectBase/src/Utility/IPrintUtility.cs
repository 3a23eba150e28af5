/*
 * Declares capturing a form's screen image into a Bitmap passed by ref.
 */
namespace velvaNex.Base.ProjectBase.Utility
{
    using System.Drawing;
    using System.Windows.Forms;

    public interface IPrintUtility
    {
        void CaptureScreen(Form paramPrintForm, ref Bitmap paramBitmap);
    }
}
