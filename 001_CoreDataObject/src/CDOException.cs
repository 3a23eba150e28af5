using System;
using Core.DataObject.Exceptions;

namespace Core.DataObject
{
    /// <summary>
    /// Carries no message and no inner exception. Only its type identifies the condition.
    /// </summary>
    public class ParameterNotSupporetedException : ApplicationException
    {
        /// <summary> Constructor </summary>
        public ParameterNotSupporetedException()
            : base()
        {
        }
    }

    /// <summary> 系統中欲進行Query時，卻未指定SQL語法 </summary>
    public class SqlNotSetException : ApplicationException
    {
        /// <summary> Constructor </summary>
        public SqlNotSetException()
            : base()
        {
        }
    }

    /// <summary> 執行SQL語法時引發異常 </summary>
    public class SqlErrorException : ApplicationException
    {
        /// <summary> constructor </summary>
        /// <param name="message">description for this exception</param>
        /// <param name="innerException">original exception thrown by database, please remember to pass innerException</param>
        public SqlErrorException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
