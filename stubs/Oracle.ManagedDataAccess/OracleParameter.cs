// Stand-in for Oracle.ManagedDataAccess.Client (Oracle's managed ODP.NET driver): OracleParameter, its collection
// and the enums OracleDbType / OracleParameterStatus with the members 017 velvaNexDataBase calls. Each parameter
// becomes an Npgsql parameter of the same name without its ':' mark. Text goes as an untyped literal, so the server
// converts it to the column's type as Oracle converts a string; other values keep their .NET type. An array-bound
// parameter gives the element of the run, or NULL where its ArrayBindStatus says NullInsert.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using Npgsql;
using NpgsqlTypes;

namespace Oracle.ManagedDataAccess.Client
{
    public enum OracleDbType
    {
        /// <summary>
        /// The driver's OracleDbType has more members than these. Here the type set on a parameter
        /// never reaches binding: ToNpgsql picks the Npgsql type from the value alone, whereas
        /// ODP.NET binds by OracleDbType.
        /// </summary>
        BFile, Blob, Byte, Char, Clob, Date, Decimal, Double, Int16, Int32, Int64, LongRaw, NChar, NClob, NVarchar2,
        Raw, TimeStamp, TimeStampLTZ, TimeStampTZ, Varchar2
    }

    public enum OracleParameterStatus
    {
        /// <summary>
        /// ODP.NET's OracleParameterStatus also has NullFetched and Truncation, and the driver can
        /// report statuses back after execution; this stub only reads NullInsert, in ToNpgsql.
        /// </summary>
        Success, NullInsert
    }

    public sealed class OracleParameter : DbParameter
    {
        private string _name = "";

        public OracleParameter() { }

        /// <summary>
        /// Leaves OracleDbType at Varchar2 and DbType at String whatever obj holds; ODP.NET infers
        /// both from the value's type in this constructor.
        /// </summary>
        public OracleParameter(string parameterName, object obj)
        {
            ParameterName = parameterName;
            Value = obj;
        }

        public OracleParameter(string parameterName, OracleDbType type)
        {
            ParameterName = parameterName;
            OracleDbType = type;
        }

        public OracleParameter(string parameterName, OracleDbType type, int size) : this(parameterName, type)
        {
            Size = size;
        }

        public OracleParameter(string parameterName, OracleDbType type, object obj, ParameterDirection direction) : this(parameterName, type)
        {
            Value = obj;
            Direction = direction;
        }

        public OracleDbType OracleDbType { get; set; } = OracleDbType.Varchar2;
        public OracleParameterStatus[] ArrayBindStatus { get; set; }

        public override DbType DbType { get; set; } = DbType.String;
        public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;
        public override bool IsNullable { get; set; }
        public override string ParameterName { get => _name; set => _name = value ?? ""; }
        public override int Size { get; set; }
        public override string SourceColumn { get; set; } = "";
        public override bool SourceColumnNullMapping { get; set; }
        public override DataRowVersion SourceVersion { get; set; } = DataRowVersion.Current;
        public override object Value { get; set; }
        public override void ResetDbType() { DbType = DbType.String; }

        internal string BindName => _name.Trim().TrimStart(':');

        /// <summary>The Npgsql parameter for one run; element -1 is the value itself, else the element of the array.</summary>
        internal NpgsqlParameter ToNpgsql(int element)
        {
            object value = Value;
            if (element >= 0 && value is Array array && !(value is byte[]))
            {
                bool nullInsert = ArrayBindStatus != null && element < ArrayBindStatus.Length
                                  && ArrayBindStatus[element] == OracleParameterStatus.NullInsert;
                value = nullInsert ? null : array.GetValue(element);
            }
            var parameter = new NpgsqlParameter { ParameterName = BindName, Direction = Direction, Value = value ?? DBNull.Value };
            if (value is string) parameter.NpgsqlDbType = NpgsqlDbType.Unknown;
            return parameter;
        }
    }

    public sealed class OracleParameterCollection : DbParameterCollection
    {
        private readonly List<OracleParameter> _items = new List<OracleParameter>();

        public OracleParameter Add(string name, object val)
        {
            var parameter = new OracleParameter(name, val);
            _items.Add(parameter);
            return parameter;
        }

        public override int Add(object value)
        {
            _items.Add((OracleParameter)value);
            return _items.Count - 1;
        }

        public override void AddRange(Array values)
        {
            foreach (object value in values) Add(value);
        }

        public override void Clear() => _items.Clear();
        public override bool Contains(object value) => _items.Contains(value as OracleParameter);
        public override bool Contains(string value) => IndexOf(value) >= 0;
        public override void CopyTo(Array array, int index) => ((ICollection)_items).CopyTo(array, index);
        public override int Count => _items.Count;
        internal bool HasArrayValue => _items.Exists(p => p.Value is Array && !(p.Value is byte[]));
        public override IEnumerator GetEnumerator() => _items.GetEnumerator();
        public override int IndexOf(object value) => _items.IndexOf(value as OracleParameter);

        public override int IndexOf(string parameterName)
        {
            string name = (parameterName ?? "").Trim().TrimStart(':');
            return _items.FindIndex(p => string.Equals(p.BindName, name, StringComparison.OrdinalIgnoreCase));
        }

        public override void Insert(int index, object value) => _items.Insert(index, (OracleParameter)value);
        public override void Remove(object value) => _items.Remove(value as OracleParameter);
        public override void RemoveAt(int index) => _items.RemoveAt(index);
        public override void RemoveAt(string parameterName) => _items.RemoveAt(IndexOf(parameterName));
        public override object SyncRoot => ((ICollection)_items).SyncRoot;
        public override bool IsFixedSize => false;
        public override bool IsReadOnly => false;
        public override bool IsSynchronized => false;
        protected override DbParameter GetParameter(int index) => _items[index];
        protected override DbParameter GetParameter(string parameterName) => _items[IndexOf(parameterName)];
        protected override void SetParameter(int index, DbParameter value) => _items[index] = (OracleParameter)value;
        protected override void SetParameter(string parameterName, DbParameter value) => _items[IndexOf(parameterName)] = (OracleParameter)value;
    }
}
