/*
 * File helpers exposed through IFileUtility and one lazily created shared instance. They read and
 * append text files, create parent folders, delete files, and render a DataTable as an Excel
 * workbook in memory. WriteFile calls MakeDirectory to build every folder on the path before it
 * opens the file. The instance holds no state of its own, so each method works only on its
 * arguments.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using System.Data;

namespace velvaNex.Base.ProjectBase.Utility
{
    /// <summary>
    /// 檔案工具
    /// </summary>
    public class FileUtility : IFileUtility
    {
        /// <summary>
        /// 設置單例檔案工具
        /// </summary>
        private static IFileUtility UtilityInstance = null;
        /// <summary>
        /// 設置線程LOCK專用參數
        /// </summary>
        private static object UtilityLock = typeof(FileUtility);

        /// <summary>
        /// 檔案工具新建子
        /// </summary>
        private FileUtility()
        {
        }

        /// <summary>
        /// 取得單例物件
        /// </summary>
        /// <returns></returns>
        public static IFileUtility GetInstance()
        {
            // The static lock keeps concurrent first calls from creating two instances.
            lock (UtilityLock)
            {
                if (UtilityInstance == null)
                {
                    UtilityInstance = new FileUtility();
                }
                return UtilityInstance;
            }
        }

        /// <summary>
        /// 讀取檔案
        /// </summary>
        /// <param name="paramFilePath">實體檔案路徑</param>
        /// <returns>檔案內容</returns>
        public string ReadFile(string paramFilePath)
        {
            // UTF-8 is the default encoding.
            return ReadFile(paramFilePath, Encoding.GetEncoding("UTF-8"));
        }

        /// <summary>
        /// 讀取檔案
        /// </summary>
        /// <param name="paramFilePath">實體檔案路徑</param>
        /// <param name="paramEncoder">設置編碼器類型</param>
        /// <returns>檔案內容</returns>
        public string ReadFile(string paramFilePath, Encoding paramEncoder)
        {
            StreamReader ReadTarget = null;
            StringBuilder tempContentString = new StringBuilder();
            try
            {
                // A missing file returns null rather than an empty string.
                if (!File.Exists(paramFilePath))
                    return null;
                ReadTarget = new StreamReader(paramFilePath, paramEncoder);
                while (!(ReadTarget.Peek() < 0))
                {
                    // Lines are joined again with the platform newline, and one is added after the
                    // last line. So "a\r\nb" reads back as "a", newline, "b", newline, and an
                    // empty file gives an empty string.
                    tempContentString.AppendLine(ReadTarget.ReadLine());
                }
                return tempContentString.ToString();
            }
            finally
            {
                if (ReadTarget != null)
                {
                    ReadTarget.Close();
                    ReadTarget.Dispose();
                }
                ReadTarget = null;
            }
        }

        /// <summary>
        /// 寫入檔案
        /// </summary>
        /// <param name="paramFilePath">實體檔案路徑</param>
        /// <param name="paramWriteContent">寫入內容</param>
        public void WriteFile(string paramFilePath, string paramWriteContent)
        {
            WriteFile(paramFilePath, paramWriteContent, Encoding.GetEncoding("UTF-8"));
        }

        /// <summary>
        /// 寫入檔案
        /// </summary>
        /// <param name="paramFilePath">實體檔案路徑</param>
        /// <param name="paramWriteContent">寫入內容</param>
        /// <param name="paramEncoder">設置編碼器類型</param>
        public void WriteFile(string paramFilePath, string paramWriteContent, Encoding paramEncoder)
        {
            StreamWriter WriteTarget = null;
            string[] WriteContent = null;
            try
            {
                // Parent folders are created first; if that fails, nothing is written and the
                // failure is raised.
                if (!MakeDirectory(paramFilePath))
                    throw new IOException("The folder of " + paramFilePath + " cannot be created.");
                // This first open only creates the file if it is absent, or opens it for
                // appending, and closes it at once. The actual write follows with the chosen
                // encoding.
                if (!File.Exists(paramFilePath))
                    WriteTarget = File.CreateText(paramFilePath);
                else
                    WriteTarget = File.AppendText(paramFilePath);
                WriteTarget.Close();
                WriteTarget.Dispose();
                WriteTarget = null;

                // The true argument appends, so existing content is kept and the new text goes
                // after it.
                WriteTarget = new StreamWriter(paramFilePath, true, paramEncoder);
                // Each piece split on '\n' is written with WriteLine, which adds a newline after
                // every piece, including the last. So "a\nb" is written as "a", newline, "b",
                // newline. With "\r\n" input, each piece keeps its trailing '\r'.
                WriteContent = paramWriteContent.Split('\n');

                for (int Index = 0; !(Index > WriteContent.Count() - 1); Index++)
                {
                    WriteTarget.WriteLine(WriteContent[Index]);
                    // Flushing after every line pushes each line to the file before the next one
                    // is written.
                    WriteTarget.Flush();
                }
            }
            finally
            {
                if (WriteTarget != null)
                {
                    WriteTarget.Close();
                    WriteTarget.Dispose();
                }
                WriteTarget = null;
                WriteContent = null;
            }
        }

        /// <summary>
        /// 建立目錄
        /// </summary>
        /// <param name="paramFolderPath">實體檔案路徑</param>
        /// <returns>執行結果</returns>
        public bool MakeDirectory(string paramFolderPath)
        {
            //返回結果
            bool Result = false;

            StringBuilder tempPath = new StringBuilder();
            // Backslashes and slashes separate folders. The last segment is treated as a file name
            // and is not created: "C:\a\b\f.txt" creates "C:\", "C:\a\" and "C:\a\b\".
            string[] PathString = paramFolderPath.Split('\\', '/');

            try
            {
                //倒數第二起開始取得路徑
                for (int Index = 0; Index < PathString.Length - 1; Index++)
                {
                    // Each step adds the next segment plus the platform separator. A path that
                    // starts with a separator has an empty first segment, so the first folder
                    // checked is the bare separator.
                    tempPath.Append(PathString[Index] + Path.DirectorySeparatorChar);
                    if (!Directory.Exists(tempPath.ToString()))
                        Directory.CreateDirectory(tempPath.ToString());

                }
                // Reached only when every folder already exists or was created. Any of the
                // exceptions caught below skips this line, and the method returns false without
                // rethrowing.
                Result = true;
            }
            catch (PathTooLongException)
            {
            }
            catch (DirectoryNotFoundException)
            {
            }
            catch (IOException)
            {
            }
            catch (System.UnauthorizedAccessException)
            {
            }
            catch (ArgumentNullException)
            {
            }
            catch (ArgumentException)
            {
            }
            catch (NotSupportedException)
            {
            }
            finally
            {
                PathString = null;
                tempPath = null;
            }

            return Result;
        }

        /// <summary>
        /// 刪除目錄下所有檔案
        /// </summary>
        /// <param name="paramPath">目錄路徑</param>
        public void DropDirectoryAllFile(string paramPath)
        {
            //目錄資訊
            DirectoryInfo DisplayDir = new DirectoryInfo(paramPath);
            // A missing folder returns quietly.
            if (!Directory.Exists(paramPath))
                return;
            DisplayDir = new DirectoryInfo(paramPath);
            if (!(DisplayDir.GetFiles().GetLength(0) > 0))
                return;

            // Only files directly in the folder are deleted, and subfolders keep their contents. A
            // file that fails to delete is skipped.
            foreach (FileInfo FileName in DisplayDir.GetFiles())
            {
                try
                {
                    FileName.Delete();
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// 刪除檔案
        /// </summary>
        /// <param name="paramFilePath">檔案路徑</param>
        public void DeleteFile(string paramFilePath)
        {
            int Counter = 0;
            // Up to three attempts are made, 100 ms apart. The first two failures retry, and the
            // third failure is thrown to the caller. A file that does not exist counts as success.
            do
            {
                try
                {
                    if (File.Exists(paramFilePath))
                        File.Delete(paramFilePath);
                }
                catch (Exception Ex)
                {
                    System.Threading.Thread.Sleep(100);
                    Counter++;
                    if (Counter >= 3)
                        throw Ex;
                    continue;
                }
                break;
            } while (true);
        }

        /// <summary>
        /// 以Excel的方式輸出DataTable資料表
        /// </summary>
        /// <param name="paramExportTable">輸出資料表</param>
        /// <returns>Excel Stream</returns>
        public MemoryStream RenderDataTableToExcel(DataTable paramExportTable)
        {
            MemoryStream ExcelStream = new MemoryStream();
            // HSSFWorkbook writes the binary .xls format.
            HSSFWorkbook Workbook = new HSSFWorkbook();
            HSSFSheet Sheet = (HSSFSheet)Workbook.CreateSheet();

            HSSFRow headerRow = (HSSFRow)Sheet.CreateRow(0);
            var rowIndex = 1;

            // handling header.
            foreach (DataColumn column in paramExportTable.Columns)
            {
                // Each header column gets its own style, centered with text wrapping.
                HSSFCellStyle HederStyle = (HSSFCellStyle)Workbook.CreateCellStyle();
                HederStyle.WrapText = true;
                HederStyle.VerticalAlignment = VerticalAlignment.Center;
                HederStyle.Alignment = HorizontalAlignment.Center;

                // Header cells go into row 0 at their column ordinal, and data rows start at row
                // 1.
                headerRow.CreateCell(column.Ordinal).SetCellValue(column.ColumnName);
                headerRow.Cells[headerRow.Cells.Count - 1].CellStyle = HederStyle;
            }

            // handling value.
            HSSFCellStyle DataStyle = (HSSFCellStyle)Workbook.CreateCellStyle();
            // One style object is shared by every data cell.
            DataStyle.FillForegroundColor = 39;
            foreach (DataRow _row in paramExportTable.Rows)
            {
                HSSFRow dataRow = (HSSFRow)Sheet.CreateRow(rowIndex);
                foreach (DataColumn column in paramExportTable.Columns)
                {
                    ICell DataCell = dataRow.CreateCell(column.Ordinal);
                    DataCell.CellStyle = DataStyle;
                    // Every value is written as text through ToString, so numbers and dates become
                    // string cells and DBNull becomes an empty string.
                    DataCell.SetCellValue(_row[column].ToString());
                }
                rowIndex++;
            }
            //輸出Excel 記憶體資料串流
            Workbook.Write(ExcelStream);
            ExcelStream.Flush();
            // The position is reset to 0 so the caller can read the workbook from the start.
            // Disposing the stream is left to the caller.
            ExcelStream.Position = 0;

            Sheet = null;
            headerRow = null;
            Workbook = null;
            return ExcelStream;
        }
    }
}
