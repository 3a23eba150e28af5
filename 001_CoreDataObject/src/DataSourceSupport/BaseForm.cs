/*
 * Base Page for data forms, exposing an input view, a list view and a check-in flag. Each property
 * throws in both accessors until a derived page overrides it, so using one that is not overridden
 * fails at run time.
 */
using System;

namespace Core.DataObject.DataSourceSupport
{
	/// <summary>
	/// Base Form Class
	/// </summary>
	public class BaseForm : System.Web.UI.Page
	{
		public BaseForm(){ }
		//Common property reference
		public virtual System.Web.UI.WebControls.CompositeDataBoundControl DataInputView
		{
			set
			{
				throw new Exception("Need to be implemented!");
			}
			get
			{
				throw new Exception("Need to be implemented!");
			}
		}
		public virtual System.Web.UI.WebControls.GridView DataListView
		{
			set
			{
				throw new Exception("Need to be implemented!");
			}
			get
			{
				throw new Exception("Need to be implemented!");
			}
		}
		public virtual bool IsCheckin
		{
			set
			{
				throw new Exception("Need to be implemented!");
			}
			get
			{
				throw new Exception("Need to be implemented!");
			}
		}
	}
}
