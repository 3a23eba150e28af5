/*
 * Base user control whose Text and UpdatedControl members throw until a derived control overrides
 * them, so callers can treat many controls alike.
 */
using System;

namespace Core.DataObject.DataSourceSupport
{
	/// <summary>
	/// Base User Control
	/// </summary>
	public class DataObjectSupportedUserControl : System.Web.UI.UserControl
	{
		public DataObjectSupportedUserControl(){}
		//Common property reference
		public virtual string Text
		{
			set
			{
				throw new Exception("Not Implemented!");
			}
			get
			{
				throw new Exception("Not Implemented!");
			}
		}
		public virtual System.Web.UI.Control UpdatedControl
		{
			get
			{
				throw new Exception("Not Implemented!");
			}
		}
	}
}
