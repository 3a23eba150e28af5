/*
 * Exception for a primary key column left empty; its message is the column name followed by " has
 * no value!".
 */
using System;

namespace Core.DataObject.UiCoordinator
{
	public class PrimaryKeyNoValueException: ApplicationException
	{
		public PrimaryKeyNoValueException(String columnName):base(columnName + " has no value!"){}
	}
}
