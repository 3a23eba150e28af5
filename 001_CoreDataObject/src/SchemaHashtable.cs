/*
 * Keeps Windows Forms controls under string keys in a Hashtable; keys compare case-sensitively,
 * Add throws ArgumentException on a duplicate key and ArgumentNullException on null, the indexer
 * returns null for a missing key and its setter adds or replaces.
 */
using System.Windows.Forms;
using System.Collections;

namespace Core.DataObject
{
    /// <summary> SchemaHashtable </summary>
    public class SchemaHashtable
    {
        private Hashtable innerHashtable = new Hashtable();

        #region 類別建構子、解構子##

        /// <summary> SchemaHashtable </summary>
        public SchemaHashtable()
        {
        }
        #endregion

        public void Add(string columnName, Control control)
        {
            innerHashtable.Add(columnName, control);
        }

        public Control this[string controlName]
        {
            get
            {
                return (Control)innerHashtable[controlName];
            }
            set
            {
                innerHashtable[controlName] = value;
            }
        }

        public int Count
        {
            get
            {
                return innerHashtable.Count;
            }
        }
    }
}
