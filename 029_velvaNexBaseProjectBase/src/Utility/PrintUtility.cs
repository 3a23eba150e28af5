/*
 * Copies the on-screen pixels of a Windows Forms form into a new Bitmap through the GDI BitBlt
 * function. It is exposed as a single shared instance typed as IPrintUtility.
 */
using velvaNex.Base.ProjectBase.ProjectException;
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Timers;
using System.Windows.Forms;

namespace velvaNex.Base.ProjectBase.Utility
{
    public class PrintUtility : IPrintUtility
    {
        private static IPrintUtility UtilityInstance = null;
        private static object UtilityLock = typeof(PrintUtility);

        #region GDI32.DLL
        [DllImport("gdi32.dll")]
        private static extern int BitBlt(IntPtr hdcDest, int nXDest, int nYDest, int nWidth, int nHeight, IntPtr hdcSrc, int nXSrc, int nYSrc, int dwRop);
        #endregion

        #region Constructor
        /// <summary>
        /// 預設建構子
        /// </summary>
        private PrintUtility() { }
        #endregion

        #region Static Method
        /// <summary>
        /// 透過Singleton取得實體
        /// </summary>
        /// <returns>IPrintUtility</returns>
        public static IPrintUtility GetInstance()
        {
            lock (UtilityLock)
            {
                if (UtilityInstance == null)
                {
                    UtilityInstance = new PrintUtility();
                }
                return UtilityInstance;
            }
        }
        #endregion

        #region Members

        #region Printer Methods

        #region Capture Screen
        /// <summary>
        /// Replaces paramBitmap with a new bitmap the size of the form's Width and Height, created
        /// from the form's Graphics; the caller owns the result.
        /// </summary>
        public void CaptureScreen(Form paramPrintForm, ref Bitmap paramBitmap)
        {
            Graphics MyGraphics = paramPrintForm.CreateGraphics();
            Graphics TempGraphics = null;

            paramBitmap = new Bitmap(paramPrintForm.Width, paramPrintForm.Height, MyGraphics);
            TempGraphics = Graphics.FromImage((Image)paramBitmap);
            // Both device contexts are taken before the copy and released right after it, since a
            // Graphics cannot be drawn on while its HDC is held.
            IntPtr DC1 = MyGraphics.GetHdc();
            IntPtr DC2 = TempGraphics.GetHdc();
            // Copies the full width and height from the form's origin to the bitmap's origin; the
            // raster operation is passed as a literal, and the return value is not checked.
            BitBlt(DC2, 0, 0, paramPrintForm.Width, paramPrintForm.Height, DC1, 0, 0, 13369376);
            MyGraphics.ReleaseHdc(DC1);
            TempGraphics.ReleaseHdc(DC2);
        }
        #endregion

        #endregion

        #endregion
    }
}
