/*
 * Machine helpers behind a lazily created singleton. They read the host name and addresses from
 * DNS, find, start and kill processes by name or id, schedule a restart or shutdown through
 * shutdown.exe, and pin a window on top with the user32 SetWindowPos call. The instance holds no
 * state of its own.
 */
using System;
using System.Linq;
using System.Net;
using System.Windows.Forms;
using System.Diagnostics;
using System.Runtime.InteropServices;

namespace velvaNex.Base.ProjectBase.Utility
{
    public class ComputerUtility
    {
        #region Const
        /// <summary>
        /// These are SetWindowPos flags: keep the current size, keep the current position, and show
        /// the window.
        /// </summary>
        private const uint SWP_NOSIZE = 0x0001;
        private const uint SWP_NOMOVE = 0x0002;
        private const uint SWP_SHOWWINDOW = 0x0040;
        #endregion

        #region Field
        private static ComputerUtility UtilityInstance = null;
        private static object UtilityLock = typeof(ComputerUtility);
        /// <summary>
        /// Passing -1 as the insert-after handle places the window above all non-topmost windows.
        /// </summary>
        private static readonly IntPtr HWND_TOPMOST = new IntPtr(-1);
        #endregion

        #region DllImport 
        [DllImport("user32.dll", EntryPoint = "SetWindowPos")]
        static extern bool SetWindowPos(IntPtr hWnd, IntPtr hWndInsertAfter, int X, int Y, int cx, int cy, uint uFlags);
        #endregion

        #region Constructor
        private ComputerUtility()
        {

        }
        #endregion

        #region Function
        /// <summary>
        /// 取得實例
        /// </summary>
        /// <returns></returns>
        public static ComputerUtility GetInstance()
        {
            // The null check is repeated inside the lock, so two threads that both saw null create
            // only one instance.
            if (UtilityInstance == null)
            {
                lock (UtilityLock)
                {
                    //再次確認
                    if (UtilityInstance == null)
                    {
                        UtilityInstance = new ComputerUtility();
                    }
                }
            }
            return UtilityInstance;
        }
        /// <summary>
        /// 獲取本機IP
        /// </summary>
        /// <returns></returns>
        public string GetLocalHostIP()
        { 
            // With no match text and IPv6 excluded, this returns the first address that DNS lists.
            return GetLocalHostIP("", true);
        }
        /// <summary>
        /// 獲取本機IP
        /// </summary>
        /// <returns></returns>
        public string GetLocalHostIP(string paramMatchIP, bool paramExclusionIPV6 = true)
        {
            string rString = "";
            IPAddress[] _IPAddress = null;
            try
            {
                rString = "";
                // An address counts as IPv6 when its text contains a colon. With exclusion off,
                // every address is kept.
                _IPAddress = Dns.GetHostAddresses(Dns.GetHostName())
                                .Where(x => paramExclusionIPV6 == true ?
                                            x.ToString().IndexOf(':') < 0 :
                                            true).ToArray();
                if ((_IPAddress.Length != 0))
                {
                    // With empty match text, or only one address, the first address is returned
                    // even if it does not match. Otherwise the first address whose text contains
                    // paramMatchIP is returned.
                    if (paramMatchIP == "" || _IPAddress.Length == 1)
                        rString += _IPAddress[0].ToString();
                    else
                    {
                        for (int i = 0; i <= _IPAddress.Length - 1; i++)
                        {
                            if (_IPAddress[i].ToString().Contains(paramMatchIP))
                            {
                                rString += _IPAddress[i].ToString();
                                break;
                            }
                        }
                    }
                }
            }
            catch
            {
                throw;
            }
            finally
            {
                _IPAddress = null;
            }
            // If nothing matches, the result is "". ToUpper only affects the hex letters of IPv6
            // addresses.
            return rString.Trim().ToUpper();
        }
        /// <summary>
        /// 获取所有本地IP
        /// </summary>
        /// <returns></returns>
        public string[] GetAllLocalHostIP(bool paramExclusionIPV6 = true)
        {
            string[] rString = null;
            IPAddress[] _IPAddress = null;
            try
            {
                _IPAddress = Dns.GetHostAddresses(Dns.GetHostName())
                               .Where(x => paramExclusionIPV6 == true ?
                                         x.ToString().IndexOf(':') < 0 :
                                         true).ToArray();
                // Returns null, not an empty array, when no address passes the filter.
                if (_IPAddress == null || _IPAddress.GetLength(0) <= 0) return null;

                rString = _IPAddress.Select(x => x.ToString()).ToArray();
            }
            catch
            {
                throw;
            }
            finally
            {
                _IPAddress = null;
            }
            return rString;
        }
        /// <summary>
        /// 獲取工作站名稱
        /// </summary>
        /// <returns></returns>
        public string GetWorkStationName()
        {
            return (Dns.GetHostName());
        }
        /// <summary>
        /// 關閉應用程式
        /// </summary>
        /// <returns></returns>
        public void CloseAppclication()
        {
            // Kills every process whose name contains Application.ProductName, which can include
            // this process and others with longer names.
            foreach (Process WinProcess in Process.GetProcesses())
            {
                if (WinProcess.ProcessName.Contains(Application.ProductName))
                {
                    WinProcess.Kill();
                }
            }
        }
        /// <summary>
        /// 關閉任務
        /// </summary>
        /// <returns></returns>
        public void KillProcess(string paramName)
        {
            foreach (Process WinProcess in Process.GetProcesses())
            {
                // The match is a case-insensitive substring check, and every matching process is
                // killed.
                if (WinProcess.ProcessName.ToLower().Contains(paramName.ToLower()))
                {
                    WinProcess.Kill();
                }
            }
        }
        /// <summary>
        /// 關閉任務
        /// </summary>
        /// <returns></returns>
        public void KillProcess(int paramProcessId)
        {
            foreach (Process WinProcess in Process.GetProcesses())
            {
                if (WinProcess.Id == paramProcessId)
                {
                    WinProcess.Kill();
                    // Process ids are unique among running processes, so the loop stops at the
                    // first match.
                    break;
                }                
            }
        }
        /// <summary>
        /// 获取当前任务
        /// </summary>
        /// <returns></returns>
        public Process GetCurrentProcess()
        {
            return Process.GetCurrentProcess();
        }
        /// <summary>
        /// 根据ID获取任务
        /// </summary>
        /// <param name="paramProcessId">任务Id</param>
        /// <returns></returns>
        public Process GetProcessById(int paramProcessId)
        {
            
            foreach (Process WinProcess in Process.GetProcesses())
            {
                if (WinProcess.Id == paramProcessId)
                {
                    return WinProcess;
                }
            }
            return null;
        }
        /// <summary>
        /// 根据名字获取任务
        /// </summary>
        /// <param name="paramProcessName">任务名字</param>
        /// <returns></returns>
        public Process GetProcessByName(string paramProcessName)
        {
            foreach (Process WinProcess in Process.GetProcesses())
            {
                // The match is a case-sensitive substring check. The first process in enumeration
                // order is returned, or null if none matches.
                if (WinProcess.ProcessName.Contains(paramProcessName))
                {
                    return WinProcess;
                }
            }
            return null;

        }
        /// <summary>
        /// 启动进程
        /// </summary>
        /// <param name="paramName">EXE检程路径和名字</param>
        /// <param name="paramArgs">启动传入的参数</param>
        /// <returns></returns>
        public Process StartProcess(string paramName, string paramArgs)
        {
            Process thisProcess = new Process();
            try
            {
                thisProcess.StartInfo.FileName = paramName;
                thisProcess.StartInfo.Arguments = (paramArgs == null) ? null : paramArgs;

                thisProcess.Start();
                return thisProcess;
            }
            catch (Exception ex)
            {
                String text = this.GetType().FullName + @".StartProcess";
                // A failed start is logged and null is returned, so callers must check for null.
                velvaNex.Base.ProjectBase.Utility.LogHandler.GetInstance("").HandleExceptionLog(text, ex);
            }
            return null;
        }
        /// <summary>
        /// 用shutdown命令重启
        /// </summary>
        /// <param name="paramMin"></param>
        public void Reboot(int paramMin)
        {
            // The minutes are converted to seconds, for example 5 gives "/r /t 300".
            StartProcess("shutdown.exe", "/r /t " + (paramMin * 60));
        }
        /// <summary>
        /// 用shutdown命令关机
        /// </summary>
        /// <param name="paramMin"></param>
        public void Shutdown(int paramMin)
        {
            // /f forces applications to close, /s shuts the machine down, and /t sets the delay in
            // seconds, e.g. 2 minutes gives 120.
            StartProcess("shutdown.exe", "/f /s /t " + (paramMin * 60));

        }
        /// <summary>
        /// 屏幕保持最上层显示
        /// </summary>
        public void SetWindowsStayTop(Process paramProcess)
        {
            IntPtr handle = paramProcess.MainWindowHandle;
            // Because of NOMOVE and NOSIZE, the zero position and size are ignored, and only the
            // z-order changes.
            SetWindowPos(handle, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOMOVE | SWP_NOSIZE | SWP_SHOWWINDOW);
        }
        #endregion
    }
}
