/*
 * Exception that carries the given string unchanged as its message.
 */
using System;

namespace Core.DataObject.Exceptions
{
	public class DatabaseNotSupportedException:ApplicationException
	{
		public DatabaseNotSupportedException(String paramDatabase):base(paramDatabase)
		{
		}
	}
}
