/*
 * Builds client-side validation for an input view from a data object's schema. For each schema
 * column it finds the control with the same ID in the view and emits JavaScript tests for required
 * values, string length, numbers and dates. The tests go into a checkData() function that is
 * registered once per page as startup script, together with a ValidateDate helper. Message texts
 * come from the ResourceManager when one is given, otherwise from built-in text. The bool result
 * reports only whether any test was emitted, not whether the entered data is valid.
 */
using System;
using System.Data;
using System.Security.Cryptography;
using System.Text;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Resources;
using Core.DataObject.DataCheck;

   namespace Core.DataObject.DataSourceSupport
   {
    /// <summary>
    /// 增強版的Web based Audi Data Checker
    /// 利用 Client-side Javascript 檢查欄位。
    /// <example>
    ///imp.Employer = Employer_text.Text.Trim();
    ///if(imp.Employer.Equals(""))
    ///{
    ///    scr.Text = "<Script language =\"JavaScript\">";
    ///    scr.Text += "alert('雇主人名稱 不可空白');";
    ///    scr.Text += "</Script>";
    ///    this.Controls.Add(scr);
    ///    return false;
    ///}
    ///    *   DataChecker sampleChecker = new
    /// WebBasedEnhancedDataChecker(this, Search_DetailsView, 
    ///            this.Master.Form.UniqueID, sampleDo);
    /// if(sampleChecker.CheckData())
    /// DataChecker 類別
    /// </example>
    /// </summary>
    public class WebBasedEnhancedDataChecker : DataChecker
    {
        private CompositeDataBoundControl basedView;
        private Page basedPage;
        /// <summary>
        /// Prefixed to every control reference, so the script reaches fields as form.control.
        /// WebAudiBase passes the page form's UniqueID.
        /// </summary>
        private string formName = "";
        private string itemCellHeader;
        ControlCollection controlCollection = null;
        /// <summary>
        /// Null means the built-in message texts are used instead of resource strings.
        /// </summary>
        ResourceManager rm;
        /// <summary>
        /// Constructor
        /// </summary>
        public WebBasedEnhancedDataChecker(Page newBasedPage,
            CompositeDataBoundControl newBasedView, string newFormName,
            ISchemaSupportable newSchemaDataObject,ResourceManager newRm)
        {
            basedView = newBasedView;
            formName = newFormName;
            // The data object is stored in a field inherited from DataChecker, and CheckError
            // reads its schema table.
            schemaDataObject = newSchemaDataObject;
            basedPage = newBasedPage;
            rm = newRm;
        }
        /// <summary>
        /// Same as the main constructor with no resource manager, so the built-in messages are
        /// used.
        /// </summary>
        public WebBasedEnhancedDataChecker(Page newBasedPage,
            CompositeDataBoundControl newBasedView, string newFormName,
            ISchemaSupportable newSchemaDataObject)
            : this(newBasedPage, newBasedView, newFormName,newSchemaDataObject,null)
        { }
        ///<summary>
        /// Checked的目標FormView物件
        /// </summary>
        public CompositeDataBoundControl CheckedBasedView
        {
            get { return basedView; }
            set { basedView = value; }
        }
        ///<summary>
        /// Checked的目標GridView的Control Collection
        /// </summary>
        public ControlCollection DataGridControlCollection
        {
            get { return controlCollection; }
            set { controlCollection = value; }
        }

        ///<summary>
        /// 指定Checked的目標GridView物件的TableCell
        /// </summary>
        public string DataGridItemCellHeader
        {
            get { return itemCellHeader; }
            set { itemCellHeader = value; }
        }

        /// <summary>
        /// Both public entry points only build and register the script; nothing is checked on the
        /// server.
        /// </summary>
        public override bool CheckData()
        {
            return CheckError();
        }
        /// <summary>
        /// 做Check的動作，以Client-side Javascript來處理欄位資料。
        /// </summary>
        /// <returns></returns>
        public override bool CheckDataAndShowError()
        {
            return CheckError();
        }
        #region 成員：JavaScript片段
        /// <summary>
        /// JavaScript片段--檢查數字
        /// </summary>
        /// <param name="columnName"></param>
        /// <param name="controlId"></param>
        /// <returns></returns>
        protected virtual string JavaScriptCheckNumber(String columnName, string controlId)
        {
            // Resource key CommonFieldMustBeNumber replaces the built-in suffix when a manager is
            // set.
            string cl;
            if(rm==null)
            cl= "必須是數字！";
            else
                cl = rm.GetString("CommonFieldMustBeNumber");
            StringBuilder strbuffer = new StringBuilder();
            // In JavaScript isNaN("") is false, so an empty field passes this test, while "12a"
            // fails it and focuses the field.
            strbuffer.Append("if(isNaN(" + formName + "." + controlId + ".value)){");
            strbuffer.Append("alert('" + columnName + cl + "');");
            strbuffer.Append(formName + "." + controlId + ".focus();");
            strbuffer.Append("return false;}");
            return strbuffer.ToString();
        }
        /// <summary>
        /// JavaScript 片段--檢查日期
        /// </summary>
        /// <returns></returns>
        protected virtual string JavaScriptCheckDateFunction()
        {
            StringBuilder strbuffer = new StringBuilder();
            // Emitted as text; the entered value is split on '/' and read as year/month/day.
            strbuffer.Append("function ValidateDate(control){");
            strbuffer.Append("var bolDateValid;  ");
            strbuffer.Append("bolDateValid=true;");
            strbuffer.Append("var aryTmp=new Array(2); ");
            strbuffer.Append("aryTmp=control.value.split('/');      ");
            // Anything other than exactly three parts is rejected before the numeric tests.
            strbuffer.Append("if(aryTmp.length!=3){");
            strbuffer.Append("alert('日期格式不正確');");
            strbuffer.Append("control.focus();");
            strbuffer.Append("return false;");
            strbuffer.Append("}");
            strbuffer.Append("if(isNaN(aryTmp[0]) || isNaN(aryTmp[1]) || isNaN(aryTmp[2])){");
            strbuffer.Append("alert('年月日,都必需是數字!');");
            strbuffer.Append("control.focus();");
            strbuffer.Append(" return false;");
            strbuffer.Append("}");
            // The year must be 1 to 2100 and the month 1 to 12.
            strbuffer.Append("if(aryTmp[0]<1 || aryTmp[0]>2100){");
            strbuffer.Append("alert('日期,年格式不正確,請重新輸入');");
            strbuffer.Append("bolDateValid=false;");
            strbuffer.Append("control.focus();");
            strbuffer.Append("return false;");
            strbuffer.Append("}");
            strbuffer.Append("if(aryTmp[1]<1 || aryTmp[1]>12){");
            strbuffer.Append("alert('日期,月不正確(1-12),請重新輸入');");
            strbuffer.Append("bolDateValid=false;");
            strbuffer.Append("control.focus();");
            strbuffer.Append("return false;");
            strbuffer.Append("}");
            // A year counts as leap only when it is divisible by 4 and not by 100. For example,
            // 2024/2/29 passes, while 2023/2/29 and 1900/2/29 fall into the branch that allows at
            // most 28 days in February.
            strbuffer.Append("if(aryTmp[0]%100!=0 && aryTmp[0]%4==0){");
            strbuffer.Append("if(aryTmp[1]==1 || aryTmp[1]==3 || aryTmp[1]==5 || aryTmp[1]==7 || aryTmp[1]==8 || aryTmp[1]==10 || aryTmp[1]==12){");
            strbuffer.Append("if(aryTmp[2]<1 || aryTmp[2]>31){");
            strbuffer.Append("alert('日期,日不正確(最大 31),請重新輸入');");
            strbuffer.Append("bolDateValid=false;");
            strbuffer.Append("control.focus();");
            strbuffer.Append("return false;");
            strbuffer.Append(" }         ");
            strbuffer.Append("}");
            strbuffer.Append("else if(aryTmp[1]==4 || aryTmp[1]==6 || aryTmp[1]==9 || aryTmp[1]==11){");
            strbuffer.Append("  if(aryTmp[2]<1 || aryTmp[2]>30){              ");
            strbuffer.Append("      alert('日期,日不正確(小月最大 30),請重新輸入');");
            strbuffer.Append("      bolDateValid=false;");
            strbuffer.Append("       control.focus();");
            strbuffer.Append("     return false;");
            strbuffer.Append("   }        ");
            strbuffer.Append("  } ");
            strbuffer.Append("else{");
            strbuffer.Append("    if(aryTmp[2]<1 || aryTmp[2]>29){  ");
            strbuffer.Append("      alert('日期,日不正確(2月不得大於 29),請重新輸入');");
            strbuffer.Append("      bolDateValid=false;");
            strbuffer.Append("       control.focus();");
            strbuffer.Append("      return false;");
            strbuffer.Append("    }         ");
            strbuffer.Append("}     ");
            strbuffer.Append("}");
            strbuffer.Append("else{");
            strbuffer.Append(" if(aryTmp[1]==1 || aryTmp[1]==3 || aryTmp[1]==5 || aryTmp[1]==7 || aryTmp[1]==8 || aryTmp[1]==10 || aryTmp[1]==12){");
            strbuffer.Append(" if(aryTmp[2]<1 || aryTmp[2]>31){          ");
            strbuffer.Append("   alert('日期,日不正確(日期不得大於 31),請重新輸入');");
            strbuffer.Append("    bolDateValid=false;");
            strbuffer.Append("    control.focus();");
            strbuffer.Append("    return false;");
            strbuffer.Append(" }         ");
            strbuffer.Append("} ");
            strbuffer.Append("else if(aryTmp[1]==4 || aryTmp[1]==6 || aryTmp[1]==9 || aryTmp[1]==11){");
            strbuffer.Append("   if(aryTmp[2]<1 || aryTmp[2]>30){              ");
            strbuffer.Append("      alert('日期,日不正確(小月不得大於 30),請重新輸入');");
            strbuffer.Append("      bolDateValid=false;");
            strbuffer.Append("      control.focus();");
            strbuffer.Append("      return false;");
            strbuffer.Append("   }        ");
            strbuffer.Append(" }");
            strbuffer.Append("else{");
            strbuffer.Append("   if(aryTmp[2]<1 || aryTmp[2]>28){             ");
            strbuffer.Append("     alert('日期,日不正確(不是潤年2月大得大於 28),請重新輸入');");
            strbuffer.Append("      bolDateValid=false;");
            strbuffer.Append("       control.focus();");
            strbuffer.Append("      return false;");
            strbuffer.Append("     }         ");
            strbuffer.Append("}           ");
            strbuffer.Append(" }   ");
            // Reached only when every test passed, so it returns true.
            strbuffer.Append("return bolDateValid;");
            strbuffer.Append("} ");
            return strbuffer.ToString();

        }

        #endregion
        #region 成員：方法
        private bool CheckError()
        {
            StringBuilder strbuffer = new StringBuilder();
            // Each column adds an "if(...){alert; focus; return false;}" block, so the first
            // failing test stops checkData.
            strbuffer.Append("<script language=JavaScript> function checkData() {");
            DataTable dt = schemaDataObject.GetSchemaTable();
            bool IsError = false;
            for (int i = 0; i < dt.Columns.Count; i++)
            {//控制項檢查部分
                // Controls are matched by column name used as the control ID within the view.
                // Hidden fields, radio button lists, missing controls and invisible controls get
                // no tests.
                Control ctl = basedView.FindControl(dt.Columns[i].ColumnName);
                if (ctl is HiddenField || ctl is RadioButtonList)
                    continue;

                String columnName = dt.Columns[i].ColumnName;               
                if (ctl == null || !ctl.Visible)
                    continue ;

                bool isCheckDate = false;
                if (ctl is WebControl)
                {
                    WebControl wctl = (WebControl)ctl;
                    // A CheckDate attribute equal to "true", in any letter case, adds the date
                    // test for a column of any type, such as a string column holding dates.
                    string checkDate = wctl.Attributes["CheckDate"];
                    if (checkDate != null && checkDate.ToLower().Equals("true"))
                    {
                        isCheckDate = true;
                    }
                }

                string updatedControlID = "";
                // For DataObjectSupportedUserControl the script targets its inner UpdatedControl's
                // client id, because that is the element holding the value.
                if (ctl is DataObjectSupportedUserControl)
                {
                    updatedControlID = (ctl as DataObjectSupportedUserControl).UpdatedControl.ClientID;
                }
                else
                {
                    updatedControlID = ctl.ClientID;
                }

                // The flag is passed through, and once any column emits a test it stays true.
                IsError = GetFieldCheckScript(IsError, strbuffer, updatedControlID, columnName, dt, i, isCheckDate);
                
            }//控制項檢查部分
            strbuffer.Append("return true;} " + JavaScriptCheckDateFunction() + "</script>");
            // Registered once per page under the key "Startup". Later calls still build the text
            // but do not register it again.
            if (!basedPage.IsStartupScriptRegistered("Startup"))
            {
                basedPage.RegisterStartupScript("Startup",
                    strbuffer.ToString());
            }
            return IsError;
        }

        /// <summary>
        /// 產生單一欄位的檢查 JavaScript
        /// </summary>
        /// <param name="isError"></param>
        /// <param name="script"></param>
        /// <param name="controlId"></param>
        /// <param name="columnName"></param>
        /// <param name="schemaTable"></param>
        /// <param name="i"></param>
        /// <param name="isCheckDate"></param>
        /// <returns></returns>
        private bool GetFieldCheckScript(bool isError, StringBuilder script, 
            string controlId, string columnName, DataTable schemaTable, int i, bool isCheckDate)
        {
            // In this branch AllowDBNull is false, so the emitted condition ends in "false==false"
            // and only the empty value decides the test.
            if (!schemaTable.Columns[i].AllowDBNull)
            {
                string fieldCanNotNull;
                if(rm==null)
                fieldCanNotNull= "欄位不可空白";
                else
                fieldCanNotNull=rm.GetString("CommonFiledNotNull");

                script.Append("if(" + formName + "." + controlId + ".value=='' && " +
                        schemaTable.Columns[i].AllowDBNull.ToString().ToLower() + "==false){");
                script.Append("alert('" + columnName + " " + fieldCanNotNull + "');");
                script.Append(formName + "." + controlId + ".focus();");
                script.Append("return false;}");
                isError = true;
            }

            Type colType = schemaTable.Columns[i].DataType;                      
            //判別欄位長度
            if (colType == typeof(string) && schemaTable.Columns[i].MaxLength != -1)
            {
                string fieldLengthTooLong;
                if(rm==null)
                fieldLengthTooLong="欄位過長(最大{0})";
                else
                fieldLengthTooLong=rm.GetString("CommonFieldLengthTooLong");
                int realLength = 0;
                // A MaxLength of 1 stays 1, and any other value is halved with integer division;
                // for example, 20 becomes 10 and 7 becomes 3.
                if (schemaTable.Columns[i].MaxLength == 1)
                    realLength = 1;
                else
                    realLength = schemaTable.Columns[i].MaxLength / 2;

                script.Append("if(" + formName + "." + controlId + ".value.length>" + realLength.ToString() + "){");
                // The message format takes the computed limit as its {0} argument.
                script.Append("alert('" + columnName + " " +
                    String.Format(fieldLengthTooLong, realLength.ToString())
                    + ")');");
                script.Append(formName + "." + controlId + ".focus();");
                script.Append("return false;}");
                isError = true;
            }
            else if (colType == typeof(short) ||
                  colType == typeof(int) || colType == typeof(byte) ||
                  colType == typeof(float) || colType == typeof(Decimal)
                  || colType == typeof(float) || colType == typeof(double))
            {
                script.Append(JavaScriptCheckNumber(schemaTable.Columns[i].ColumnName, controlId));
                isError = true;
            }
            // This test is separate from the chain above, so a string column with CheckDate gets
            // both the length and the date tests, and an empty value skips the date test.
            if (colType == typeof(DateTime) || isCheckDate)
            {
                script.Append("if( " + formName + "." + controlId + ".value !='' && !ValidateDate(" + formName + "." + controlId + ")){");
                script.Append(formName + "." + controlId + ".focus();");
                script.Append("return false;}");
                isError = true;
            }
            return isError;
        }
        #endregion
    }
}
