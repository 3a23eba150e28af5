/*
 * Generic data-access base that turns an attribute-mapped type T into SQL against the table named
 * by T's CDOAttribute. The constructor resolves that table name first, throwing if T has none,
 * then fixes the default ORDER BY from the chosen DefaultOrderColumn mode. Query builds a SELECT
 * with an optional column list, adds WHERE conditions derived from the passed object through the
 * inherited SetWhereCondition, and fills in the default order when the caller gives none. The Add,
 * Delete and Update overloads reject null or empty input and run the matching inherited Submit
 * method either on this instance or on a DBBase the caller passes in.
 */
using velvaNex.Base.ProjectBase.ProjectException;
using Core.DataObject;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using System.Text;

namespace velvaNex.Base.ProjectBase.Base
{
    /// <summary>
    /// <para>說明/Description:</para>
    /// <para>物件資料存取類別底層：DAOBase</para>
    /// </summary>
    public class DAOBase<T> : DBBase
        where T : new()
    {
        /// <summary>
        /// Starts as "sid" and may be replaced in the constructor; Query uses it whenever the
        /// caller leaves OrderBy empty.
        /// </summary>
        private string DefaultOrder = "sid";
        private string TableName = "";


        /// <summary>
        /// Picks the default order: SID keeps "sid", Key uses the primary-key columns, and Custom
        /// uses paramCustomOrder as given, falling back to the key columns when it is null or
        /// empty.
        /// </summary>
        protected DAOBase(DefaultOrderColumn paramDefaultOrderType, string paramCustomOrder = null)
        {
            // Runs before any order handling, so constructing a DAO for a type without a
            // CDOAttribute table name fails here with PolymorphismReferenceException.
            SetTableName();
            if (paramDefaultOrderType == DefaultOrderColumn.SID)
                DefaultOrder = "sid";
            if (paramDefaultOrderType == DefaultOrderColumn.Key)
                SetOrderColumnIsKey();
            if (paramDefaultOrderType == DefaultOrderColumn.Custom && (string.IsNullOrEmpty(paramCustomOrder) || paramCustomOrder.Trim() == ""))
                SetOrderColumnIsKey();
            if (paramDefaultOrderType == DefaultOrderColumn.Custom && !string.IsNullOrEmpty(paramCustomOrder))
                DefaultOrder = paramCustomOrder;
        }


        private void SetTableName()
        {
            Type CDOInstance = typeof(T);

            TableName = "";
            // GetCustomAttributes(false) reads only attributes declared on T itself, not on its
            // base classes; the first CDOAttribute found supplies the name, and a null or empty
            // TableName counts as none.
            foreach (Object objAttribute in CDOInstance.GetCustomAttributes(false))
            {
                if (objAttribute is CDOAttribute)
                {
                    TableName = ((CDOAttribute)objAttribute).TableName;
                    break;
                }
            }
            if (string.IsNullOrEmpty(TableName))
                throw new PolymorphismReferenceException("指定的泛型參考物件不是標準CDO物件，請確認泛型型態是否正確。");
        }

        private void SetOrderColumnIsKey()
        {
            Type CDOInstance = typeof(T);

            DefaultOrder = "";
            PropertyInfo[] lstProperties = CDOInstance.GetProperties();
            foreach (PropertyInfo objProperty in lstProperties)
            {
                foreach (Object objAttribute in objProperty.GetCustomAttributes(false))
                {
                    if (objAttribute is CDOAttribute)
                    {
                        // Each primary-key column is appended in the order GetProperties returns
                        // the properties, joined with ", "; key columns order_no then line_no give
                        // "order_no, line_no".
                        if (((CDOAttribute)objAttribute).PrimaryKey == true)
                            DefaultOrder = DefaultOrder.Trim() == "" ? ((CDOAttribute)objAttribute).ColumnName :
                                DefaultOrder + ", " + ((CDOAttribute)objAttribute).ColumnName;
                    }
                }
            }
            // With no primary-key attribute on any property, the order falls back to "sid".
            if (DefaultOrder.Trim() == "")
                DefaultOrder = "sid";
        }


        /// <summary>
        /// 依據SID查詢資料表。
        /// </summary>
        /// <param name="paramSid">指定的Sid值。</param>
        /// <param name="paramInfo">查詢控制參數。</param>
        /// <returns>一筆查詢到的資料。</returns>
        public virtual T QueryBySid(int paramSid, QueryRelatedInfo paramInfo)
        {
            Type CDOInstance = typeof(T);
            StringBuilder strCMD = new StringBuilder();
            string strTableName = "";
            List<IDbDataParameter> lstDbCommand = new List<IDbDataParameter>();
            List<T> lstResult;

            // The table name is looked up again from T's attribute here rather than read from the
            // TableName field, with the same rule and the same exception.
            foreach (Object objAttribute in CDOInstance.GetCustomAttributes(false))
            {
                if (objAttribute is CDOAttribute)
                {
                    strTableName = ((CDOAttribute)objAttribute).TableName;
                    break;
                }
            }
            if (string.IsNullOrEmpty(strTableName))
                throw new PolymorphismReferenceException("指定的泛型參考物件不是標準CDO物件，請確認泛型型態是否正確。");

            strCMD.AppendLine("");
            // A non-empty paramInfo.Columns replaces "*" and goes into the SQL text as written; a
            // null paramInfo selects all columns.
            strCMD.AppendLine("SELECT " + ((paramInfo != null && paramInfo.Columns != "" && paramInfo.Columns != null) ? paramInfo.Columns + " " : "* "));
            strCMD.AppendLine("FROM " + strTableName + " ");
            strCMD.AppendLine("WHERE sid = @sid ");
            // The sid value travels as the @sid parameter built by Base_GetDbParamInstance rather
            // than inside the SQL text.
            lstDbCommand.Add(Base_GetDbParamInstance("@sid", paramSid));

            lstResult = MapData<T>(strCMD.ToString(), lstDbCommand);

            // Only the first mapped row is returned; a null list from MapData gives default(T),
            // which is null when T is a class.
            if (lstResult != null)
                return (T)lstResult[0];
            else
                return default(T);
        }


        /// <summary>
        /// 一般查詢。
        /// </summary>
        /// <param name="paramCDO">查詢條件。</param>
        /// <param name="paramInfo">其他查詢條件。</param>
        /// <returns>符合條件的查詢結果。</returns>
        public virtual object Query(T paramCDO, QueryRelatedInfo paramInfo = null)
        {
            StringBuilder strCMD = new StringBuilder();
            List<IDbDataParameter> lstDbCommand = new List<IDbDataParameter>();
            Type CDOInstance = typeof(T);
            strCMD.Length = 0;
            strCMD.AppendLine("SELECT " + ((paramInfo != null && paramInfo.Columns != "" && paramInfo.Columns != null) ? paramInfo.Columns + " " : "* "));
            strCMD.AppendLine("FROM " + TableName + " ");
            // "WHERE 1 = 1" lets every condition SetWhereCondition appends start with AND, whether
            // or not it is the first.
            strCMD.AppendLine("WHERE 1 = 1 ");
            lstDbCommand = this.SetWhereCondition<T>(paramCDO, ref strCMD);

            // A null paramInfo is replaced by a fresh one; a passed paramInfo with an empty
            // OrderBy is changed in place, so the caller's object keeps the default order
            // afterwards.
            if (paramInfo == null) paramInfo = new QueryRelatedInfo();
            if (paramInfo.OrderBy == null || paramInfo.OrderBy.Trim() == "")
                paramInfo.OrderBy = this.DefaultOrder;

            return Base_GetMultiTypeData<T>(strCMD, lstDbCommand, paramInfo);
        }

        /// <summary>
        /// 一般查詢。
        /// </summary>
        /// <param name="paramCondition">查詢條件。</param>
        /// <param name="paramInfo">其他查詢條件。</param>
        /// <returns>符合條件的查詢結果。</returns>
        public virtual object Find(Dictionary<string, Object> paramCondition, QueryRelatedInfo paramInfo)
        {
            return null;
        }
       


        /// <summary>
        /// 單項新增功能。
        /// </summary>
        /// <param name="paramCDO">CDO物件。</param>
        /// <param name="paramDBObject">連線物件。</param>
        /// <param name="paramSaveLog">是否進行Log訊息寫入。</param>
        /// <returns>物件Key值。</returns>
        public int Add(T paramCDO, DBBase paramDBObject = null, bool paramSaveLog = true)
        {
            // A null object is rejected before any database work; with no paramDBObject the insert
            // runs on this instance, otherwise the passed DBBase performs it.
            if (paramCDO == null)
                throw new ProjectException.ExceptionNullReference("必須要有CDO的物件!");

            int intResult = 0;

            if (paramDBObject == null)
                intResult = SubmitInsert<T>(paramCDO, paramSaveLog);
            else
                intResult = paramDBObject.SubmitInsert<T>(paramCDO, paramSaveLog);

            return intResult;
        }
        /// <summary>
        /// 多項新增功能。
        /// </summary>
        /// <param name="paramCDO">CDO物件。</param>
        /// <param name="paramDBObject">連線物件。</param>
        /// <param name="paramSaveLog">是否進行Log訊息寫入。</param>
        /// <returns>0:成功 255:失敗 65535:無影響。 </returns>
        public int Add(List<T> paramCDO, DBBase paramDBObject = null, bool paramSaveLog = true)
        {
            // An empty list is rejected with the same exception as a null one, so this method
            // never calls SubmitMultiInsert with nothing to insert.
            if (paramCDO == null || paramCDO.Count <= 0)
                throw new ProjectException.ExceptionNullReference("必須要有CDO的物件!");

            int intResult = 0;

            if (paramDBObject == null)
                intResult = SubmitMultiInsert<T>(paramCDO, paramSaveLog);
            else
                intResult = paramDBObject.SubmitMultiInsert<T>(paramCDO, paramSaveLog);

            return intResult;
        }


        /// <summary>
        /// 刪除功能。
        /// </summary>
        /// <param name="paramCDO">CDO物件。</param>
        /// <param name="paramDBObject">連線物件。</param>
        /// <param name="paramColumnNames">需要進行Null值更新的欄位清單。</param>
        /// <returns>比數結果。</returns>
        public int Delete(T paramCDO, DBBase paramDBObject = null, List<string> paramColumnNames = null)
        {
            if (paramCDO == null)
                throw new ProjectException.ExceptionNullReference("必須要有CDO的物件!");

            int intResult = 0;

            // Same dispatch as Add; paramColumnNames is passed through unchanged and the third
            // argument is always true here.
            if (paramDBObject == null)
                intResult = SubmitDelete<T>(paramCDO, paramColumnNames, true);
            else
                intResult = paramDBObject.SubmitDelete<T>(paramCDO, paramColumnNames, true);

            return intResult;
        }
        /// <summary>
        /// 多項刪除功能。
        /// </summary>
        /// <param name="paramCDO">CDO物件。</param>
        /// <param name="paramDBObject">連線物件。</param>
        /// <param name="paramColumnNames">需要進行Null值更新的欄位清單。</param>
        /// <returns>比數結果。</returns>
        public int Delete(List<T> paramCDO, DBBase paramDBObject = null, List<string> paramColumnNames = null)
        {
            if (paramCDO == null || paramCDO.Count <= 0)
                throw new ProjectException.ExceptionNullReference("必須要有CDO的物件!");

            int intResult = 0;

            if (paramDBObject == null)
                intResult = SubmitMultiDelete<T>(paramCDO, paramColumnNames, true);
            else
                intResult = paramDBObject.SubmitMultiDelete<T>(paramCDO, paramColumnNames, true);

            return intResult;
        }


        /// <summary>
        /// 更新功能。
        /// </summary>
        /// <param name="paramCDO">CDO物件。</param>
        /// <param name="paramDBObject">連線物件。</param>
        /// <param name="paramNullColumns">需要進行Null值更新的欄位清單。</param>
        /// <param name="paramSaveLog">是否進行Log訊息寫入。</param>
        /// <returns>比數結果。</returns>
        public int Update(T paramCDO, DBBase paramDBObject = null, List<string> paramNullColumns = null, bool paramSaveLog = true)
        {
            if (paramCDO == null)
                throw new ProjectException.ExceptionNullReference("必須要有CDO的物件!");

            int intResult = 0;

            // paramNullColumns and paramSaveLog pass straight through to SubmitUpdate, whichever
            // DBBase runs it.
            if (paramDBObject == null)
                intResult = SubmitUpdate<T>(paramCDO, paramNullColumns, paramSaveLog);
            else
                intResult = paramDBObject.SubmitUpdate<T>(paramCDO, paramNullColumns, paramSaveLog);

            return intResult;
        }
        /// <summary>
        /// 多項更新功能。
        /// </summary>
        /// <param name="paramCDO">CDO物件。</param>
        /// <param name="paramDBObject">連線物件。</param>
        /// <param name="paramNullColumns">需要進行Null值更新的欄位清單。</param>
        /// <param name="paramSaveLog">是否進行Log訊息寫入。</param>
        /// <returns>比數結果。</returns>
        public int Update(List<T> paramCDO, DBBase paramDBObject = null, List<string> paramNullColumns = null, bool paramSaveLog = true)
        {
            if (paramCDO == null || paramCDO.Count <= 0)
                throw new ProjectException.ExceptionNullReference("必須要有CDO的物件!");

            int intResult = 0;

            if (paramDBObject == null)
                intResult = SubmitMultiUpdate<T>(paramCDO, paramNullColumns, paramSaveLog);
            else
                intResult = paramDBObject.SubmitMultiUpdate<T>(paramCDO, paramNullColumns, paramSaveLog);

            return intResult;
        }
    }
}
