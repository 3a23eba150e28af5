/*
 * Declares reading and writing text files with optional encoding, creating folders, deleting
 * files, and rendering a DataTable to an Excel stream.
 */
namespace velvaNex.Base.ProjectBase.Utility
{
    using System.Data;
    using System.IO;
    using System.Text;

    public interface IFileUtility
    {
        string ReadFile(string paramFilePath);

        string ReadFile(string paramFilePath, Encoding paramEncoding);

        void WriteFile(string paramFilePath, string paramWriteContent);

        void WriteFile(string paramFilePath, string paramWriteContent, Encoding paramEncoding);

        bool MakeDirectory(string paramFolderPath);

        void DropDirectoryAllFile(string paramPath);

        void DeleteFile(string paramFilePath);

        /// <summary>
        /// Returns the workbook as a MemoryStream rather than writing it to a file.
        /// </summary>
        MemoryStream RenderDataTableToExcel(DataTable paramExportTable);
    }
}
