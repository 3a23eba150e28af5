using System;


namespace Core.DataObject.BasedWebForm
{
	/// <summary>
	/// 定義Xml Chinese Column Name 不正確的Exception object.
	/// </summary>
	public class ChineseFieldsNameXmlException :  System.ApplicationException
	{
		public ChineseFieldsNameXmlException(string message) : base(message)
		{
		
		}
	}
}
