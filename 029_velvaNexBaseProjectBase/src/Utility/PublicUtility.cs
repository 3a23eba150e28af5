/*
 * Collects shared helpers behind one lazily created instance: static login and project properties,
 * and thin wrappers over ComputerUtility for host and process data. It also provides console and
 * process-log output gated by the MessageLevel setting, DataTable and DataSet export to XML, and
 * string measuring, padding and cutting by Encoding.Default bytes. There are also grid column
 * readers, file and folder helpers, numeric checks, and conversions between images, byte arrays
 * and comma-separated byte strings. AppendTextToFile, which LogHandler calls for data-link logs,
 * serializes writers by locking on the instance. Dispose only drops the stored instance, so the
 * next GetInstance builds a new one.
 */
using velvaNex.Base.ProjectBase.ProjectConfig;
using velvaNex.Base.ProjectBase.ProjectException;
using velvaNex.Base.ProjectBase.ProjectException.PGSQL;
using System;
using System.Configuration;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Web.UI.WebControls;

using WinFormapp = System.Windows.Forms;

namespace velvaNex.Base.ProjectBase.Utility
{
    public class PublicUtility : IDisposable
    {
        private static PublicUtility UtilityInstance = null;
        private static object UtilityLock = typeof(PublicUtility);

        public static Boolean StartProjectFlag { get; set; }

        /// <summary>
        /// 登入者帳號
        /// </summary>
        public static string LoginUser { get; set; }

        /// <summary>
        /// 登入者帳號姓名
        /// </summary>
        public static string LoginUserName { get; set; }

        /// <summary>
        /// These login properties are static, so one value is shared by every caller in the
        /// application domain, not held per instance.
        /// </summary>
        public static string LoginGroupSid { get; set; }

        public static string LoginGroupId { get; set; }


        private static string _ProjectName = "";
        /// <summary>
        /// While the backing field is empty, each read retries the ModelName app setting; once a
        /// non-empty value is stored, it is returned without further lookups. Assigning "" brings
        /// back the lazy lookup.
        /// </summary>
        public static string ProjectName
        {
            get
            {
                if (_ProjectName == "" && ConfigurationManager.AppSettings["ModelName"] != null)
                    _ProjectName = ConfigurationManager.AppSettings["ModelName"];

                return _ProjectName;
            }
            set
            {
                _ProjectName = value;
            }
        }

        public static string DatetimeFormat { get; set; }
        public static string TagInfo { get; set; }
        #region Constructor
        /// <summary>
        /// 預設建構子
        /// </summary>
        private PublicUtility() { }
        #endregion

        #region Static Method
        /// <summary>
        /// 透過Singleton取得實體
        /// </summary>
        /// <returns>PublicUtility</returns>
        public static PublicUtility GetInstance()
        {
            // Double-checked creation. The outer test skips the lock once an instance exists, and
            // the inner test stops two threads that both passed the outer test from creating two
            // instances.
            if (UtilityInstance == null)
            {
                lock (UtilityLock)
                {
                    if (UtilityInstance == null)
                    {
                        UtilityInstance = new PublicUtility();
                    }
                }
            }
            return UtilityInstance;
        }
        #endregion

        #region Members

        #region Local Host Infomation
        /// <summary>
        /// 取得本機的IP，優先取得IPV4
        /// </summary>
        /// <returns></returns>
        public string GetLocalHostIP()
        {
            // An empty match IP and IPv6 exclusion are the defaults passed on.
            return ComputerUtility.GetInstance().GetLocalHostIP("", true);
        }

        /// <summary>
        /// 取得本機的IP
        /// </summary>
        /// <param name="paramMatchIP">欲比對的ip</param>
        /// <param name="paramExclusionIPV6">是否只取IPV4，true 代表排除ipv6，false代表ipv4 與 ipv 6</param>
        /// <returns></returns>
        public string GetLocalHostIP(string paramMatchIP, bool paramExclusionIPV6 = true)
        {
            return ComputerUtility.GetInstance().GetLocalHostIP(paramMatchIP, paramExclusionIPV6);
        }

        /// <summary>
        /// 取得所有的IP列表
        /// </summary>
        /// <param name="paramExclusionIPV6"></param>
        /// <returns></returns>
        public string[] GetAllLocalHostIP(bool paramExclusionIPV6 = true)
        {
            return ComputerUtility.GetInstance().GetAllLocalHostIP(paramExclusionIPV6);
        }

        /// <summary>
        /// 取得目前電腦名稱
        /// </summary>
        /// <returns></returns>
        public string GetWorkStationName()
        {
            return ComputerUtility.GetInstance().GetWorkStationName();
        }

        /// <summary>
        /// 關閉本應用程式
        /// </summary>
        public void CloseAppclication()
        {
            ComputerUtility.GetInstance().CloseAppclication();
        }

        /// <summary>
        /// 強制關閉Process
        /// </summary>
        /// <param name="paramName">程序名稱</param>
        public void KillProcess(string paramName)
        {
            ComputerUtility.GetInstance().KillProcess(paramName);
        }

        /// <summary>
        /// 強制關閉Process
        /// </summary>
        /// <param name="paramProcessId">程序ID</param>
        public void KillProcess(int paramProcessId)
        {
            ComputerUtility.GetInstance().KillProcess(paramProcessId);
        }

        /// <summary>
        /// 取得當前應用程式
        /// </summary>
        /// <returns></returns>
        public Process GetCurrentProcess()
        {
            return ComputerUtility.GetInstance().GetCurrentProcess();
        }

        /// <summary>
        /// 透過Process Id取得Process
        /// </summary>
        /// <param name="paramProcessId">程序ID</param>
        /// <returns></returns>
        public Process GetProcessById(int paramProcessId)
        {
            return ComputerUtility.GetInstance().GetProcessById(paramProcessId);
        }

        /// <summary>
        /// 透過Process Name取得Process
        /// </summary>
        /// <param name="paramProcessName">程序名稱</param>
        /// <returns></returns>
        public Process GetProcessByName(string paramProcessName)
        {
            return ComputerUtility.GetInstance().GetProcessByName(paramProcessName);
        }
        #endregion

        #region Console Out put
        /// <summary>
        /// 輸出訊息及時間等資訊
        /// </summary>
        /// <param name="paramLevel"></param>
        /// <param name="paramMessage"></param>
        /// <param name="paramValue"></param>
        public void OutputInfomation(MessageLevel paramLevel, string paramMessage, params object[] paramValue)
        {
            // The MessageLevel app setting is a threshold read with int.Parse on every call, so a
            // missing or non-numeric setting throws here. With the setting 2, a level whose
            // integer value is 3 goes to the process log and one with value 1 does not.
            if ((int.Parse(ConfigurationManager.AppSettings["MessageLevel"])) <= (Convert.ToInt32(paramLevel)))
            {
                // The text is formatted here with paramValue, and HandleProcessLog adds its own
                // timestamp and thread id, so each file entry carries two timestamps.
                LogHandler.GetInstance().HandleProcessLog(string.Format(DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss.fffff") + "-" +
                                                                        System.Threading.Thread.CurrentThread.ManagedThreadId + "-" + paramLevel.ToString().ToUpper() + "::" +
                                                                        paramMessage, paramValue));
            }

            // The console line is written at every level, whatever the threshold;
            // Console.WriteLine applies paramValue to placeholders in paramMessage.
            Console.WriteLine(DateTime.Now.ToString("yyyy.MM.dd HH:mm:ss.fffff") + "-" + System.Threading.Thread.CurrentThread.ManagedThreadId + "-" + paramLevel.ToString().ToUpper() + "::" + paramMessage, paramValue);
        }
        #endregion

        #region Export DataSource To Excel
        /// <summary>
        /// 將DataTable資料輸出成Excel，且自動開啟Excel (Xml)
        /// </summary>
        /// <param name="paramDataSource">來源DataTable</param>
        /// <param name="paramOutPutPath">輸出路徑(檔名需為*.xml)</param>
        public void ExportToExcel(ref System.Data.DataTable paramDataSource, string paramOutPutPath)
        {
            // The table is copied because a DataTable can belong to only one DataSet. Copying
            // leaves the caller's table out of the temporary set.
            System.Data.DataSet MyDataSet = new System.Data.DataSet();

            if (paramDataSource == null)
                throw new ExceptionNullReference("並未將物件參可實例，傳入的DataSource不能為NULL");

            try
            {
                MyDataSet.Tables.Add(paramDataSource.Copy());
                ExportToExcel(ref MyDataSet, paramOutPutPath);
            }
            finally
            {
                // Clears and disposes only the temporary set and its copied table; the caller's
                // table is not touched.
                ClearDataSet(ref MyDataSet);
            }
        }

        /// <summary>
        /// 將DataSet資料輸出成Excel，且自動開啟Excel (Xml)
        /// </summary>
        /// <param name="paramDataSource">來源DataSource</param>
        /// <param name="paramOutPutPath">輸出路徑(檔名需為*.xml)</param>
        public void ExportToExcel(ref System.Data.DataSet paramDataSource, string paramOutPutPath)
        {
            if (paramDataSource == null)
                throw new ExceptionNullReference("並未將物件參可實例，傳入的DataSource不能為NULL");

            if (paramDataSource.Tables.Count == 0)
                throw new ExceptionNullReference("並未將物件參可實例，傳入的DataSource中不得沒有Table");

            // WriteXml writes the whole DataSet as XML to the given path, replacing any existing
            // file. Process.Start then opens that file with whatever program the system associates
            // with its extension.
            paramDataSource.WriteXml(paramOutPutPath);
            Process.Start(paramOutPutPath);
        }
        #endregion

        #region String

        /// <summary>
        /// 透過current encode page比較轉成byte，判斷指定字串是否長於指定數量byte
        /// </summary>
        /// <param name="paramSourceString">來源字串</param>
        /// <param name="paramCheckLength">比較的byte長度</param>
        /// <returns>是否長於比較的byte長度</returns>
        public bool CheckByteLength(string paramSourceString, int paramCheckLength)
        {
            // Returns true when the byte count is at least the limit, so equal counts also return
            // true. Example: "AB" with a limit of 2 gives 2 bytes and true. In a double-byte code
            // page, each CJK character counts as 2.
            byte[] MyByteData = System.Text.Encoding.Default.GetBytes(paramSourceString);

            //當長度大於等於指定長度
            if (MyByteData.Length >= paramCheckLength)
            {
                return true;
            }
            else
                return false;
        }

        /// <summary>
        /// 透過current encode page比較轉成byte，判斷指定字串長度
        /// </summary>
        /// <param name="paramSourceString">來源字串</param>
        /// <returns>來源字串的byte長度</returns>
        public int GetStringToByteLength(string paramSourceString)
        {
            // Counts bytes, not characters, in the system default code page.
            byte[] MyByteData = System.Text.Encoding.Default.GetBytes(paramSourceString);
            return MyByteData.Length;
        }

        /// <summary>
        /// 透過byte長度填補字串至指定byte(靠左邊填補)
        /// </summary>
        /// <param name="paramSource">來源字串</param>
        /// <param name="paramLength">填補指定的byte長度</param>
        /// <param name="paramPaddingChar">需填補的字元</param>
        /// <returns>靠右邊填補字串</returns>
        public string PadRightByte(string paramSource, int paramLength, char paramPaddingChar)
        {
            // The input is trimmed first. If it already has paramLength or more bytes, only the
            // first paramLength bytes are decoded, and the cut can fall inside a multi-byte
            // character. Otherwise the padding character is appended once per missing byte.
            // Example: "AB", 5, '0' gives "AB000".
            string Return = "";
            byte[] MyByteData = null;
            int PaddingCount = 0;

            if (paramSource == null)
                throw new ExceptionNullReference("並未將物件參考實例!");

            try
            {
                MyByteData = System.Text.Encoding.Default.GetBytes(paramSource.Trim());
                if (MyByteData.Length >= paramLength) //實際byte length不小於或等於paramLength，直接回傳
                    Return = System.Text.Encoding.Default.GetString(MyByteData, 0, paramLength);
                else //若byte length小於就使用PadRigth進4行補滿
                {
                    // The padding count is in characters, so a padding character that encodes to
                    // more than one byte makes the result longer than paramLength bytes.
                    PaddingCount = paramLength - MyByteData.Length;
                    Return = System.Text.Encoding.Default.GetString(MyByteData) + "".PadRight(PaddingCount, paramPaddingChar);
                }
            }
            finally
            {
                PaddingCount = 0;
                MyByteData = null;
            }
            return Return;
        }

        /// <summary>
        /// 透過byte長度填補字串至指定byte(靠右邊填補)
        /// </summary>
        /// <param name="paramSource">來源字串</param>
        /// <param name="paramLength">填補指定的byte長度</param>
        /// <param name="paramPaddingChar">需填補的字元</param>
        /// <returns>靠左邊填補字串</returns>
        public string PadLeftByte(string paramSource, int paramLength, char paramPaddingChar)
        {
            // Follows the same trimming, cutting and counting rules as PadRightByte, but the
            // padding goes in front: "AB", 5, '0' gives "000AB".
            string Return = "";
            byte[] MyByteData = null;
            int PaddingCount = 0;

            if (paramSource == null)
                throw new ExceptionNullReference("並未將物件參考實例!");

            try
            {
                MyByteData = System.Text.Encoding.Default.GetBytes(paramSource.Trim());
                if (MyByteData.Length >= paramLength) //實際byte length不小於或等於paramLength，直接回傳
                    Return = System.Text.Encoding.Default.GetString(MyByteData, 0, paramLength);
                else //若byte length小於就使用PadRigth進4行補滿
                {
                    PaddingCount = paramLength - MyByteData.Length;
                    Return = "".PadLeft(PaddingCount, paramPaddingChar) + System.Text.Encoding.Default.GetString(MyByteData);
                }
            }
            finally
            {
                PaddingCount = 0;
                MyByteData = null;
            }
            return Return;
        }

        /// <summary>
        /// 透過byte項目截取字串
        /// </summary>
        /// <param name="paramSource">來源字串</param>
        /// <param name="paramIndex">截取的起始index數</param>
        /// <param name="paramLength">截取長度</param>
        /// <returns></returns>
        public string SubStringByte(string paramSource, int paramIndex, int paramLength)
        {
            // Index and length are each checked against the total byte count, but not their sum.
            // An index plus length past the end, or a negative value, reaches GetString and throws
            // its own ArgumentOutOfRangeException. Example: "ABCDE", 1, 3 gives "BCD".
            string Return = "";
            byte[] MyByte = null;

            if (paramSource == null)
                throw new ExceptionNullReference("並未將物件參考實例!");

            MyByte = System.Text.Encoding.Default.GetBytes(paramSource);
            if (MyByte.Length < paramIndex)
                throw new ExceptionArgumentOutOfRange("Index 加上 length 指示不在這個實例中的位置。-或- Index 或 length 小於零。");
            if (MyByte.Length < paramLength)
                throw new ExceptionArgumentOutOfRange("Index 加上 length 指示不在這個實例中的位置。-或- Index 或 length 小於零。");

            try
            {
                Return = System.Text.Encoding.Default.GetString(MyByte, paramIndex, paramLength);
            }
            finally
            {
                MyByte = null;
            }
            return Return;
        }

        /// <summary>
        /// 透過byte提取字串
        /// </summary>
        /// <param name="paramSource">來源字串</param>
        /// <param name="paramIndex">截取的起始index數</param>
        /// <returns>透過byte提取字串</returns>
        public string SubStringByte(string paramSource, int paramIndex)
        {
            if (paramSource == null)
                throw new ExceptionNullReference("並未將物件參考實例!");

            // The length is the total byte count minus the index, so "ABCDE" with index 2 gives
            // "CDE".
            return SubStringByte(paramSource, paramIndex, System.Text.Encoding.Default.GetBytes(paramSource).Length - paramIndex);
        }

        /// <summary>
        /// 轉成String Hax
        /// </summary>
        /// <param name="paramSource">來源字串</param>
        /// <returns>轉成String Hax</returns>
        public string ToHaxValue(string paramSource)
        {
            // Each character becomes its two hex digits: Uri.HexEscape yields %XX, and the percent
            // sign is removed, so "AB" gives "4142". HexEscape accepts only characters up to 0xFF
            // and throws for anything above.
            string ReturnValue = "";

            if (paramSource != "")
            {
                for (int i = 0; i <= paramSource.Length - 1; i++)
                {
                    ReturnValue += Uri.HexEscape(char.Parse(paramSource.Substring(i, 1))).Replace("%", "");
                }
            }

            return ReturnValue;
        }

        /// <summary>
        /// 檢查物件內容，轉成字串物件
        /// </summary>
        /// <param name="paramData">內容物件</param>
        /// <returns>字串物件</returns>
        public string MaterializationData(string paramData)
        {
            // Turns null into "" and returns any other value unchanged.
            if (paramData == null)
                return "";
            else
                return paramData;
        }
        #endregion

        #region GridView
        /// <summary>
        /// Only the first column whose header text matches exactly is changed. It must be a
        /// BoundField, or the cast throws. A format such as yyyy/MM/dd becomes the pattern
        /// {0:yyyy/MM/dd}; with no match nothing happens.
        /// </summary>
        public void FormatGrivViewDateColumn(ref GridView paramGridView, string paramHeaderText, string paramFormatString)
        {
            var TempColumns = paramGridView.Columns
                                        .Cast<DataControlField>()
                                        .Where(Column => Column.HeaderText == paramHeaderText)
                                        .ToList();
            if (TempColumns != null && TempColumns.Count > 0)
                ((BoundField)TempColumns[0]).DataFormatString = "{0:" + paramFormatString + "}";
        }
        #endregion

        #region 取得欄位值
        public string GetColumnValue(DataRow paramSource, string paramColumnName)
        {
            return GetColumnValue(paramSource, paramColumnName, "");
        }

        public string GetColumnValue(DataRow paramSource, string paramColumnName, string paramDefaultValue)
        {
            // Null and DBNull both give the default. The DataRow indexer throws for an unknown
            // column name, so the default does not cover a missing column.
            if (paramSource[paramColumnName] == null || paramSource[paramColumnName] == DBNull.Value)
                return paramDefaultValue;
            else
                return paramSource[paramColumnName].ToString();
        }


        /// <summary>
        /// A missing cell, or a null or DBNull value, returns paramDefaultValue. A non-empty
        /// paramFormat is applied through string.Format, so the value 3.14159 with N2 gives "3.14".
        /// </summary>
        public string GetGridColumnValue(WinFormapp.DataGridViewRow paramSource, string paramColumnName, string paramDefaultValue = "", string paramFormat = "")
        {
            if (paramSource.Cells[paramColumnName] == null)
                return paramDefaultValue;
            else if (paramSource.Cells[paramColumnName].Value == null || paramSource.Cells[paramColumnName].Value == DBNull.Value)
                return paramDefaultValue;
            else if (paramFormat == "")
                return paramSource.Cells[paramColumnName].Value.ToString();
            else
                return string.Format("{0:" + paramFormat + "}", paramSource.Cells[paramColumnName].Value);
        }
        #endregion

        #region Public Tool Methods

        #region Dispose
        /// <summary>
        /// 解構類別
        /// </summary>
        public void Dispose()
        {
            // Only the static reference is cleared: existing references keep working, and the next
            // GetInstance creates a new instance.
            UtilityInstance = null;
        }
        #endregion

        #region DataTable
        /// <summary>
        /// 清除DataTable，並將Object值為NULL
        /// </summary>
        /// <param name="paramTable">DataTable</param>
        public void ClearDataTable(ref System.Data.DataTable paramTable)
        {
            // Passing by ref lets the caller's own variable end up null after the table is cleared
            // and disposed.
            if (paramTable != null)
            {
                paramTable.Clear();
                paramTable.Dispose();
            }
            paramTable = null;
        }

        /// <summary>
        /// 清除DataTable，並給予New的DataTable
        /// </summary>
        /// <param name="paramTable">DataTable</param>
        public void ResetDataTable(ref System.Data.DataTable paramTable)
        {
            // The old table is disposed, not reused; the caller's variable receives a new empty
            // DataTable.
            ClearDataTable(ref paramTable);
            paramTable = new DataTable();
        }
        #endregion

        #region DataSet
        /// <summary>
        /// 清除DataSet，並將Object值為NULL
        /// </summary>
        /// <param name="paramDataSet">DataSet</param>
        public void ClearDataSet(ref System.Data.DataSet paramDataSet)
        {
            if (paramDataSet != null)
            {
                paramDataSet.Clear();
                paramDataSet.Dispose();
            }
            paramDataSet = null;
        }

        /// <summary>
        /// 清除DataSet，並給予New的DataSet
        /// </summary>
        /// <param name="paramDataSet">DataSet</param>
        public void ResetDataSet(ref System.Data.DataSet paramDataSet)
        {
            // Works like ResetDataTable, for a DataSet.
            ClearDataSet(ref paramDataSet);
            paramDataSet = new DataSet();
        }
        #endregion

        #region File Manager
        /// <summary>
        /// 清除過期資料夾內的檔案
        /// </summary>
        /// <param name="paramFolberPath">指定清除的位置</param>
        /// <param name="paramShelfLife">指定有效期間</param>
        public void ClearExpiredFile(string paramFolberPath, int paramShelfLife)
        {
            // Only files directly in the folder are checked; subfolders are left alone. A file
            // expires when its last write time plus paramShelfLife days is earlier than now. With
            // 7 days, a file written 8 days ago is deleted and one written 6 days ago is kept.
            if (!Directory.Exists(paramFolberPath))
                return;

            var TopDirectory = new DirectoryInfo(paramFolberPath);
            var TempLatest = (from x in TopDirectory.GetFiles()
                              where x.LastWriteTime.AddDays(paramShelfLife) < DateTime.Now
                              select x).ToArray();

            for (int i = TempLatest.GetLength(0) - 1; 0 <= i; i--)
            {
                try
                {
                    // A failed delete is ignored, and the loop moves on to the remaining files.
                    TempLatest[i].Delete();
                }
                catch (Exception)
                {
                    // Could not delete files for what ever reason (Maybe because they are open)
                }
            }
        }


        public void EstablishFolder(string ParamFolderPath)
        {
            string[] MyFolderPath;
            string TempPath = "";
            try
            {
                // Treats the input as a file path and creates every ancestor folder but not the
                // last segment. Example: "Log/Data/a.log" splits into Log, Data and a.log, and the
                // loop creates Log/ and then Log/Data/. A path ending in a separator has an empty
                // last segment, so all of its folders are created.
                ParamFolderPath = ParamFolderPath.Replace("/", @"\");
                MyFolderPath = ParamFolderPath.Split(@"\".ToCharArray());

                for (int i = 0; i <= MyFolderPath.Length - 2; i++)
                {
                    TempPath += MyFolderPath[i] + @"/";
                    if (!System.IO.Directory.Exists(TempPath))
                    {
                        System.IO.Directory.CreateDirectory(TempPath);
                    }
                }
            }
            finally
            {
                MyFolderPath = null;
                TempPath = null;
            }
        }

        /// <summary>
        /// 記錄LOG，可透過Append追加內容
        /// </summary>
        /// <param name="paramFileName">File Full Path</param>
        /// <param name="paramLogText">內容</param>
        public void AppendTextToFile(string paramFileName, string paramLogText)
        {
            // Locking on the instance makes appends from all threads in the process run one at a
            // time. Any other code that locks on this instance contends with them.
            System.Threading.Monitor.Enter(this);
            StreamWriter sw = null;

            try
            {
                // Creates the missing parent folders, so a new log folder does not have to exist
                // beforehand.
                EstablishFolder(paramFileName);

                // Create a file to write to if file doesn't already exists.
                if (!File.Exists(paramFileName))
                    sw = File.CreateText(paramFileName);
                else // Append existing file
                    sw = File.AppendText(paramFileName);

                // The writer is flushed and closed right after the write, so the file is not held
                // open between calls.
                if (sw != null)
                {
                    sw.Write(paramLogText);
                    sw.Flush();
                    sw.Close();
                    sw = null;
                }
            }
            catch (System.IO.DirectoryNotFoundException directoryNotFoundException)
            {
                ExceptionHandler.GetInstance().HandlerException(new Exception("找不到資料夾，File Path：" + paramFileName, directoryNotFoundException), "AppendTextToFile");
            }
            catch (System.UnauthorizedAccessException unauthorizedAccessException)
            {
                ExceptionHandler.GetInstance().HandlerException(new Exception("目前有人正在使用該檔案，File Path：" + paramFileName, unauthorizedAccessException), "AppendTextToFile");
            }
            catch (System.ArgumentException argumentException)
            {
                ExceptionHandler.GetInstance().HandlerException(new Exception("path 是長度為零的字串、只包含泛空白字元，或包含一或多個無效的字元，File Path：" + paramFileName, argumentException), "AppendTextToFile");
            }
            catch (System.IO.PathTooLongException pathTooLongException)
            {
                ExceptionHandler.GetInstance().HandlerException(new Exception("檔案名過長或是檔案路徑過長!!，File Path：" + paramFileName, pathTooLongException), "AppendTextToFile");
            }
            catch (System.NotSupportedException notSupportedException)
            {
                ExceptionHandler.GetInstance().HandlerException(new Exception("所叫用的檔案系統不支持!!，File Path：" + paramFileName, notSupportedException), "AppendTextToFile");
            }
            catch (System.IO.IOException ioException)
            {
                // IOException is caught after DirectoryNotFoundException and PathTooLongException
                // because both derive from it. C# rejects a base-type catch placed before a
                // derived one. Each failure is handed to ExceptionHandler with the path and is not
                // thrown back to the caller.
                ExceptionHandler.GetInstance().HandlerException(new Exception("資料寫入時IO發生錯誤!!，File Path：" + paramFileName, ioException), "AppendTextToFile");
            }
            catch (System.ObjectDisposedException objectDisposedException)
            {
                ExceptionHandler.GetInstance().HandlerException(new Exception("System.IO.StreamWriter 緩衝區已滿，且目前的寫入器已經關閉。 !!，File Path：" + paramFileName, objectDisposedException), "AppendTextToFile");
            }
            catch (Exception exception)
            {
                ExceptionHandler.GetInstance().HandlerException(exception, "AppendTextToFile");
            }
            finally
            {
                // Exit runs in finally, so the monitor is released even when a handler throws.
                System.Threading.Monitor.Exit(this);
            }
        }
        #endregion

        public bool VerifyNumeralValues(string paramCheckSource)
        {
            return VerifyNumeralValues(paramCheckSource, "", true);
        }

        public bool VerifyNumeralValues(string paramCheckSource, string paramExceptionChar)
        {
            return VerifyNumeralValues(paramCheckSource, paramExceptionChar, true);
        }

        /// <summary>
        /// A blank string is false. One leading "-" is dropped when paramIncludeSymbol is set,
        /// every occurrence of paramExceptionChar and every "." is removed, and each remaining
        /// character must pass Char.IsNumber. So "-12.5" passes, and "1,000" passes with "," as
        /// paramExceptionChar. Several dots such as "1.2.3" also pass. A null input throws at Trim.
        /// </summary>
        public bool VerifyNumeralValues(string paramCheckSource, string paramExceptionChar, bool paramIncludeSymbol)
        {
            bool Return = true;

            if (paramCheckSource.Trim() == "")
                return false;
            else
            {
                if (paramIncludeSymbol && paramCheckSource.Trim().Substring(0, 1) == "-")
                    paramCheckSource = paramCheckSource.Substring(1);

                if (paramExceptionChar != "")
                {
                    paramCheckSource = paramCheckSource.Replace(paramExceptionChar, "");
                }

                paramCheckSource = paramCheckSource.Replace(".", "");
                for (int i = 0; i <= paramCheckSource.Length - 1; i++)
                {
                    // Char.IsNumber accepts any Unicode numeric character, so full-width digits
                    // also count.
                    if (!Char.IsNumber(paramCheckSource, i))
                        Return = false;
                }

                return Return;
            }
        }

        public bool VerifyDoubleValues(string paramVerifyValue)
        {
            return VerifyDoubleValues(paramVerifyValue, true);
        }

        /// <summary>
        /// Applies the same sign and dot rules as VerifyNumeralValues without an exception
        /// character, and stops at the first non-numeric character. Example: "-3.5" gives true and
        /// "3a" gives false.
        /// </summary>
        public bool VerifyDoubleValues(string paramVerifyValue, bool paramIncludeSymbol)
        {
            bool Return = true;

            if (paramVerifyValue.Trim() == "")
                return false;
            else
            {
                if (paramIncludeSymbol && paramVerifyValue.Trim().Substring(0, 1) == "-")
                    paramVerifyValue = paramVerifyValue.Substring(1);

                paramVerifyValue = paramVerifyValue.Replace(".", "");

                for (int i = 0; i <= paramVerifyValue.Length - 1; i++)
                {
                    if (!Char.IsNumber(paramVerifyValue, i))
                    {
                        Return = false;
                        break;
                    }
                }

                return Return;
            }
        }




        /// <summary>
        /// 將多張圖片合併成一張圖片
        /// </summary>
        /// <param name="paramWidth">圖片寬度</param>
        /// <param name="paramHeight">圖片高度</param>
        /// <param name="paramImgs">欲合併的IMAGE陣列</param>
        /// <returns></returns>
        public System.Drawing.Image UniteImage(int paramWidth, int paramHeight, System.Drawing.Image[] paramImgs)
        {
            // Every image is drawn at the origin at its own size, in array order, so later images
            // cover earlier ones. Anything beyond paramWidth by paramHeight is clipped. The canvas
            // starts transparent.
            System.Drawing.Image Image = new System.Drawing.Bitmap(paramWidth, paramHeight);
            System.Drawing.Graphics g = System.Drawing.Graphics.FromImage((System.Drawing.Image)Image);
            g.Clear(System.Drawing.Color.Transparent);

            for (int i = 0; i <= paramImgs.GetLength(0) - 1; i++)
            {
                g.DrawImage(paramImgs[i], 0, 0, paramImgs[i].Width, paramImgs[i].Height);
            }

            return Image;
        }

        /// <summary>
        /// 將字串圖片轉成Image元件
        /// </summary>
        /// <param name="paramImageData">字串圖片[XX,XX,XX,XX,XX,XX,XX,XX]</param>
        /// <returns></returns> 
        public System.Drawing.Image ChangeByteToImage(string paramImageData)
        {
            // The byte string is parsed by GetImageByte. The MemoryStream is left open because an
            // Image made with FromStream needs its stream for as long as the image is used.
            byte[] MyImageByte = GetImageByte(paramImageData); //取得byte[]
            System.Drawing.Image image;
            System.IO.MemoryStream ms = new System.IO.MemoryStream();
            ms.Write(MyImageByte, 0, MyImageByte.Length);
            image = System.Drawing.Image.FromStream(ms);
            return image;
        }

        /// <summary>
        /// 將byte[]資料轉成Image元件
        /// </summary>
        /// <param name="paramImageData">圖片的Byte陣列資料</param>
        /// <returns>Image元件</returns>
        public System.Drawing.Image ChangeByteToImage(byte[] paramImageData)
        {
            System.Drawing.Image Image;
            System.IO.MemoryStream MyMemoryStream = new MemoryStream();

            // A null or empty array returns null instead of an image.
            if (paramImageData == null || paramImageData.Count() <= 0)
                return null;

            MyMemoryStream.Write(paramImageData, 0, paramImageData.Length); //將Byte[]資料寫入Stream中
            // The second argument tells FromStream to use any colour management data embedded in
            // the image.
            Image = System.Drawing.Image.FromStream(MyMemoryStream, true);//格式轉換成Image
            return Image;
        }

        /// <summary>
        /// 將檔名字串轉成File
        /// </summary>
        /// <param name="paramFileData">字串圖片[XX,XX,XX,XX,XX,XX,XX,XX]</param>
        /// <param name="paramOutputFilePath">欲輸出的目錄</param>
        public void ChangeByteToFile(string paramFileData, string paramOutputFilePath)
        {
            byte[] Data = GetImageByte(paramFileData); //取得byte[]
            // File.Create creates the file or overwrites it if it exists; the parent folder must
            // already exist.
            FileStream fs = System.IO.File.Create(paramOutputFilePath);
            fs.Write(Data, 0, Data.Length);
            fs.Flush();
            fs.Close();
            fs.Dispose();
            fs = null;
        }

        /// <summary>
        /// 將Byte轉成File
        /// </summary>
        /// <param name="paramFileData">檔名Byte</param>
        /// <param name="paramOutputFilePath">欲輸出的目錄</param>
        public void ChangeByteToFile(byte[] paramFileData, string paramOutputFilePath)
        {
            FileStream fs = System.IO.File.Create(paramOutputFilePath);
            fs.Write(paramFileData, 0, paramFileData.Length);
            fs.Flush();
            fs.Close();
            fs.Dispose();
            fs = null;
        }

        /// <summary>
        /// 取得指定路徑檔案位元陣列
        /// </summary>
        /// <param name="paramFilePath">檔案路徑</param>
        /// <returns>回傳檔案的byte[]陣列狀態</returns>
        public byte[] GetFileBytes(string paramFilePath)
        {
            // FileMode.Open requires the file to exist. The whole file is then read into memory by
            // FileStreamToBytes.
            FileStream MyFileStream = File.Open(paramFilePath, FileMode.Open);
            var Return = FileStreamToBytes(ref MyFileStream);
            MyFileStream.Close();
            MyFileStream.Dispose();
            MyFileStream = null;
            return Return;
        }

        /// <summary>
        /// 透過FileStream傳入並轉換成Byte[]
        /// </summary>
        /// <param name="paramFileStream"></param>
        /// <returns></returns>
        public byte[] FileStreamToBytes(ref FileStream paramFileStream)
        {
            // The array is sized from the stream length, and the length is cast to int for one
            // Read call, so only files under 2 GB fit.
            byte[] Return = new byte[paramFileStream.Length];
            paramFileStream.Read(Return, 0, (int)paramFileStream.Length);
            return Return;
        }

        /// <summary>
        /// 圖片字串轉成byte[]
        /// </summary>
        /// <param name="paramPicture">字串內容{x,x,x,x,x}</param>
        /// <returns></returns>
        public byte[] GetImageByte(string paramPicture)
        {
            // The braces are stripped, the text is split on commas, and each piece is parsed with
            // Byte.Parse, which allows surrounding spaces. Example: "{1, 2,255}" gives the bytes
            // 1, 2, 255. A value above 255 throws an OverflowException, and an empty piece, such
            // as one after a trailing comma, throws a FormatException.
            string[] ImageByte = paramPicture.Replace("{", "").Replace("}", "").Split(',');
            byte[] MyImageByte = null;
            // Resizing a null array creates a new array of the requested length.
            Array.Resize(ref MyImageByte, ImageByte.Length);
            for (int i = 0; i <= ImageByte.Length - 1; i++)
            {
                MyImageByte[i] = Byte.Parse(ImageByte[i]);
            }

            return MyImageByte;
        }

        /// <summary>
        /// Image轉成byte[]
        /// </summary>
        /// <param name="paramImage"></param>
        /// <param name="paramImageFormat">System.Drawing.Imaging.ImageFormat.Gif</param>
        /// <returns></returns>
        public byte[] ImageToByteArray(System.Drawing.Image paramImage, System.Drawing.Imaging.ImageFormat paramImageFormat)
        {
            byte[] MyByte = null;

            if (paramImage == null)
                return null;

            if (paramImageFormat == null)
                return null;

            // ToArray copies the buffer, so the bytes stay valid after the using block disposes
            // the stream.
            using (MemoryStream ms = new MemoryStream())
            {
                paramImage.Save(ms, paramImageFormat);
                MyByte = ms.ToArray();
            }
            return MyByte;
        }

        public string GetImageType(byte[] paramBytes)
        {
            // Compares the leading signature bytes in order and returns the first format that
            // matches, or null if none does. Non-short-circuit & reads every listed index, so the
            // array needs at least two bytes, and five once the ICO test is reached.
            if (paramBytes[0] == 0xFF & paramBytes[1] == 0xD8) // JPG
            {
                return "JPG";
            }
            else if (paramBytes[0] == 0x47 & paramBytes[1] == 0x49) // GIF
            {
                return "GIF";
            }
            else if (paramBytes[0] == 0x42 & paramBytes[1] == 0x4D) // BMP
            {
                return "BMP";
            }
            else if (paramBytes[0] == 0x89 & paramBytes[1] == 0x50) //PNG
            {
                return "PNG";
            }
            else if (paramBytes[0] == 0x00 & paramBytes[1] == 0x00 & paramBytes[2] == 0x01 & paramBytes[3] == 0x00 & paramBytes[4] == 0x01)//ICON
            {
                return "ICO";
            }
            //無此格式
            else
                return null;
        }

        #endregion

        #endregion
    }
}
