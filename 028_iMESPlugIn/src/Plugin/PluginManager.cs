/*
 * Runs the plugin classes registered for one identification through reflection. ExecutePlugin uses
 * only the first registration and reports the outcome in a HandleResult. ExecuteMultiPlugin calls
 * every registration whose assembly file exists and lets exceptions escape. At Start, BeforeExecut
 * is called with a flag and the caller's argument array; at End, AfterExecut is called with the
 * argument array alone.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using iMESPlugIn.Utility;
using iMESCIO.PIO.Plugin;

namespace iMESPlugIn.Plugin
{
    public class PluginHandler : IPluginHandler
    {
        #region 參數
        public string Identification { get; set; }
        public List<IoCControl> IoCInfo { get; set; }
        public APluginManager PluginManager { get; set; }
        #endregion

        #region 方法
        public HandleResult ExecutePlugin(EntryPoint paramEntryPoint, params Object[] paramCallParameter)
        {
            HandleResult ExecuteResult = new HandleResult()
            {
                ExecuteStatus = iMESPlugIn.ExecuteResult.NotExecute,
                ReturnValue = null,
                Exception = null,
                IsError = false,
            };

            // With no registration or a missing assembly file, the result stays NotExecute, which
            // tells callers that nothing ran.
            if (IoCInfo == null ||
                IoCInfo.Count < 1)
            {
                return ExecuteResult;
            }

            if (File.Exists(IoCInfo[0].AssemblyPath) == false)
            { 
                return ExecuteResult;
            }

            MethodInfo myMethod = null;
            Type myType = null;
            Boolean continueRuning = false;
            // The argument array is one element of this list, so the plugin method receives it as
            // a single object[] parameter rather than spread out.
            List<Object> ParameterList = new List<object>() { continueRuning, paramCallParameter };

            // Loading the assembly and the type happens outside the try, so failures here reach
            // the caller instead of being recorded in the result.
            myType = Assembly.LoadFile(IoCInfo[0].AssemblyPath).GetType(IoCInfo[0].Class);
            ExecuteResult.ExecuteStatus = iMESPlugIn.ExecuteResult.Normal;

            try
            {
                if (paramEntryPoint == EntryPoint.End)
                {
                    ParameterList.RemoveAt(0);
                }

                myMethod = myType.GetMethod(paramEntryPoint == EntryPoint.Start ? "BeforeExecut" : "AfterExecut");

                //有回傳值
                Object[] InvokeParameter = ParameterList.ToArray();
                ExecuteResult.ReturnValue = myMethod.Invoke(Activator.CreateInstance(myType), InvokeParameter);
                // Invoke copies ref and out values back into the argument array, so element 0
                // holds the flag the plugin set, and true is reported as Cancel. At End the flag
                // is not read.
                continueRuning = paramEntryPoint == EntryPoint.Start && (Boolean)InvokeParameter[0];

                //判斷回傳值是否為取消
                ExecuteResult.ExecuteStatus = continueRuning == true ? iMESPlugIn.ExecuteResult.Cancel : iMESPlugIn.ExecuteResult.Normal;
            }
            catch (Exception ex)
            {
                // The status stays Normal, as set before the try, so callers must check IsError;
                // an exception from the plugin arrives wrapped in a TargetInvocationException.
                ExecuteResult.IsError = true;
                ExecuteResult.Exception = ex;
            }

            return ExecuteResult;
        }

        public void ExecuteMultiPlugin(EntryPoint paramEntryPoint, params Object[] paramCallParameter)
        {
            if (IoCInfo == null ||
                IoCInfo.Count < 1)
            {
                return;
            }

            // Entries run in list order. An exception from any entry propagates and stops the
            // remaining ones, and return values and the Start flag are ignored.
            IoCInfo.ForEach(x =>
            {
                if (File.Exists(x.AssemblyPath) == true)
                {
                    MethodInfo myMethod = null;
                    Type myType = null;
                    Boolean continueRuning = false;
                    List<Object> ParameterList = new List<object>() { continueRuning, paramCallParameter };

                    myType = Assembly.LoadFile(x.AssemblyPath).GetType(x.Class);

                    try
                    {
                        if (paramEntryPoint == EntryPoint.End)
                        {
                            ParameterList.RemoveAt(0);
                        }

                        myMethod = myType.GetMethod(paramEntryPoint == EntryPoint.Start ? "BeforeExecut" : "AfterExecut");

                        //有回傳值
                        myMethod.Invoke(Activator.CreateInstance(myType), ParameterList.ToArray());
                    }
                    catch (Exception)
                    {
                        throw;
                    }
                }
            });

        }
        #endregion
    }

    /// <summary>
    /// The contract that GetPluginHandler returns, used to run the registrations for one
    /// identification.
    /// </summary>
    public interface IPluginHandler
    {
        string Identification { get; set; }
        List<IoCControl> IoCInfo { get; set; }
        APluginManager PluginManager { get; set; }
        HandleResult ExecutePlugin(EntryPoint paramEntryPoint, params Object[] paramCallParameter);
        void ExecuteMultiPlugin(EntryPoint paramEntryPoint, params Object[] paramCallParameter);
    }
}
