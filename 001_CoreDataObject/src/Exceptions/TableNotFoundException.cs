/*
 * Exception that uses the given table name as its message and keeps the causing exception as its
 * inner exception.
 */
using System;

namespace Core.DataObject.Exceptions
{
	public class TableNotFoundException:ApplicationException
	{
		public TableNotFoundException(String paramTableName, Exception innerException):base(paramTableName, innerException)
		{
		}
	}
}
