/*
 * Formats DateTime values as text using either the Gregorian year or the year minus 1911. It
 * builds PostgreSQL-style CASE expressions that format a column the same way, and builds quoted
 * BETWEEN bounds for shift windows. It also maps a time of day to shift M, A or N, and a date to
 * crew A–D through a 24-day rotation counted from a fixed reference date. Each shorter GetDateTime
 * and GetDateTimeCommand overload only fills in defaults and calls the full overload.
 * DefineShiftDept combines DayDiff with the private GetShift, and the public GetShift probes
 * DefineShiftDept once inside each shift. The shared instance has no instance fields, so every
 * result depends only on the arguments.
 */
using System;
using System.Collections.Generic;
using System.Text;
using velvaNex.Base.ProjectBase.ProjectException;
using System.Data.OleDb;
using System.Data.Common;

namespace velvaNex.Base.ProjectBase.Utility
{
    /// <summary>
    /// 類別：時間工具類(工廠特定模式，依Oracle時間格式處理)
    /// </summary>
    /// <CreateDate>2011/03/07</CreateDate>
    /// <ModifyDate>2011/03/07</ModifyDate>
    public class ScheduleUtility
    {
        // Class ScheduleUtility 實體物件
        private static ScheduleUtility Schedule = null;

        /// <summary>
        /// Lock object that guards the lazy creation of the single instance in GetInstance.
        /// </summary>
        private static object UtilityLock = typeof(ScheduleUtility);

        /// <summary>
        /// 建構式：ScheduleUtility
        /// </summary>
        private ScheduleUtility() { }

        /// <summary>
        /// 取得Class ScheduleUtility 實體物件
        /// </summary>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        /// <returns>Class ScheduleUtility 實體物件</returns>
        public static ScheduleUtility GetInstance()
        {
            // The lock is taken on every call, so two threads making the first call at the same
            // time still create only one object. Every later caller gets that same instance back.
            lock (UtilityLock)
            {
                if (Schedule == null)
                    Schedule = new ScheduleUtility();

                return Schedule;
            }
        }

        #region 取得目前的日期

        /// <summary>
        /// 取得目前時間(指定模式/陽曆/預設切割符號)
        /// </summary>
        /// <param name="paramTimeMode">時間模式</param>
        /// <returns > 目前時間(指定模式/陽曆/預設切割符號)</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string GetDateTime(TimeMode paramTimeMode)
        {
            // The defaults used by the shorter overloads are the TW calendar mode, DateTime.Now,
            // "." between date parts and ":" between time parts.
            return GetDateTime(paramTimeMode, CalendarMode.TW, DateTime.Now, ".", ":");
        }

        /// <summary>
        /// 取得指定時間(指定模式/陽曆/預設切割符號)
        /// </summary>
        /// <param name="paramTimeMode">時間模式</param>
        /// <param name="paramDesignateDate">指定時間</param>
        /// <returns>指定時間(指定模式/陽曆/預設切割符號)</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string GetDateTime(TimeMode paramTimeMode, DateTime paramDesignateDate)
        {
            return GetDateTime(paramTimeMode, CalendarMode.TW, paramDesignateDate, ".", ":");
        }

        /// <summary>
        /// 取得指定時間(指定模式/預設日期切割/預設時間切割)
        /// </summary>
        /// <param name="paramTimeMode">時間模式</param>
        /// <param name="paramCalendarMode">曆法</param>
        /// <returns>目前時間(指定模式/預設日期切割/預設時間切割)</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string GetDateTime(TimeMode paramTimeMode, CalendarMode paramCalendarMode)
        {
            return GetDateTime(paramTimeMode, paramCalendarMode, DateTime.Now, ".", ":"); ;
        }

        /// <summary>
        /// 取得指定時間(指定模式/ 預設日期切割/預設時間切割)
        /// </summary>
        /// <param name="paramTimeMode">時間模式</param>
        /// <param name="paramCalendarMode">曆法</param>
        /// <param name="paramDesignateDate">指定時間</param>
        /// <returns>指定時間(指定模式/ 預設日期切割/預設時間切割)</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string GetDateTime(TimeMode paramTimeMode, CalendarMode paramCalendarMode, DateTime paramDesignateDate)
        {
            return GetDateTime(paramTimeMode, paramCalendarMode, paramDesignateDate, ".", ":"); ;
        }

        /// <summary>
        /// 取得目前時間(指定模式/指定日期切割/預設時間切割)
        /// </summary>
        /// <param name="paramTimeMode">時間模式</param>
        /// <param name="paramCalendarMode">曆法</param>
        /// <param name="paramDateSplit">日期指定符號</param>
        /// <returns>目前時間(指定模式/指定日期切割/預設時間切割)</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string GetDateTime(TimeMode paramTimeMode, CalendarMode paramCalendarMode, string paramDateSplit)
        {
            // Only the date separator is caller-chosen here; the time separator stays ":" and the
            // moment is DateTime.Now.
            return GetDateTime(paramTimeMode, paramCalendarMode, DateTime.Now, paramDateSplit, ":");
        }

        /// <summary>
        /// 取得目前時間(指定模式/指定日期切割/指定時間切割)
        /// </summary>
        /// <param name="paramTimeMode">時間模式</param>
        /// <param name="paramCalendarMode">曆法</param>
        /// <param name="paramDateSplit">日期指定符號</param>
        /// <param name="paramTimSplit">時間指定符號</param>
        /// <returns>目前時間(指定模式/指定日期切割/指定時間切割)</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string GetDateTime(TimeMode paramTimeMode, CalendarMode paramCalendarMode, string paramDateSplit, string paramTimSplit)
        {
            return GetDateTime(paramTimeMode, paramCalendarMode, DateTime.Now, paramDateSplit, paramTimSplit);
        }

        /// <summary>
        /// 取得指定時間(指定模式/曆法/日期分隔符號/時間分隔符號)
        /// </summary>
        /// <param name="paramTimeMode">時間顯示模式</param>
        /// <param name="paramCalendarMode">曆法模式</param>
        /// <param name="paramDesignateDate">指定時間</param>
        /// <param name="paramDateSplit">日期指定符號</param>
        /// <param name="paramTimSplit">時間指定符號</param>
        /// <returns>指定時間(指定模式/曆法/日期分隔符號/時間分隔符號)</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string GetDateTime(TimeMode paramTimeMode, CalendarMode paramCalendarMode, DateTime paramDesignateDate, string paramDateSplit, string paramTimSplit)
        {
            // sbSchFormat collects a DateTime custom format string for the month/day/time part.
            // sbRtn starts out holding the year text, which the chosen mode either keeps as a
            // prefix or discards.
            StringBuilder sbSchFormat = new StringBuilder();
            StringBuilder sbRtn = new StringBuilder();
            DateTime dtTemp = paramDesignateDate;

            // Only CalendarMode.EN keeps the four-digit Gregorian year. Every other mode subtracts
            // 1911 and pads to three digits: 2011 gives "100", and 1999 gives 88, padded to "088".
            if (paramCalendarMode == CalendarMode.EN)
                sbRtn.Append(dtTemp.Year.ToString());
            else
                sbRtn.Append((dtTemp.Year - 1911).ToString().PadLeft(3, '0'));

            // The separators are placed inside the custom format string itself. A separator
            // character that has a meaning there, such as "/", ":" or a letter, is therefore
            // interpreted by DateTime.ToString rather than copied as is.
            switch (paramTimeMode)
            {
                // The Only* cases throw away the year and return one unpadded number, because
                // int.Parse drops the leading zero. For example, March gives "3" and minute 09
                // gives "9".
                case TimeMode.OnlyMonth:
                    sbRtn.Length = 0;
                    sbRtn.Append(int.Parse(dtTemp.ToString("MM")).ToString());
                    break;
                case TimeMode.OnlyDay:
                    sbRtn.Length = 0;
                    sbRtn.Append(int.Parse(dtTemp.ToString("dd")).ToString());
                    break;
                case TimeMode.OnlyHour:
                    sbRtn.Length = 0;
                    sbRtn.Append(int.Parse(dtTemp.ToString("HH")).ToString());
                    break;
                case TimeMode.OnlyMinute:
                    sbRtn.Length = 0;
                    sbRtn.Append(int.Parse(dtTemp.ToString("mm")).ToString());
                    break;
                case TimeMode.OnlySecond:
                    sbRtn.Length = 0;
                    sbRtn.Append(int.Parse(dtTemp.ToString("ss")).ToString());
                    break;
                // The Short modes keep the year prefix but use unpadded month and day. With TW and
                // "." as the separator, 2011-03-07 gives "100.3.7".
                case TimeMode.ShortData:
                    sbSchFormat.Append(paramDateSplit + "M" + paramDateSplit + "d");
                    break;
                // The time-only modes clear the year, so the result starts at the hour. For
                // example, 14:05:09 gives "14:5:9".
                case TimeMode.ShortTime:
                    sbRtn.Length = 0;
                    sbSchFormat.Append("H" + paramTimSplit + "m" + paramTimSplit + "s");
                    break;
                case TimeMode.ShortDataTime:
                    sbSchFormat.Append(paramDateSplit + "M" + paramDateSplit + "d H" + paramTimSplit + "m" + paramTimSplit + "s");
                    break;
                // The Long modes pad to two digits. With TW and ".", 2011-03-07 gives "100.03.07".
                case TimeMode.LongData:
                    sbSchFormat.Append(paramDateSplit + "MM" + paramDateSplit + "dd");
                    break;
                case TimeMode.LongTime:
                    sbRtn.Length = 0;
                    sbSchFormat.Append("HH" + paramTimSplit + "mm" + paramTimSplit + "ss");
                    break;
                // For 2011-03-07 14:05:09, TW gives "100.03.07 14:05:09" and EN gives "2011.03.07
                // 14:05:09".
                case TimeMode.LongDataTime:
                    sbSchFormat.Append(paramDateSplit + "MM" + paramDateSplit + "dd HH" + paramTimSplit + "mm" + paramTimSplit + "ss");
                    break;
            }

            // An empty format means no case appended one. That covers the Only* cases, whose
            // number is already in sbRtn, and any mode without a case, such as OnlyYear, which
            // returns the year text alone (for example "100").
            if (sbSchFormat.ToString() == "")
                return sbRtn.ToString();
            else
                return sbRtn.ToString() + dtTemp.ToString(sbSchFormat.ToString());

        }

        #region internal

        /// <summary>
        /// 取得指定時間的班別
        /// </summary>
        /// <param name="paramDesignateDate">指定時間</param>
        /// <returns>班別</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        private string GetShift(DateTime paramDesignateDate)
        {
            // The day splits into three eight-hour windows by hour. Hours 7–14 map to M, hours
            // 15–22 map to A, and hours 23 and 0–6 map to N. Minutes are ignored, so 14:59 is
            // still M.
            switch (paramDesignateDate.Hour)
            {
                case 7:
                case 8:
                case 9:
                case 10:
                case 11:
                case 12:
                case 13:
                case 14:
                    return "M";
                case 15:
                case 16:
                case 17:
                case 18:
                case 19:
                case 20:
                case 21:
                case 22:
                    return "A";
                default:
                    return "N";
            }
        }

        //CodeGenerator - 依指定部門/班別取得目前工作班別
        /// <summary>
        /// 依指定部門/班別取得目前工作班別
        /// </summary>
        /// <param name="paramDate">Date</param>
        /// <param name="paramCrew">班別</param>
        /// <returns>target shift</returns>
        /// <CreateDate>2013/10/08</CreateDate>
        public string GetShift(DateTime paramDate, string paramCrew)
        {
            // Only the date part of paramDate matters. Each probe below rebuilds a fixed time on
            // that same date, so every probe lands on the same rotation day.
            DateTime dtTemp = paramDate;
            List<string> lTemp = new List<string>();

            string sShiftRtn = "";

            //班別
            lTemp.Add("M");
            lTemp.Add("A");
            lTemp.Add("N");
            lTemp.Add("R");

            // The shifts are tried in the order M, A, N, R, and the first shift whose crew equals
            // paramCrew is returned.
            for (int i = 0; i <= lTemp.Count - 1; i++)
            {
                sShiftRtn = lTemp[i];
                switch (sShiftRtn)
                {
                    case "M":
                        // 07:30 falls in the M window, so DefineShiftDept returns the crew working
                        // M on this date.
                        dtTemp = DateTime.Parse(dtTemp.ToString("yyyy.MM.dd") + " 07:30:00");
                        if (DefineShiftDept(ShiftDeptType.Dept, dtTemp) == paramCrew)
                            return sShiftRtn;
                        break;
                    case "A":
                        dtTemp = DateTime.Parse(dtTemp.ToString("yyyy.MM.dd") + " 15:30:00");
                        if (DefineShiftDept(ShiftDeptType.Dept, dtTemp) == paramCrew)
                            return sShiftRtn;
                        break;
                    case "N":
                        // 01:30 falls in the N window. That is the night shift ending on the
                        // morning of this date, which GetBeginOrEndDate starts at 23:00 the day
                        // before.
                        dtTemp = DateTime.Parse(dtTemp.ToString("yyyy.MM.dd") + " 01:30:00");
                        if (DefineShiftDept(ShiftDeptType.Dept, dtTemp) == paramCrew)
                            return sShiftRtn;
                        break;
                    // "R" is returned when paramCrew works none of M, A or N on this date,
                    // including any crew code other than A–D. Each rotation day gives M, A and N
                    // to three different crews, so one of A–D gets R on any date.
                    default:
                        return sShiftRtn;
                }
            }

            return sShiftRtn;
        }

        /// <summary>
        /// 取得指定時間班別和班組
        /// </summary>
        /// <param name="paramShiftCrewType">輸入時間顯示結果</param>
        /// <param name="paramDesignateDate">時間</param>
        /// <returns >時間的白晚夜和班組</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string DefineShiftDept(ShiftDeptType paramShiftCrewType, DateTime paramDesignateDate)
        {
            // Day 0 of the 24-day rotation. The day index is the whole number of days since this
            // date, modulo 24.
            DateTime dtGroopEquStart = DateTime.Parse("2003/06/19");
            // Rebuilding the value from text drops any fraction of a second. The result feeds both
            // DayDiff and the hour check.
            DateTime dtTheDate = DateTime.Parse(paramDesignateDate.Year + "/" + paramDesignateDate.ToString("MM/dd HH:mm:ss"));
            int iDiffTime = 0;
            string sShift = ""; //班別
            string sDept = ""; //班組
            string sRtn = "";

            // Each array gives one crew's shift for each of the 24 rotation days. For every index,
            // the four arrays together hold M, A and N once each and "0" once. "0" never equals a
            // GetShift result, so a crew holding "0" is never chosen. The first array maps to crew
            // A, and sDeptArrayA, B and C map to crews B, C and D.
            string[] sShiftArray = new string[24] { "0", "0", "M", "M", "M", "M", "M", "M", "0", "0", "N", "N", "N", "N", "N", "N", "0", "0", "A", "A", "A", "A", "A", "A" };
            string[] sDeptArrayA = new string[24] { "M", "M", "0", "0", "N", "N", "N", "N", "N", "N", "0", "0", "A", "A", "A", "A", "A", "A", "0", "0", "M", "M", "M", "M" };
            string[] sDeptArrayB = new string[24] { "N", "N", "N", "N", "0", "0", "A", "A", "A", "A", "A", "A", "0", "0", "M", "M", "M", "M", "M", "M", "0", "0", "N", "N" };
            string[] sDeptArrayC = new string[24] { "A", "A", "A", "A", "A", "A", "0", "0", "M", "M", "M", "M", "M", "M", "0", "0", "N", "N", "N", "N", "N", "N", "0", "0" };

            try
            {
                // DayDiff truncates toward zero, so the time of day does not move the index on
                // dates after the reference. For a date before the reference, the remainder is
                // negative and the array lookup throws. No catch exists, so that exception leaves
                // the method after the finally runs.
                iDiffTime = DayDiff(dtGroopEquStart, dtTheDate);
                iDiffTime = iDiffTime % 24;
                // Example: 2003-06-20 08:00 gives DayDiff 1, so the index is 1 and the shift is M.
                // sShiftArray[1] is "0", but sDeptArrayA[1] is "M", so the crew is B. ShiftAndDept
                // then yields "M班B股".
                sShift = GetShift(dtTheDate);

                //取得組別
                if (sShiftArray[iDiffTime] == sShift)
                    sDept = "A";
                else if (sDeptArrayA[iDiffTime] == sShift)
                    sDept = "B";
                else if (sDeptArrayB[iDiffTime] == sShift)
                    sDept = "C";
                else if (sDeptArrayC[iDiffTime] == sShift)
                    sDept = "D";

                // Dept returns the crew letter, Shift returns the shift letter, and ShiftAndDept
                // joins them with 班 and 股. Any other value returns "".
                switch (paramShiftCrewType)
                {
                    case ShiftDeptType.Dept:
                        sRtn = sDept;
                        break;
                    case ShiftDeptType.Shift:
                        sRtn = sShift;
                        break;
                    case ShiftDeptType.ShiftAndDept:
                        sRtn = sShift + "班" + sDept + "股";
                        break;
                }

            }
            finally
            {
                // These assignments only clear locals. sRtn is untouched, and it is what gets
                // returned afterwards.
                iDiffTime = 0;
                sShift = null;
                sDept = null;
                sShiftArray = null;
                sDeptArrayA = null;
                sDeptArrayB = null;
                sDeptArrayC = null;
            }

            return sRtn;
        }
        #endregion
        #endregion

        #region SQL中的時間格式化
        /// <summary>
        /// 取得資料庫中的日期處理語法(指定模式/錄用年號 / 預設日期切割 / 預設時間切割)
        /// </summary>
        /// <param name="paramSqlComunlName">指定要進行格式化欄位名稱</param>
        /// <returns>資料庫中的時間格式化語法(指定模式/年號 / 預設日期切割 / 預設時間切割)</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string GetDateTimeCommand(string paramSqlComunlName)
        {
            // This form uses LongDataTime with the TW year, "." between date parts and ":" between
            // time parts.
            return GetDateTimeCommand(paramSqlComunlName, TimeMode.LongDataTime, CalendarMode.TW, ".", ":");
        }

        /// <summary>
        /// 取得資料庫中的日期處理語法(指定模式/年號 / 預設日期切割 / 預設時間切割)
        /// </summary>
        /// <param name="paramSqlComunlName">指定要進行格式化欄位名稱</param>
        /// <param name="paramTimeMode">時間處理模式</param>
        /// <returns>資料庫中的時間格式化語法(指定模式/年號 / 預設日期切割 / 預設時間切割)</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string GetDateTimeCommand(string paramSqlComunlName, TimeMode paramTimeMode)
        {
            return GetDateTimeCommand(paramSqlComunlName, paramTimeMode, CalendarMode.TW, ".", ":");
        }

        /// <summary>
        /// 取得資料庫中的日期處理語法(指定模式/不選陽曆 / 預設日期切割 / 預設時間切割)
        /// </summary>
        /// <param name="paramSqlComunlName">指定要進行格式化欄位名稱</param>
        /// <param name="paramTimeMode">時間處理模式</param>
        /// <param name="paramCalendarMode">指定時陽曆</param>
        /// <returns>資料庫中的時間格式化語法(指定模式/不選陽曆 / 預設日期切割 / 預設時間切割)</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string GetDateTimeCommand(string paramSqlComunlName, TimeMode paramTimeMode, CalendarMode paramCalendarMode)
        {
            return GetDateTimeCommand(paramSqlComunlName, paramTimeMode, paramCalendarMode, ".", ":");
        }

        /// <summary>
        /// 取得資料庫中的日期處理語法(指定模式/年號 / 指定日期切割 / 預設時間切割)
        /// </summary>
        /// <param name="paramSqlComunlName">指定要進行格式化欄位名稱</param>
        /// <param name="paramDateSplit">日期指定符號</param>
        /// <returns>資料庫中的時間格式化語法(指定模式/年號 / 指定日期切割 / 預設時間切割)</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string GetDateTimeCommand(string paramSqlComunlName, string paramDateSplit)
        {
            return GetDateTimeCommand(paramSqlComunlName, TimeMode.LongDataTime, CalendarMode.TW, paramDateSplit, ":");
        }

        /// <summary>
        /// 取得資料庫中的日期處理語法(指定模式/年號 / 指定日期切割 / 指定時間切割)
        /// </summary>
        /// <param name="paramSqlComunlName">指定要進行格式化欄位名稱</param>
        /// <param name="paramDateSplit">日期指定符號</param>
        /// <param name="paramTimSplit">時間指定符號</param>
        /// <returns>資料庫中的時間格式化語法(指定模式/年號 / 指定日期切割 / 指定時間切割)</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string GetDateTimeCommand(string paramSqlComunlName, string paramDateSplit, string paramTimSplit)
        {
            return GetDateTimeCommand(paramSqlComunlName, TimeMode.LongDataTime, CalendarMode.TW, paramDateSplit, paramTimSplit);
        }

        /// <summary> 
        /// 取得資料庫中的日期處理語法(指定模式/曆法/日期分隔符號/時間分隔符號)
        /// </summary> 
        /// <param name="paramSqlComunlName">指定要進行格式化欄位名稱</param> 
        /// <param name="paramTimeMode">時間顯示模式</param> 
        /// <param name="paramCalendarMode">曆法模式</param> 
        /// <param name="paramDateSplit">日期指定符號</param> 
        /// <param name="paramTimSplit">時間指定符號</param> 
        /// <returns>指定時間(指定模式/曆法/日期分隔符號/時間分隔符號)</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string GetDateTimeCommand(string paramSqlComunlName, TimeMode paramTimeMode, CalendarMode paramCalendarMode, string paramDateSplit, string paramTimSplit)
        {
            // The result is an SQL CASE expression over the column name or expression passed in.
            // The name is spliced in as text, so it can be any SQL expression that yields a date
            // or timestamp.
            StringBuilder sbSqlCmd = new StringBuilder();

            try
            {
                // Values whose upper-cased text ends in "BC" become empty text instead of a
                // formatted date.
                sbSqlCmd.Append("CASE WHEN UPPER(" + paramSqlComunlName + ") LIKE '%BC' THEN ''::text ");
                // Values on or before 1911-01-01 also become empty text. This keeps the TW year,
                // counted from that date, at zero or above for every value that reaches ELSE.
                sbSqlCmd.Append("WHEN " + paramSqlComunlName + " <= '1911-01-01' THEN ''::text ");
                sbSqlCmd.Append("ELSE ");

                // Unlike GetDateTime, the Short and Long modes here produce identical SQL, with
                // every part zero-padded to two digits.
                switch (paramTimeMode)
                {
                    case TimeMode.ShortDataTime:
                    case TimeMode.LongDataTime:
                        // The TW year is the number of whole years that age() reports since
                        // 1911-01-01, padded to three digits. A value of 2011-03-07 gives 100,
                        // which becomes "100". The EN branch pads the calendar year to four
                        // digits.
                        if (paramCalendarMode == CalendarMode.TW)
                            sbSqlCmd.Append("LPAD(DATE_PART('year', age( " + paramSqlComunlName + " , timestamp '1911-01-01')) , 3, '0') || '" + paramDateSplit + "' || ");
                        else
                            sbSqlCmd.Append("LPAD(DATE_PART('year', " + paramSqlComunlName + ") , 4, '0') || '" + paramDateSplit + "' || ");
                        sbSqlCmd.Append("LPAD(DATE_PART('month', " + paramSqlComunlName + " ), 2, '0') || '" + paramDateSplit + "' || ");
                        // A single space always separates the date from the time, whatever
                        // separators are chosen.
                        sbSqlCmd.Append("LPAD(DATE_PART('day', " + paramSqlComunlName + " ), 2, '0') || ' ' || ");
                        sbSqlCmd.Append("LPAD(DATE_PART('hour', " + paramSqlComunlName + " ), 2, '0') || '" + paramTimSplit + "' || ");
                        sbSqlCmd.Append("LPAD(DATE_PART('minute', " + paramSqlComunlName + " ), 2, '0') || '" + paramTimSplit + "' || ");
                        sbSqlCmd.Append("LPAD(DATE_PART('second', " + paramSqlComunlName + "), 2, '0') ");
                        break;
                    case TimeMode.ShortData:
                    case TimeMode.LongData:
                        if (paramCalendarMode == CalendarMode.TW)
                            sbSqlCmd.Append("LPAD(DATE_PART('year', age( " + paramSqlComunlName + " , timestamp '1911-01-01')) , 3, '0') || '" + paramDateSplit + "' || ");
                        else
                            sbSqlCmd.Append("LPAD(DATE_PART('year', " + paramSqlComunlName + ") , 4, '0') || '" + paramDateSplit + "' || ");
                        sbSqlCmd.Append("LPAD(DATE_PART('month', " + paramSqlComunlName + " ), 2, '0') || '" + paramDateSplit + "' || ");
                        sbSqlCmd.Append("LPAD(DATE_PART('day', " + paramSqlComunlName + " ), 2, '0') ");
                        break;
                    // The time modes ignore paramCalendarMode and paramDateSplit.
                    case TimeMode.ShortTime:
                    case TimeMode.LongTime:
                        sbSqlCmd.Append("LPAD(DATE_PART('hour', " + paramSqlComunlName + " ), 2, '0') || '" + paramTimSplit + "' || ");
                        sbSqlCmd.Append("LPAD(DATE_PART('minute', " + paramSqlComunlName + " ), 2, '0') || '" + paramTimSplit + "' || ");
                        sbSqlCmd.Append("LPAD(DATE_PART('second', " + paramSqlComunlName + "), 2, '0') ");
                        break;
                    // OnlyYear has a case here, while GetDateTime handles it only through its
                    // empty-format fallback.
                    case TimeMode.OnlyYear:
                        if (paramCalendarMode == CalendarMode.TW)
                            sbSqlCmd.Append("LPAD(DATE_PART('year', age( " + paramSqlComunlName + " , timestamp '1911-01-01')) , 3, '0') ");
                        else
                            sbSqlCmd.Append("LPAD(DATE_PART('year', " + paramSqlComunlName + ") , 4, '0') ");
                        break;
                    case TimeMode.OnlyMonth:
                        sbSqlCmd.Append("LPAD(DATE_PART('month', " + paramSqlComunlName + " ), 2, '0') ");
                        break;
                    case TimeMode.OnlyDay:
                        sbSqlCmd.Append("LPAD(DATE_PART('day', " + paramSqlComunlName + " ), 2, '0') ");
                        break;
                    case TimeMode.OnlyHour:
                        sbSqlCmd.Append("LPAD(DATE_PART('hour', " + paramSqlComunlName + " ), 2, '0') ");
                        break;
                    case TimeMode.OnlyMinute:
                        sbSqlCmd.Append("LPAD(DATE_PART('minute', " + paramSqlComunlName + " ), 2, '0') ");
                        break;
                    case TimeMode.OnlySecond:
                        sbSqlCmd.Append("LPAD(DATE_PART('second', " + paramSqlComunlName + "), 2, '0') ");
                        break;
                }

                // The defaults yield "CASE WHEN … LIKE '%BC' THEN ''::text WHEN … <= '1911-01-01'
                // THEN ''::text ELSE LPAD(…) || '.' || … END". The output is for a PostgreSQL
                // query.
                sbSqlCmd.Append("END ");

                return sbSqlCmd.ToString();
            }
            finally
            {
                // Setting the builder to null does not affect the string already returned.
                sbSqlCmd = null;
            }
        }
        #endregion

        #region 格式轉換
        /// <summary>
        /// 取得指定日期的需求進制的時間(指定時間/班別/開始結束日期)
        /// </summary>
        /// <param name="paramDate">指定時間</param>
        /// <param name="paramSchedule">班別</param>
        /// <param name="paramSwitchMode">起="start";迄="end"</param>
        /// <returns>指定日期的需求進制的時間(指定時間/班別/開始結束日期)</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public DateTime GetBeginOrEndDate(DateTime paramDate, string paramSchedule, SwitchMode paramSwitchMode)
        {
            // The method turns a shift code into the start or end of that shift's window on
            // paramDate. Windows N and "" begin at 23:00 on the previous day.
            string sBeginDate = "";
            string sEndDate = "";

            // The code is trimmed and upper-cased, so " n " acts as "N". A null code throws on
            // ToUpper. Any code other than M, N, A or empty leaves both strings empty, and the
            // DateTime.Parse below then throws a FormatException.
            switch (paramSchedule.ToUpper().Trim())
            {
                case "M":
                    // The year comes from DateTime.Year, which is always Gregorian, rather than
                    // from a yyyy pattern, which follows the current culture's calendar. The rest
                    // of the text uses "." between parts.
                    sBeginDate = paramDate.Year.ToString() + paramDate.ToString(".MM.dd ");
                    // Only the M end time carries a fraction of a second. The A and N ends stop at
                    // whole seconds.
                    sBeginDate += "07:00:00.00000";
                    sEndDate = paramDate.Year.ToString() + paramDate.ToString(".MM.dd ");
                    sEndDate += "14:59:59.99999";
                    break;
                case "N":
                    // For 2011-03-07, N runs from 2011.03.06 23:00:00 to 2011.03.07 06:59:59.
                    sBeginDate = paramDate.AddDays(-1).Year.ToString() + paramDate.AddDays(-1).ToString(".MM.dd ");
                    sBeginDate += "23:00:00";
                    sEndDate = paramDate.Year.ToString() + paramDate.ToString(".MM.dd ");
                    sEndDate += "06:59:59";
                    break;
                case "A":
                    sBeginDate = paramDate.Year.ToString() + paramDate.ToString(".MM.dd ");
                    sBeginDate += "15:00:00";
                    sEndDate = paramDate.Year.ToString() + paramDate.ToString(".MM.dd ");
                    sEndDate += "22:59:59";
                    break;
                // An empty code covers the whole production day. It runs from 23:00 the previous
                // day to 22:59:59, which is the N, M and A windows back to back.
                case "":
                    sBeginDate = paramDate.AddDays(-1).Year.ToString() + paramDate.AddDays(-1).ToString(".MM.dd ");
                    sBeginDate += "23:00:00";
                    sEndDate = paramDate.Year.ToString() + paramDate.ToString(".MM.dd ");
                    sEndDate += "22:59:59";
                    break;
            }

            // Any SwitchMode other than start returns the end bound.
            if (paramSwitchMode == SwitchMode.start)
                return DateTime.Parse(sBeginDate);
            else
                return DateTime.Parse(sEndDate);
        }

        /// <summary>
        /// 取得SQL Between(指定時間/班別) and 時間
        /// </summary>
        /// <param name="paramDate">指定時間</param>
        /// <param name="paramSchedule">班別</param>
        /// <returns>SQL Between(指定時間/班別) and 時間</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string GetBetweenDateTimeBySql(DateTime paramDate, string paramSchedule)
        {
            // The method builds the two quoted bounds of a BETWEEN clause; the caller supplies the
            // column and the BETWEEN keyword. The windows match GetBeginOrEndDate, except that the
            // M end has no fraction of a second.
            StringBuilder sbRtn = new StringBuilder();
            // An unknown code returns an empty string rather than throwing.
            switch (paramSchedule.ToUpper().Trim())
            {
                case "M":
                    // For 2011-03-07 and code "M", the result is "'2011.03.07 07:00:00' AND
                    // '2011.03.07 14:59:59' ".
                    sbRtn.Append("'" + paramDate.Year.ToString() + paramDate.ToString(".MM.dd ")); sbRtn.Append("07:00:00' AND ");
                    sbRtn.Append("'" + paramDate.Year.ToString() + paramDate.ToString(".MM.dd ")); sbRtn.Append("14:59:59' ");
                    break;
                case "N":
                    sbRtn.Append("'" + paramDate.AddDays(-1).Year.ToString() + paramDate.AddDays(-1).ToString(".MM.dd ")); sbRtn.Append("23:00:00' AND ");
                    sbRtn.Append("'" + paramDate.Year.ToString() + paramDate.ToString(".MM.dd ")); sbRtn.Append("06:59:59' ");
                    break;
                case "A":
                    sbRtn.Append("'" + paramDate.Year.ToString() + paramDate.ToString(".MM.dd ")); sbRtn.Append("15:00:00' AND ");
                    sbRtn.Append("'" + paramDate.Year.ToString() + paramDate.ToString(".MM.dd ")); sbRtn.Append("22:59:59' ");
                    break;
                case "":
                    sbRtn.Append("'" + paramDate.AddDays(-1).Year.ToString() + paramDate.AddDays(-1).ToString(".MM.dd ")); sbRtn.Append("23:00:00' AND ");
                    sbRtn.Append("'" + paramDate.Year.ToString() + paramDate.ToString(".MM.dd ")); sbRtn.Append("22:59:59' ");
                    break;
            }
            return sbRtn.ToString();
        }
        /// <summary>
        /// 取得SQL Between(指定開始日期) and 指定結束日期
        /// </summary>
        /// <param name="paramBeginDate">開始日期</param>
        /// <param name="paramEndDate">結束日期</param>
        /// <returns>SQL Between(指定開始日期) and 指定結束日期</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string GetBetweenDateTimeBySql(DateTime paramBeginDate, DateTime paramEndDate)
        {
            StringBuilder sbRtn = new StringBuilder();

            // Both bounds keep their exact time to the second. Fractions of a second are dropped.
            sbRtn.Append("'" + paramBeginDate.Year + paramBeginDate.ToString(".MM.dd HH:mm:ss") + "' ");
            sbRtn.Append("AND '" + paramEndDate.Year + paramEndDate.ToString(".MM.dd HH:mm:ss") + "' ");

            return sbRtn.ToString();
        }
        /// <summary>
        /// 取得SQL Between(指定開始日期) and 指定結束日期
        /// </summary>
        /// <param name="paramBeginDate">開始日期</param>
        /// <param name="paramEndDate">結束日期</param>
        /// <returns>SQL Between(指定開始日期) and 指定結束日期</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        public string GetBetweenDateBySql(DateTime paramBeginDate, DateTime paramEndDate)
        {
            StringBuilder sbRtn = new StringBuilder();

            // The start date is moved back one day to 23:00 and the end stops at 22:59:59. With
            // both dates set to 2011-03-07, this gives '2011.03.06 23:00:00' AND '2011.03.07
            // 22:59:59', one full production day.
            sbRtn.Append("'" + paramBeginDate.AddDays(-1).Year + paramBeginDate.AddDays(-1).ToString(".MM.dd") + " 23:00:00' ");
            sbRtn.Append("AND '" + paramEndDate.Year + paramEndDate.ToString(".MM.dd") + " 22:59:59' ");

            return sbRtn.ToString();
        }
        #endregion

        #region 時間比較
        /// <summary>
        /// 取得指定兩個日期的間隔天數(逐年間距天數)
        /// </summary>
        /// <param name="paramBeginDate">開始日期</param>
        /// <param name="paramEndDate">結束日期</param>
        /// <returns>指定兩個日期的間隔天數(逐年間距天數)</returns>
        /// <CreateDate>2011/03/07</CreateDate>
        /// <ModifyDate>2011/03/07</ModifyDate>
        internal int DayDiff(DateTime paramBeginDate, DateTime paramEndDate)
        {
            // TimeSpan.Days counts whole days truncated toward zero. For example, 1 day 23 hours
            // gives 1, and minus 12 hours gives 0. The result is negative when the end is a full
            // day or more before the start.
            return (paramEndDate - paramBeginDate).Days;
        }

        /// <summary>
        /// 檢測輸入得日期是否合法
        /// </summary>
        /// <param name="paramDateTime">傳入的日期</param>
        /// <returns>輸入得日期是否合法</returns>
        /// <createdate>2011/03/07</createdate>
        /// <modifydate>2011/03/07</modifydate>
        public bool CheckIsDate(string paramDateTime)
        {
            DateTime dtInput;
            // Parsing uses the current culture's formats. A null or unparsable string returns
            // false instead of throwing.
            return DateTime.TryParse(paramDateTime, out dtInput);
        }

        #endregion

        enum DateMode { Begin = 0, End = 1 }
    }
}
