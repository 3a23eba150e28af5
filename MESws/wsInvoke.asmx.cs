/*
 * Exposes SOAP operations that turn a "class.method" string into a reflection call on a new wsUSR,
 * wsSYS or wsSPC instance. Every operation except Test goes through Dispatch. The DataTable and
 * DataSet variants put their ref object into the argument array. Dispatch lets the invoked
 * method's ByRef writes land in that same array, and the wrapper copies the slot back to its ref
 * parameter. Errors come back as wsBase.Fail output through catch blocks rather than escaping as
 * exceptions.
 */
using System;
using System.Data;
using System.Reflection;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml.Serialization;
using velvaNex.Base;

namespace MESws
{
    /// <summary>
    /// The one SOAP service of the MES: each operation takes a method string "wsXXX.Method" and hands
    /// the call to that method of wsUSR, wsSYS or wsSPC. A call that fails comes back as the fail
    /// response XML (result fail, exception code/sysmsg/mesmsg/stack), not as a SOAP fault.
    /// </summary>
    [WebService(Namespace = Ns)]
    [WebServiceBinding(Name = "wsInvokeSoap", Namespace = Ns)]
    [XmlInclude(typeof(object[]))]
    public class wsInvoke : WebService
    {
        /// <summary>
        /// Used as both the service and the binding namespace, so it forms part of the SOAP action
        /// names the clients send.
        /// </summary>
        public const string Ns = "http://www.vendor.example/wsInvoke";

        [WebMethod]
        public object invokeSrv(string method, object[] parameters)
        {
            // A null array becomes empty, so only a method with zero parameters can then match in
            // Dispatch.
            return Dispatch(method, parameters ?? new object[0]);
        }

        [WebMethod]
        public object invokeSrv_DataTableParameter(string method, object[] parameters, ref DataTable pDataTable)
        {
            // The table goes in the last slot, so the target's final parameter must take it. For
            // example, two parameters plus the table select a three-parameter method.
            object[] args = Append(parameters ?? new object[0], pDataTable);
            object ret = Dispatch(method, args);
            // MethodInfo.Invoke writes ByRef results back into args, so the table the method
            // assigned is read from there. A value that is not a DataTable gives null.
            pDataTable = args[args.Length - 1] as DataTable;
            return ret;
        }

        [WebMethod]
        public object invokeSrv_DataTable(string method, string InXml, ref DataTable pDataTable)
        {
            // This fixed two-slot shape matches only methods of the form (string, ref DataTable).
            object[] args = { InXml, pDataTable };
            object ret = Dispatch(method, args);
            pDataTable = args[1] as DataTable;
            return ret;
        }

        [WebMethod]
        public object invokeSrv_DataSet(string method, string InXml, ref DataSet pDataSet)
        {
            // This matches methods of the form (string, ref DataSet), such as wsSPC's
            // LoadVarQCItemChartData and ExecuteQCChartRuleCheck.
            object[] args = { InXml, pDataSet };
            object ret = Dispatch(method, args);
            pDataSet = args[1] as DataSet;
            return ret;
        }

        /// <summary>invokeSrv with the ASP.NET session of the caller kept.</summary>
        [WebMethod(EnableSession = true)]
        public object invokeSrv_Session(string method, object[] parameters)
        {
            return Dispatch(method, parameters ?? new object[0]);
        }

        [WebMethod]
        public string Test(string UserNo)
        {
            try
            {
                return wsUSR.Test(UserNo);
            }
            catch (Exception ex)
            {
                // Test bypasses Dispatch, so its exceptions are turned into the fail result here.
                return wsBase.Fail(ex);
            }
        }

        static object[] Append(object[] a, object x)
        {
            var r = new object[a.Length + 1];
            a.CopyTo(r, 0);
            r[a.Length] = x;
            return r;
        }

        /// <summary>Calls class.method of "wsXXX.Method" with args; ByRef arguments are written back into args.</summary>
        internal static object Dispatch(string method, object[] args)
        {
            try
            {
                Type cls = null;
                string name = null;
                // A null method becomes "" so that IndexOf gives -1. Because dot must be above 0,
                // ".X" or a string with no dot leaves cls null and ends in the not-found error.
                // The name is everything after the first dot, so "wsUSR.a.b" looks for a method
                // called "a.b".
                int dot = (method ?? "").IndexOf('.');
                if (dot > 0)
                {
                    switch (method.Substring(0, dot))
                    {
                        case "wsUSR": cls = typeof(wsUSR); break;
                        case "wsSYS": cls = typeof(wsSYS); break;
                        case "wsSPC": cls = typeof(wsSPC); break;
                    }
                    name = method.Substring(dot + 1);
                }
                MethodInfo mi = null;
                // Matching uses the name and the argument count only, and the first method found
                // wins. The DeclaredOnly and Instance flags leave out inherited wsBase methods and
                // static ones such as wsUSR.Test.
                if (cls != null)
                    foreach (MethodInfo m in cls.GetMethods(BindingFlags.Public | BindingFlags.Instance | BindingFlags.DeclaredOnly))
                        if (m.Name == name && m.GetParameters().Length == args.Length) { mi = m; break; }
                if (mi == null)
                    throw new iMESException.MESException(iMESConst.defWSErrCode,
                        "[%Method%] " + method + " [%NOT FOUND%] (" + args.Length + " [%Parameters%])");

                ParameterInfo[] ps = mi.GetParameters();
                for (int i = 0; i < ps.Length; i++)
                {
                    // A ByRef parameter type is T&, so its element type T is what the argument
                    // must be an instance of.
                    Type t = ps[i].ParameterType.IsByRef ? ps[i].ParameterType.GetElementType() : ps[i].ParameterType;
                    // A null is passed unchanged. Any other mismatch is converted in place, for
                    // example "5" into 5 for an int parameter, and a failed conversion lands in
                    // the general catch.
                    if (args[i] != null && !t.IsInstanceOfType(args[i]))
                        args[i] = Convert.ChangeType(args[i], t);
                }
                // Each call gets a fresh instance, so the services keep no instance state between
                // calls.
                return mi.Invoke(Activator.CreateInstance(cls), args);
            }
            catch (TargetInvocationException ex)
            {
                // Invoke wraps the target's exception, so it is unwrapped here to report the
                // method's own error rather than the reflection wrapper.
                return wsBase.Fail(ex.InnerException);
            }
            catch (Exception ex)
            {
                return wsBase.Fail(ex);
            }
        }
    }
}
