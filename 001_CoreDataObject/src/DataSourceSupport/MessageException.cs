/*
 * Exception that carries a message key and optional format arguments instead of final text; the
 * key also serves as the base exception's Message.
 */
using System;

namespace Core.DataObject.DataSourceSupport
{
	/// <summary>
	/// 例外物件
	/// </summary>
	public class MessageException : ApplicationException
	{
		private string msgKey;
        /// <summary>
        /// Stays null when the single-argument constructor is used.
        /// </summary>
        private string[] msgArgs;
		public MessageException(string newMessageKey):base(newMessageKey)
		{
			msgKey = newMessageKey;
		}
        public MessageException(string newMessageKey,string[] newArguments)
            : base(newMessageKey)
        {
            msgKey = newMessageKey;
            msgArgs = newArguments;
        }
		public string MessageKey
		{
			get{return msgKey;}
		}
        public string[] MessageArguments
        {
            get { return msgArgs; }
        }
	}
}
