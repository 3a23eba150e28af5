/*
 * Builds and runs SQL on a connection chosen by configuration name, and adds paging, row counting,
 * maintenance logging and WHERE clauses built by reflection on top of SimpleDataObject. A DBBase
 * is itself a SimpleDataObject and also keeps a second one in Base_GetDataObject. Plain queries
 * and non-transactional writes use the inherited members, while READ UNCOMMITTED reads and
 * transactional writes use the second object. A query's filters are appended by SetWhereCondition
 * from a CDO object's CDOAttribute-marked properties, and Base_GetMultiTypeData then wraps the
 * finished command for a page count, a page of rows, or an ordered full result.
 */
using velvaNex.Base.ProjectBase.Base;
using velvaNex.Base.ProjectBase.ProjectException;
using velvaNex.Base.ProjectBase.Utility;
using Core.DataObject;
using Core.DataObject.CPO;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using System.Text;

namespace velvaNex.Base.ProjectBase.Base
{
    /// <summary>
    /// Inherits a SimpleDataObject built from the same configuration name, which is a separate
    /// object from the one held in Base_GetDataObject.
    /// </summary>
    public class DBBase : SimpleDataObject
    {
        /// <summary>
        /// Configuration name used by the parameterless constructor. It is read once from the
        /// DBBaseName app setting when the type is first used.
        /// </summary>
        private static string DB_CONFIG_NAME = ConfigurationManager.AppSettings["DBBaseName"];
        /// <summary>
        /// Static lock object. Because every DBBase instance in the process shares it,
        /// ExecuteNonQuery calls on different instances still run one at a time.
        /// </summary>
        private static Type UtilityType = typeof(DBBase);

        /// <summary>
        /// Connects through the configuration named by the DBBaseName setting.
        /// </summary>
        public DBBase() : this(DB_CONFIG_NAME)
        {

        }

        /// <summary>
        /// 一般SQL語法
        /// </summary>
        public StringBuilder CommandText = new StringBuilder();

        /// <summary>
        /// 加解密工具
        /// </summary>
        protected Crypto CrypObj = new Crypto();

        /// <summary>
        /// 加密鑰匙資訊
        /// </summary>
        protected EncryptorKey EKInfo { get { return ekInfo ?? (ekInfo = new EncryptorKey(CPK.RPK(), CPK.RIV())); } }
        private EncryptorKey ekInfo; // built at first use: only encrypted columns need the CPK keys

        /// <summary>
        /// 建構式
        /// </summary>
        public DBBase(string paramConfigName):base(paramConfigName,false)
        {
            // Looks up the named connection settings. When the provider is FILE, in any letter
            // case, the connection string is a file path whose content is JSON holding the real
            // ProviderName and ConnectionString.
            ConnectionStringSettings connSet = ConnectionBuilderFactory.GetConnectionSettings(paramConfigName);
            if (connSet.ProviderName.ToUpper() == "FILE")
            {
                // ModifyConnectionSeting is empty here, so the mode 1 and mode 2 steps around the
                // file read only do work in an override. Because the constructor calls it, an
                // override runs before the subclass's own constructor body.
                ModifyConnectionSeting(ref connSet);//加密
                connSet.ConnectionString = FileUtility.GetInstance().ReadFile(connSet.ConnectionString);
                ModifyConnectionSeting(ref connSet, 2);//解密
                // Replaces the file path with the provider and connection string read from the
                // JSON, so the rest of the constructor sees an ordinary setting.
                CDOConnectSetting I_Setting = Newtonsoft.Json.JsonConvert.DeserializeObject<CDOConnectSetting>(connSet.ConnectionString);
                connSet.ProviderName = I_Setting.ProviderName;
                connSet.ConnectionString = I_Setting.ConnectionString;

            }
            // Mode 1 is applied again to the final settings, whether or not they came from a file,
            // before they build the second SimpleDataObject.
            ModifyConnectionSeting(ref connSet); //加密
            Base_GetDataObject = new SimpleDataObject(connSet);
        }

        //子類實作連接字串是否加密或解密
        /// <summary>
        /// 修改連接方式
        /// </summary>
        /// <param name="paramConnSet">連接字串設定檔</param>
        /// <param name="paramDecryptionMode">1=加密 2=解密</param>
        public override void ModifyConnectionSeting(ref ConnectionStringSettings paramConnSet, int paramDecryptionMode = 1)
        {
        }

        /// <summary>
        /// 設定目前DataObject
        /// </summary>
        public SimpleDataObject Base_GetDataObject { get; private set; }

        /// <summary>
        /// 取得OLEDB連線字串
        /// </summary>
        /// <param name="DestinationFile"></param>
        /// <returns></returns>
        public string OleDBForExcelConnectionString(string DestinationFile)
        {
            // Builds an ACE OLE DB connection string for an Excel 12.0 Xml workbook. IMEX=1 makes
            // the driver read columns of mixed types as text.
            return "Provider=Microsoft.ACE.OLEDB.12.0;" +
                 "Data Source=" + DestinationFile + ";" +
                 "Extended Properties=\"Excel 12.0 Xml;" +
                 "IMEX=1;\"";
        }

        /// <summary>
        /// 登入者id
        /// For寫入maintain log用
        /// </summary>
        public string LoginUser { get; set; }

        /// <summary>
        /// Same as the overload below, with no parameters.
        /// </summary>
        public DataTable GetDataTableBySql_ReadUncommitted(string SqlCommnad)
        {
            return GetDataTableBySql_ReadUncommitted(SqlCommnad, null);
        }

        /// <summary>
        /// 取得DataTable(SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED)
        /// </summary>
        /// <param name="SqlCommnad"></param>
        /// <param name="ParamList"></param>
        /// <returns></returns>
        public DataTable GetDataTableBySql_ReadUncommitted(string SqlCommnad, List<IDbDataParameter> ParamList)
        {
            // The isolation statement is prefixed in the same batch, so it takes effect on the
            // Base_GetDataObject session before the query runs. The query can then read rows from
            // uncommitted transactions.
            return Base_GetDataObject.GetDataTableBySql("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED; " + Environment.NewLine + SqlCommnad, ParamList);
        }

        /// <summary>
        /// 依SQL語法查詢資料後取得字串(多筆查詢只會取第一筆)
        /// </summary>
        /// <param name="SqlCommnad">SQL語法</param>
        /// <returns></returns>
        public string GetDataStrBySql(string SqlCommnad)
        {
            // Runs through the inherited GetDataTableBySql and takes column 0 of row 0. Any extra
            // rows and columns are ignored.
            DataTable D_Data = GetDataTableBySql(SqlCommnad);
            if (D_Data.Rows.Count > 0) return D_Data.Rows[0][0].ToString();
            // With no rows the result is a single space, not an empty string or null, so a caller
            // testing for emptiness has to trim first.
            return " ";
        }

        /// <summary>
        /// 添加分頁SQL
        /// 下一步：SQL語句指定（[ORDER BY] 欄位不能是空白，[ORDER BY] 必須要有資料）
        /// </summary>
        /// <param name="paramSql"></param>
        /// <param name="paramPageNumber"></param>
        /// <param name="paramOrderBy"></param>
        /// <param name="paramPageDisplaySize"></param>
        /// <returns></returns>
        protected string AppendPagin(string paramSql, int paramPageNumber, string paramOrderBy, int? paramPageDisplaySize = null)
        {
            string __PageDisplaySize = "0", __Paging = "";
            // The page size comes from the argument when one is given, otherwise from the
            // PageDisplaySize entry of DBConfig. It is inserted into the SQL as text.
            __PageDisplaySize = paramPageDisplaySize != null && paramPageDisplaySize.HasValue ? paramPageDisplaySize.Value.ToString() : ProjectConfig.PGSQL.DBConfig.GetInstance().GetValue("PageDisplaySize").ToString();
            // The ORDER BY text is required in both branches, because ROW_NUMBER needs it and the
            // unpaged branch appends it directly. A page number of 0 or below means no paging, and
            // the query only gets ORDER BY.
            if (paramOrderBy.Trim() == "") throw new ExceptionNullReference("[ORDER BY] 欄位不能是空白，[ORDER BY] 必須要有資料");

            // 計算目前顯示結果筆數
            if (paramPageNumber <= 0)
                return paramSql + "\n ORDER BY " + paramOrderBy ?? "";
            else
            {
                // Wraps the query so ROW_NUMBER numbers its rows by {1} and keeps one page: {0} is
                // the query, {2} the page number and {3} the page size. Page 3 at size 20 keeps
                // ranks 41 ((3-1)*20+1) through 60 (3*20). The extra Base_RankNumber column
                // appears in the result.
                __Paging = @"
SELECT * FROM 
(
    SELECT ROW_NUMBER() OVER (ORDER BY {1}) AS Base_RankNumber, * 
    FROM 
    (
        {0}
	) AS A
) AS A
WHERE Base_RankNumber BETWEEN ({2} - 1) * {3} + 1 
AND {2} * {3}";
                // 設定SQLCommandText
                return string.Format(__Paging, paramSql, paramOrderBy, paramPageNumber, __PageDisplaySize);
            }
        }

        /// <summary>
        /// 取得計算資料筆數的SQL
        /// </summary>
        /// <param name="paramSql"></param>
        /// <returns></returns>
        public string GetCalculateDataCountSql(string paramSql)
        {
            // Wraps the query as a derived table named Pagin so COUNT(1) counts its rows.
            // Base_GetMultiTypeData calls this before it appends ORDER BY.
            return string.Format("SELECT COUNT(1) FROM ( {0} ) Pagin", paramSql);
        }

        /// <summary>
        /// 計算查詢結果的PageCount與TotalCount
        /// </summary>
        /// <param name="paramSql"></param>
        /// <param name="paramPagingSql"></param>
        /// <param name="paramPageDisplaySize"></param>
        protected IEnumerable CalculateDataCount(string paramSql, List<IDbDataParameter> parameter, bool paramPackingSQL = true, int? paramPageDisplaySize = null)
        {
            // With paramPackingSQL false the SQL runs as given, so it must itself return the total
            // in its first column.
            string __Sql = paramPackingSQL ? GetCalculateDataCountSql(paramSql) : paramSql;
            DataTable __DataTable = GetDataTableBySql(__Sql, parameter);
            decimal __PageDisplaySize; __PageDisplaySize = new decimal();
            List<PageDataCount> __Ret = new List<PageDataCount>();

            // The page size is chosen as in AppendPagin: the argument if given, else
            // PageDisplaySize from DBConfig.
            __PageDisplaySize = paramPageDisplaySize != null && paramPageDisplaySize.HasValue ? paramPageDisplaySize.Value : ProjectConfig.PGSQL.DBConfig.GetInstance().GetValue("PageDisplaySize");
            // The page count is the total divided by the page size, rounded up. For example, 45
            // rows at 20 per page gives 2.25, so 3 pages. Both numbers are stored as strings.
            __Ret.Add(new PageDataCount
            {
                count = Convert.ToInt32(Math.Ceiling(Convert.ToDecimal(__DataTable.Rows[0][0]) / __PageDisplaySize)).ToString(),
                TotalCount = __DataTable.Rows[0][0].ToString()
            });
            // The result is always a one-element list.
            return __Ret;
        }

        protected string CalculateDataCountByJson(string paramSql, List<IDbDataParameter> parameter, bool paramPackingSQL = true, int? paramPageDisplaySize = null)
        {
            // Serializes that list, so the JSON is an array holding one PageDataCount.
            string __Ret = Newtonsoft.Json.JsonConvert.SerializeObject(CalculateDataCount(paramSql, parameter, paramPackingSQL, paramPageDisplaySize));
            return __Ret;
        }

        /// <summary>
        /// Chooses the output from paramInfo. PageCount returns the count JSON, List and Json
        /// return mapped rows, and any other mode returns a DataTable. A PageNum of 0 means all
        /// rows.
        /// </summary>
        public object Base_GetMultiTypeData<T>(StringBuilder paramCommand, List<IDbDataParameter> ParamList, QueryRelatedInfo paramInfo) where T : new()
        {
            // Counting runs on the command before ORDER BY is added below, so the count query has
            // no ordering inside its derived table.
            if (paramInfo.ReturnType == ReturnMode.PageCount) //回傳DataTable集合
                return CalculateDataCountByJson(paramCommand.ToString(), ParamList, true, paramInfo.PageSize);


            // Paged List and Json results return here, with ORDER BY built inside AppendPagin
            // before the command is changed. A negative PageNum also reaches AppendPagin, which
            // then only appends ORDER BY.
            if (paramInfo.ReturnType == ReturnMode.List && paramInfo.PageNum != 0) //回傳List集合 & 分頁
                return MapData<T>(AppendPagin(paramCommand.ToString(), paramInfo.PageNum, paramInfo.OrderBy, paramInfo.PageSize), ParamList);

            if (paramInfo.ReturnType == ReturnMode.Json && paramInfo.PageNum != 0) //回傳Json & 分頁
                return MapDataJson<T>(AppendPagin(paramCommand.ToString(), paramInfo.PageNum, paramInfo.OrderBy, paramInfo.PageSize), ParamList);

            // From here on, the caller's StringBuilder is changed in place. ORDER BY is appended
            // to it, so calling again with the same builder adds the clause twice.
            paramCommand.AppendLine("ORDER BY " + paramInfo.OrderBy + " ");
            if (paramInfo.ReturnType == ReturnMode.List && paramInfo.PageNum == 0) //回傳List集合 & 查詢全部
                return MapData<T>(paramCommand.ToString(), ParamList);

            if (paramInfo.ReturnType == ReturnMode.Json && paramInfo.PageNum == 0) //回傳Json & 查詢全部
                return MapDataJson<T>(paramCommand.ToString(), ParamList);

            // Reached for any ReturnType other than PageCount, List or Json, and returns the
            // ordered DataTable.
            return GetDataTableBySql(paramCommand.ToString(), ParamList);  //回傳DataTable集合
        }

        /// <summary>
        /// 寫入修改記錄，當Transaction == true時執行
        /// </summary>
        /// <param name="paramCommandText"></param>
        /// <param name="paramException"></param>
        protected override void OnTransacted(string paramCommandText, List<System.Data.IDbDataParameter> parameterCollection, Exception paramException)
        {
            // Builds an INSERT into tb_system_maintain_log with colon-prefixed parameters and runs
            // it.
            List<IDbDataParameter> __ParamList = new List<IDbDataParameter>();
            StringBuilder __CommandText = new StringBuilder();
            // The directory of the assembly that defines the runtime type is stored as
            // work_process.
            string _path = GetType().Assembly.Location;

            __CommandText.AppendLine("INSERT INTO tb_system_maintain_log (project_name, maintain_mode, maintain_context, insert_man, ip, work_process) VALUES ( ");
            __CommandText.AppendLine(":project_name, ");
            // maintain_mode is 'E' when an exception is passed, otherwise the first character of
            // the command, such as 'I' for an INSERT. An empty command text makes Substring throw.
            if (paramException != null)
            {
                __CommandText.AppendLine(paramException != null ? "'E', " : "'" + paramCommandText.Substring(0, 1) + "', ");
            }
            else
            {
                __CommandText.AppendLine("'" + paramCommandText.Substring(0, 1) + "', ");
            }
            __CommandText.AppendLine(":maintain_context, ");
            __CommandText.AppendLine(":insert_man, ");

            __CommandText.AppendLine(":ip, :work_process);");

            if (parameterCollection != null && parameterCollection.Count > 0)
            {
                //目前參數
                foreach (IDbDataParameter Param in parameterCollection)
                {
                    // Each parameter is appended to the logged text as a line like :name =
                    // [value]; using its SourceColumn, so the log shows the values that were
                    // passed with the command.
                    paramCommandText += "\n :" + Param.SourceColumn + " = [" + Param.Value + "];";
                }
            }

            __ParamList.Add(Base_GetDbParamInstance(":project_name", PublicUtility.ProjectName ?? ""));

            // With an exception, the message and stack trace come before the command text in
            // maintain_context.
            if (paramException != null)
                __ParamList.Add(Base_GetDbParamInstance(":maintain_context", "Exception : " + paramException.Message + "\n Exception.StackTrace : " + paramException.StackTrace + "\n\n" + paramCommandText));
            else
                __ParamList.Add(Base_GetDbParamInstance(":maintain_context", paramCommandText));

            // insert_man is the PublicUtility login user, or empty when none is set.
            __ParamList.Add(Base_GetDbParamInstance(":insert_man", PublicUtility.LoginUser ?? ""));
            // ip is the local host address from PublicUtility.
            __ParamList.Add(Base_GetDbParamInstance(":ip", PublicUtility.GetInstance().GetLocalHostIP()));
            __ParamList.Add(Base_GetDbParamInstance(":work_process", System.IO.Path.GetDirectoryName(_path)));

            // The log row is written through the inherited four-argument ExecuteNonQuery overload,
            // with both flags false.
            ExecuteNonQuery(__CommandText.ToString(),__ParamList,false,false);
        }

        /// <summary>
        /// 執行Non-Query處理
        /// </summary>
        /// <param name="SqlCommand"></param>
        public int ExecuteNonQuery(string SqlCommand, bool IsTransaction)
        {
            // Runs the command with no parameters.
            return ExecuteNonQuery(SqlCommand, IsTransaction, null);
        }

        /// <summary>
        /// 執行Non-Query處理
        /// </summary>
        /// <param name="SqlCommand"></param>
        public int ExecuteNonQuery(string SqlCommand, bool IsTransaction, List<IDbDataParameter> ParamList)
        {
            int ReturnValue = 0;
            // The static lock serializes writes from every DBBase instance, including the
            // transaction below.
            lock (UtilityType)
            {
                try
                {
                    // Without a transaction, the command runs through the inherited connection and
                    // its result is returned directly.
                    if (IsTransaction == false)
                        return base.ExecuteNonQuery(SqlCommand, ParamList);

                    // With a transaction, begin, execute and commit all happen on
                    // Base_GetDataObject inside the lock, so no other DBBase write interleaves
                    // with them.
                    Base_GetDataObject.BeginTransaction();
                    ReturnValue = Base_GetDataObject.ExecuteNonQuery(SqlCommand, ParamList);
                    Base_GetDataObject.Commit();
                }
                catch (Exception ex)
                {
                    // On any failure, the Base_GetDataObject transaction is rolled back. A new
                    // exception carries the SQL text and the original error, which is kept as
                    // InnerException.
                    Base_GetDataObject.Rollback();
                    throw new Exception("存入資料庫失敗錯誤！" + Environment.NewLine + Environment.NewLine + "SQL指令：" + Environment.NewLine +
                        SqlCommand + Environment.NewLine + Environment.NewLine + "錯誤訊息：" + Environment.NewLine + ex.ToString(), ex);
                }
            }
            return ReturnValue;
        }

        /// <summary>
        /// 分割sql語句
        /// </summary>
        /// <param name="SqlCommand"></param>
        /// <returns></returns>
        public string[] SpiteSqlCommand(string SqlCommand)
        {
            // Cuts the SQL into pieces of at most 10000 characters, without regard to statement
            // boundaries.
            string[] __SqlCommand;
            // Shorter text, including an empty string, is returned as one piece. Exactly 10000
            // characters takes the else branch but still yields one piece.
            if (SqlCommand.Length < 10000)
            {
                __SqlCommand = new string[1];
                __SqlCommand[0] = SqlCommand;
            }
            else
            {
                // The piece count is the length divided by 10000, rounded up. For example, 25000
                // characters gives 3 pieces of 10000, 10000 and 5000.
                double __splitNum = Math.Ceiling(SqlCommand.Length / 10000d);
                int __SqlCommandLength = 0;
                // The whole-number double is converted through its string form into the array
                // length.
                int.TryParse(__splitNum.ToString(), out __SqlCommandLength);
                __SqlCommand = new string[__SqlCommandLength];
                for (int i = 0; i < __SqlCommandLength; i++)
                    __SqlCommand[i] = SqlCommand.Substring(i * 10000, Math.Min(10000, SqlCommand.Length - i * 10000));
            }
            return __SqlCommand;
        }

        /// <summary>
        /// 執行Non-Query方法
        /// </summary>
        /// <param name="connection"></param>
        /// <param name="trans"></param>
        /// <param name="SqlCommnad"></param>
        public int ExecuteNonQuery_CommandTimeout(System.Data.SqlClient.SqlConnection connection, System.Data.SqlClient.SqlTransaction trans, string SqlCommnad, int Timeout)
        {
            // Runs the text directly on a SqlClient connection and transaction supplied by the
            // caller, bypassing the lock and both data objects. The connection must already be
            // open, and Timeout is in seconds.
            int temp = 0;
            System.Data.SqlClient.SqlCommand com = connection.CreateCommand();
            com.CommandTimeout = Timeout;
            com.Transaction = trans;
            com.CommandText = SqlCommnad;
            temp = com.ExecuteNonQuery();
            // The command is disposed, but the connection and transaction stay open for the
            // caller.
            com.Dispose();
            com = null;
            return temp;
        }

        #region @for Where條件的委派法則
        /// <summary>
        /// 設定Between Condition條件
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="paramCDO"></param>
        /// <param name="paramCommand"></param>
        /// <returns></returns>
        private List<IDbDataParameter> SetBetweenCondition<T>(T paramCDO, ref StringBuilder paramCommand)
        {

            // Reads the ranges stored on the CDO and turns each one into an AND range test with
            // its parameters.
            List<IDbDataParameter> ParamList = new List<IDbDataParameter>();
            // Reflects over the declared type T, not the runtime type of paramCDO, so properties
            // declared only on a subclass are not seen when T is a base type.
            Type AssemblyType = typeof(T);
            Dictionary<PropertyInfo, CDOAttribute> AssemblySet = new Dictionary<PropertyInfo, CDOAttribute>();

            //<KEYS, Value>
            Dictionary<string, CDOBetweenCondition> CDOBetweenConditionSet = new Dictionary<string, CDOBetweenCondition>();
            // A null CDO yields an empty list and leaves the command unchanged.
            if (paramCDO == null)
            {
                return ParamList;
            }
            else
            {
                #region @Using AssemblySet by CDO property
                // The first pass maps each CDOAttribute-marked property to its attribute and looks
                // for the range dictionary.
                foreach (PropertyInfo CDO_RuntimeProperty in AssemblyType.GetProperties())
                {
                    #region @CDOAttribute
                    foreach (object CDO_ObjectAttributes in CDO_RuntimeProperty.GetCustomAttributes(false))
                    {
                        if (CDO_ObjectAttributes is CDOAttribute)
                        {

                            CDOAttribute CDO_Attribute = CDO_ObjectAttributes as CDOAttribute;
                            //確認欄位是否要寫入DB
                            AssemblySet.Add(CDO_RuntimeProperty, (CDO_ObjectAttributes as CDOAttribute));


                        }
                    }
                    #endregion

                    // The dictionary is found by the property name Base_BetweenCondition in any
                    // letter case. A value of another type gives null, and with no such property
                    // the initial empty dictionary stays.
                    if (CDO_RuntimeProperty.Name.ToLower() == "base_betweencondition")
                    {
                        CDOBetweenConditionSet = CDO_RuntimeProperty.GetValue(paramCDO, null) as Dictionary<string, CDOBetweenCondition>;
                    }
                }
                #endregion

                #region @Add Command.AppendLines by AssemblySet,
                // No ranges means no SQL and an empty list.
                if (CDOBetweenConditionSet == null || !(CDOBetweenConditionSet.Count > 0))
                {
                    return ParamList;
                }
                #region @Using In Method

                foreach (CDOBetweenCondition Item in CDOBetweenConditionSet.Values)
                {
                    #region @add CommandText
                    // Each range's ColumnName is matched against property names, trimmed and
                    // case-insensitively. The SQL then uses the attribute's ColumnName. Ranges
                    // with no match, or that match a non-DB column, are skipped.
                    CDOAttribute CDOAttr = AssemblySet.Where(x => x.Key.Name.Trim().ToUpper() == Item.ColumnName.Trim().ToUpper()).Select(x => x.Value).FirstOrDefault();
                    if (CDOAttr == null || CDOAttr.DBColumn == false)
                        continue;
                    else if (Item.BeginValue != null && Item.EndValue != null)
                    {
                        // When both ends are set, the result is BETWEEN with parameters named
                        // Mark+ColumnName+_BEGIN and _END. Money columns get a ::MONEY cast on
                        // each parameter.
                        paramCommand.AppendLine
                            ("AND " + CDOAttr.ColumnName + " BETWEEN " + Mark + CDOAttr.ColumnName + "_BEGIN" + (CDOAttr.DBType == SqlDbType.Money ? "::MONEY" : "") + " AND " + Mark + CDOAttr.ColumnName + "_END" + (CDOAttr.DBType == SqlDbType.Money ? "::MONEY" : "") + " ");
                        ParamList.Add(Base_GetDbParamInstance(Mark + CDOAttr.ColumnName + "_BEGIN", Item.BeginValue));
                        ParamList.Add(Base_GetDbParamInstance(Mark + CDOAttr.ColumnName + "_END", Item.EndValue));
                    }
                    else if (Item.BeginValue != null && Item.EndValue == null)
                    {
                        // With only a begin value, the test is an open-ended >=.
                        paramCommand.AppendLine
                            ("AND " + CDOAttr.ColumnName + " >= " + Mark + CDOAttr.ColumnName + "_BEGIN" + (CDOAttr.DBType == SqlDbType.Money ? "::MONEY" : "") + " ");
                        ParamList.Add(Base_GetDbParamInstance(Mark + CDOAttr.ColumnName + "_BEGIN", Item.BeginValue));
                    }
                    else if (Item.BeginValue == null && Item.EndValue != null)
                    {
                        // With only an end value, the test is <=. With neither value, nothing is
                        // added.
                        paramCommand.AppendLine
                            ("AND " + CDOAttr.ColumnName + " <= " + Mark + CDOAttr.ColumnName + "_END" + (CDOAttr.DBType == SqlDbType.Money ? "::MONEY" : "") + " ");
                        ParamList.Add(Base_GetDbParamInstance(Mark + CDOAttr.ColumnName + "_END", Item.EndValue));
                    }
                    #endregion
                }
                #endregion

                // Clearing the dictionary on the CDO consumes its ranges, so building the WHERE
                // clause again from the same object leaves them out.
                CDOBetweenConditionSet.Clear();
                return ParamList;
                #endregion
            }
        }

        /// <summary>
        /// 由子類實作(是否有需要多SQL參數。若有則實作該方法)
        /// </summary>
        /// <param name="paramCDO"></param>
        /// <param name="paramCommand"></param>
        /// <param name="ParamList"></param>
        protected virtual void SetOthetWhereCondition(object paramCDO, ref StringBuilder paramCommand, ref List<IDbDataParameter> ParamList)
        {
            //子類實作(是否有需要多SQL參數。若有則實作該方法)
        }

        /// <summary>
        /// 依條件取得參數與WHEAR SQL方法
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="paramCDO"></param>
        /// <param name="paramCommand"></param>
        /// <returns></returns>
        protected virtual List<System.Data.IDbDataParameter> SetWhereCondition<T>(T paramCDO, ref StringBuilder paramCommand)
        {
            // Every appended fragment starts with AND, so paramCommand must already end in a WHERE
            // clause they can follow. Ranges are added first, then at most one condition per
            // property, then the subclass hook.
            List<IDbDataParameter> ParamList = null;
            Type AssemblyType = null;
            object Value = null;
            CDOAttribute CDOAttr = null;
            // The list built for the ranges is the one that the later conditions add to and that
            // is returned.
            ParamList = SetBetweenCondition(paramCDO, ref paramCommand);

            if (paramCDO != null)
            {
                // Uses the runtime type here, unlike SetBetweenCondition, which uses T.
                AssemblyType = paramCDO.GetType();

                foreach (PropertyInfo CDO_RuntimeProperty in AssemblyType.GetProperties())
                {
                    CDOAttr = null;
                    #region @取得屬性
                    foreach (object CDO_ObjectAttributes in CDO_RuntimeProperty.GetCustomAttributes(false))
                    {
                        if (CDO_ObjectAttributes is CDOAttribute)
                        {
                            // Only the first CDOAttribute on a property counts.
                            CDOAttr = CDO_ObjectAttributes as CDOAttribute;
                            break;
                        }
                    }
                    #endregion
                    //確認欄位是否要寫入DB
                    if (CDOAttr == null || CDOAttr.DBColumn == false)
                    {
                        continue;
                    }
                    // The property's declared type decides which kind of condition below is used.
                    Value = CDO_RuntimeProperty.GetValue(paramCDO, null);
                    //依類型設定條件
                    if ((CDO_RuntimeProperty.PropertyType == typeof(int))
                            || (CDO_RuntimeProperty.PropertyType == typeof(int?))
                            || (CDO_RuntimeProperty.PropertyType == typeof(double))
                            || (CDO_RuntimeProperty.PropertyType == typeof(double?))
                            || (CDO_RuntimeProperty.PropertyType == typeof(decimal))
                            || (CDO_RuntimeProperty.PropertyType == typeof(decimal?))
                            || (CDO_RuntimeProperty.PropertyType == typeof(float))
                            || (CDO_RuntimeProperty.PropertyType == typeof(float?))
                            || (CDO_RuntimeProperty.PropertyType == typeof(long))
                            || (CDO_RuntimeProperty.PropertyType == typeof(long?))
                            || (CDO_RuntimeProperty.PropertyType == typeof(short))
                            || (CDO_RuntimeProperty.PropertyType == typeof(short?))
                            || (CDO_RuntimeProperty.PropertyType == typeof(int))
                            || (CDO_RuntimeProperty.PropertyType == typeof(int?))
                            || (CDO_RuntimeProperty.PropertyType == typeof(long))
                            || (CDO_RuntimeProperty.PropertyType == typeof(long?))
                            || (CDO_RuntimeProperty.PropertyType == typeof(short))
                            || (CDO_RuntimeProperty.PropertyType == typeof(short?))
                            || (CDO_RuntimeProperty.PropertyType == typeof(ushort))
                            || (CDO_RuntimeProperty.PropertyType == typeof(ushort?))
                            || (CDO_RuntimeProperty.PropertyType == typeof(uint))
                            || (CDO_RuntimeProperty.PropertyType == typeof(uint?))
                            || (CDO_RuntimeProperty.PropertyType == typeof(ulong) || CDO_RuntimeProperty.PropertyType == typeof(ulong?))
                        )
                    {
                        // Numeric types, nullable or not, give an equality test. A value of 0 is
                        // skipped inside.
                        SetWhereConditionByInt(CDOAttr.ColumnName, ref paramCommand, ParamList, Value, CDOAttr);
                    }
                    else if (CDOAttr.DBColumn && (CDO_RuntimeProperty.PropertyType == typeof(string) || CDO_RuntimeProperty.PropertyType == typeof(char)))
                    {
                        // Strings and chars give a LIKE test or an IN list.
                        SetWhereConditionByStr(CDOAttr.ColumnName, ref paramCommand, ParamList, Value, CDOAttr);
                    }
                    else if (CDO_RuntimeProperty.PropertyType == typeof(System.DateTime))
                    {
                        // Only a non-nullable DateTime reaches this branch. DateTime? and other
                        // types such as bool add no condition.
                        SetWhereConditionByDate(CDOAttr.ColumnName, ref paramCommand, ParamList, Value, CDOAttr);
                    }
                }
                //子類實作(是否有需要多SQL參數。若有則實作該方法)
                SetOthetWhereCondition(paramCDO, ref paramCommand, ref ParamList);
            }
            // A null CDO still returns the range list, which is then empty, and skips the subclass
            // hook.
            return ParamList;
        }

        /// <summary>
        /// 設定int條件到SQL語句與Parameter集合
        /// </summary>
        /// <param name="paramColumnName"></param>
        /// <param name="paramCommand"></param>
        /// <param name="paramList"></param>
        /// <param name="paramValue"></param>
        protected void SetWhereConditionByInt(string paramColumnName, ref StringBuilder paramCommand, List<IDbDataParameter> paramList, object paramValue, CDOAttribute paramCDOAttr)
        {
            // Skips null and any value whose text is 0, so a numeric filter can never match 0.
            // Otherwise it adds an equality test on a parameter named Mark plus the column name.
            if (paramValue == null || paramValue.ToString() == "0") return;
            paramCommand.AppendLine("AND " + paramColumnName + " = " + Mark + paramColumnName + " ");
            paramList.Add(Base_GetDbParamInstance(Mark + paramColumnName, paramValue));
        }

        /// <summary>
        /// 設定String條件到SQL語句與Parameter集合
        /// </summary>
        /// <param name="paramColumnName"></param>
        /// <param name="paramCommand"></param>
        /// <param name="paramList"></param>
        /// <param name="paramValue"></param>
        protected void SetWhereConditionByStr(string paramColumnName, ref StringBuilder paramCommand, List<IDbDataParameter> paramList, object paramValue, CDOAttribute paramAttribute = null)
        {
            // A blank value adds nothing. A value without a comma becomes a single LIKE test,
            // matched as given with no wildcards added.
            if (paramValue != null && paramValue.ToString().Trim() != "" && !paramValue.ToString().Contains(","))
            {
                paramCommand.AppendLine("AND " + paramColumnName + " LIKE " + Mark + paramColumnName + " ");
                // For non-key columns, the search value is encrypted before it becomes a
                // parameter: DES with the CPK keys for CryptoMode 1, RSA with the lazily built
                // EKInfo for CryptoMode 2.
                if (paramAttribute != null && paramAttribute.PrimaryKey == false && paramAttribute.CryptoMode == 1) paramValue = CrypObj.DESEncryption(paramValue.ToString(), CPK.DPK(), CPK.DIV());
                if (paramAttribute != null && paramAttribute.PrimaryKey == false && paramAttribute.CryptoMode == 2) paramValue = CrypObj.RSAEncryptor(paramValue.ToString(), EKInfo);
                paramList.Add(Base_GetDbParamInstance(Mark + paramColumnName, paramValue));
            }
            else if (paramValue != null && paramValue.ToString().Trim() != "" && paramValue.ToString().Contains(","))
            {
                // A comma turns the value into an IN list. The pieces are not trimmed, so "A, B"
                // searches for A and for " B" with a leading space.
                ParseWhereCommandByIN(paramColumnName, paramValue.ToString().Split(','), paramList, ref paramCommand, paramAttribute);
            }

        }


        /// <summary>
        /// Parse Condition "IN/NOT IN" to SQL Statement
        /// </summary>
        /// <param name="paramColumnName"></param>
        /// <param name="paramData"></param>
        /// <param name="Compare"></param>
        /// <param name="ParamList"></param>
        /// <param name="T_Command"></param>
        public void ParseWhereCommandByIN(string paramColumnName, string[] paramData, List<IDbDataParameter> ParamList, ref StringBuilder paramCommand, CDOAttribute paramAttribute = null)
        {
            // Each element gets its own parameter named Mark plus the column plus its index. For
            // example, two values on column Code use Mark+Code0 and Mark+Code1.
            paramCommand.Append("AND " + paramColumnName + " IN (");
            for (int i = 0; i <= paramData.GetLength(0) - 1; i++)
            {
                paramCommand.Append(Mark + paramColumnName + i.ToString() + (i == paramData.GetLength(0) - 1 ? "" : ", "));
                // Encryption rewrites the caller's array in place, so after the call it holds the
                // encrypted values.
                if (paramAttribute != null && paramAttribute.PrimaryKey == false && paramAttribute.CryptoMode == 1) paramData[i] = CrypObj.DESEncryption(paramData[i].ToString(), CPK.DPK(), CPK.DIV());
                if (paramAttribute != null && paramAttribute.PrimaryKey == false && paramAttribute.CryptoMode == 2) paramData[i] = CrypObj.RSAEncryptor(paramData[i].ToString(), EKInfo);
                ParamList.Add(Base_GetDbParamInstance(Mark + paramColumnName + i.ToString(), paramData[i]));
            }
            paramCommand.AppendLine(")");
        }

        /// <summary>
        /// 設定Date條件到SQL語句與Parameter集合
        /// </summary>
        /// <param name="paramColumnName"></param>
        /// <param name="paramCommand"></param>
        /// <param name="paramList"></param>
        /// <param name="paramValue"></param>
        protected void SetWhereConditionByDate(string paramColumnName, ref StringBuilder paramCommand, List<IDbDataParameter> paramList, object paramValue, CDOAttribute paramCDOAttr)
        {
            // Skips null and DateTime.MinValue, which is the value of an unset DateTime property.
            // Any other date needs an exact match, time included.
            if (paramValue == null || paramValue.ToString() == "0" || (paramValue is DateTime && (DateTime)paramValue == DateTime.MinValue)) return;
            paramCommand.AppendLine("AND " + paramColumnName + " = " + Mark + paramColumnName + " ");
            paramList.Add(Base_GetDbParamInstance(Mark + paramColumnName, paramValue));
        }
        #endregion
    }
}
