/*
 * Runs a configured adapter through AdapterHandler and turns its result into pieces of SQL that
 * the caller is assembling. The two field methods expect the adapter to return an
 * IDictionary<string, object> that maps column names to values. They render DateTime values as
 * TO_DATE calls and all other values as quoted literals. The statement method expects a Collection
 * of statements and appends them to the caller's collection. Each method creates its own handler,
 * so every call re-reads the adapter setting file, and a null or differently typed result adds
 * nothing.
 */
using iMESPlugIn;
using System;
using System.Collections;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using System.Deployment.Application;
using iMESCIO.PIO.Plugin;

namespace iMESPlugIn.Adapter
{
    public static class AdapterCom
    {
        /// <summary>
        /// 執行 Adapter,取得最後的委派指令
        /// </summary>
        /// <param name="pIdentification">Adapter的功能辨識碼</param>
        /// <param name="pParameters">Adapter需要的參數</param>
        public static string GetAdditionalFieldForUpdate(string pIdentification, params Object[] pParameters)
        {
            AdapterHandler AdapterHandler = new AdapterHandler();
            IDictionary<string, object> colParameters;
            string sSQL = "";

            try
            {
                // The params array is wrapped as the only element of a new array, so the adapter
                // method is invoked with one argument: the whole pParameters array.
                colParameters = AdapterHandler.ExecAdapter(pIdentification, new Object[] { pParameters }) as IDictionary<string, object>;

                if (colParameters != null)
                {
                    foreach (var KeyItem in colParameters.Keys)
                    {
                        //加上時間處理
                        if (colParameters[KeyItem] is DateTime)
                        {
                            // The .NET pattern yyyy/MM/dd HH:mm:ss and the mask YYYY/MM/DD
                            // HH24:MI:SS describe the same layout, so the database reads the text
                            // back to the same second; fractions of a second are dropped.
                            sSQL += @", " + KeyItem + " = TO_DATE('" + Strings.Format(colParameters[KeyItem], "yyyy/MM/dd HH:mm:ss") + "', 'YYYY/MM/DD HH24:MI:SS') ";
                        }
                        else
                        {
                            // Each pair becomes ", KEY = 'value' " with single quotes doubled, and
                            // the leading comma lets the text follow an existing SET item. For
                            // example, {A: "O'K"} gives ", A = 'O''K' ". A null value gives ''
                            // because the ?. chain yields null, which concatenation treats as
                            // empty.
                            sSQL += @", " + KeyItem + " = '" + colParameters[KeyItem]?.ToString().Replace("'", "''") + "' ";
                        }
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                AdapterHandler = null;
            }

            return sSQL;
        }

        /// <summary>
        /// 執行Adapter，取得最後的ADD欄位與對應Value
        /// </summary>
        /// <param name="pIdentification">Adapter的功能辨識碼</param>
        /// <param name="pParameters">Adapter需要的參數</param>
        public static void GetAdditionalFieldForInsert(string pIdentification, ref string pSQLAddField, ref string pSQLAddValue, params Object[] pParameters)
        {
            AdapterHandler AdapterHandler = new AdapterHandler();

            try
            {
                var colParameters = AdapterHandler.ExecAdapter(pIdentification, new Object[] { pParameters }) as IDictionary<string, object>;

                if (colParameters != null)
                {
                    foreach (var KeyItem in colParameters.Keys)
                    {
                        // Names and values are appended during the same enumeration of the
                        // dictionary, so the column list and the value list stay aligned position
                        // by position.
                        pSQLAddField += @", " + KeyItem;
                        if (colParameters[KeyItem] is DateTime)
                        {
                            // Uses the same date and text rendering as the update form, but
                            // without the column name.
                            pSQLAddValue += @", TO_DATE('" + Strings.Format(colParameters[KeyItem], "yyyy/MM/dd HH:mm:ss") + "', 'YYYY/MM/DD HH24:MI:SS') ";
                        }
                        else
                        {
                            pSQLAddValue += @", '" + colParameters[KeyItem]?.ToString().Replace("'", "''") + "' ";
                        }
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                AdapterHandler = null;
            }
        }

        /// <summary>
        /// 執行 Adapter,取得最後的委派指令, 並加入 SQL 鍵值裡面
        /// </summary>
        /// <param name="colSQL">原始要執行的 SQL</param>
        /// <param name="pIdentification">Adapter的功能辨識碼</param>
        /// <param name="pParameters">Adapter需要的參數</param>
        public static void AddNoneQueryStatement(ref Collection colSQL, string pIdentification, params Object[] pParameters)
        {
            AdapterHandler AdapterHandler = new AdapterHandler();
            Collection colParameters;

            try
            {
                colParameters = AdapterHandler.ExecAdapter(pIdentification, new Object[] { pParameters }) as Collection;

                if (colParameters != null)
                {
                    // Collection is one-based, hence the loop runs from 1 to Count inclusive.
                    for (int i = 1; i <= colParameters.Count; i++) colSQL.Add(colParameters[i]);
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                AdapterHandler = null;
            }
        }
    }
}
