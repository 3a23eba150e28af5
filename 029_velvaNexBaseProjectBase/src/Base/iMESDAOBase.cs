/*
 * Gives data access for one entity type T, whose class must carry a CDOAttribute that names its
 * table. The constructor reads that table name and a default sort order from T's attributes once,
 * and Query uses both. The query methods build SQL text with a matching parameter list and pass it
 * to the inherited iMESDBBase helpers, which decide between paged, JSON, list or DataTable output.
 * The add, delete and update methods check their input and forward the entity or list to the
 * matching Submit method, on this object or on a caller-supplied iMESDBBase.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Core.DataObject;
using System.Reflection;
using velvaNex.Base.ProjectBase.Utility;
using velvaNex.Base.ProjectBase.ProjectException;
using System.Text;
using System.Web;
using System.Web.UI.WebControls;
using Newtonsoft.Json;
using velvaNex.Base.ProjectBase.ProjectConfig.PGSQL;


namespace velvaNex.Base.ProjectBase.Base
{
    /// <summary>
    /// The new() constraint lets the inherited mapping methods create result objects, and T must
    /// also carry a CDOAttribute with a non-empty TableName or construction throws.
    /// </summary>
    public class iMESDAOBase<T> : iMESDBBase where T : new()
    {
        #region [Fields]
        /// <summary>
        /// Column list used for ORDER BY when a query supplies none; the constructor may replace it
        /// with the primary key columns or a custom string.
        /// </summary>
        private string DefaultOrder = "sid";
        /// <summary>
        /// Filled by SetTableName from T's CDOAttribute and used by Query; QueryBySid reads the
        /// attribute again on its own instead of using this field.
        /// </summary>
        private string TableName = "";
        #endregion
        #region [Constructor]
        /// <summary>
        /// construct a DAO Base
        /// </summary>
        /// <param name="pDataBaseType"></param>
        /// <param name="paramDefaultOrderType"></param>
        /// <param name="paramCustomOrder"></param>
        protected iMESDAOBase(string pDataBaseType, DefaultOrderColumn paramDefaultOrderType, string paramCustomOrder = null) : base(pDataBaseType)
        {
            // Runs before the ordering setup, so a T without a table attribute throws before any
            // ordering work is done.
            SetTableName();
            if (paramDefaultOrderType == DefaultOrderColumn.SID)
                DefaultOrder = "sid";
            if (paramDefaultOrderType == DefaultOrderColumn.Key)
                SetOrderColumnIsKey();
            // A Custom order with a null or empty string falls back to the primary key columns,
            // exactly as DefaultOrderColumn.Key does.
            if (paramDefaultOrderType == DefaultOrderColumn.Custom && (string.IsNullOrEmpty(paramCustomOrder) || paramCustomOrder.Trim() == ""))
                SetOrderColumnIsKey();
            if (paramDefaultOrderType == DefaultOrderColumn.Custom && !string.IsNullOrEmpty(paramCustomOrder))
                DefaultOrder = paramCustomOrder;
        }
        /// <summary>
        /// Takes the first CDOAttribute found on T itself and throws PolymorphismReferenceException
        /// when there is none or its TableName is empty.
        /// </summary>
        private void SetTableName()
        {
            Type cdoType = typeof(T);
            TableName = "";

            foreach (object o in cdoType.GetCustomAttributes(false))
            {
                if (o is CDOAttribute)
                {
                    TableName = (o as CDOAttribute).TableName;
                    break;
                }
            }
            if (string.IsNullOrEmpty(TableName))
                throw new PolymorphismReferenceException("指定的泛型參考物件不是標準CDO物件，請確認泛型型態是否正確。");
        }
        /// <summary>
        /// Joins the ColumnName of every property whose CDOAttribute has PrimaryKey set, in the
        /// order GetProperties returns them; key columns lot_no and step_no give "lot_no, step_no",
        /// and with no key property the order goes back to "sid".
        /// </summary>
        private void SetOrderColumnIsKey()
        {
            Type cdoType = typeof(T);
            DefaultOrder = "";

            foreach (PropertyInfo p in cdoType.GetProperties())
            {
                foreach (object o in p.GetCustomAttributes(false))
                {
                    if (o is CDOAttribute)
                    {
                        if ((o as CDOAttribute).PrimaryKey)
                            DefaultOrder = DefaultOrder.Trim() == "" ? (o as CDOAttribute).ColumnName : DefaultOrder + ", " + (o as CDOAttribute).ColumnName;
                    }
                }
            }
            if (DefaultOrder.Trim() == "")
                DefaultOrder = "sid";
        }
        #endregion
        #region [Method]
        /// <summary>
        /// 由CDO物件自行查詢指定的SID資料
        /// </summary>
        /// <param name="paramSid"></param>
        /// <param name="paramInfo"></param>
        /// <returns></returns>
        public virtual T QueryBySid(int paramSid, QueryRelatedInfo paramInfo)
        {
            Type cdoType = typeof(T);
            StringBuilder sbCommand = new StringBuilder();
            string tableName = "";
            List<IDbDataParameter> paramList = new List<IDbDataParameter>();

            foreach (object o in cdoType.GetCustomAttributes(false))
            {
                if (o is CDOAttribute)
                {
                    tableName = (o as CDOAttribute).TableName;
                    break;
                }
            }

            if (string.IsNullOrEmpty(tableName))
                throw new PolymorphismReferenceException("指定的泛型參考物件不是標準CDO物件，請確認泛型型態是否正確。");

            sbCommand.AppendLine("");
            // A non-empty paramInfo.Columns is placed into the SELECT text as given; a null
            // paramInfo or blank Columns selects every column.
            sbCommand.AppendLine("SELECT " + ((paramInfo != null && paramInfo.Columns != "" && paramInfo.Columns != null) ? paramInfo.Columns + " " : "* "));
            sbCommand.AppendLine("FROM " + tableName + " ");
            sbCommand.AppendLine("WHERE sid = @sid ");
            // The sid travels as a bound parameter rather than being written into the SQL text.
            paramList.Add(Base_GetDbParamInstance("@sid", paramSid));

            List<T> data = MapData<T>(sbCommand.ToString(), paramList);

            // Only the first mapped row is returned, and default(T) when no row matches the sid.
            if (data != null && data.Count > 0)
                return data[0];
            else
                return default(T);

        }
        /// <summary>
        /// 由CDO物件自行查詢指定的SID資料
        /// 必須先把CDO內所有Column屬性設好
        /// </summary>
        /// <param name="paramCDO"></param>
        /// <param name="paramInfo"></param>
        /// <returns></returns>
        public virtual object Query(T paramCDO, QueryRelatedInfo paramInfo = null)
        {
            StringBuilder sbCommand = new StringBuilder();
            List<IDbDataParameter> paramList = new List<IDbDataParameter>();
            Type cdoType = typeof(T);
            sbCommand.Length = 0;
            sbCommand.AppendLine("SELECT " + ((paramInfo != null && paramInfo.Columns != "" && paramInfo.Columns != null) ? paramInfo.Columns + " " : "* "));
            sbCommand.AppendLine("FROM " + TableName + " ");
            // The constant true clause lets every condition added by SetWhereCondition begin with
            // AND, whether or not any came before it.
            sbCommand.AppendLine("WHERE 1 = 1 ");
            // Appends the between ranges and one condition per non-default column value of
            // paramCDO, and returns the parameters matching the placeholders it wrote.
            paramList = SetWhereCondition(paramCDO, ref sbCommand);

            // When the caller passes a QueryRelatedInfo with an empty OrderBy, DefaultOrder is
            // written into that same object, so the caller sees the change afterwards.
            if (paramInfo == null) paramInfo = new QueryRelatedInfo();
            if (paramInfo.OrderBy == null || paramInfo.OrderBy.Trim() == "")
                paramInfo.OrderBy = DefaultOrder;

            // The result may be a List<T>, JSON text, a page-count JSON string or a DataTable,
            // chosen by paramInfo's ReturnType and PageNum.
            return Base_GetMultiTypeData<T>(sbCommand, paramList, paramInfo);
        }

        /// <summary>
        /// 由Dictionary 取得此CDO類型的所有資料
        /// 可以下簡單的Where和OrderBy
        /// </summary>
        /// <param name="paramCondition"></param>
        /// <param name="paramInfo"></param>
        /// <returns></returns>
        public virtual object Find(Dictionary<string, object> paramCondition, QueryRelatedInfo paramInfo) { return null; }
        /// <summary>
        /// 由CDO物件自行新增
        /// </summary>
        /// <param name="paramCDO"></param>
        /// <param name="paramDBObject"></param>
        /// <param name="paramSaveLog"></param>
        /// <returns></returns>
        public int Add(T paramCDO, iMESDBBase paramDBObject = null, bool paramSaveLog = true)
        {
            // A null entity is rejected before any database work.
            if (paramCDO == null)
                throw new ExceptionNullReference("必須要有CDO的物件!");

            int iReturn = 0;

            // When paramDBObject is given the insert runs through that object instead of this one,
            // and paramSaveLog is passed along unchanged.
            if (paramDBObject == null)
                iReturn = SubmitInsert<T>(paramCDO, paramSaveLog);
            else
                iReturn = paramDBObject.SubmitInsert<T>(paramCDO, paramSaveLog);
            return iReturn;
        }

        /// <summary>
        /// 多筆CDO物件自行新增
        /// </summary>
        /// <param name="paramCDO"></param>
        /// <param name="paramDBObject"></param>
        /// <param name="paramSaveLog"></param>
        /// <returns></returns>
        public int Add(List<T> paramCDO, iMESDBBase paramDBObject = null, bool paramSaveLog = true)
        {
            // A null or empty list throws instead of being treated as zero rows.
            if (paramCDO == null || !(paramCDO.Count > 0))
                throw new ExceptionNullReference("必須要有CDO的物件!");

            int iReturn = 0;

            if (paramDBObject == null)
                iReturn = SubmitMultiInsert<T>(paramCDO, paramSaveLog);
            else
                iReturn = paramDBObject.SubmitMultiInsert<T>(paramCDO, paramSaveLog);
            return iReturn;
        }
        /// <summary>
        /// 由CDO物件自行刪除
        /// </summary>
        /// <param name="paramCDO"></param>
        /// <param name="paramDBObject"></param>
        /// <param name="paramColumnNames"></param>
        /// <returns></returns>
        public int Delete(T paramCDO, iMESDBBase paramDBObject = null, List<String> paramColumnNames = null)
        {
            if (paramCDO == null)
                throw new ExceptionNullReference("必須要有CDO的物件!");

            int iReturn = 0;

            // Deletes always pass true as the third Submit argument, and paramColumnNames is
            // forwarded as given.
            if (paramDBObject == null)
                iReturn = SubmitDelete<T>(paramCDO, paramColumnNames, true);
            else
                iReturn = paramDBObject.SubmitDelete<T>(paramCDO, paramColumnNames, true);
            return iReturn;
        }
        /// <summary>
        /// 多筆CDO物件自行刪除
        /// </summary>
        /// <param name="paramCDO"></param>
        /// <param name="paramDBObject"></param>
        /// <param name="paramColumnNames"></param>
        /// <returns></returns>
        public int Delete(List<T> paramCDO, iMESDBBase paramDBObject = null, List<String> paramColumnNames = null)
        {
            if (paramCDO == null || !(paramCDO.Count > 0))
                throw new ExceptionNullReference("必須要有CDO的物件!");

            int iReturn = 0;

            if (paramDBObject == null)
                iReturn = SubmitMultiDelete<T>(paramCDO, paramColumnNames, true);
            else
                iReturn = paramDBObject.SubmitMultiDelete<T>(paramCDO, paramColumnNames, true);
            return iReturn;
        }
        /// <summary>
        /// 由CDO物件自行更新
        /// </summary>
        /// <param name="paramCDO"></param>
        /// <param name="paramDBObject"></param>
        /// <param name="paramNullColumns"></param>
        /// <param name="paramSaveLog"></param>
        /// <returns></returns>
        public int Update(T paramCDO, iMESDBBase paramDBObject = null, List<string> paramNullColumns = null, bool paramSaveLog = true)
        {
            if (paramCDO == null)
                throw new ExceptionNullReference("必須要有CDO的物件!");
            int iReturn = 0;
            // paramNullColumns is forwarded to SubmitUpdate, and the returned count is whatever
            // the chosen object's Submit method reports.
            if (paramDBObject == null)
                iReturn = SubmitUpdate<T>(paramCDO, paramNullColumns, paramSaveLog);
            else
                iReturn = paramDBObject.SubmitUpdate<T>(paramCDO, paramNullColumns, paramSaveLog);
            return iReturn;
        }
        /// <summary>
        /// 多筆CDO物件自行更新
        /// </summary>
        /// <param name="paramCDO"></param>
        /// <param name="paramDBObject"></param>
        /// <param name="paramNullColumns"></param>
        /// <param name="paramSaveLog"></param>
        /// <returns></returns>
        public int Update(List<T> paramCDO, iMESDBBase paramDBObject = null, List<string> paramNullColumns = null, bool paramSaveLog = true)
        {
            // Same routing as the single-entity update, but a null or empty list throws first.
            if (paramCDO == null || !(paramCDO.Count > 0))
                throw new ExceptionNullReference("必須要有CDO的物件!");

            int iReturn = 0;

            if (paramDBObject == null)
                iReturn = SubmitMultiUpdate<T>(paramCDO, paramNullColumns, paramSaveLog);
            else
                iReturn = paramDBObject.SubmitMultiUpdate<T>(paramCDO, paramNullColumns, paramSaveLog);
            return iReturn;
        }
        #endregion
    }
}
