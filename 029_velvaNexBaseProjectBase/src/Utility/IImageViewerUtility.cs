/*
 * Declares copying a bitmap to the clipboard and converting an image into a byte array.
 */
namespace velvaNex.Base.ProjectBase.Utility
{
    using System.Drawing;

    public interface IImageViewerUtility
    {
        void CopyImage2Clipboard(Bitmap paramBmp);
        byte[] ConvertImageToByteArray(Image paramImage);
    }
}
