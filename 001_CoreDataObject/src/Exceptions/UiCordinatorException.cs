/*
 * Exception used by the UI coordinators. A text message gets a "UiCordinatorException: " prefix,
 * and a wrapped exception is kept as the inner exception.
 */
using System;

namespace Core.DataObject.Exceptions
{
	public class UiCordinatorException:ApplicationException
	{
		public UiCordinatorException(String message):base("UiCordinatorException: " + message)
		{
		}
		public UiCordinatorException(Exception innerException):base("UiCordinatorException ",innerException)
		{
		}
	}
}
