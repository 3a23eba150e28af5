/*
 * Decides whether a UI control's name follows the naming convention for a database column: a
 * control-type prefix, "col", then the column name, compared case-insensitively over the whole
 * name.
 */
using System;
using System.Text.RegularExpressions;

namespace Core.DataObject
{
    /// <summary> ControlNameMatcher </summary>
    public class ControlNameMatcher
    {
        public static bool IsMatch(ControlType controlType, string columnName, string controlName)
        {
            if ((columnName == null) || (controlName == null))
            {
                return false;
            }

            // Both names are lowercased and trimmed, so "TextBoxColName" and "textboxcolname "
            // compare the same.
            controlName = controlName.ToLower().Trim();
            columnName = columnName.ToLower().Trim();

            string regExp = "";

            if (controlType == ControlType.Windows)
            {
                regExp = "(label|button|checkbox|checklistbox|combobox|datetimepicker"
                    + "|linklabel|listbox|listview|maskedtextbox|monthcalendar|numericupdown"
                    + "|radiobutton|richtextbox|textbox)col" + columnName;
                
            }
            else if (controlType == ControlType.Web)
            {
                regExp = "(label|textbox|button|linkbutton|hyperlink|dropdownlist|listbox|checkbox"
                    + "|checkboxlist|radiobutton|radiobuttonlist|hiddenfield"
                    + "|literal|calendar|button|reset|submit|text|file|password|radio|hidden|textarea)col" + columnName;
            }
            else if (controlType == ControlType.WebLabel)
            {
                // Web labels have no "col" part, so column Name matches only "labelname".
                regExp = "(label)" + columnName;
            }

            // For any other ControlType the pattern stays empty, which matches only an empty
            // trimmed control name.
            Regex reg = new Regex(regExp);

            Match match = reg.Match(controlName);

            // Match may start anywhere, so the length check demands a whole-name match:
            // "textboxcolname" passes, while "mytextboxcolname" gives a 14-character match in 16
            // characters and fails.
            if (match.Success && match.Length == controlName.Length)
            {

                return true;
            }
            else
                return false;

        }


    }
}
