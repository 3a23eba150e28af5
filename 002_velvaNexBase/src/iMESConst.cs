/*
 * Holds fixed sentinel values, code strings and plain data shapes, with no logic and no state that
 * changes. The def constants give a "no value" marker for each basic type. The enums and structs
 * only group related numbers and fields.
 */
using System;

namespace velvaNex.Base
{
    public static class iMESConst
    {
        //常數定義區
        public const int defInteger = -999;
        public const string defString = "Null";
        /// <summary>The same values under the names 013 uses.</summary>
        public const int defInt = defInteger;
        public const string defStr = defString;
        /// <summary>
        /// Kept apart from defInteger (-9999 against -999), so the two sentinels can be told apart
        /// in the same field.
        /// </summary>
        public const int defNullInteger = -9999;
        public const float defSingle = -999F;
        public const double defDouble = -999D;
        /// <summary>
        /// DateTime在DBNull的情況下
        /// </summary>
        public static readonly DateTime defDateTime = new DateTime(1, 1, 1);
        /// <summary>
        /// The same day as defNullDate, written in the text form.
        /// </summary>
        public const string defNullTimeText = "1910/12/31";
        public static readonly DateTime defNullDate = new DateTime(1910, 12, 31);
        public const string defDateTimeText = "1900/12/31";
        /// <summary>
        /// In .NET custom formats, "/" and ":" become the culture's separators, and HH is the
        /// 24-hour clock, so 2:05 pm prints as 14:05:00 with zero-padded month and day.
        /// </summary>
        public const string defDateTimeFormat = "yyyy/MM/dd HH:mm:ss";

        public const string defWSErrCode = "0000-999999";
        public const string defWinErrCode = "0000-899999";
        public const string defKCErrCode = "0000-799999";
        public const string defTCErrCode = "0000-699999";

        /// <summary>
        /// A bare "0", unlike the dash-separated shape of the failure and error codes.
        /// </summary>
        public const string defSuccessCode = "0";
        public const string defFailedCode = "0000-200091";

        public const string strAddTagLabel = "extrabase";
        public const string strAddTagName = "ExtraBase";
    }
    public enum _enuInvokeType
    {
        _Unknow = -1,   // 不瞭解的交易
        _Load = 0,      // 開啟交易
        _Add = 1,       // 新增交易
        _Edit = 2,      // 修改交易
        _Delete = 3,    // 刪除交易
        _Get = 4,       // 取得資料的交易
        _Show = 5       // 顯示資料的交易
    }
    public enum _enuIssueState
    {
        UnUsed = -1,
        UnFrozen = 0,
        Pending = 1,
        Active = 2
    }
    #region MessageStructure
    /// <summary>
    /// As a struct, default(MessageStructure) leaves every string null rather than defString, and
    /// assignment copies all three fields.
    /// </summary>
    public struct MessageStructure
    {
        public string MCode;
        public string MType;
        public string MMsg;
    }
    #endregion
    #region TokenStructure
    public struct TokenStructure
    {
        public string Token;
        public int TokenType;
        public string TokenValue;
    }
    #endregion
    #region ComponentStructure
    public struct ComponentStructure
    {
        public string LotNo;
        public string ComponentNo;
        public double GoodQty;
        public double ScrapQty;
        public string UnitNo;
        public int Status;
        public int ExecuteState;
        public int BreakFlag;
        public string Org_ComponentNo;
        public string RunNo;
        public string CycleNo;
        public string Position;
        public string SubStrate_ID;
        public double WaferSize;
        public string LEDColor;
        public string MOCVDNo;
        public int FeedBackState;
        /// <summary>
        /// This is decimal while the other quantities are double, so combining it with GoodQty or
        /// ScrapQty needs an explicit cast.
        /// </summary>
        public decimal AreaQty;
    }
    #endregion
    #region BinStructure
    public struct BinStructure
    {
        public string BinNo;
        public double BinQty;
    }
    #endregion
    #region RuleStructure
    public struct RuleStructure
    {
        public string ComponentNo;
        public string RuleNo;
        public int RuleSequence;
        public string RuleAction;
        public int RuleKeyword;
        public string MailGroupNo;
        public string RuleMsg;
        public string RuleScript;
        public string RuleNewSequence; 
    }
    #endregion
    /// <summary>
    /// Unset StartDate and EndDate equal defDateTime, since a default DateTime is 0001-01-01;
    /// nothing here keeps StartDate before EndDate.
    /// </summary>
    public struct RptDateInterval
    {
        public string No;
        public DateTime StartDate;
        public DateTime EndDate;
    }

}
