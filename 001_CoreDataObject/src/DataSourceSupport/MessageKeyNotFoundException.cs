using System;

namespace Core.DataObject.DataSourceSupport
{
	/// <summary>
	/// Summary description for MessageKeyNotFoundException.
	/// </summary>
	public class MessageKeyNotFoundException : ApplicationException
	{
		/// <summary>
		/// The message wraps the key, e.g. "abc" gives "Key:abc is not found!".
		/// </summary>
		public MessageKeyNotFoundException(string newMessageKey):base("Key:"+newMessageKey+" is not found!")
		{
		}
	}
}
