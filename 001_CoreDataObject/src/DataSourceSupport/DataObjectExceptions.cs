/*
 * Defines two ApplicationException types: one whose message names a control type the data object
 * can't read, and one carrying a plain message from the web UI coordinator.
 */
using System;
namespace Core.DataObject.DataSourceSupport
{
	public class DataTypeNotSupportedByDataObjectException:System.ApplicationException
	{
		public DataTypeNotSupportedByDataObjectException(Type dataType):base("DataType: "+dataType+" is not suppported by DataObject!"){}
	}
    public class WebBasedUiCoordinatorExcepiton : ApplicationException
    {
        public WebBasedUiCoordinatorExcepiton(String message)
            : base(message)
        {
        }
    }
}
