/*
 * Attribute that records how a member maps to the database: table and column names, key and Guid
 * flags, a SqlDbType, whether it is a database column at all, serial-number and Oracle identifier
 * hints, and a crypto mode number; it holds values only and runs no logic.
 */
using System;
using System.Data;


namespace Core.DataObject
{
    public class CDOAttribute : Attribute
    {
        #region 類別成員定義 ##



        /// <summary>
        /// Defaults to false, so a member is a key only when PrimaryKey = true is given.
        /// </summary>
        private bool _PrimaryKey = false;



        /// <summary>
        /// Defaults to true, so a member counts as a database column unless DBColumn = false is
        /// given.
        /// </summary>
        private bool _DBColumn = true;

        #endregion

        #region 類別成員屬性 ##
        /// <summary>
        /// 對應資料庫的Table名稱
        /// </summary>
        public string TableName
        {
            get;
            set;
        }

        /// <summary>
        /// 對應資料庫的欄位名稱
        /// </summary>
        public string ColumnName
        {
            get;
            set;
        }

        /// <summary>
        /// 是否為Primary Key
        /// </summary>
        public bool PrimaryKey
        {
            get
            {
                return _PrimaryKey;
            }
            set
            {
                _PrimaryKey = value;
            }
        }

        /// <summary>
        /// 該欄位對應到資料庫型態(SqlDbType)
        /// </summary>
        public SqlDbType DBType
        {
            // Left unset it holds SqlDbType's zero value, BigInt.
            get;
            set;        
        }

        /// <summary>
        /// 是否為資料庫欄位
        /// </summary>
        public bool DBColumn
        {
            get
            {
                return _DBColumn;
            }
            set
            {
                _DBColumn = value;
            }
        }


        /// <summary>
        /// 該欄位是否為使用 Guid 來當 Key
        /// </summary>
        public bool UseGuid
        {
            get;
            set;
        }

        /// <summary>
        /// 該欄位在Insert到MS-Sql Server時是否需要自動給定序號
        /// </summary>
        public bool IsSerialNumber
        {
            get;
            set;
        }

        /// <summary>
        /// 指定該欄位轉成oracle語法時的Identify名稱(大小寫語法不符的情況)
        /// </summary>
        public string UseOracleIdentifier
        {
            get;
            set;
        }

        /// <summary>
        /// 欄位在Query或是取出指定欄位時採用之加解密方式<br />
        /// 0 = MD5 <br />
        /// 1 = Base64 <br />
        /// </summary>
        public int CryptoMode 
        { 
            get; 
            set; 
        }

        #endregion
    }
}
