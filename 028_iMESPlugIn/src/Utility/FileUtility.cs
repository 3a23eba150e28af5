/*
 * Provides file helpers through a lazily created singleton behind IFileUtility: reading and
 * writing whole text files, creating the folders a file path needs, clearing a folder's files and
 * deleting a file with retries. WriteFile calls MakeDirectory first and silently does nothing when
 * the folders cannot be made. Text is handled line by line, in UTF-8 unless another encoding is
 * given.
 */
using System;
using System.Linq;
using System.Text;
using System.IO;
using System.Threading;

namespace iMESPlugIn.Utility
{
    public interface IFileUtility
    {
        string ReadFile(string paramFilePath);
        string ReadFile(string paramFilePath, Encoding paramEncoding);
        void WriteFile(string paramFilePath, string paramWriteContent);
        void WriteFile(string paramFilePath, string paramWriteContent, Encoding paramEncoding);
        Boolean MakeDirectory(string paramFolderPath);
        void DropDirectoryAllFile(string paramPath);
        void DeleteFile(string paramFilePath);
    }

    public class FileUtility : IFileUtility
    {
        #region 參數區
        private static IFileUtility UtilityInstance = null;
        private static Object LockObject = typeof(FileUtility);
        #endregion

        #region 額外方法區
        private FileUtility() { }

        public static IFileUtility GetInstance()
        {
            if (UtilityInstance == null)
            {
                lock (LockObject)
                {
                    if (UtilityInstance == null)
                    {
                        UtilityInstance = new FileUtility();
                    }
                }
            }

            return UtilityInstance;
        }
        #endregion

        public string ReadFile(string paramFilePath)
        {
            return ReadFile(paramFilePath, System.Text.Encoding.GetEncoding("UTF-8"));
        }

        public string ReadFile(string paramFilePath, System.Text.Encoding paramEncoder)
        {
            System.IO.StreamReader sr = null;
            System.Text.StringBuilder sbReadContent = null;

            try
            {
                sbReadContent = new System.Text.StringBuilder();

                if (File.Exists(paramFilePath) == false)
                {
                    // A missing file returns null rather than an empty string.
                    return null;
                }

                sr = new System.IO.StreamReader(paramFilePath, paramEncoder);
                // Reading line by line with AppendLine converts line endings to
                // Environment.NewLine and always adds one after the last line, so a file holding
                // "a", a break and "b" reads as "a", newline, "b", newline.
                while (sr.Peek() >= 0)
                {
                    sbReadContent.AppendLine(sr.ReadLine());
                }

                return sbReadContent.ToString();
            }
            finally
            {
                if (sr != null)
                {
                    sr.Close();
                    sr.Dispose();
                }
                sr = null;
            }
        }

        public void WriteFile(string paramFilePath, string paramWriteContent)
        {
            WriteFile(paramFilePath, paramWriteContent, System.Text.Encoding.GetEncoding("UTF-8"));
        }

        public void WriteFile(string paramFilePath, string paramWriteContent, System.Text.Encoding paramEncoder)
        {
            System.IO.StreamWriter sw = null;
            string[] wirte_line = null;

            try
            {
                // MakeDirectory receives the file path and creates only its parent folders; when
                // it fails, the write is skipped without an error.
                if (MakeDirectory(paramFilePath) == false)
                {
                    return;
                }

                if (System.IO.File.Exists(paramFilePath) == false)
                {
                    sw = System.IO.File.CreateText(paramFilePath);
                    sw.Close();
                    sw.Dispose();
                    sw = null;
                }

                // Append is false, so any existing content is overwritten.
                sw = new System.IO.StreamWriter(paramFilePath, false, paramEncoder);

                // Content is split on '\n' and each piece is written with the writer's line
                // terminator, so the file always ends with a line break; a '\r' before a '\n'
                // stays in its piece.
                wirte_line = paramWriteContent.Split('\n');

                for (int line_num = 0; line_num <= (wirte_line.Count() - 1); line_num++)
                {
                    sw.WriteLine(wirte_line[line_num]);
                    sw.Flush();
                }
            }
            finally
            {
                if (sw != null)
                {
                    sw.Close();
                    sw.Dispose();
                }
                sw = null;
                wirte_line = null;
            }
        }

        public Boolean MakeDirectory(string paramFolderPath)
        {
            bool exist_folder = false;
            StringBuilder sbAbsolutPath = null;
            string[] folder_list = null;

            try
            {
                sbAbsolutPath = new StringBuilder();
                // Only backslashes split the path, and the last segment is treated as the file
                // name and never created. For example, "C:\a\b\f.json" checks and creates "C:\",
                // "C:\a\" and "C:\a\b\" in turn. A path with no backslash creates nothing and
                // returns true.
                folder_list = paramFolderPath.Split('\\');

                for (int folder_id = 0; folder_id < folder_list.Length - 1; folder_id++)
                {
                    sbAbsolutPath.Append(folder_list[folder_id] + "\\");
                    if (System.IO.Directory.Exists(sbAbsolutPath.ToString()) == false)
                    {
                        System.IO.Directory.CreateDirectory(sbAbsolutPath.ToString());
                    }
                }

                // This is set only after every folder exists, so any of the caught exceptions
                // leaves it false.
                exist_folder = true;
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
            catch (UnauthorizedAccessException)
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
                folder_list = null;
                sbAbsolutPath = null;
            }
            return exist_folder;
        }

        public void DropDirectoryAllFile(string paramPath)
        {
            DirectoryInfo File_Folders = new DirectoryInfo(paramPath);

            if (!Directory.Exists(paramPath))
            {
                return;
            }

            File_Folders = new DirectoryInfo(paramPath);
            // Only files directly in the folder are deleted; subfolders and their files are left
            // alone, and a file that cannot be deleted is skipped.
            if (File_Folders.GetFiles().GetLength(0) < 1)
            {
                return;
            }

            foreach (FileInfo file in File_Folders.GetFiles())
            {
                try
                {
                    file.Delete();
                }
                catch (Exception)
                {
                    //Do nothing
                }
            }
        }

        public void DeleteFile(string paramFilePath)
        {
            int i = 0;

            while(true)
            {
                try
                {
                    if (File.Exists(paramFilePath))
                    {
                        File.Delete(paramFilePath);
                    }

                    break;
                }
                catch (Exception ex)
                {
                    // Each failure waits 100 ms, and the third failed attempt rethrows, so there
                    // are at most three tries; a missing file is not an error.
                    Thread.Sleep(100);
                    i++;
                    if (i < 3) continue;
                    else throw ex;
                }
            }
        }
    }
}
