/*
 * Validates Windows Forms control text against a schema table before saving. Each schema column is
 * paired with the controls whose names match it, and each pair is checked for required input,
 * string length, number parsing and date parsing. Errors go either to an ErrorProvider on each
 * control or into one MessageBox, depending on usedErrorMethod. Every message actually shown is
 * gathered in errorMsg, which ErrorMessage exposes. CheckData and CheckDataAndShowError scan all
 * direct child controls of basedControl, while CheckField checks a single control.
 */
using System;
using System.Data;
using System.Text;
using System.Windows.Forms;
namespace Core.DataObject.DataCheck 
{
	/// <summary>
	/// 提供以Windows Form驗證資料正確性
	/// </summary>
	public class WindowsBasedDataChecker : DataChecker
	{
		private System.Windows.Forms.Control basedControl;
		/// <summary>
		/// In ErrorProvider mode, usedError must be set, because the checks clear and set errors
		/// through it.
		/// </summary>
		private ShowErrorMethod usedErrorMethod;
		private System.Windows.Forms.ErrorProvider usedError;
		/// <summary>
		/// Cleared at the start of every check, so ErrorMessage reflects only the latest call.
		/// </summary>
		private System.Text.StringBuilder errorMsg = new System.Text.StringBuilder();
		public WindowsBasedDataChecker(System.Windows.Forms.Control newBasedControl,ISchemaSupportable newSchemaDataObject)
		{
			basedControl = newBasedControl;
            schemaDataObject = newSchemaDataObject;
		}
		public WindowsBasedDataChecker(System.Windows.Forms.Control newBasedControl,ISchemaSupportable newSchemaDataObject,
			ShowErrorMethod newShowErrorMethod) : this(newBasedControl,newSchemaDataObject)
		{
			usedErrorMethod = newShowErrorMethod;
		}
        public WindowsBasedDataChecker(System.Windows.Forms.Control newBasedControl,
            ISchemaSupportable newSchemaDataObject, ShowErrorMethod newShowErrorMethod, 
            System.Windows.Forms.ErrorProvider newErrorProvider)
			:this(newBasedControl,newSchemaDataObject)
		{
            usedErrorMethod = newShowErrorMethod;
            usedError = newErrorProvider;
		}
        public WindowsBasedDataChecker(System.Windows.Forms.Control newBasedControl,ISchemaSupportable newSchemaDataObject,
			ShowErrorMethod newShowErrorMethod,
			System.Windows.Forms.ErrorProvider newUsedError,
            bool newCheckNull) : this(newBasedControl,newSchemaDataObject)
		{
			usedErrorMethod = newShowErrorMethod;
			usedError = newUsedError;
            // Only this constructor sets isCheckNull; DoCheckNull skips the required-field test
            // when it is false.
            isCheckNull = newCheckNull;
		}
		public System.Windows.Forms.Control CheckedBasedControl
		{
			set{basedControl = value;}
			get{return basedControl;}
		}
		public System.Windows.Forms.ErrorProvider UsedErrorProvider
		{
			set{usedError = value;}
			get{return usedError;}
		}
		public ShowErrorMethod UsedShowErrorMethod
		{
			set{usedErrorMethod = value;}
			get{return usedErrorMethod;}
		}
		public string ErrorMessage
		{
			get{return errorMsg.ToString();}
		}
		public override bool CheckData()
		{           
			return CheckError(false);
		}
        public override bool CheckDataAndShowError()
        {
            return CheckError(true);           
        }

        public bool CheckField(System.Windows.Forms.Control newControl)
        {
            // Errors from this control replace any earlier messages, and in ErrorProvider mode all
            // children of basedControl are cleared, not just this control.
            errorMsg.Length = 0;
            if (usedErrorMethod == ShowErrorMethod.ErrorProvider)
            {
                this.ResetErrorProviders();
            }
            DataTable schemaTable = schemaDataObject.GetSchemaTable();
            bool isError = false;            
            StringBuilder errorSb = new StringBuilder();
            for (int j = 0; j < schemaTable.Columns.Count; j++)
            {
                Control control = newControl;
                string columnName = schemaTable.Columns[j].ColumnName;
                // Each schema column is tested against the one control, so the control is checked
                // against every column its name matches.
                if (!ControlNameMatcher.IsMatch(ControlType.Windows, columnName, control.Name))
                {
                    continue;
                }
                string dataType = schemaTable.Columns[j].DataType.ToString();
                if (usedErrorMethod == ShowErrorMethod.ErrorProvider)
                {
                    // In ErrorProvider mode the buffer is per match, so each control shows only
                    // its own errors; in MessageBox mode it accumulates for one combined box.
                    errorSb.Length = 0;
                }
                if (dataType.Equals("System.String"))
                {
                    this.DoCheckNull(errorSb, schemaTable.Columns[j], control);
                    int maxLength = schemaTable.Columns[j].MaxLength;
                    if (maxLength < control.Text.Length)
                    {
                        errorSb.Append(columnName + "：欄位太長(" + maxLength + ")\n");
                    }
                }
                else if (dataType.Equals("System.Int32") || dataType.Equals("System.Decimal"))
                {
                    this.DoCheckNull(errorSb, schemaTable.Columns[j], control);
                    if (control.Text != null && !control.Text.Equals(""))
                    {
                        try
                        {
                            // Accepts any text double.Parse accepts in the current culture, so
                            // "12.5" passes for an Int32 column.
                            double.Parse(control.Text);
                        }
                        catch (Exception)
                        {
                            errorSb.Append(columnName + "必須是數字！\n");
                        }
                    }
                }
                else if (dataType.Equals("System.DateTime"))
                {
                    this.DoCheckNull(errorSb, schemaTable.Columns[j], control);
                    if (control.Text != null && !control.Text.Equals(""))
                    {
                        try
                        {
                            DateTime.Parse(control.Text);
                        }
                        catch (Exception)
                        {
                            errorSb.Append(columnName + "必須是日期！\n");
                        }
                    }
                }
                //檢查是否有錯誤訊息並顯示訊息
                if (errorSb.Length > 0)
                {
                    if (usedErrorMethod == ShowErrorMethod.ErrorProvider)
                    {
                        this.errorMsg.Append(errorSb);
                        this.ShowErrorProviders(control, errorSb.ToString());
                        isError = true;
                    }
                }
            }
            // The result is false only when errors were shown through the ErrorProvider or the
            // MessageBox.
            if (errorSb.Length > 0)
            {
                if (usedErrorMethod == ShowErrorMethod.MessageBox)
                {
                    this.errorMsg.Append(errorSb);
                    this.ShowMessageBox(errorSb.ToString());
                    isError = true;
                }
            }
            //回傳檢查結果
            if (isError)
            {
                return false;
            }
            else
            {
                return true;
            }
        }
		/// <summary>
		/// With isShowError false, errors are still detected and reported in the result, but nothing
		/// is shown.
		/// </summary>
		private bool CheckError(bool isShowError)
		{		
            // Clears the previous results first, so ErrorMessage and the provider marks reflect
            // only this call.
            errorMsg.Length = 0;
			if(usedErrorMethod == ShowErrorMethod.ErrorProvider)
			{
				this.ResetErrorProviders();
			}
			DataTable schemaTable = schemaDataObject.GetSchemaTable();
			bool isError = false;
			StringBuilder errorSb = new StringBuilder();
			for(int j=0;j<schemaTable.Columns.Count;j++)
			{
				// Only direct children of basedControl are scanned, so controls nested inside
				// panels or group boxes are not reached.
				foreach(Control control in basedControl.Controls)
				{
					string columnName = schemaTable.Columns[j].ColumnName;					
					if(!ControlNameMatcher.IsMatch(ControlType.Windows,columnName,control.Name))
					{
						continue;
					}
					string dataType = schemaTable.Columns[j].DataType.ToString();
					if(usedErrorMethod == ShowErrorMethod.ErrorProvider)
					{
						errorSb.Length = 0;
					}
					if(dataType.Equals("System.String"))
					{
						this.DoCheckNull(errorSb,schemaTable.Columns[j],control);
						int maxLength = schemaTable.Columns[j].MaxLength;
						// Example: MaxLength 10 and 11 typed characters append "Name：欄位太長(10)".
						if(maxLength < control.Text.Length)
						{
							errorSb.Append(columnName +"：欄位太長(" + maxLength + ")\n");
						}
					}
					else if(dataType.Equals("System.Int32") || dataType.Equals("System.Decimal"))
					{
						this.DoCheckNull(errorSb,schemaTable.Columns[j],control);
						if(control.Text!=null && !control.Text.Equals(""))
						{
							try
							{
								double.Parse(control.Text);
							}
							catch(Exception)
							{
								errorSb.Append(columnName + "必須是數字！\n");
							}
						}
					}
					else if(dataType.Equals("System.DateTime"))
					{
						this.DoCheckNull(errorSb,schemaTable.Columns[j],control);
						if(control.Text!=null && !control.Text.Equals(""))
						{
							try
							{
								DateTime.Parse(control.Text);
							}
							catch(Exception)
							{
								errorSb.Append(columnName + "必須是日期！\n");
							}
						}
					}
					//檢查是否有錯誤訊息並顯示訊息
					if(errorSb.Length>0)
					{
						// An error is recorded whenever the buffer is non-empty, whether or not it
						// is shown, so CheckData also returns false on bad input.
						isError = true;
						if(isShowError && usedErrorMethod == ShowErrorMethod.ErrorProvider)
						{
							this.errorMsg.Append(errorSb);
                            this.ShowErrorProviders(control, errorSb.ToString());
                            isError = true;
						}
					}
				}
            }
            // In MessageBox mode every message from all controls is shown in one box after the
            // loop.
            if (errorSb.Length > 0)
            {
                if (isShowError && usedErrorMethod == ShowErrorMethod.MessageBox)
                {
                    this.errorMsg.Append(errorSb);
                    this.ShowMessageBox(errorSb.ToString());
                    isError = true;
                }
            }            
			//回傳檢查結果
			if(isError)
			{
				return false;
			}
			else
			{
				return true;
			}
		}
        private void DoCheckNull(StringBuilder sb, DataColumn column, Control control)
        {
            if (!isCheckNull) return;
            // Both null and empty text count as missing for a column that rejects DBNull.
            if (!column.AllowDBNull && (control.Text == null || control.Text.Equals("")))
            {
                sb.Append(column.ColumnName + "必須輸入！\n");
            }
        }
        private void ShowMessageBox(string message)
        {
            MessageBox.Show(message);
        }

        private void ShowErrorProviders(Control control,string message)
        {
            this.usedError.SetError(control, message);
        }
        private void ResetErrorProviders()
        {
            // Clears only the direct children, matching the controls that CheckError can mark.
            foreach (Control control in this.basedControl.Controls)
            {
                this.usedError.SetError(control, "");
            }
        }
	}
}
