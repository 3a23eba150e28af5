/*
 * Exception thrown when a configured column name is absent from the bound data table; its message
 * is the name followed by " doesn't match!".
 */
using System;



namespace Core.DataObject.BasedWebForm
{
	/// <summary>
	/// 定義資料表格欄位名稱不相符的Exception object.
	/// </summary>
	public class ColumnNotMatchException :  System.ApplicationException
	{
        public ColumnNotMatchException(string columnName)
            : base(columnName+" doesn't match!")
		{
		
		}
	}
}
