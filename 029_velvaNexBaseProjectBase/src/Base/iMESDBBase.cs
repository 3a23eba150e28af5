/*
 * Wraps a SimpleDataObject with the SQL helpers that the entity DAOs share: connection lookup from
 * application settings, read-uncommitted reads, paging and row-count SQL, result-shape dispatch,
 * and WHERE clauses built from an entity's attributed properties. Two data objects take part: this
 * instance itself, and Base_GetDataObject, a second SimpleDataObject built from the same settings
 * that carries explicit transactions. SetWhereCondition adds between ranges first, then one
 * condition per non-default property, then the SetOthetWhereCondition hook, all on one shared
 * parameter list. The OnTransacted override writes a command, its parameter values and any
 * exception into a maintenance log table.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Core.DataObject;
using System.Data;
using velvaNex.Base.ProjectBase.Utility;
using velvaNex.Base.ProjectBase.ProjectException;
using System.Configuration;
using System.Data.SqlClient;
using Newtonsoft.Json;
using System.Text;
using System.Reflection;
using System.Linq;

namespace velvaNex.Base.ProjectBase.Base
{
    public class iMESDBBase : Core.DataObject.SimpleDataObject
    {
        public StringBuilder CommandText = new StringBuilder();

        /// <summary>
        /// The base constructor takes the SQL type first and the connection string second, the
        /// reverse of this constructor's parameters; Base_GetDataObject is created from the same
        /// pair so both objects reach one database.
        /// </summary>
        public iMESDBBase(string pConnectionSettings, string pSqlType) : base(pSqlType, pConnectionSettings) { Base_GetDataObject = new Core.DataObject.SimpleDataObject(pSqlType, pConnectionSettings); }
        /// <summary>
        /// Settings for pDataBaseType are resolved twice, once for the connection string and once
        /// for the provider name.
        /// </summary>
        public iMESDBBase(string pDataBaseType) : this(GetConnectSetting(pDataBaseType).ConnectionString, GetConnectSetting(pDataBaseType).ProviderName) { }
        //资料库类型
        private static ConnectionStringSettings GetConnectSetting(string pDataBaseType)
        {
            velvaNex.Settings.AppSettings appSettings = new velvaNex.Settings.AppSettings();
            ConnectionStringSettings setting = null;
            // ProviderName is "MSSQL" when the configured database type is mssql in any letter
            // case and "OLEDB" for any other type, and Name is always MainConn.
            setting = new ConnectionStringSettings { Name = "MainConn", ConnectionString = appSettings.GetConnectionString(pDataBaseType), ProviderName = appSettings.GetDataBaseType().ToLower() == "mssql" ? "MSSQL" : "OLEDB" };
            return setting;
        }
        public Core.DataObject.SimpleDataObject Base_GetDataObject { get; private set; }
        public string LoginUser { get; set; }
        /// <summary>
        /// 從資料庫取得DataTable的資料 ReadUnCommitted
        /// </summary>
        /// <param name="SqlCommnad"></param>
        /// <returns></returns>
        public DataTable GetDataTableBySql_ReadUncommitted(string SqlCommnad)
        {
            return GetDataTableBySql_ReadUncommitted(SqlCommnad, null);
        }
        /// <summary>
        /// 從資料庫取得DataTable的資料 ReadUnCommitted
        /// </summary>
        /// <param name="SqlCommnad"></param>
        /// <param name="ParamList"></param>
        /// <returns></returns>
        public DataTable GetDataTableBySql_ReadUncommitted(string SqlCommnad, List<IDbDataParameter> ParamList)
        {
            // The isolation statement is prefixed to the same command text and the read runs
            // through Base_GetDataObject, so it can see rows that other transactions have not
            // committed.
            return Base_GetDataObject.GetDataTableBySql("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED; " + System.Environment.NewLine + SqlCommnad, ParamList);
        }
        public string GetDataStrBySql(string SqlCommnad)
        {
            // Returns the first column of the first row as text, or a single space when the query
            // yields no rows.
            DataTable dt = base.GetDataTableBySql(SqlCommnad);
            if (dt.Rows.Count > 0)
                return dt.Rows[0][0].ToString();
            else
                return " ";
        }
        /// <summary>
        /// 組分頁查詢Sql
        /// </summary>
        /// <param name="paramSql"></param>
        /// <param name="paramPageNumber"></param>
        /// <param name="paramOrderBy"></param>
        /// <param name="paramPageDisplaySize"></param>
        /// <returns></returns>
        protected string AppendPagin(string paramSql, int paramPageNumber, string paramOrderBy, int? paramPageDisplaySize = null)
        {
            string pageSize = "0", pageSqlCommand = "";
            // An explicit page size wins; otherwise PageDisplaySize is read from the PGSQL
            // DBConfig instance.
            pageSize = paramPageDisplaySize.HasValue && paramPageDisplaySize != null ? paramPageDisplaySize.Value.ToString() : ProjectConfig.PGSQL.DBConfig.GetInstance().GetValue("PageDisplaySize").ToString();
            // ROW_NUMBER needs an ORDER BY, so an empty order string throws
            // ExceptionNullReference.
            if (paramOrderBy.Trim() == "")
                throw new ExceptionNullReference("[ORDER BY] 欄位不能是空白，[ORDER BY] 必須要有資料");

            // A positive page number wraps the query as a derived table numbered by the order
            // columns and keeps one page; page 3 with size 20 filters BETWEEN (3 - 1) * 20 + 1 AND
            // 3 * 20, which is rows 41 to 60, and Base_RankNumber appears as an extra column. Page
            // 0 or below returns the query with ORDER BY appended and no paging.
            if (paramPageNumber > 0)
            {
                pageSqlCommand = @"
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

                return string.Format(pageSqlCommand, paramSql, paramOrderBy, paramPageNumber, pageSize);
            }
            else
                return paramSql + "\n ORDER BY " + paramOrderBy ?? "";
        }
        /// <summary>
        /// 組分頁筆數Sql
        /// </summary>
        public string GetCalculateDataCountSql(string paramSql)
        {
            // Counts the rows the query would return by wrapping it as a derived table named
            // Pagin.
            return string.Format("SELECT COUNT(1) FROM ( {0} ) Pagin", paramSql);
        }
        /// <summary>
        /// 計算分頁筆數(Query結果=count*pagesize的設定)
        /// </summary>
        /// <param name="paramSql"></param>
        /// <param name="paramPackingSQL"></param>
        /// <param name="paramPageDisplaySize"></param>
        /// <returns></returns>
        protected IEnumerable CalculateDataCount(string paramSql, List<IDbDataParameter> parameter, bool paramPackingSQL = true, int? paramPageDisplaySize = null)
        {
            // With paramPackingSQL false, paramSql must already be a count query, and it is run as
            // given.
            string sql = paramPackingSQL ? GetCalculateDataCountSql(paramSql) : paramSql;
                     DataTable dtCalculate = base.GetDataTableBySql(sql, parameter);
            decimal pageNumber = 0;

            List<PageDataCount> pageObject = new List<PageDataCount>();
            // Page size comes from the argument when given, otherwise from the PageDisplaySize
            // setting, as in AppendPagin.
            pageNumber = paramPageDisplaySize.HasValue && paramPageDisplaySize != null ? (decimal)paramPageDisplaySize.Value : ProjectConfig.PGSQL.DBConfig.GetInstance().GetValue("PageDisplaySize");

            // The count is read from the first cell; 45 rows with page size 20 give Ceiling(2.25)
            // = 3, stored as count "3" and TotalCount "45", both as strings.
            pageObject.Add(new PageDataCount { count = (Convert.ToInt32(Math.Ceiling(Convert.ToDecimal(dtCalculate.Rows[0][0]) / pageNumber)).ToString()), TotalCount = dtCalculate.Rows[0][0].ToString() });

            return pageObject;
        }
        /// <summary>
        /// 計算分頁的筆數Json Format
        /// </summary>
        /// <param name="paramSql"></param>
        /// <param name="parameter"></param>
        /// <param name="paramPackingSQL"></param>
        /// <param name="paramPageDisplaySize"></param>
        /// <returns></returns>
        protected string CalculateDataCountByJson(string paramSql, List<IDbDataParameter> parameter, bool paramPackingSQL = true, int? paramPageDisplaySize = null)
        {
            // The one-element PageDataCount list serializes to a JSON array that holds a single
            // object.
            string strCount = JsonConvert.SerializeObject(CalculateDataCount(paramSql, parameter, paramPackingSQL, paramPageDisplaySize));
            return strCount;
        }
        /// <summary>
        /// PageCount always returns the count JSON; List or Json with a non-zero PageNum returns
        /// one page, with the order applied inside ROW_NUMBER; every other case appends ORDER BY
        /// and returns the full result as List&lt;T&gt;, as JSON or, for any other mode, as a
        /// DataTable.
        /// </summary>
        public object Base_GetMultiTypeData<T>(StringBuilder paramCommand, List<IDbDataParameter> ParamList, QueryRelatedInfo paramInfo) where T : new()
        {
            if (paramInfo.ReturnType == ReturnMode.PageCount)
                return CalculateDataCountByJson(paramCommand.ToString(), ParamList, true, paramInfo.PageSize);
            else if (paramInfo.ReturnType == ReturnMode.List && paramInfo.PageNum != 0)
                return MapData<T>(AppendPagin(paramCommand.ToString(), paramInfo.PageNum, paramInfo.OrderBy, paramInfo.PageSize), ParamList);
            else if (paramInfo.ReturnType == ReturnMode.Json && paramInfo.PageNum != 0)
                return MapDataJson<T>(AppendPagin(paramCommand.ToString(), paramInfo.PageNum, paramInfo.OrderBy, paramInfo.PageSize), ParamList);
            else
            {
                // Appending here changes the caller's StringBuilder, whereas the page-count and
                // paged branches above leave it untouched.
                paramCommand.AppendLine("ORDER BY " + paramInfo.OrderBy + " ");
                if (paramInfo.ReturnType == ReturnMode.List && paramInfo.PageNum == 0)
                    return MapData<T>(paramCommand.ToString(), ParamList);
                else if (paramInfo.ReturnType == ReturnMode.Json && paramInfo.PageNum == 0)
                    return MapDataJson<T>(paramCommand.ToString(), ParamList);
                else
                    return GetDataTableBySql(paramCommand.ToString(), ParamList);
            }
        }

        /// <summary>
        /// Use Submit Update Delete Insert Event log
        /// </summary>
        /// <param name="paramCommandText"></param>
        /// <param name="paramParameterCollection"></param>
        /// <param name="paramException"></param>
        protected override void OnTransacted(string paramCommandText, List<IDbDataParameter> parameterCollection, Exception paramException)
        {
           

            List<IDbDataParameter> pList = new List<IDbDataParameter>();
            StringBuilder maintainCommand = new StringBuilder();
            // The assembly of the runtime type is used, so a subclass in another assembly logs its
            // own directory as work_process.
            string asmPath = this.GetType().Assembly.Location;

            maintainCommand.AppendLine("INSERT INTO tb_system_maintain_log (project_name, maintain_mode, maintain_context, insert_man, ip, work_process) VALUES ( ");
            maintainCommand.AppendLine(":project_name, ");
            // maintain_mode is 'E' when an exception is passed, and otherwise the first character
            // of the command text, for example 'I' for a command starting with INSERT; an empty
            // command text makes Substring throw.
            if (paramException != null)
            {
                maintainCommand.AppendLine((paramException != null ? "'E', " : "'" + paramCommandText.Substring(0, 1) + "', "));
            }
            else
            {
                maintainCommand.AppendLine("'" + paramCommandText.Substring(0, 1) + "', ");
            }
            maintainCommand.AppendLine(":maintain_context, ");
            maintainCommand.AppendLine(":insert_man, ");
            maintainCommand.AppendLine(":ip, :work_process);");

            if (parameterCollection != null && parameterCollection.Count > 0)
            {
                foreach (IDbDataParameter parameter in parameterCollection)
                {
                    // Each parameter is appended to the logged text as its SourceColumn and value,
                    // for example ":lot_no = [A01];", so the log shows the values used.
                    paramCommandText += "\n :" + parameter.SourceColumn + " = [" + parameter.Value + "];";
                }
            }
            // project_name and insert_man come from static PublicUtility values, and prefixing an
            // empty string turns a null into empty text.
            pList.Add(Base_GetDbParamInstance(":project_name", "" + velvaNex.Base.ProjectBase.Utility.PublicUtility.ProjectName));
            // On failure, maintain_context holds the exception message and stack trace ahead of
            // the command text.
            if (paramException != null)
                pList.Add(Base_GetDbParamInstance(":maintain_context", "Exception : " + paramException.Message + "\n Exception.StackTrace : " + paramException.StackTrace + "\n\n" + paramCommandText));
            else
                pList.Add(Base_GetDbParamInstance(":maintain_context", paramCommandText));
            pList.Add(Base_GetDbParamInstance(":insert_man", "" + velvaNex.Base.ProjectBase.Utility.PublicUtility.LoginUser));

            pList.Add(Base_GetDbParamInstance(":ip", PublicUtility.GetInstance().GetLocalHostIP()));
            pList.Add(Base_GetDbParamInstance(":work_process", System.IO.Path.GetDirectoryName(asmPath)));

            // The log insert calls the four-argument base ExecuteNonQuery directly, so it does not
            // go through the lock or transaction handling below.
            base.ExecuteNonQuery(maintainCommand.ToString(), pList, false, false);
        }
        public int ExecuteNonQuery(string SqlCommand, bool IsTransaction)
        {
            return ExecuteNonQuery(SqlCommand, IsTransaction, null);
        }
        public int ExecuteNonQuery(string SqlCommand, bool IsTransaction, List<IDbDataParameter> ParamList)
        {
            int iVal = 0;
            // The lock is on a static Type object, so writes made through this method run one at a
            // time across every instance in the process.
            lock (UtilityType)
            {
                try
                {
                    // Without a transaction the command runs on this object and its result is
                    // returned at once.
                    if (!IsTransaction)
                        return base.ExecuteNonQuery(SqlCommand, ParamList);

                    else
                    {
                        // With a transaction the command runs on Base_GetDataObject between
                        // BeginTransaction and Commit, and the affected-row count is returned
                        // after the commit.
                        Base_GetDataObject.BeginTransaction();
                        iVal = Base_GetDataObject.ExecuteNonQuery(SqlCommand, ParamList);
                        Base_GetDataObject.Commit();
                    }
                }
                catch (Exception ex)
                {
                    // A failure in either path calls Rollback on Base_GetDataObject and throws a
                    // new exception that carries the SQL text, with the original error as its
                    // inner exception.
                    Base_GetDataObject.Rollback();
                    throw new System.Exception("存入資料庫失敗錯誤！" + Environment.NewLine + Environment.NewLine + "SQL指令：" + Environment.NewLine + SqlCommand + Environment.NewLine + Environment.NewLine + "錯誤訊息：" + Environment.NewLine + ex.ToString(), ex);
                }
            }
            return iVal;
        }

        public string[] SpiteSqlCommand(string SqlCommand)
        {
            string[] strCom;
            // Splits the command into pieces of at most 10000 characters; a 25000-character
            // command gives Ceiling(2.5) = 3 pieces of 10000, 10000 and 5000 characters, and a
            // shorter command comes back as a single piece.
            if (SqlCommand.Length < 10000)
            {
                strCom = new string[1];
                strCom[0] = SqlCommand;
            }
            else
            {
                double GenNum = Math.Ceiling((double)SqlCommand.Length / (double)10000);
                int Genlength = 0;
                // GenNum is a whole number after Ceiling, so its text parses as an int.
                int.TryParse(GenNum.ToString(), out Genlength);
                strCom = new string[Genlength];
                for (int i = 0; i < Genlength; i++)
                    strCom[i] = SqlCommand.Substring(i * 10000, Math.Min(10000, SqlCommand.Length - i * 10000));
            }
            return strCom;
        }
        /// <summary>
        /// 增加commandtimeout参数传入
        /// </summary>
        /// <param name="SqlCommnad"></param>
        /// <returns></returns>
        public int ExecuteNonQuery_CommandTimeout(SqlConnection connection, SqlTransaction trans, string SqlCommnad, int Timeout)
        {
            int iVal = 0;
            // Uses the caller's connection and transaction as given, without opening the
            // connection here; CommandTimeout is in seconds.
            SqlCommand OleAdp = connection.CreateCommand();
            OleAdp.CommandTimeout = Timeout;
            OleAdp.Transaction = trans;
            OleAdp.CommandText = SqlCommnad;
            iVal = OleAdp.ExecuteNonQuery();
            OleAdp.Dispose();
            OleAdp = null;
            return iVal;
        }

        /// <summary>
        /// 組Condition
        /// </summary>
        /// <param name="paramCDO"></param>
        /// <param name="paramCommand"></param>
        /// <returns></returns>
        private List<IDbDataParameter> SetBetweenCondition<T>(T paramCDO, ref StringBuilder paramCommand)
        {
            List<IDbDataParameter> paramList = new List<IDbDataParameter>();

            Type cdoType = typeof(T);
            Dictionary<PropertyInfo, CDOAttribute> CDOColumnAttributes = new Dictionary<PropertyInfo, CDOAttribute>();
            Dictionary<string, CDOBetweenCondition> BetweenCondition = new Dictionary<string, CDOBetweenCondition>();

            // A null entity yields an empty list and adds no SQL.
            if (paramCDO == null)
                return paramList;

            // Collects the CDOAttribute of each property and reads the dictionary held by the
            // property named Base_BetweenCondition, matched in any letter case.
            foreach (PropertyInfo p in cdoType.GetProperties())
            {
                foreach (object o in p.GetCustomAttributes(false))
                {
                    if (o is CDOAttribute)
                    {
                        CDOAttribute cAttr = (o as CDOAttribute);
                        CDOColumnAttributes.Add(p, o as CDOAttribute);
                    }
                }

                if (p.Name.ToLower() == "base_betweencondition")
                {
                    BetweenCondition = ((Dictionary<string, CDOBetweenCondition>)p.GetValue(paramCDO, null));
                }
            }
            // A missing or empty between dictionary adds nothing.
            if (BetweenCondition == null || !(BetweenCondition.Count > 0))
                return paramList;

            foreach (CDOBetweenCondition Item in BetweenCondition.Values)
            {
                // Item.ColumnName is matched against the property name, ignoring case and
                // surrounding spaces, while the SQL uses the attribute's ColumnName; a range on an
                // unknown property or a non-DB property is skipped.
                CDOAttribute cAttr = CDOColumnAttributes.Where(x => x.Key.Name.Trim().ToUpper() == Item.ColumnName.Trim().ToUpper()).Select(x => x.Value).FirstOrDefault();
                if (cAttr == null || !cAttr.DBColumn)
                    continue;
                else if (Item.BeginValue != null && Item.EndValue != null)
                {
                    // A range with both ends becomes an inclusive BETWEEN on _BEGIN and _END
                    // placeholders, and Money columns cast each placeholder with ::MONEY; for
                    // ColumnName qty the placeholders are Mark + "qty_BEGIN" and Mark + "qty_END".
                    paramCommand.AppendLine("AND " + cAttr.ColumnName + " BETWEEN " + Mark + cAttr.ColumnName + "_BEGIN" + (cAttr.DBType == SqlDbType.Money ? "::MONEY" : "") + " AND " + Mark + cAttr.ColumnName + "_END" + (cAttr.DBType == SqlDbType.Money ? "::MONEY" : "") + " ");
                    paramList.Add(Base_GetDbParamInstance(Mark + cAttr.ColumnName + "_BEGIN", Item.BeginValue));
                    paramList.Add(Base_GetDbParamInstance(Mark + cAttr.ColumnName + "_END", Item.EndValue));
                }
                else if (Item.BeginValue != null && Item.EndValue == null)
                {
                    // A range with only a start value becomes an inclusive >= bound.
                    paramCommand.AppendLine("AND " + cAttr.ColumnName + " >= " + Mark + cAttr.ColumnName + "_BEGIN" + (cAttr.DBType == SqlDbType.Money ? "::MONEY" : "") + " ");
                    paramList.Add(Base_GetDbParamInstance(Mark + cAttr.ColumnName + "_BEGIN", Item.BeginValue));
                }
                else if (Item.BeginValue == null && Item.EndValue != null)
                {
                    // A range with only an end value becomes an inclusive <= bound, and a range
                    // with neither value adds nothing.
                    paramCommand.AppendLine("AND " + cAttr.ColumnName + " <= " + Mark + cAttr.ColumnName + "_END" + (cAttr.DBType == SqlDbType.Money ? "::MONEY" : "") + " ");
                    paramList.Add(Base_GetDbParamInstance(Mark + cAttr.ColumnName + "_END", Item.EndValue));
                }
            }
            // Clears the dictionary that the entity's property returned, so those ranges are
            // applied only once per dictionary instance.
            BetweenCondition.Clear();

            return paramList;
        }
        /// <summary>
        /// 預留的virtual where condition
        /// </summary>
        /// <param name="paramCDO"></param>
        /// <param name="paramCommand"></param>
        protected virtual void SetOthetWhereCondition(object paramCDO, ref StringBuilder paramCommand, ref List<IDbDataParameter> ParamList)
        {
        }
        /// <summary>
        /// 組Condition
        /// </summary>
        /// <param name="paramCDO"></param>
        /// <param name="paramCommand"></param>
        /// <returns></returns>
        protected virtual List<IDbDataParameter> SetWhereCondition<T>(T paramCDO, ref StringBuilder paramCommand)
        {
            List<IDbDataParameter> paramList = null;
            Type cdoType = null;
            object colValue = null;
            CDOAttribute cAttr = null;

            // The list returned for the between ranges becomes the list that every later condition
            // appends to.
            paramList = SetBetweenCondition(paramCDO, ref paramCommand);
            if (paramCDO != null)
            {
                // Uses the runtime type of paramCDO, so properties declared on a derived entity
                // are included too.
                cdoType = paramCDO.GetType();
                foreach (PropertyInfo p in cdoType.GetProperties())
                {
                    cAttr = null;
                    foreach (object o in p.GetCustomAttributes(false))
                    {
                        if (o is CDOAttribute)
                        {
                            cAttr = (o as CDOAttribute);
                            // Only the first CDOAttribute of a property counts here.
                            break;
                        }
                    }

                    if (cAttr == null || !cAttr.DBColumn)
                        continue;

                    colValue = p.GetValue(paramCDO, null);

                    // Numeric properties of every listed kind, nullable or not, are handled by
                    // SetWhereConditionByInt.
                    if (p.PropertyType == typeof(int)
                        || p.PropertyType == typeof(int?)
                        || p.PropertyType == typeof(double)
                        || p.PropertyType == typeof(double?)
                        || p.PropertyType == typeof(decimal)
                        || p.PropertyType == typeof(decimal?)
                        || p.PropertyType == typeof(float)
                        || p.PropertyType == typeof(float?)
                        || p.PropertyType == typeof(Int64)
                        || p.PropertyType == typeof(Int64?)
                        || p.PropertyType == typeof(Int16)
                        || p.PropertyType == typeof(Int16?)
                        || p.PropertyType == typeof(int)
                        || p.PropertyType == typeof(int?)
                        || p.PropertyType == typeof(Int64)
                        || p.PropertyType == typeof(Int64?)
                        || p.PropertyType == typeof(Int16)
                        || p.PropertyType == typeof(Int16?)
                        || p.PropertyType == typeof(UInt16)
                        || p.PropertyType == typeof(UInt16?)
                        || p.PropertyType == typeof(UInt32)
                        || p.PropertyType == typeof(UInt32?)
                        || p.PropertyType == typeof(UInt64)
                        || p.PropertyType == typeof(UInt64?))
                    {
                        SetWhereConditionByInt(p.Name, ref paramCommand, paramList, colValue, cAttr);
                    }
                    else if (cAttr.DBColumn && (p.PropertyType == typeof(string) || p.PropertyType == typeof(char)))
                    {
                        // Strings and chars go to SetWhereConditionByStr; these conditions use the
                        // property name as the column name, unlike the between ranges, which use
                        // the attribute's ColumnName.
                        SetWhereConditionByStr(p.Name, ref paramCommand, paramList, colValue, cAttr);
                    }
                    else if (p.PropertyType == typeof(DateTime) && (DateTime)colValue != DateTime.MinValue)
                    {
                        // Only a non-nullable DateTime with a value other than DateTime.MinValue
                        // adds a condition; nullable DateTime and other types add none.
                        SetWhereConditionByDate(p.Name, ref paramCommand, paramList, colValue, cAttr);
                    }
                }
                // 預留接口
                SetOthetWhereCondition(paramCDO, ref paramCommand, ref paramList);
            }

            return paramList;
        }
        /// <summary>
        /// 組Int Query Condition
        /// </summary>
        /// <param name="paramColumnName"></param>
        /// <param name="paramCommand"></param>
        /// <param name="paramList"></param>
        /// <param name="paramValue"></param>
        protected void SetWhereConditionByInt(string paramColumnName, ref StringBuilder paramCommand, List<IDbDataParameter> paramList, object paramValue, CDOAttribute paramCDOAttr)
        {
            // A null value or a value whose text is "0" adds no condition, so a filter on 0 cannot
            // be expressed this way; any other value becomes an equality test.
            if (paramValue == null || paramValue.ToString() == "0")
                return;
            paramCommand.AppendLine("AND " + paramColumnName + " = " + Mark + paramColumnName + " ");
            paramList.Add(Base_GetDbParamInstance(Mark + paramColumnName, paramValue));
        }
        /// <summary>
        /// 組String Query Condition
        /// </summary>
        /// <param name="paramColumnName"></param>
        /// <param name="paramCommand"></param>
        /// <param name="paramList"></param>
        /// <param name="paramValue"></param>
        protected void SetWhereConditionByStr(string paramColumnName, ref StringBuilder paramCommand, List<IDbDataParameter> paramList, object paramValue, CDOAttribute paramAttribute = null)
        {
            // A non-blank value without a comma becomes LIKE with the value unchanged, so it only
            // matches exactly unless the caller includes wildcard characters such as %.
            if (paramValue != null && paramValue.ToString().Trim() != "" && !paramValue.ToString().Contains(","))
            {
                paramCommand.AppendLine("AND " + paramColumnName + " LIKE " + Mark + paramColumnName + " ");
                paramList.Add(Base_GetDbParamInstance(Mark + paramColumnName, paramValue));
            }
            else if (paramValue != null && paramValue.ToString().Trim() != "" && paramValue.ToString().Contains(","))
            {

                // A value containing commas is split into an IN list, and blank text adds nothing.
                string[] sValues = paramValue.ToString().Split(',');
                ParseWhereCommandByIN(paramColumnName, sValues, paramList, ref paramCommand, paramAttribute);
            }
        }
        /// <summary>
        /// Query String IN List條件的撰寫
        /// </summary>
        /// <param name="paramColumnName"></param>
        /// <param name="paramData"></param>
        /// <param name="ParamList"></param>
        /// <param name="paramCommand"></param>
        /// <returns></returns>
        public void ParseWhereCommandByIN(string paramColumnName, string[] paramData, List<IDbDataParameter> ParamList, ref StringBuilder paramCommand, CDOAttribute paramAttribute = null)
        {
            // Writes one numbered placeholder per element; for column lot_no with data ["A", "B"]
            // the text reads AND lot_no IN (Mark+lot_no0, Mark+lot_no1). Elements are not trimmed,
            // so "A, B" sends " B" with its leading space.
            paramCommand.Append("AND " + paramColumnName + " IN (");
            for (int i = 0; !(i > paramData.GetLength(0) - 1); i++)
            {
                paramCommand.Append(Mark + paramColumnName + i.ToString() + (i == paramData.GetLength(0) - 1 ? "" : ", "));
                ParamList.Add(Base_GetDbParamInstance(Mark + paramColumnName + i.ToString(), paramData[i]));
            }
            paramCommand.AppendLine(")");
        }
        /// <summary>
        /// 組Date Query Condition
        /// </summary>
        /// <param name="paramColumnName"></param>
        /// <param name="paramCommand"></param>
        /// <param name="paramList"></param>
        /// <param name="paramValue"></param>
        protected void SetWhereConditionByDate(string paramColumnName, ref StringBuilder paramCommand, List<IDbDataParameter> paramList, object paramValue, CDOAttribute paramCDOAttr)
        {
            // Same rule as the numeric case: a null value or the text "0" adds nothing, and any
            // other value becomes an equality test.
            if (paramValue == null || paramValue.ToString() == "0")
                return;
            paramCommand.AppendLine("AND " + paramColumnName + " = " + Mark + paramColumnName + " ");
            paramList.Add(Base_GetDbParamInstance(Mark + paramColumnName, paramValue));
        }
        /// <summary>
        /// Static object that ExecuteNonQuery locks on, shared by every instance.
        /// </summary>
        private static Type UtilityType = typeof(DBBase);
    }
}
