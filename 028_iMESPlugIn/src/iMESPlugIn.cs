/*
 * Defines the shared data types: the plugin registration record saved as JSON, the entry point
 * that chooses between BeforeExecut and AfterExecut, and the result that a plugin run reports.
 */
using Newtonsoft.Json;
using System;
using System.Reflection;
using Microsoft.VisualBasic;
using System.Deployment.Application;
using iMESPlugIn.Plugin;
using iMESPlugIn.Utility;
using iMESPlugIn.Adapter;
using iMESCIO.PIO.Plugin;

namespace iMESPlugIn
{
    public class IoCControl
    {
        #region 參數區
        public string Identification { get; set; } 
        public string Assembly { get; set; }
        public string AssemblyPath { get; set; }
        public string Class { get; set; }
        public string Method { get; set; }
        /// <summary>
        /// Null for adapter definitions; for plugins, the DLL's last access time, used to pick the
        /// newest provider of an identification.
        /// </summary>
        public DateTime? LastAccessTime { get; set; }
        public Boolean IsMaintain { get; set; } = false;
        #endregion
    }

    public enum EntryPoint
    {
        Start,
        End
    }

    public enum ExecuteResult
    {
        Normal,
        Cancel,
        Error,
        NotExecute = 99
    }

    public class HandleResult
    {
        public ExecuteResult ExecuteStatus { get; set; }
        public Object ReturnValue { get; set; } = null;
        public Boolean IsError { get; set; } = false;
        public Exception Exception { get; set; } = null;
    }
}
