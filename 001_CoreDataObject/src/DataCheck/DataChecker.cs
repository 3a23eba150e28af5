/*
 * Defines the contract for checking an ISchemaSupportable data object, and an abstract base that
 * only stores the checked object and the null-check flag while leaving both check methods to
 * subclasses.
 */
using System.Data.OleDb;

namespace Core.DataObject.DataCheck
{
	public interface IDataChecker
	{
		ISchemaSupportable CheckedDataObject
		{
			set;
			get;
		}
		bool CheckNull
		{
			set;
			get;
		}
		bool CheckData();
		/// <summary>
		/// 检查数据是否合法。如果不合法，返回false并在对应控件上显示错误信息。
		/// </summary>
		bool CheckDataAndShowError();
	}

	public abstract class DataChecker:IDataChecker
	{
		protected ISchemaSupportable schemaDataObject;
		/// <summary>
		/// Null checking starts enabled and stays so until CheckNull is set to false.
		/// </summary>
		protected bool isCheckNull = true;
		public abstract bool CheckData();
		public abstract bool CheckDataAndShowError();
		public ISchemaSupportable CheckedDataObject
		{
			get
			{
				return schemaDataObject;
			}
			set
			{
				schemaDataObject = value;
			}
		}

		public bool CheckNull
		{
			get
			{
				return isCheckNull;
			}
			set
			{
				isCheckNull = value;
			}
		}
	}
}
