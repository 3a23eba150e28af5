/*
 * Defines plain data shapes for running SQL statements: one statement with its expected row count
 * and named parameters, typed arrays of parameter values, a name/value parameter class and a
 * value-type enum. _SQLContent bundles one _SQLBase with one _SQLParameter.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;

namespace velvaNex.DataBase
{  
    public struct _SQLBase
    {
        public UInt32 SQLIndex;//第几行SQL语句,从1开始计数
        public string SQLStmt;//SQL表达式
        public int ChkRows;//检查,影响的行数,比如update 2 rows
        public bool HasParameter;//是否有参数化         
        /// <summary>
        /// Dictionary is a reference type, so copies of this struct share one dictionary, and it
        /// stays null until assigned.
        /// </summary>
        public Dictionary<string,string>ParameterNames;//参数化查询
    }
    
    public class clsDbParameter
    {
        /// <summary>
        /// 初始化
        /// </summary>
        public clsDbParameter(string name, object value)
        {
            this.Name = name;
            this.Value = value;
        }
        
        public string Name { get; set; }
        public object Value { get; set; }
    }

    public struct _SQLParameter
    {
        public UInt32 SQLIndex;//第几行SQL语句,从1开始计数
        public UInt32 ParaElementQty;  //采用参数化SQL，元素个数，即每个变量的个数
        public Dictionary<string, string[]> VarcharParameter;     //变长字符串
        public Dictionary<string, int[]> intParameter;            //整数 int
        public Dictionary<string, decimal[]> DecimalParameter;    //decimal
        public Dictionary<string, DateTime[]> DateTimeParameter;  //时间戳
        /// <summary>
        /// Each name maps to one byte array per element, so the outer array is indexed by element.
        /// </summary>
        public Dictionary<string, byte[][]> BlobParameter;        //二进制
    }

    /// <summary>
    /// 枚举,参数化的类型
    /// </summary>
    public enum _SQLValueType
    { 
       /// <summary>
       /// These explicit numbers make each type's integer value fixed.
       /// </summary>
       Varchar =0,
       Int32 = 1,
       Decimal = 2,
       DateTime =3,
       Blob = 4
    }

    /// <summary>
    /// SQL内容
    /// </summary>
    public struct _SQLContent
    {
        public _SQLBase SQLBase;
        public _SQLParameter SQLParameter;
    }
}
