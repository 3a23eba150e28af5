/*
 * Loads a compiled assembly file from a directory by reflection, finds a type in it by name, then
 * finds a public method on that type and invokes it. A caller normally passes each result to the
 * next step: GetAssemblyInstance, then CreateClassInstance or GetClassInstance, then
 * GetMethodInstance, then CallMethod. One shared adapter is handed out by GetInstance, and it
 * keeps no other state.
 */
using System.CodeDom.Compiler;
using System.Reflection;
using System.IO;

namespace velvaNex.Base.ProjectBase.Utility
{
    /// <summary>
    /// 使用反射(Reflection)動態載入DLL組件,並建立類別實體及叫用類別方法
    /// </summary>

    public class InstanceAdapter
    {
        private static InstanceAdapter ClassInstance = null;
        /// <summary>
        /// The Type object of InstanceAdapter serves as the lock shared by all callers of
        /// GetInstance.
        /// </summary>
        private static object UtilityLock = typeof(InstanceAdapter);

        private InstanceAdapter() { }

        public static InstanceAdapter GetInstance()
        {
            // The lock makes the null check and the creation one step, so concurrent first calls
            // still get the same instance.
            lock (InstanceAdapter.UtilityLock)
            {
                if (InstanceAdapter.ClassInstance == null)
                    InstanceAdapter.ClassInstance = new InstanceAdapter();

                return InstanceAdapter.ClassInstance;
            }
        }

        ///<summary>
        ///取得動態的已編譯組件實體,此組件取自指定的目錄路徑
        ///</summary>
        ///<param name="paramAssemblyName">組件名</param>
        ///<param name="paramAssemblyPath">組件所在目錄路徑</param>
        public Assembly GetAssemblyInstance(string paramAssemblyName, string paramAssemblyPath)
        {
            // CompilerResults is used only as a loader here: setting PathToAssembly and then
            // reading CompiledAssembly loads the file at that path.
            CompilerResults loCompilerResults = new CompilerResults(new TempFileCollection());
            string[] arrFileFullName = Directory.GetFiles(paramAssemblyPath);

            //找尋fullName(包含路徑)
            foreach (string lofullName in arrFileFullName)
            {
                // Matching is a substring test on the full path, directory part included, so the
                // first file from Directory.GetFiles that contains the name anywhere is loaded.
                if (lofullName.Contains(paramAssemblyName))
                {
                    loCompilerResults.PathToAssembly = lofullName;
                    return loCompilerResults.CompiledAssembly;
                }
            }

            // Reached when no file path contains the name, including when the directory is empty.
            throw new System.NullReferenceException("查無定義檔中定義的組件 [" + paramAssemblyName + "] ");
        }


        ///<summary>
        ///從指定的組件實體中取得類別
        ///</summary>
        ///<param name="paramAssemblyInstance">動態組件</param>
        ///<param name="paramClassName">類別名</param>
        public object CreateClassInstance(ref Assembly paramAssemblyInstance, string paramClassName, bool paramThrowNullException = true)
        {
            // Names are compared case-insensitively and without namespace, so "orderservice"
            // matches Shop.OrderService; the first match in GetTypes order wins.
            foreach (System.Type loClass in paramAssemblyInstance.GetTypes())
            {
                if (loClass.Name.ToLower() == paramClassName.ToLower())
                    return paramAssemblyInstance.CreateInstance(loClass.Namespace + "." + loClass.Name);
            }

            // The flag chooses between throwing and returning null when no type matched.
            if (paramThrowNullException)
                throw new System.NullReferenceException("查無定義檔中定義的類別 [" + paramClassName + "] ");
            else
                return null;
        }

        public System.Type GetClassInstance(ref Assembly paramAssemblyInstance, string paramClassName, bool paramThrowNullException = true)
        {
            foreach (System.Type loClass in paramAssemblyInstance.GetTypes())
            {
                if (loClass.Name.ToLower() == paramClassName.ToLower())
                    return loClass;
            }

            if(paramThrowNullException)
                throw new System.NullReferenceException("查無定義檔中定義的類別 [" + paramClassName + "] ");
            else
                return null;
        }

        ///<summary>
        ///從指定的類別中取得方法,此方法為Public Only
        ///</summary>
        ///<param name="paramClassInstance">類別</param>
        ///<param name="paramMethodName">方法名稱</param>
        public MethodInfo GetMethodInstance(ref System.Type paramClassInstance, string paramMethodName)
        {
            // GetMethods returns public instance and static methods, inherited ones included; with
            // overloads, the first one returned by name is used.
            foreach (MethodInfo loMethodInfo in paramClassInstance.GetMethods())
            {
                if (loMethodInfo.Name == paramMethodName)
                {
                    return loMethodInfo;
                }
            }

            throw new System.NullReferenceException("類別中查無此定義的方法 [" + paramClassInstance + "] ");
        }

        ///<summary>
        ///呼叫類別中的指定方法
        ///</summary>
        ///<param name="paramClassInstance">類別實體</param>
        ///<param name="paramMethodInstance">類別方法實體</param>
        ///<param name="parameterOject">方法傳入參數陣列</param>
        public object CallMethod(ref object paramClassInstance, MethodInfo paramMethodInstance, object[] parameterOject)
        {
            // For a static method the instance may be null; an exception thrown inside the method
            // arrives wrapped in TargetInvocationException.
            return paramMethodInstance.Invoke(paramClassInstance, parameterOject);
        }
    }
}
