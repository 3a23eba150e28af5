/*
 * Maps rows of tb_system_event_log onto CDOtb_system_event_log through CDO attributes (C# resolves
 * [CDO] to CDOAttribute), with sid marked as the primary key, and supplies a data-access class for
 * that table that derives from DBBase directly. Query composes a SELECT over the table, appends
 * filters taken from the non-empty fields of a condition object, and orders by insert_datetime
 * unless told otherwise, running through the inherited Base_GetMultiTypeData. The Add, Delete and
 * Update methods reject null or empty input and call the inherited Submit methods on this instance
 * or on a caller-supplied DBBase, always passing true as the last argument.
 */
using velvaNex.Base.ProjectBase.Base;
using Core.DataObject;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Linq;

namespace velvaNex.Base.ProjectBase.EventLog.PGSQL
{
    /// <summary>
    /// <para>說明/Description:</para>
    /// <para>物件資料存取類別：tb_system_event_log</para>
    /// </summary>
    [CDO(TableName = "tb_system_event_log")]
    public class CDOtb_system_event_log : CDOBase
    {
        /// <summary>建構子。</summary>
        public CDOtb_system_event_log()
        { }


        /// <summary>
        /// 取得或設定 SID。
        /// </summary>
        [CDO(ColumnName = "sid", DBType = SqlDbType.Int, PrimaryKey = true)]
        public int? sid { get; set; }
        /// <summary>
        /// 取得或設定 畫面控制項名稱。
        /// </summary>
        [CDO(ColumnName = "form_name", DBType = SqlDbType.NVarChar)]
        public string form_name { get; set; }
        /// <summary>
        /// 取得或設定 畫面名稱。
        /// </summary>
        [CDO(ColumnName = "form_text", DBType = SqlDbType.NVarChar)]
        public string form_text { get; set; }
        /// <summary>
        /// 取得或設定 Event Log 的內容。
        /// </summary>
        [CDO(ColumnName = "log_desc", DBType = SqlDbType.NVarChar)]
        public string log_desc { get; set; }
        /// <summary>
        /// 取得或設定 Log 層級(0~4)，0:DEBUG2 1:DEBUG1 2:INFO 3:WARN 4:ERROR
        /// </summary>
        [CDO(ColumnName = "log_level", DBType = SqlDbType.Int)]
        public int? log_level { get; set; }
        /// <summary>
        /// 取得或設定 異動時間。
        /// </summary>
        [CDO(ColumnName = "insert_datetime", DBType = SqlDbType.DateTime)]
        public DateTime? insert_datetime { get; set; }
        /// <summary>
        /// 取得或設定 異動人員。
        /// </summary>
        [CDO(ColumnName = "insert_man", DBType = SqlDbType.NVarChar)]
        public string insert_man { get; set; }
    }


    /// <summary>
    /// 物件資料存取類別。
    /// </summary>
    public class DAOtb_system_event_log : DBBase
    {
        /// <summary>建構子。</summary>
        public DAOtb_system_event_log()
            : base()
        { }


        /// <summary>
        /// 一般查詢。
        /// </summary>
        /// <param name="paramCondition">查詢條件。</param>
        /// <param name="paramInfo">其他查詢條件。</param>
        /// <returns>符合條件的查詢結果。</returns>
        public object Query(CDOtb_system_event_log paramCondition, QueryRelatedInfo paramInfo)
        {
            // Always selects every column, since unlike the generic DAO no column list is read
            // from paramInfo.
            StringBuilder strCMD = new StringBuilder();
            List<IDbDataParameter> lstDbCommand = new List<IDbDataParameter>();

            strCMD.AppendLine("SELECT * FROM tb_system_event_log ");
            // "WHERE 1 = 1" lets each filter SetWhereCondition adds begin with AND.
            strCMD.AppendLine("WHERE 1 = 1 ");
            lstDbCommand = SetWhereCondition(paramCondition, ref strCMD);

            // paramInfo must not be null, as its OrderBy is read directly; an empty order is set
            // to insert_datetime on the caller's object itself.
            if (paramInfo.OrderBy == null || paramInfo.OrderBy.Trim() == "")
                paramInfo.OrderBy = "insert_datetime";

            return Base_GetMultiTypeData<CDOtb_system_event_log>(strCMD, lstDbCommand, paramInfo);
        }


        /// <summary>
        /// 設定WHERE的條件。
        /// </summary>
        /// <param name="paramCDO">查詢條件的CDO物件。</param>
        /// <param name="paramCommand">指定的Command物件。</param>
        /// <returns>指定的Command物件。</returns>
        private List<IDbDataParameter> SetWhereCondition(CDOtb_system_event_log paramCDO, ref StringBuilder paramCommand)
        {
            // Builds filters only from sid, form_name, form_text, log_desc and log_level;
            // insert_datetime and insert_man are never used as conditions. Each SQL line is added
            // together with its parameter, so names and values stay paired.
            List<IDbDataParameter> lstResult = new List<IDbDataParameter>();

            // A null condition object adds no filter, so the query covers the whole table.
            if (paramCDO != null)
            {
                // A sid of 0 is treated like null, so no sid filter is added for it.
                if (paramCDO.sid != null && paramCDO.sid != 0)
                {
                    paramCommand.AppendLine("AND sid = @sid ");
                    lstResult.Add(Base_GetDbParamInstance("@sid", paramCDO.sid));
                }
                // A value without commas becomes a LIKE match on the value exactly as given, so
                // wildcards must already be in it: "Frm%" matches every name starting with Frm,
                // while "Frm" alone matches only that name. A value with commas is split instead,
                // so "FrmA,FrmB" yields the untrimmed pieces "FrmA" and "FrmB", which go to
                // ParseWhereCommandByIN along with the same parameter list and builder. A value
                // that is empty or only spaces adds no filter.
                if (paramCDO.form_name != null && paramCDO.form_name.Trim() != "" && paramCDO.form_name.Contains(",") == false)
                {
                    paramCommand.AppendLine("AND form_name LIKE @form_name");
                    lstResult.Add(Base_GetDbParamInstance("@form_name", paramCDO.form_name));
                }
                else if (paramCDO.form_name != null && paramCDO.form_name.Trim() != "" && paramCDO.form_name.Contains(","))
                    ParseWhereCommandByIN("form_name", paramCDO.form_name.Split(new char[] { ',' }), lstResult, ref paramCommand);
                // form_text and log_desc follow the same LIKE-or-split rule as form_name.
                if (paramCDO.form_text != null && paramCDO.form_text.Trim() != "" && paramCDO.form_text.Contains(",") == false)
                {
                    paramCommand.AppendLine("AND form_text LIKE @form_text");
                    lstResult.Add(Base_GetDbParamInstance("@form_text", paramCDO.form_text));
                }
                else if (paramCDO.form_text != null && paramCDO.form_text.Trim() != "" && paramCDO.form_text.Contains(","))
                    ParseWhereCommandByIN("form_text", paramCDO.form_text.Split(new char[] { ',' }), lstResult, ref paramCommand);
                if (paramCDO.log_desc != null && paramCDO.log_desc.Trim() != "" && paramCDO.log_desc.Contains(",") == false)
                {
                    paramCommand.AppendLine("AND log_desc LIKE @log_desc");
                    lstResult.Add(Base_GetDbParamInstance("@log_desc", paramCDO.log_desc));
                }
                else if (paramCDO.log_desc != null && paramCDO.log_desc.Trim() != "" && paramCDO.log_desc.Contains(","))
                    ParseWhereCommandByIN("log_desc", paramCDO.log_desc.Split(new char[] { ',' }), lstResult, ref paramCommand);
                // A level of 0 is treated like null, so it adds no filter and only levels other
                // than 0 can be selected here.
                if (paramCDO.log_level != null && paramCDO.log_level != 0)
                {
                    paramCommand.AppendLine("AND log_level = @log_level ");
                    lstResult.Add(Base_GetDbParamInstance("@log_level", paramCDO.log_level));
                }
            }

            return lstResult;
        }


        /// <summary>
        /// 新增功能。
        /// </summary>
        /// <param name="paramCDO">CDO物件。</param>
        /// <param name="paramDBObject">連線物件。</param>
        /// <returns>物件Key值。</returns>
        public int Add(CDOtb_system_event_log paramCDO, DBBase paramDBObject = null)
        {
            // True is always passed for the flag that DAOBase.Add exposes as paramSaveLog, so
            // callers cannot turn it off here.
            if (paramCDO == null)
                throw new ProjectException.ExceptionNullReference("必須要有CDO的物件!");

            int intResult = 0;

            if (paramDBObject == null)
                intResult = SubmitInsert<CDOtb_system_event_log>(paramCDO, true);
            else
                intResult = paramDBObject.SubmitInsert<CDOtb_system_event_log>(paramCDO, true);

            return intResult;
        }
        /// <summary>
        /// 多項新增功能。
        /// </summary>
        /// <param name="paramCDO">CDO物件。</param>
        /// <param name="paramDBObject">連線物件。</param>
        /// <returns>0:成功 255:失敗 65535:無影響 </returns>
        public int Add(List<CDOtb_system_event_log> paramCDO, DBBase paramDBObject = null)
        {
            // Rejects an empty list just like a null one.
            if (paramCDO == null || paramCDO.Count <= 0)
                throw new ProjectException.ExceptionNullReference("必須要有CDO的物件!");

            int intResult = 0;

            if (paramDBObject == null)
                intResult = SubmitMultiInsert<CDOtb_system_event_log>(paramCDO, true);
            else
                intResult = paramDBObject.SubmitMultiInsert<CDOtb_system_event_log>(paramCDO, true);

            return intResult;
        }


        /// <summary>
        /// 刪除功能。
        /// </summary>
        /// <param name="paramCDO">CDO物件。</param>
        /// <param name="paramDBObject">連線物件。</param>
        /// <returns>0:成功 255:失敗 65535:無影響 </returns>
        public int Delete(CDOtb_system_event_log paramCDO, DBBase paramDBObject = null)
        {
            if (paramCDO == null)
                throw new ProjectException.ExceptionNullReference("必須要有CDO的物件!");

            int intResult = 0;

            // No column list is sent, only null, with true as the third argument.
            if (paramDBObject == null)
                intResult = SubmitDelete<CDOtb_system_event_log>(paramCDO, null, true);
            else
                intResult = paramDBObject.SubmitDelete<CDOtb_system_event_log>(paramCDO, null, true);

            return intResult;
        }
        /// <summary>
        /// 多項刪除功能。
        /// </summary>
        /// <param name="paramCDO">CDO物件。</param>
        /// <param name="paramDBObject">連線物件。</param>
        /// <returns>0:成功 255:失敗 65535:無影響 </returns>
        public int Delete(List<CDOtb_system_event_log> paramCDO, DBBase paramDBObject = null)
        {
            if (paramCDO == null || paramCDO.Count <= 0)
                throw new ProjectException.ExceptionNullReference("必須要有CDO的物件!");

            int intResult = 0;

            if (paramDBObject == null)
                intResult = SubmitMultiDelete<CDOtb_system_event_log>(paramCDO, null, true);
            else
                intResult = paramDBObject.SubmitMultiDelete<CDOtb_system_event_log>(paramCDO, null, true);

            return intResult;
        }


        /// <summary>
        /// 更新功能。
        /// </summary>
        /// <param name="paramCDO">CDO物件。</param>
        /// <param name="paramDBObject">連線物件。</param>
        /// <returns>0:成功 255:失敗 65535:無影響 </returns>
        public int Update(CDOtb_system_event_log paramCDO, DBBase paramDBObject = null)
        {
            // Unlike DAOBase.Update, no null-column list can be given: null is always sent, and
            // the log flag is always true.
            if (paramCDO == null)
                throw new ProjectException.ExceptionNullReference("必須要有CDO的物件!");

            int intResult = 0;

            if (paramDBObject == null)
                intResult = SubmitUpdate<CDOtb_system_event_log>(paramCDO, null, true);
            else
                intResult = paramDBObject.SubmitUpdate<CDOtb_system_event_log>(paramCDO, null, true);

            return intResult;
        }
    }
}
