/*
 * Key strings for field configuration entries, such as table and column names, display and edit
 * controls, width, text and value fields, reference table and field, read-only and header group.
 */
using System;


namespace Core.DataObject
{
    public class DataObjectConstants
    {
        public const String FIELD_CONFIGURATION_PATH = "FieldConfigurationPath";
        public const String TABLE_NAME = "TableName";
        public const String VISIBLE = "Visible";
        /// <summary>
        /// Visible is stored as the flag "T" or "F" rather than a boolean.
        /// </summary>
        public const String VISIBLE_TRUE = "T";
        public const String VISIBLE_FALSE = "F";
        public const String COLUMN_NAME = "ColumnName";
        public const String DISPLAY_CONTROL = "DisplayControl";
        public const String EDIT_CONTROL = "EditControl";
        public const String WIDTH = "Width";
        public const String TEXT_FIELD = "TextField";
        public const String VALUE_FIELD = "ValueField";
        public const String DATA_SOURCE_SQL = "DataSourceSQL";
        /// <summary>
        /// DESCRIPTION reads the key ChineseName; the constant name differs from its value.
        /// </summary>
        public const String DESCRIPTION = "ChineseName";
        public const String REFERENCE_TABLE = "ReferenceTable";
        public const String REFERENCE_FIELD = "ReferenceField";
        public const String READONLY = "ReadOnly";
        public const String HEADER_GROUP_NAME = "HeaderGroupName";
    }
}
