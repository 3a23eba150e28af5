/*
 * Provides the single PluginManager_BR instance, which manages ICommonPlugin implementations found
 * in the plugin\BusinessRule folder under the application base directory and registered in that
 * folder's ControlInfo.json.
 */
using Newtonsoft.Json;
using System;
using iMESPlugIn.Utility;
using iMESCIO.PIO.Plugin;

namespace iMESPlugIn.Plugin
{
    public class PluginManager_BR : APluginManager
    {        
        #region 額外方法
        private PluginManager_BR() : base(typeof(ICommonPlugin)) { }

        public static PluginManager_BR GetInstance()
        {
            // Double-checked locking creates the instance once, even under concurrent calls; the
            // base constructor loads the saved registrations at that moment.
            if (ObjectInstance == null)
            {
                lock (LockObject)
                {
                    if (ObjectInstance == null)
                    {
                        ObjectInstance = new PluginManager_BR();
                    }
                }
            }

            return ObjectInstance;
        }
        #endregion

        #region 參數區
        private static PluginManager_BR ObjectInstance = null;
        private static Object LockObject = typeof(PluginManager_BR);

        override public string AssemblyPath
        {
            get
            {
                return AppDomain.CurrentDomain.BaseDirectory + @"\plugin\BusinessRule\";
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
