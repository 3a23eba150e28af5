/*
 * Maps the maintenance log table to a CDO-attributed class and wraps queries and writes in a
 * DBBase-derived data access class. Each query builds its SQL text in a StringBuilder and hands
 * it, with parameters made by Base_GetDbParamInstance, to base helpers. SetWhereCondition turns
 * the non-blank fields of a filter CDO into AND clauses. Add, Delete and Update reject null or
 * empty input, then submit either through this object or through a DBBase the caller passes in.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using velvaNex.Base.ProjectBase.ProjectException;
using velvaNex.Base.ProjectBase.ProjectException.PGSQL;
using velvaNex.Base.ProjectBase.Base;
using Core.DataObject;

namespace velvaNex.Base.ProjectBase.MaintainLog.PGSQL
{
    /// <summary>
    /// The class attribute names the table. Each property attribute gives the column name and SQL
    /// type, and sid is marked as the primary key.
    /// </summary>
    [CDO(TableName = "tb_system_maintain_log")]
    public class CDOtb_system_maintain_log : CDOBase
    {
        /// <summary>
        /// The fields are nullable so that a filter CDO can leave a column unset.
        /// </summary>
        [CDO(ColumnName = "sid", DBType = SqlDbType.Int, PrimaryKey = true)]
        public int? sid { get; set; }
        [CDO(ColumnName = "project_name", DBType = SqlDbType.NVarChar)]
        public string project_name { get; set; }
        [CDO(ColumnName = "maintain_mode", DBType = SqlDbType.NVarChar)]
        public string maintain_mode { get; set; }
        [CDO(ColumnName = "maintain_table", DBType = SqlDbType.NVarChar)]
        public string maintain_table { get; set; }
        [CDO(ColumnName = "maintain_context", DBType = SqlDbType.Text)]
        public string maintain_context { get; set; }
        [CDO(ColumnName = "insert_datetime", DBType = SqlDbType.DateTime)]
        public DateTime? insert_datetime { get; set; }
        [CDO(ColumnName = "insert_man", DBType = SqlDbType.NVarChar)]
        public string insert_man { get; set; }
        [CDO(ColumnName = "ip", DBType = SqlDbType.NVarChar)]
        public string ip { get; set; }
        [CDO(ColumnName = "work_process", DBType = SqlDbType.NVarChar)]
        public string work_process { get; set; }
    }

    public class DAOtb_system_maintain_log : DBBase
    {
        /// <summary>
        /// 透過SID取得資訊
        /// </summary>
        /// <param name="paramSid"></param>
        /// <returns></returns>
        public CDOtb_system_maintain_log QueryBySid(int paramSid)
        {
            StringBuilder CommandText = new StringBuilder();
            List<IDbDataParameter> paramList = new List<IDbDataParameter>();

            CommandText.Length = 0;
            CommandText.AppendLine("SELECT * FROM tb_system_maintain_log ");
            CommandText.AppendLine("WHERE sid = @sid ");

            // The sid goes in as a parameter, not as text in the SQL.
            paramList.Add(Base_GetDbParamInstance("@sid", paramSid));

            List<CDOtb_system_maintain_log> ReturnDatas = MapData<CDOtb_system_maintain_log>(CommandText.ToString(), paramList);
            // When MapData returns a list, the first row is returned. When MapData returns null,
            // this method returns null.
            if (ReturnDatas != null)
                return ReturnDatas[0];
            else
                return null;
        }
        /// <summary> Linq查詢Table資料
        /// </summary>
        /// <param name="paramBeginDate"></param>
        /// <param name="paramEndDate"></param>
        /// <param name="paramProjectName"></param>
        /// <returns></returns>
        public DataTable Query(DateTime paramBeginDate, DateTime paramEndDate,
                                string paramProjectName)
        {
            StringBuilder CommandText = new StringBuilder();
            List<IDbDataParameter> paramList = new List<IDbDataParameter>();

            CommandText.Length = 0;
            CommandText.AppendLine("SELECT * FROM tb_system_maintain_log");
            // BETWEEN includes both ends. The dates are written into the SQL as "yyyy.MM.dd
            // HH:mm:ss" literals rather than as parameters.
            CommandText.AppendLine("WHERE insert_datetime BETWEEN '" +
                    paramBeginDate.ToString("yyyy.MM.dd HH:mm:ss") + "' AND '" +
                    paramEndDate.ToString("yyyy.MM.dd HH:mm:ss") + "' ");
            // A null name becomes an empty string, and single quotes are doubled so that a'b is
            // written as 'a''b'.
            CommandText.AppendLine("AND project_name = '" + (paramProjectName ?? "").Replace("'", "''") + "' ");
            CommandText.AppendLine("ORDER BY insert_datetime DESC;");

            // Rows come back newest first. Only the SQL text is passed, because this query has no
            // parameters.
            return GetDataTableBySql(CommandText.ToString());
        }
        /// <summary>
        /// 查询
        /// </summary>
        /// <param name="paramCDO"></param>
        /// <param name="paramInfo"></param>
        /// <returns></returns>
        public object Query(CDOtb_system_maintain_log paramCDO, QueryRelatedInfo paramInfo)
        {
            StringBuilder CommandText = new StringBuilder();
            List<IDbDataParameter> paramList = new List<IDbDataParameter>();

            CommandText.Length = 0;
            CommandText.AppendLine("SELECT * FROM tb_system_maintain_log");
            // "1 = 1" lets every condition appended later start with AND, whether or not any are
            // added.
            CommandText.AppendLine("WHERE 1 = 1 ");

            // The conditions are appended to the same builder, and the list returned here replaces
            // paramList.
            paramList = SetWhereCondition(paramCDO, ref CommandText);
            // This writes the default order into the caller's paramInfo object.
            if (paramInfo.OrderBy == null || paramInfo.OrderBy.Trim() == "") paramInfo.OrderBy = "insert_datetime DESC";
            return Base_GetMultiTypeData<CDOtb_system_maintain_log>(CommandText, paramList, paramInfo);
        }
        /// <summary> 给Linq用的查询条件
        /// </summary>
        /// <param name="paramCDO"></param>
        /// <param name="paramCommand"></param>
        /// <returns></returns>
        private List<IDbDataParameter> SetWhereCondition(CDOtb_system_maintain_log paramCDO, ref StringBuilder paramCommand)
        {
            // A null CDO adds no conditions and returns an empty list, so the query selects every
            // row.
            List<IDbDataParameter> rDBParam = new List<IDbDataParameter>();
            if (paramCDO != null)
            {
                // A sid of 0 counts as unset, just like null.
                if ((paramCDO.sid != null) && (paramCDO.sid != 0))
                {
                    paramCommand.AppendLine("AND sid = @sid ");
                    rDBParam.Add(Base_GetDbParamInstance("@sid", paramCDO.sid));
                }
                // A non-blank value without commas becomes LIKE with the value as a parameter. No
                // wildcards are added, so it matches exactly unless the caller's value contains %
                // or _.
                if ((paramCDO.project_name != null) && (paramCDO.project_name.Trim() != "") && (!paramCDO.project_name.Contains(",")))
                {
                    paramCommand.AppendLine("AND project_name LIKE @project_name");
                    rDBParam.Add(Base_GetDbParamInstance("@project_name", paramCDO.project_name));
                }
                else if ((paramCDO.project_name != null) && (paramCDO.project_name.Trim() != "") && (paramCDO.project_name.Contains(",")))
                {
                    // Example: "A,B" splits into {"A","B"}. The pieces are not trimmed, so "A, B"
                    // gives " B". They go to ParseWhereCommandByIN along with the column name, the
                    // parameter list and the command.
                    ParseWhereCommandByIN("project_name", paramCDO.project_name.Split(','), rDBParam, ref paramCommand);
                }
                // maintain_mode, maintain_table and maintain_context follow the same two branches.
                // insert_datetime, insert_man, ip and work_process are never filtered here.
                if ((paramCDO.maintain_mode != null) && (paramCDO.maintain_mode.Trim() != "") && (!paramCDO.maintain_mode.Contains(",")))
                {
                    paramCommand.AppendLine("AND maintain_mode LIKE @maintain_mode");
                    rDBParam.Add(Base_GetDbParamInstance("@maintain_mode", paramCDO.maintain_mode));
                }
                else if ((paramCDO.maintain_mode != null) && (paramCDO.maintain_mode.Trim() != "") && (paramCDO.maintain_mode.Contains(",")))
                {
                    ParseWhereCommandByIN("maintain_mode", paramCDO.maintain_mode.Split(','), rDBParam, ref paramCommand);
                }
                if ((paramCDO.maintain_table != null) && (paramCDO.maintain_table.Trim() != "") && (!paramCDO.maintain_table.Contains(",")))
                {
                    paramCommand.AppendLine("AND maintain_table LIKE @maintain_table");
                    rDBParam.Add(Base_GetDbParamInstance("@maintain_table", paramCDO.maintain_table));
                }
                else if ((paramCDO.maintain_table != null) && (paramCDO.maintain_table.Trim() != "") && (paramCDO.maintain_table.Contains(",")))
                {
                    ParseWhereCommandByIN("maintain_table", paramCDO.maintain_table.Split(','), rDBParam, ref paramCommand);
                }
                if ((paramCDO.maintain_context != null) && (paramCDO.maintain_context.Trim() != "") && (!paramCDO.maintain_context.Contains(",")))
                {
                    paramCommand.AppendLine("AND maintain_context LIKE @maintain_context");
                    rDBParam.Add(Base_GetDbParamInstance("@maintain_context", paramCDO.maintain_context));
                }
                else if ((paramCDO.maintain_context != null) && (paramCDO.maintain_context.Trim() != "") && (paramCDO.maintain_context.Contains(",")))
                {
                    ParseWhereCommandByIN("maintain_context", paramCDO.maintain_context.Split(','), rDBParam, ref paramCommand);
                }
            }
            return rDBParam;
        }
        /// <summary> 新增
        /// </summary>
        /// <param name="paramCDO">資料</param>
        /// <param name="paramDBObject">指定交易</param>
        public int Add(CDOtb_system_maintain_log paramCDO, DBBase paramDBObject = null, bool paramIsLog = true)
        {
            // Null input throws before any database call.
            if (paramCDO == null)
                throw new ExceptionNullReference("必須要有CDO的物件!");

            int rRESULT = 0;
            // With no DBBase passed in, the insert runs through this object. Otherwise it runs on
            // paramDBObject. The int result is returned unchanged.
            if (paramDBObject == null)
                rRESULT = base.SubmitInsert<CDOtb_system_maintain_log>(paramCDO, true);
            else
                rRESULT = paramDBObject.SubmitInsert<CDOtb_system_maintain_log>(paramCDO, true);
            
            return rRESULT;
        }
        /// <summary> 新增
        /// </summary>
        /// <param name="paramCDO">資料</param>
        /// <param name="paramDBObject">指定交易</param>
        public int Add(List<CDOtb_system_maintain_log> paramCDO, DBBase paramDBObject = null)
        {
            // An empty list is rejected just like null.
            if (paramCDO == null || paramCDO.Count <= 0)
                throw new ExceptionNullReference("必須要有CDO的物件!");

            int rRESULT = 0;
            if (paramDBObject == null)
                rRESULT = base.SubmitMultiInsert<CDOtb_system_maintain_log>(paramCDO, true);
            else
                rRESULT = paramDBObject.SubmitMultiInsert<CDOtb_system_maintain_log>(paramCDO, true);
            return rRESULT;
        }
        /// <summary> 刪除
        /// </summary>
        /// <param name="paramCDO">資料</param>
        /// <param name="paramDBObject">指定交易</param>
        /// <param name="paramColumnNames">指定條件名稱 (只能是KEY值)</param>
        public int Delete(CDOtb_system_maintain_log paramCDO, DBBase paramDBObject = null, List<string> paramColumnNames = null)
        {
            if (paramCDO == null)
                throw new ExceptionNullReference("必須要有CDO的物件!");

            int rRESULT = 0;
            // paramColumnNames is passed through unchanged, including when it is null.
            if (paramDBObject == null)
                rRESULT = base.SubmitDelete<CDOtb_system_maintain_log>(paramCDO, paramColumnNames, true);
            else
                rRESULT = paramDBObject.SubmitDelete<CDOtb_system_maintain_log>(paramCDO, paramColumnNames, true);
            return rRESULT;
        }
        /// <summary> 刪除
        /// </summary>
        /// <param name="paramCDO">資料</param>
        /// <param name="paramDBObject">指定交易</param>
        /// <param name="paramColumnNames">指定條件名稱 (只能是KEY值)</param>
        public int Delete(List<CDOtb_system_maintain_log> paramCDO, DBBase paramDBObject = null, List<string> paramColumnNames = null)
        {
            if (paramCDO == null || paramCDO.Count <= 0)
                throw new ExceptionNullReference("必須要有CDO的物件!");

            int rRESULT = 0;
            if (paramDBObject == null)
                rRESULT = base.SubmitMultiDelete<CDOtb_system_maintain_log>(paramCDO, paramColumnNames, true);
            else
                rRESULT = paramDBObject.SubmitMultiDelete<CDOtb_system_maintain_log>(paramCDO, paramColumnNames, true);
            return rRESULT;
        }
        /// <summary> 更新
        /// </summary>
        /// <param name="paramCDO">資料</param>
        /// <param name="paramDBObject">指定交易</param>
        /// <param name="paramNullColumns">更新欄位的值為null時必須輸入此值</param>
        public int Update(CDOtb_system_maintain_log paramCDO, DBBase paramDBObject = null, List<string> paramNullColumns = null)
        {
            if (paramCDO == null)
                throw new ExceptionNullReference("必須要有CDO的物件!");

            int rRESULT = 0;
            // paramNullColumns is forwarded unchanged to the update call.
            if (paramDBObject == null)
                rRESULT = base.SubmitUpdate<CDOtb_system_maintain_log>(paramCDO, paramNullColumns, true);
            else
                rRESULT = paramDBObject.SubmitUpdate<CDOtb_system_maintain_log>(paramCDO, paramNullColumns, true);
            return rRESULT;
        }
        /// <summary> 更新
        /// </summary>
        /// <param name="paramCDO">資料</param>
        /// <param name="paramDBObject">指定交易</param>
        /// <param name="paramNullColumns">更新欄位的值為null時必須輸入此值</param>
        public int Update(List<CDOtb_system_maintain_log> paramCDO, DBBase paramDBObject = null, List<string> paramNullColumns = null)
        {
            if (paramCDO == null || paramCDO.Count <= 0)
                throw new ExceptionNullReference("必須要有CDO的物件!");

            int rRESULT = 0;
            if (paramDBObject == null)
                rRESULT = base.SubmitMultiUpdate<CDOtb_system_maintain_log>(paramCDO, paramNullColumns, true);
            else
                rRESULT = paramDBObject.SubmitMultiUpdate<CDOtb_system_maintain_log>(paramCDO, paramNullColumns, true);
            return rRESULT;
        }
    }
}
