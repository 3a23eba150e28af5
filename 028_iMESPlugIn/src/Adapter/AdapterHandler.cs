/*
 * Loads adapter definitions from an XML setting file and invokes the configured method by
 * reflection. AdapterHandler picks the setting file location when it is constructed. On each
 * ExecAdapter call, AdapterConfigManager re-reads the file and returns the row for the
 * identification. The handler then loads the named assembly from a path built from the setting
 * file's folder, finds the class and method by case-insensitive name, and invokes the method on a
 * fresh instance. A missing file or an unknown identification returns null, while a missing class
 * or method throws.
 */
using System;
using System.Reflection;
using System.Data;
using System.IO;
using System.Deployment.Application;

namespace iMESPlugIn.Adapter
{
    public class AdapterHandler
    {
        private const string ADAPTER_DIR_NAME = @"\plugin\AdapterSetting.xml";
        private AdapterConfigManager ConfigManager = null;

        #region 建構
        public AdapterHandler()
        {
            string ConfigPath = AppDomain.CurrentDomain.BaseDirectory;

            // When the application runs as a ClickOnce network deployment, the setting file is
            // read from the user's roaming application data folder instead of the application base
            // directory.
            if (ApplicationDeployment.IsNetworkDeployed)
            {
                ConfigPath = Environment.GetEnvironmentVariable("APPDATA") + @"\iMESTech\MESSeries";
            }

            ConfigManager = new AdapterConfigManager(ConfigPath + ADAPTER_DIR_NAME);
        }
        #endregion

        #region 公用方法
        /// <summary>
        /// 執行方法
        /// </summary>
        /// <param name="paramIdentification">Adapter的功能辨識碼</param>
        public Object ExecAdapter(string paramIdentification)
        {
            // Passing null as the params array makes Invoke receive no arguments, so this overload
            // suits adapter methods that take no parameters.
            return ExecAdapter(paramIdentification, null);
        }

        public Object ExecAdapter(string paramIdentification, params Object[] parameterOject)
        {
            Assembly AssemblyInstance = null;
            Type ClassInstance = null;
            MethodInfo MethodInstance = null;
            Object ReturnObject = null;
            IoCControl ClassInfo = null;

            try
            {
                //重新取得最新的定義檔
                if (ConfigManager.GetConfigContext() == false)
                { 
                    //取得定義檔失敗
                    return null;
                }

                ClassInfo = ConfigManager.GetDefinitionInfo(paramIdentification);
                if (ClassInfo == null)
                {
                    //查無定義檔中定義的類別 
                    return null;
                }

                AssemblyInstance = Assembly.LoadFile(ClassInfo.AssemblyPath);
                ClassInstance = GetClassInstance(AssemblyInstance, ClassInfo.Class);
                MethodInstance = GetMethodInstance(ClassInstance, ClassInfo.Method);
                // Activator.CreateInstance needs a public parameterless constructor, and a new
                // instance is created per call, so the adapter keeps no state between calls.
                ReturnObject = MethodInstance.Invoke(Activator.CreateInstance(ClassInstance), parameterOject);
            }
            catch (Exception ex)
            {
                // Invoke wraps exceptions thrown inside the adapter in a
                // TargetInvocationException; rethrowing the inner exception hands callers the
                // adapter's own exception.
                if (ex.InnerException == null)
                {
                    throw ex;
                }
                else
                {
                    throw ex.InnerException;
                }
            }
            finally
            {
                AssemblyInstance = null;
                ClassInstance = null;
                MethodInstance = null;
            }

            return ReturnObject;
        }
        #endregion

        #region 私有方法
        private Type GetClassInstance(Assembly paramAssemblyInstance, String paramClassName)
        {
            // The first type whose simple name matches, ignoring case, is used; namespaces are not
            // compared, so same-named classes resolve to whichever GetTypes lists first.
            foreach (Type TempClass in paramAssemblyInstance.GetTypes())
            {
                if (TempClass.Name.ToLower() == paramClassName.ToLower())
                    return TempClass;
            }

            throw new System.NullReferenceException("查無定義檔中定義的類別 [" + paramClassName + "] ");
        }

        private MethodInfo GetMethodInstance(Type paramClassInstance, String paramMethodName)
        {
            // GetMethods lists public instance and static methods, including inherited ones, and
            // the first case-insensitive name match is returned, so with overloads the choice
            // follows that listing order.
            foreach (MethodInfo MemberInfo in paramClassInstance.GetMethods())
            {
                if (MemberInfo.Name.ToLower() == paramMethodName.ToLower())
                {
                    return MemberInfo;
                }
            }

            throw new System.NullReferenceException("查無定義檔中定義的方法 [" + paramClassInstance?.ToString() + "] ");
        }
        #endregion
    }

    #region Config 管理
    /// <summary>
    /// Adapter運作的Config管理
    /// </summary>
    public class AdapterConfigManager
    {
        #region 參數
        private DataSet AdapterSetting;
        private string ConfigPath = "";
        #endregion

        #region 建構
        public AdapterConfigManager(string paramConfigPath)
        {
            ConfigPath = paramConfigPath;

            if (File.Exists(ConfigPath))
                GetConfigContext();
        }

        ~AdapterConfigManager()
        {
        }
        #endregion

        #region 公用方法
        public bool GetConfigContext()
        {
            if (!File.Exists(ConfigPath)) return false;

            // The old DataSet is cleared and replaced rather than reused, so tables from an
            // earlier read are not merged with the new XML.
            ResetDataSet(ref AdapterSetting);
            AdapterSetting.ReadXml(ConfigPath);
            return true;
        }
        #endregion

        #region 私有方法
        private void ClearDataSet(ref DataSet paramDataSet)
        {
            if (paramDataSet != null)
            {
                paramDataSet.Clear();
                paramDataSet.Dispose();
            }

            // Because the parameter is passed by ref, this nulls the caller's field itself.
            paramDataSet = null;
        }

        private void ResetDataSet(ref DataSet paramDataSet)
        {
            ClearDataSet(ref paramDataSet);
            paramDataSet = new DataSet();
        }

        public IoCControl GetDefinitionInfo(string paramIdentification)
        {
            FileInfo File = new FileInfo(ConfigPath);
            // Keeps the setting file's folder with its trailing separator. For example,
            // ...\plugin\AdapterSetting.xml gives ...\plugin\, and with Module "M" and Assembly
            // "A.dll" the path becomes ...\plugin\M\A.dll.
            string AssemblyPath = File.FullName.Substring(0, File.FullName.LastIndexOf(Path.DirectorySeparatorChar) + 1);

            for (int RowID = 0; RowID <= AdapterSetting.Tables["AdapterDefinition"].Rows.Count - 1; RowID++)
            {
                // Requires an AdapterDefinition table with Identification, Assembly, Module, Class
                // and Method columns; matching ignores case and the first matching row wins.
                if (AdapterSetting.Tables["AdapterDefinition"].Rows[RowID]["Identification"].ToString().ToUpper() == paramIdentification.ToUpper())
                {
                    return new IoCControl()
                    {
                        Identification = AdapterSetting.Tables["AdapterDefinition"].Rows[RowID]["Identification"].ToString(),
                        Assembly = AdapterSetting.Tables["AdapterDefinition"].Rows[RowID]["Assembly"].ToString(),
                        AssemblyPath = AssemblyPath + AdapterSetting.Tables["AdapterDefinition"].Rows[RowID]["Module"].ToString() + @"\" + AdapterSetting.Tables["AdapterDefinition"].Rows[RowID]["Assembly"].ToString(),
                        Class = AdapterSetting.Tables["AdapterDefinition"].Rows[RowID]["Class"].ToString(),
                        Method = AdapterSetting.Tables["AdapterDefinition"].Rows[RowID]["Method"].ToString(),
                        LastAccessTime = null,
                        IsMaintain = true
                    };
                }
            }
            return null;
        }
        #endregion
    }
    #endregion
}
