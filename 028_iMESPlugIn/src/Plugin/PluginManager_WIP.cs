/*
 * A lazily created singleton that tracks the ICommonPlugin implementations found in the plugin\WIP
 * folder under the application base directory, registered in that folder's ControlInfo.json.
 */
using System;
using iMESCIO.PIO.Plugin;

namespace iMESPlugIn.Plugin
{
    public class PluginManager_WIP : APluginManager
    {
        #region 額外方法
        private PluginManager_WIP() : base(typeof(ICommonPlugin)) { }

        public static PluginManager_WIP GetInstance()
        {
            // The instance is created once under the lock, and the private constructor keeps other
            // code from creating more.
            if (ObjectInstance == null)
            {
                lock (LockObject)
                {
                    if (ObjectInstance == null)
                    {
                        ObjectInstance = new PluginManager_WIP();
                    }
                }
            }

            return ObjectInstance;
        }
        #endregion

        #region 參數區
        private static PluginManager_WIP ObjectInstance = null;
        private static Object LockObject = typeof(PluginManager_WIP);

        override public string AssemblyPath
        {
            get
            {
                return AppDomain.CurrentDomain.BaseDirectory + @"\plugin\WIP\";
            }
        }

        override public string IocDefinitionFile
        {
            get
            {
                return "ControlInfo.json";
            }
        }
        #endregion
    }
}
