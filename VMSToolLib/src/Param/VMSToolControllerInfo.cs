/*
 * Holds two separate classes. VMSToolControllerInfo keeps controller settings as strings and
 * writes them as one CSV header and one row, where header column i names row value i. StringType
 * gathers statistics over the values of one column. The code here tests whether integer strings
 * read as dates in one of six fixed-length formats, keeping their shared length and format, the
 * earliest and latest date, and which date parts ever change between consecutive values. Call
 * InitStringType once per column before feeding values to CheckIntTime, since every counter and
 * flag accumulates across calls.
 */
using System;
using System.Xml.Serialization;
using VMSToolLib.Util;

namespace VMSToolLib.Param
{
    /// <summary>
    /// VMSToolコントローラの設定を保持し、CSVの行として出力するクラス
    /// </summary>
    public class VMSToolControllerInfo : CSVParamBase
    {
        /// <summary>
        /// These defaults go straight into the CSV row: Version starts at "1", the mode fields at
        /// "0" or "1", and the other settings empty.
        /// </summary>
        public string Version = "1";
        public string Time = "";
        public string node = "";
        public string prjdir = "";
        public string AnaData = "";
        public string CrossMode = "0";
        public string SumupFixMode = "1";
        public string CrossFixMode = "1";
        public string SumSelectName = "";
        public string CrossSelectName = "";
        public string SumFixName = "";
        public string CrossFixName = "";
        public string SumFixSelectName = "";
        public string CrossFixSelectName = "";
        public string GraphPushed = "";
        public string GoptPushed = "";
        public string XPushed = "";
        public string SortPushed = "";
        public string CompletePushed = "";
        public string TopNX = "";
        public string TopNY = "";
        public string SonotaChecked = "0";

        public VMSToolControllerInfo()
        {
        }

        override public string[] GetColumnNames()
        {
            // This array holds 22 names, and ToCSVRow lists the same 22 fields in the same order.
            // A new field must go at the same position in both arrays, or every later value shifts
            // under the wrong header.
            string[] names = {
                "Version",
                "Time",
                "node",
                "prjdir",
                "AnaData",
                "CrossMode",
                "SumupFixMode",
                "CrossFixMode",
                "SumSelectName",
                "CrossSelectName",
                "SumFixName",
                "CrossFixName",
                "SumFixSelectName",
                "CrossFixSelectName",
                "GraphPushed",
                "GoptPushed",
                "XPushed",
                "SortPushed",
                "CompletePushed",
                "TopNX",
                "TopNY",
                "SonotaChecked",
            };

            return names;
        }

        override public string GetCSVHeader()
        {
            return string.Join(",", GetColumnNames());
        }

        override public string ToCSVRow()
        {
            // Values are joined as they stand: a null field becomes an empty column, and a comma
            // inside a value would add a column.
            string[] atts = {
                Version,
                Time,
                node,
                prjdir,
                AnaData,
                CrossMode,
                SumupFixMode,
                CrossFixMode,
                SumSelectName,
                CrossSelectName,
                SumFixName,
                CrossFixName,
                SumFixSelectName,
                CrossFixSelectName,
                GraphPushed,
                GoptPushed,
                XPushed,
                SortPushed,
                CompletePushed,
                TopNX,
                TopNY,
                SonotaChecked,
            };

            return string.Join(",", atts);

        }
    }

    /// <summary>
    /// 文字の型を調べるクラス
    /// </summary>
    public class StringType
    {
        public int Count = 0;
        public int MaybeNANum = 0;
        /// <summary>
        /// IsAsc, IsDesc, IsEqual and the Max and Min fields below have no initializer;
        /// InitStringType gives them their starting values.
        /// </summary>
        public bool IsAsc;
        public bool IsDesc;
        public bool IsEqual;
        public int MaxInt;
        public int MinInt;
        public double MaxDbl;
        public double MinDbl;
        public int IsIntNum = 0;
        public int MaybeIntIdNum = 0;
        /// <summary>
        /// Intとして時刻に見えた件数(MMddでもよい)
        /// </summary>
        public int IsIntTimeNum = 0;
        /// <summary>
        /// Holds the length shared by every matching value so far. It is Def.INTTIME_INIT before
        /// the first match, and Def.INTTIME_NG once any value has failed to parse or had another
        /// length. Once NG, it stays NG until InitStringType runs.
        /// </summary>
        public int IntTimeDigit = 0;
        /// <summary>
        /// Intとして時刻に見えるときの書式、同じ書式がくるたびに IsIntTimeNum++する
        /// 時刻以外があった場合はTimeFormatに””を
        /// 登録する
        /// </summary>
        public string TimeFormat;
        public int MaybeDateNum = 0;
        public int IsUnknown = 0;
        public int PastInt = 0;
        public int IsDblNum = 0;
        public int IsIntStringNum = 0;
        public int MaxIntString;
        public int MinIntString;
        public int IsStringNum = 0;
        public DateTime MaxDate = DateTime.MinValue;
        /// <summary>
        /// Without InitStringType, MinDate keeps its default of DateTime.MinValue. InitStringType
        /// sets it to DateTime.MaxValue, the opposite bound, just as it sets MaxDate to
        /// DateTime.MinValue.
        /// </summary>
        public DateTime MinDate;
        /// <summary>
        /// Holds the date seen by the previous CheckTimeDiff call; DateTime.MinValue means there
        /// was none.
        /// </summary>
        public DateTime Prev1Date = DateTime.MinValue;
        /// <summary>
        /// Each flag turns true the first time two consecutive dates differ in that part, and stays
        /// true until InitStringType runs.
        /// </summary>
        public bool YearDiff = false;
        public bool MonthDiff = false;
        public bool DayDiff = false;
        public bool HourDiff = false;
        public bool MinDiff = false;
        public bool SecDiff = false;

        /// <summary>
        /// 時刻の軸の任意項目が前の記録とは異なっている状態であれば既定値を書き換える
        /// </summary>
        /// <param name="dt"></param>
        public void CheckTimeDiff(DateTime dt)
        {
            // The first date is only recorded, so a single value sets no flag. Example:
            // 20100508090000 followed by 20100508190000 sets HourDiff only, because the minutes
            // and seconds match.
            if (Prev1Date == DateTime.MinValue)
            {
                Prev1Date = dt;
                return;
            }
            YearDiff = YearDiff ? true : (dt.Year != Prev1Date.Year);
            MonthDiff = MonthDiff ? true : (dt.Month != Prev1Date.Month);
            DayDiff = DayDiff ? true : (dt.Day != Prev1Date.Day);
            HourDiff = HourDiff ? true : (dt.Hour != Prev1Date.Hour);
            MinDiff = MinDiff ? true : (dt.Minute != Prev1Date.Minute);
            SecDiff = SecDiff ? true : (dt.Second != Prev1Date.Second);
            Prev1Date = dt;
        }

        /// <summary>
        /// Reports whether intstr parses as a date in the format its length selects. Only a result
        /// consistent with earlier values is folded into the column state.
        /// </summary>
        public bool CheckIntTime(string intstr)
        {
            int len = 0;
            bool maybeOk = false;
            DateTime dt = DateTime.MinValue;
            string format = "";
            bool ret = false;

            len = intstr.Length;

            // Only lengths 4, 6, 8, 10, 12 and 14 can be a date here.
            switch (len)
            {
                case 4:
                    // MMdd
                    maybeOk = true;
                    break;
                case 6:
                    // yyMMdd
                    maybeOk = true;
                    break;
                case 8:
                    // yyyyMMdd
                    maybeOk = true;
                    break;
                case 10:
                    // yyMMddHHmm
                    maybeOk = true;
                    break;
                case 12:
                    // yyyyMMddHHmm
                    maybeOk = true;
                    break;
                case 14:
                    // yyyyMMddHHmmss
                    maybeOk = true;
                    break;
            }
            // A length outside that set marks the column NG and returns false, even when earlier
            // values matched. One stray length ends the column's time status.
            if (!maybeOk)
            {
                IntTimeDigit = Def.INTTIME_NG;
                TimeFormat = "";
                return ret = false;
            }

            // ParseExact with a null provider uses the current culture. It throws FormatException
            // for an impossible date such as "0230" in MMdd, and the catch turns that into NG and
            // false.
            try
            {
                if (len == 4)
                {
                    format = "MMdd";
                    dt = DateTime.ParseExact(intstr, format, null);
                }
                else
                if (len == 6)
                {
                    format = "yyMMdd";
                    dt = DateTime.ParseExact(intstr, format, null);
                }
                else
                if (len == 8)
                {
                    format = "yyyyMMdd";
                    dt = DateTime.ParseExact(intstr, format, null);
                }
                else
                if (len == 10)
                {
                    format = "yyMMddHHmm";
                    dt = DateTime.ParseExact(intstr, format, null);
                }
                else
                if (len == 12)
                {
                    format = "yyyyMMddHHmm";
                    dt = DateTime.ParseExact(intstr, format, null);
                }
                else
                if (len == 14)
                {
                    format = "yyyyMMddHHmmss";
                    dt = DateTime.ParseExact(intstr, format, null);
                }
                // ret is set before the column checks, so the return value says only whether this
                // one string parses. Example: "0508" sets IntTimeDigit 4, IsIntTimeNum 1 and
                // TimeFormat "MMdd". Then "20100508" parses and returns true, but its length 8
                // differs from 4, so the column becomes NG and TimeFormat empty.
                ret = true;

                // After NG, a value that parses changes nothing: the count, format and date range
                // stay frozen.
                if (IntTimeDigit == Def.INTTIME_NG)
                {
                    return ret;
                }

                if ( (IntTimeDigit != Def.INTTIME_INIT) && (IntTimeDigit != len))
                {
                    IntTimeDigit = Def.INTTIME_NG;
                    TimeFormat = "";
                    return ret;
                }

                // This point is reached only when the length matches every earlier match. Only
                // then are the count, format, date range and change flags updated.
                IntTimeDigit = len;
                IsIntTimeNum++;
                TimeFormat = format;

                MaxDate = Func.MaxDateTime(dt, MaxDate);
                MinDate = Func.MinDateTime(dt, MinDate);

                CheckTimeDiff(dt);

            }
            catch (Exception)
            {
                IntTimeDigit = Def.INTTIME_NG;
                TimeFormat = "";
                return ret = false;
            }

            return ret;
        }

        /// <summary>
        /// Performs the same accumulation as CheckIntTime but returns nothing. The NG and length
        /// checks come first, so a value is never parsed once the column is NG or its length
        /// differs from IntTimeDigit.
        /// </summary>
        public void CheckIntTime_bak(string intstr)
        {
            int len = 0;
            bool maybeOk = false;
            DateTime dt = DateTime.MinValue;
            string format = "";

            len = intstr.Length;

            if (IntTimeDigit == Def.INTTIME_NG)
            {
                return;
            }

            if ((IntTimeDigit != Def.INTTIME_INIT) && (IntTimeDigit != len))
            {
                IntTimeDigit = Def.INTTIME_NG;
                TimeFormat = "";
                return;
            }

            switch (len)
            {
                case 4:
                    // MMdd
                    maybeOk = true;
                    break;
                case 6:
                    // yyMMdd
                    maybeOk = true;
                    break;
                case 8:
                    // yyyyMMdd
                    maybeOk = true;
                    break;
                case 10:
                    // yyMMddHHmm
                    maybeOk = true;
                    break;
                case 12:
                    // yyyyMMddHHmm
                    maybeOk = true;
                    break;
                case 14:
                    // yyyyMMddHHmmss
                    maybeOk = true;
                    break;
            }
            if (!maybeOk)
            {
                IntTimeDigit = Def.INTTIME_NG;
                TimeFormat = "";
                return;
            }

            try
            {
                if (len == 4)
                {
                    format = "MMdd";
                    dt = DateTime.ParseExact(intstr, format, null);
                }
                else
                if (len == 6)
                {
                    format = "yyMMdd";
                    dt = DateTime.ParseExact(intstr, format, null);
                }
                else
                if (len == 8)
                {
                    format = "yyyyMMdd";
                    dt = DateTime.ParseExact(intstr, format, null);
                }
                else
                if (len == 10)
                {
                    format = "yyMMddHHmm";
                    dt = DateTime.ParseExact(intstr, format, null);
                }
                else
                if (len == 12)
                {
                    format = "yyyyMMddHHmm";
                    dt = DateTime.ParseExact(intstr, format, null);
                }
                else
                if (len == 14)
                {
                    format = "yyyyMMddHHmmss";
                    dt = DateTime.ParseExact(intstr, format, null);
                }

                IntTimeDigit = len;
                IsIntTimeNum++;
                TimeFormat = format;

                MaxDate = Func.MaxDateTime(dt, MaxDate);
                MinDate = Func.MinDateTime(dt, MinDate);
                CheckTimeDiff(dt);

            }
            catch (Exception)
            {
                IntTimeDigit = Def.INTTIME_NG;
                TimeFormat = "";
            }
        }

        /// <summary>
        /// Maximums start at the lowest value of their type and minimums at the highest, while
        /// IsAsc, IsDesc and IsEqual start true. Call this before each new column, since
        /// CheckIntTime keeps adding to the last state.
        /// </summary>
        public void InitStringType()
        {
            Count = 0;
            IsIntNum = 0;
            MaybeNANum = 0;
            IsAsc = true;
            IsDesc = true;
            IsEqual = true;
            MaxInt = int.MinValue;
            MinInt = int.MaxValue;
            MaybeIntIdNum = 0;
            MaybeDateNum = 0;
            IsUnknown = 0;
            IsDblNum = 0;
            IsIntStringNum = 0;
            MaxDbl = double.MinValue;
            MinDbl = double.MaxValue;
            MaxIntString = int.MinValue;
            MinIntString = int.MaxValue;
            MaxDate = DateTime.MinValue;
            MinDate = DateTime.MaxValue;
            Prev1Date = DateTime.MinValue;
            YearDiff = false;
            MonthDiff = false;
            DayDiff = false;
            HourDiff = false;
            MinDiff = false;
            SecDiff = false;
            IsStringNum = 0;
            IntTimeDigit = Def.INTTIME_INIT;
            IsIntTimeNum = 0;
            TimeFormat = "";
        }

        /// <summary>
        /// Relative paths resolve against the current directory. The method always returns true,
        /// and its results stay in st only.
        /// </summary>
        public static bool DebugClass()
        {
            string[] arr = null;
            StringType st = new StringType();
            int i = 0;
            int len = 0;

            // Each column read from times.csv is checked from a fresh state.
            arr = Func.PickupCSVColumn(
                @"..\..\..\testdata\times.csv",
                "MMdd");
            len = arr.Length;
            st.InitStringType();
            for (i = 0; i < len; i++)
            {
                st.CheckIntTime(arr[i]);
            }

            arr = Func.PickupCSVColumn(
                @"..\..\..\testdata\times.csv",
                "MMdderr");
            len = arr.Length;
            st.InitStringType();
            for (i = 0; i < len; i++)
            {
                st.CheckIntTime(arr[i]);
            }
            arr = Func.PickupCSVColumn(
                @"..\..\..\testdata\times.csv",
                "yyMMdd");
            len = arr.Length;
            st.InitStringType();
            for (i = 0; i < len; i++)
            {
                st.CheckIntTime(arr[i]);
            }
            arr = Func.PickupCSVColumn(
                @"..\..\..\testdata\times.csv",
                "yyyyMMdd");
            len = arr.Length;
            st.InitStringType();
            for (i = 0; i < len; i++)
            {
                st.CheckIntTime(arr[i]);
            }
            arr = Func.PickupCSVColumn(
                @"..\..\..\testdata\times.csv",
                "yyMMddhhmm");
            len = arr.Length;
            st.InitStringType();
            for (i = 0; i < len; i++)
            {
                st.CheckIntTime(arr[i]);
            }
            arr = Func.PickupCSVColumn(
                @"..\..\..\testdata\times.csv",
                "yyyyMMddhhmm");
            len = arr.Length;
            st.InitStringType();
            for (i = 0; i < len; i++)
            {
                st.CheckIntTime(arr[i]);
            }
            arr = Func.PickupCSVColumn(
                @"..\..\..\testdata\times.csv",
                "yyyyMMddhhmmss");
            len = arr.Length;
            st.InitStringType();
            for (i = 0; i < len; i++)
            {
                st.CheckIntTime(arr[i]);
            }
            
            // Each value here is checked right after a reset. Each call therefore records only
            // Prev1Date and that one value's length, format and dates, and no change flag can be
            // set.
            st.InitStringType();
            st.CheckIntTime("20100508000000");
            st.InitStringType();
            st.CheckIntTime("20100508090000");
            st.InitStringType();
            st.CheckIntTime("20100508190000");
            st.InitStringType();
            st.CheckIntTime("20100508192600");
            st.InitStringType();
            st.CheckIntTime("20100508192626");

            return true;
        }
    }



}
