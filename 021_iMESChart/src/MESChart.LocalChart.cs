/*
 * Two static file helpers for MESChart. One writes a string to a path as UTF-8, creating the
 * folder first. The other deletes a path after a half-second pause and ignores any error. Its
 * object parameter fits the ParameterizedThreadStart and WaitCallback signatures.
 */
using iMESChart.Option;
using System;
using System.Runtime.Remoting.Messaging;
using iMESChart.Grid;
using iMESChart.Drawing;
using System.Threading;
using System.IO;
using iMESChart.Tools;
using System.Text;
using iMESChart.Renders;
using System.Drawing.Imaging;
using iMESChart.Drawing.Charts;

namespace iMESChart
{
    public partial class MESChart
    {
        private static void CreateFile(string body, string filepath)
        {
            if (!Directory.Exists(Path.GetDirectoryName(filepath)))
                Directory.CreateDirectory(Path.GetDirectoryName(filepath));

            // false overwrites any existing file; Encoding.UTF8 makes the writer put a byte order
            // mark at the start.
            using (StreamWriter sw = new StreamWriter(filepath, false, Encoding.UTF8))
            {
                sw.Write(body);
            }
        }

        private static void DeleteFile(object obj)
        {
            try
            {
                System.Threading.Thread.Sleep(500);
                // obj.ToString() is taken as the path; a null obj throws inside the try and is
                // swallowed like any other error.
                if (File.Exists(obj.ToString()))
                    File.Delete(obj.ToString());
            }
            catch (Exception)
            {
            }
        }
    }
}
