using System;
using System.Windows.Forms;

using VMSToolLib.Param;
using VMSToolLib.Util;

namespace VMSToolLib.Cmd
{
    /// <summary>
    /// ColumnTypeJudge
    /// </summary>
    public class ColumnTypeJudge : CSVParamBase
    {
        /// <summary>Order check type: int</summary>
        private const int AscInt = 1;

        /// <summary>Order check type: double</summary>
        private const int AscDbl = 2;

        /// <summary>Order check type: date</summary>
        private const int AscDate = 3;

        /// <summary>Order check type: string</summary>
        private const int AscStr = 4;

        /// <summary>Array type: int</summary>
        internal const int VDTInt = 1;

        /// <summary>Array type: double</summary>
        internal const int VDTDbl = 2;

        /// <summary>Order: none</summary>
        private const int OrderNon = 0;

        /// <summary>Order: ascending</summary>
        private const int OrderAsc = 1;

        /// <summary>Order: descending</summary>
        private const int OrderDesc = 2;

        /// <summary>
        /// ArrayList
        /// </summary>
        protected System.Collections.ArrayList m_ala;

        /// <summary>
        /// Hashtable
        /// </summary>
        protected System.Collections.Hashtable m_hta;

        /// <summary>
        /// Hashtable
        /// </summary>
        protected System.Collections.Hashtable m_htla;

        /// <summary>
        /// bool
        /// </summary>
        protected bool m_all1;

        /// <summary>
        /// bool
        /// </summary>
        protected bool m_all1l;

        /// <summary>
        /// char[]
        /// </summary>
        protected char[] m_dc0;

        /// <summary>
        /// char[]
        /// </summary>
        protected char[] m_dc;

        /// <summary>
        /// char[]
        /// </summary>
        protected char[] m_dc2;

        /// <summary>Column Index</summary>
        public string ColName = "";

        /// <summary>VMS type</summary>
        public string VMSType = "";

        /// <summary>VMS type int</summary>
        public string VMSTypeNum = "";

        /// <summary>VMS util type</summary>
        public string VMSUtilType = "";

        /// <summary>Gotten</summary>
        public string Gotten = "";

        /// <summary>Sort type</summary>
        public string SortType = "";

        /// <summary>Asc</summary>
        public string Asc = "";

        /// <summary>Count</summary>
        public string Count = "";

        /// <summary>Max Value</summary>
        public string MaxValue = "";

        /// <summary>Min Value</summary>
        public string MinValue = "";

        /// <summary>Display</summary>
        public string Display = "";

        /// <summary>Type attr</summary>
        public string VMSTypeAttr = "";

        /// <summary>Type format</summary>
        public string VMSTypeFormat = "";

        /// <summary>Sort Prefix</summary>
        public string SortPrefix = "";

        /// <summary>Sort Suffix</summary>
        public string SortSuffix = "";

        /// <summary>Judge string</summary>
        protected string m_judge = "";

        /// <summary>
        /// ColumnTypeJudge
        /// </summary>
        public ColumnTypeJudge()
        {
            // The parameterless constructor still runs Setup, so the tables and character sets
            // exist and Put can be called at once; ColName is left empty.
            Setup("");
        }

        /// <summary>
        /// ColumnTypeJudge
        /// </summary>
        public ColumnTypeJudge(string colname)
        {
            // Same as the default constructor except that ColName takes the given name; Setup does
            // the rest of the initialization.
            Setup(colname);
        }

        /// <summary>
        /// Setup
        /// </summary>
        public void Setup(string colname)
        {
            // Setup can run again on a used instance, as DebugClass does between columns. It
            // replaces all three tables and resets both flags, but it leaves the public result
            // fields such as VMSType, and m_judge from an earlier judge, untouched.
            ColName = colname;
            // m_ala holds every value in input order, repeats included. CheckAsc walks it for the
            // order check, and its Count becomes the total value count that is compared with the
            // distinct count.
            m_ala = new System.Collections.ArrayList();
            // m_hta maps each distinct value to its occurrence count. Its keys are the only values
            // Judge classifies, so every counter in the StringType counts distinct values, not
            // rows.
            m_hta = new System.Collections.Hashtable();
            // m_htla maps a value length, written as decimal text, to how many values had that
            // length; Judge only looks at how many keys it holds.
            m_htla = new System.Collections.Hashtable();
            // m_all1 starts true and only Put clears it, so a column with no values, or with no
            // repeated value, keeps it true.
            m_all1 = true;
            // m_all1l is recomputed by Judge() from m_htla, so the value set here matters only
            // until then.
            m_all1l = false;
            // m_dc0 lists characters that CheckCharType treats as time markers only at index 0 of
            // a value. Elsewhere the same characters count as letters unless m_dc also holds them.
            m_dc0 = new char[] {'明','大','昭','平','m','M','t','T','s','S','h','H'};
            // m_dc lists separators and date or time characters that count as MaybeTime at any
            // position. Such characters steer a value toward the DateTime.Parse branches of
            // CheckStringTypeSumup.
            m_dc  = new char[] {'/','-',':','年','月','日','時','分','秒','治','正','和','成'};
            // m_dc2 is the unit-character subset of m_dc. CheckCharType counts matches against it
            // separately, so a value with a single unit character can be reclassified as text.
            m_dc2 = new char[] {'年','月','日','時','分','秒'};
        }

        /// <summary>
        /// Put
        /// </summary>
        public void Put(string colval)
        {
            string s = null;
            int    i = 0;
            string ls = "";

            // Counts are stored in the hashtables as decimal strings and parsed back on each call.
            // M_all1 turns false the first time any value repeats.
            m_ala.Add(colval);
            // colval must not be null, because the Hashtable indexer throws ArgumentNullException
            // for a null key; an empty string is a valid key. A null lookup result means the value
            // has not been seen before.
            s = (string)m_hta[colval];
            if(s == null){ i = 1; }else{ i = int.Parse(s); i++; m_all1 = false; }
            // Example: putting "a", "b", "a" leaves m_hta as {"a":"2", "b":"1"}, and m_all1 turns
            // false on the third call.
            m_hta[colval] = i.ToString();
            // M_htla counts values per length. When it ends with one key, all values have the same
            // length (all1l).
            ls = colval.Length.ToString();
            // Example: "12", "345", "67" leave m_htla as {"2":"2", "3":"1"}, two keys, so Judge
            // sets all1l false; "12", "34" would leave one key and give true.
            s = (string)m_htla[ls];
            if(s == null){ i = 1; }else{ i = int.Parse(s); i++; }
            m_htla[ls] = i.ToString();
        }

        /// <summary>
        /// Judge
        /// </summary>
        public string Judge()
        {
            // An empty column leaves m_htla with zero keys, so all1l is false.
            if(m_htla.Count == 1){ m_all1l = true; }else{ m_all1l = false; }
            // The raw list supplies order and total count, m_hta supplies the distinct values, and
            // the two flags carry the repeat and equal-length tests. Storing the result in m_judge
            // lets the parameterless ToProperty parse it later.
            m_judge = Judge(m_ala, m_hta, m_htla, m_all1, m_all1l);
            return m_judge;
        }

        /// <summary>
        /// ToProperty
        /// </summary>
        public void ToProperty()
        {
            // Uses the result of the last Judge, JudgeVDT or JudgeVDTString call. Before any of
            // them, m_judge is "" and the parse throws.
            ToProperty(m_judge);
        }

        /// <summary>
        /// ToProperty
        /// </summary>
        protected void ToProperty(string jg)
        {
            // Jg must hold at least seven '#' fields, its first field at least two ':', the range
            // a '～' and the last field a ':'. Otherwise the indexing below throws
            // IndexOutOfRangeException. The layout is the one built by JudgeStringType and
            // JudgeVDT.
            string[] a1, a3;
            string ss = "";
            // Splitting on '#' yields the seven fields that JudgeStringType, JudgeStringTypeVDT
            // and JudgeVDT write in a fixed order.
            string[] aa = jg.Split("#".ToCharArray());
            // The first field holds kind, type and sort type. "Int:int:int" gives VMSUtilType
            // "Int", VMSType "int" and SortType "int", while "DblNA:dbl:" leaves SortType empty.
            a1   = aa[0].Split(":".ToCharArray());
            VMSUtilType = a1[0];
            VMSType = a1[1];
            SortType = a1[2];
            // For any other type, VMSTypeNum keeps its previous value. Date kinds carry "str" and
            // so get "1".
            if(VMSType == "str"){ VMSTypeNum = "1"; }
            else if(VMSType == "int"){ VMSTypeNum = "2"; }
            else if(VMSType == "dbl"){ VMSTypeNum = "3"; }
            // Asc receives the order text. It holds "Asc" or "Desc" from the array paths or the
            // Japanese labels from the list overload of CheckAsc, either one optionally followed
            // by ":=". It is empty when no order was found or none was checked.
            Asc = aa[1];
            // Count is the number of distinct values as text, not the number of rows.
            Count = aa[2];
            // The range is written max first, so a3[0] is the maximum. "Date:str:" gives an empty
            // SortType.
            a3   = aa[3].Split("～".ToCharArray());
            MaxValue = a3[0];
            MinValue = a3[1];
            // VMSTypeAttr receives the precision letters built by MakeVMSTypeAttr, such as "yMd";
            // only the date branches fill this field.
            VMSTypeAttr = aa[4];
            // VMSTypeFormat receives StringType.TimeFormat, which JudgeStringType always writes;
            // JudgeVDT writes an empty field here.
            VMSTypeFormat = aa[5];
            ss = aa[6];
            // The last field is prefix:suffix. The default ":" splits into two empty strings,
            // while an accepted SortInt pattern supplies its own two parts.
            a3 = ss.Split(":".ToCharArray());
            SortPrefix = a3[0];
            SortSuffix = a3[1];
            // Marks that the properties were filled from a judge result.
            Gotten = "1";
        }

        /// <summary>
        /// Judge
        /// </summary>
        public string Judge(System.Collections.ArrayList al, System.Collections.Hashtable sumup, System.Collections.Hashtable lhash, bool all1, bool all1l)
        {
            // ct is reused for each distinct value and sumct adds up character counts over all of
            // them. st collects the parse counters, ranges and date information that
            // JudgeStringType reads.
            CharType ct  = new CharType(); ct.InitCharType();
            CharType sumct = new CharType(); sumct.InitCharType();
            StringType st = new StringType(); st.InitStringType();

            // hal collects the distinct values so they can be sorted after the loop.
            System.Collections.ArrayList hal = new System.Collections.ArrayList();

            System.Collections.IEnumerator er = null;
            System.Collections.DictionaryEntry de;
            string ss = null;
            string v = null;
            string[] sortstra = null;
            int count = 0;
            int digit =0;
            int intstr = 0;
            // Hashtable enumeration order is unspecified. The counters and min/max ranges do not
            // depend on it, and the distinct values are sorted before SortInt sees them.
            er = sumup.GetEnumerator();
            while(er.MoveNext())
            {
                de = (System.Collections.DictionaryEntry)(er.Current);
                ss = (string)(de.Key);
                v  = (string)(de.Value);
                int c = int.Parse(v);
                // One CharType is reused, so it must be reset before each value. Sumct accumulates
                // over all values.
                ct.InitCharType();
                // CheckCharType fills ct with the character-class counts and the captured digit
                // run that CheckStringTypeSumup branches on.
                CheckCharType(ss, ct);
                sumct.Add(ct);
                // Only what CheckStringTypeSumup writes into st matters here. Its return code and
                // intstr are per-value results that JudgeVDTString keeps per row.
                CheckStringTypeSumup(ss, ct, sumct, st, out intstr);
                hal.Add(ss);
                // count ends as the number of distinct values and is passed on as sumc.
                count++;
            }
            // Sorted with the default culture-aware string comparison, as input for prefix
            // detection.
            sortstra = (string[])(hal.ToArray(typeof(string)));
            System.Array.Sort(sortstra);
            // digit is the total number of values, repeats included, and is passed on as colc.
            digit = al.Count;
            // The raw list goes on rather than the distinct values, so order checks follow the
            // input sequence.
            return JudgeStringType(al, sumct, st, digit, count, all1, all1l, sortstra);
        }

        /// <summary>
        /// CheckStringTypeSumup
        /// </summary>
        public int CheckStringTypeSumup(string k, CharType ct, CharType sumct, StringType st, out int intstr)
        {
            int intvalue = 0;
            double dblvalue = 0;
            bool forflg = true;
            bool forflg2 = true;
            bool dblflg = false;
            DateTime dt = DateTime.Today;
            // calc is the pattern code returned for this value. StrPat.Str, plain text, stays
            // unless a branch below finds a number, date or numbered text.
            int calc = StrPat.Str;
            // intstr stays 0 except for values parsed as int or captured as a digit run, which
            // report that number.
            intstr = 0;

            // An empty value is counted as MaybeNANum and returns StrNull, so empty cells count
            // like "NA" in the later sums.
            if(ct.Length == 0)
            {
                st.MaybeNANum++;
                calc = StrPat.StrNull;
            }
            else if(ct.IsIntNum == ct.Length)
            {
                // A digit-only value too large for int makes int.Parse throw and is retried as a
                // double. A 14-digit value like "20091231103455" is then counted in IsDblNum, not
                // IsIntNum.
                try{ intvalue = int.Parse(k); calc = StrPat.StrInt; intstr = intvalue; }
                catch(System.Exception){ forflg = false; }
                // Example: "123" parses as int and skips this fallback, while "99999999999"
                // overflows int, parses here as a double and is counted in IsDblNum.
                if(forflg == false)
                {
                    try{ dblvalue = double.Parse(k); forflg = true; dblflg = true; calc = StrPat.StrDbl; }
                    catch(System.Exception){ st.IsUnknown++; forflg = false; dblflg = false; calc = StrPat.Str; }
                }
                // A value that parses as neither int nor double has already been counted in
                // IsUnknown, so it returns before any range update.
                if(forflg == false){ return calc; }
                // dblflg separates the two successful parses; only the int path touches the int
                // range.
                if(dblflg == false)
                {
                    st.IsIntNum++;
                    // Example: ints "7" and "12" widen MaxInt to at least 12 and MinInt to at most
                    // 7. The starting values come from InitStringType.
                    st.MaxInt = System.Math.Max(intvalue, st.MaxInt);
                    st.MinInt = System.Math.Min(intvalue, st.MinInt);
                }
                else
                {
                    st.IsDblNum++;
                    st.MaxDbl = System.Math.Max(dblvalue, st.MaxDbl);
                    st.MinDbl = System.Math.Min(dblvalue, st.MinDbl);
                }
                // This is checked after the counters are updated, so a value matched by
                // CheckIntTime is still counted as int or double and also returns
                // StrNumericOrTime.
                if(st.CheckIntTime(k)){ calc = StrPat.StrNumericOrTime; }
            }
            else if(ct.IsIntNum > 0 && ct.IsIntNum + ct.MaybeNum == ct.Length)
            {
                // This branch holds values made of digits plus signs and blanks only, such as "
                // -21 " or "12-30". int.Parse accepts surrounding white space and a leading sign,
                // so " -21 " is counted as the int -21.
                try{ intvalue = int.Parse(k); calc = StrPat.StrInt; intstr = intvalue; }
                catch(System.Exception){ forflg = false; }
                if(forflg == false)
                {
                    // In this mixed branch, a date parse is tried before a double parse. A value
                    // such as "12-30" becomes StrTime when DateTime.Parse accepts it and is never
                    // tried as a double.
                    try{ dt = System.DateTime.Parse(k); calc = StrPat.StrTime; }
                    catch(System.Exception){ forflg2 = false; }
                    // Reached when DateTime.Parse failed. A double parse is the last attempt
                    // before the value is counted as unknown.
                    if(forflg2 == false)
                    {
                        try{ dblvalue = double.Parse(k); dblflg = true; calc = StrPat.StrDbl; }
                        catch(System.Exception){ forflg2 = false; }
                        if(dblflg == false)
                        {
                            st.IsUnknown++;
                            calc = StrPat.Str;
                        }
                        else if(dblflg == true)
                        {
                            st.IsDblNum++;
                            st.MaxDbl = System.Math.Max(dblvalue, st.MaxDbl);
                            st.MinDbl = System.Math.Min(dblvalue, st.MinDbl);
                        }
                        // Both the double and the unknown outcomes return here, so neither reaches
                        // the int counters below this block.
                        return calc;
                    }
                    else if(forflg2 == true)
                    {
                        // A value parsed as a date widens the date range and is passed to
                        // CheckTimeDiff on st. MakeVMSTypeAttr later reads st's Prev1Date and
                        // difference flags.
                        st.MaybeDateNum++;
                        st.MaxDate = Func.MaxDateTime(dt, st.MaxDate);
                        st.MinDate = Func.MinDateTime(dt, st.MinDate);
                        st.CheckTimeDiff(dt);
                        return calc;
                    }
                }
                // Reached only when int.Parse succeeded, because both failure paths above return.
                st.IsIntNum++;
                st.MaxInt = System.Math.Max(intvalue, st.MaxInt);
                st.MinInt = System.Math.Min(intvalue, st.MinInt);
            }
            else
            {
                // Signs and blanks with no digit at all, such as "-" or " ", are unknown text.
                if(ct.IsIntNum == 0 && ct.MaybeNum == ct.Length)
                {
                    st.IsUnknown++;
                    calc = StrPat.Str;
                    return calc;
                }
                else if(ct.IsIntNum > 0 && ct.IsIntNum + ct.MaybeNum + ct.MaybeDbl == ct.Length)
                {
                    // Values with digits plus signs, blanks, 'e', 'E' or '.', such as "123.456" or
                    // "1.50e+3", get one double parse. For example, "123e+3" parses as 123000.
                    try{ dblvalue = double.Parse(k); calc = StrPat.StrDbl; }
                    catch(System.Exception){ st.IsUnknown++; calc = StrPat.Str; forflg = false; }
                    if(forflg == false){ return calc; }
                    st.IsDblNum++;
                    st.MaxDbl = System.Math.Max(dblvalue, st.MaxDbl);
                    st.MinDbl = System.Math.Min(dblvalue, st.MinDbl);
                }
                else if(ct.IsIntNum == 0 && ct.IsIntNum + ct.MaybeNum + ct.MaybeDbl == ct.Length)
                {
                    // With no digit, a string made only of signs, blanks, 'e', 'E' or '.', such as
                    // "." or "e", is unknown text.
                    st.IsUnknown++;
                    calc = StrPat.Str;
                    return calc;
                }
                else if(ct.IsIntNum > 0 && ct.IsIntNum + ct.MaybeNum + ct.MaybeDbl + ct.MaybeTime == ct.Length)
                {
                    // Digits mixed with time characters, such as "2009/08/07 12:34:56" or
                    // "平成12年12月", are tried as a date under the current culture's DateTime.Parse
                    // rules.
                    try{ dt = System.DateTime.Parse(k); calc = StrPat.StrTime; }
                    catch(System.Exception){ forflg = false; }
                    if(forflg == false)
                    {
                        // When the value is not a date, a single captured digit run makes it
                        // numbered text. The run's value is the number used for IntString ranges
                        // and intstr.
                        if(ct.IsIntNum > 0 && ct.IntConti > 0)
                        {
                            st.IsIntStringNum++;
                            calc = StrPat.StrIntStr;
                            intstr = ct.IntString;
                            st.MaxIntString = System.Math.Max(ct.IntString, st.MaxIntString);
                            st.MinIntString = System.Math.Min(ct.IntString, st.MinIntString);
                        }
                        else
                        {
                            st.IsUnknown++;
                            calc = StrPat.Str;
                        }
                    }
                    else if(forflg == true)
                    {
                        st.MaybeDateNum++;
                        calc = StrPat.StrTime;
                        st.MaxDate = Func.MaxDateTime(dt, st.MaxDate);
                        st.MinDate = Func.MinDateTime(dt, st.MinDate);
                        st.CheckTimeDiff(dt);
                    }
                }
                else if(ct.IsIntNum == 0 && ct.IsIntNum + ct.MaybeNum + ct.MaybeDbl + ct.MaybeTime == ct.Length)
                {
                    // Without digits, values made only of separators, units and signs, such as "/"
                    // or "年月", count as unknown text.
                    st.IsUnknown++;
                    calc = StrPat.Str;
                    return calc;
                }
                else if(ct.IsIntNum > 0 && ct.IntConti > 0)
                {
                    // Example: "8月" is given IsLetter 1 in CheckCharType and lands here with
                    // intstr 8, and "第07回" lands here with intstr 7.
                    st.IsIntStringNum++;
                    calc = StrPat.StrIntStr;
                    intstr = ct.IntString;
                    st.MaxIntString = System.Math.Max(ct.IntString, st.MaxIntString);
                    st.MinIntString = System.Math.Min(ct.IntString, st.MinIntString);
                }
                else
                {
                    // Anything else that holds letters is plain text and goes into IsStringNum
                    // rather than IsUnknown. The two counters are summed the same way in
                    // JudgeStringType.
                    st.IsStringNum++;
                    calc = StrPat.Str;
                }
            }
            return calc;
        }

        /// <summary>
        /// CheckAsc
        /// </summary>
        public string CheckAsc(int type, System.Collections.ArrayList al, StringType st)
        {
            int i, count;
            int ord = 0;
            bool eqflg = false;
            // Intv1 is a small state, not a value: 0 before the first parsed value, 1 after it, 2
            // once a direction is fixed. The previous value lives in intv2, dblv1, dtv1 or strv2
            // depending on type.
            int intv1 = 0, intv2 = Int32.MinValue, intv3;
            double dblv1 = 0, dblv3;
            DateTime dtv1 = DateTime.Now, dtv3;
            string strv1 = "", strv2 = "", strv3;
            string ss = "";

            // al holds raw values in input order with repeats, so equal neighbours set the ":="
            // mark.
            count  = al.Count;
            // An empty list has neither order nor ties.
            if(count == 0){ return ""; }
            for(i = 0; i < count; i++)
            {
                strv1 = (string)(al[i]);
                if(type == AscInt)
                {
                    try
                    {
                        // A value that fails to parse throws before any state changes, so the
                        // empty catch skips it and the last parsed value stays the comparison
                        // point. "NA" between numbers therefore does not break an order.
                        intv3  = int.Parse(strv1);
                        // The first parsed value only records itself. Comparison starts with the
                        // second.
                        if(intv1 == 0){ intv1 = 1; }
                        else if(intv1 == 1)
                        {
                            // intv2 is compared only after a first value has been stored in it, so
                            // its Int32.MinValue start never takes part in a comparison.
                            if(intv2 < intv3){ ord = 1; intv1 = 2; }
                            else if(intv2 > intv3){ ord = 2; intv1 = 2; }
                            else{ eqflg = true; }
                        }
                        else if(intv1 == 2)
                        {
                            // Once a direction is set, one step the other way means the column has
                            // no order, and "" is returned at once.
                            if(intv2 < intv3 && ord != 1){ return ""; }
                            // Example: 1, 3, 2 fixes ascending at 3, then 3 > 2 with ord 1 returns
                            // "" at once.
                            if(intv2 > intv3 && ord != 2){ return ""; }
                            if(intv2 == intv3){ eqflg = true; }
                        }
                        // Updating the previous value last keeps each comparison between
                        // neighbouring parsed values.
                        intv2 = intv3;
                    }
                    catch(System.Exception)
                    {
                    }
                }
                else if(type == AscDbl)
                {
                    try
                    {
                        // Same state machine as the int case, with dblv1 as the previous value.
                        // Its start of 0 is never compared, because the first value only records
                        // itself.
                        dblv3 = double.Parse(strv1);
                        if(intv1 == 0){ intv1 = 1; }
                        else if(intv1 == 1)
                        {
                            if(dblv1 < dblv3){ ord = 1; intv1 = 2; }
                            else if(dblv1 > dblv3){ ord = 2; intv1 = 2; }
                            else{ eqflg = true; }
                        }
                        else if(intv1 == 2)
                        {
                            if(dblv1 < dblv3 && ord != 1){ return ""; }
                            if(dblv1 > dblv3 && ord != 2){ return ""; }
                            if(dblv1 == dblv3){ eqflg = true; }
                        }
                        dblv1 = dblv3;
                    }
                    catch(System.Exception)
                    {
                    }
                }
                else if(type == AscDate)
                {
                    try
                    {
                        // Dates are parsed with DateTime.Parse under the current culture, and
                        // values it rejects are skipped like unparsable numbers.
                        dtv3 = DateTime.Parse(strv1);
                        if(intv1 == 0){ intv1 = 1; }
                        else if(intv1 == 1)
                        {
                            if(dtv1 < dtv3){ ord = 1; intv1 = 2; }
                            else if(dtv1 > dtv3){ ord = 2; intv1 = 2; }
                            else{ eqflg = true; }
                        }
                        else if(intv1 == 2)
                        {
                            if(dtv1 < dtv3 && ord != 1){ return ""; }
                            if(dtv1 > dtv3 && ord != 2){ return ""; }
                            if(dtv1 == dtv3){ eqflg = true; }
                        }
                        dtv1 = dtv3;
                    }
                    catch(System.Exception)
                    {
                    }
                }
                else if(type == AscStr)
                {
                    try
                    {
                        // string.Compare here is culture-sensitive, so this order can differ from
                        // an ordinal comparison of character codes.
                        strv3 = strv1;
                        if(intv1 == 0){ intv1 = 1; }
                        else if(intv1 == 1)
                        {
                            if(string.Compare(strv2, strv3)  < 0){ ord = 1; intv1 = 2; }
                            else if(string.Compare(strv2, strv3)  > 0){ ord = 2; intv1 = 2; }
                            else{ eqflg = true; }
                        }
                        else if(intv1 == 2)
                        {
                            if(string.Compare(strv2, strv3)  < 0 && ord != 1){ return ""; }
                            if(string.Compare(strv2, strv3)  > 0 && ord != 2){ return ""; }
                            if(string.Compare(strv2, strv3)  == 0){ eqflg = true; }
                        }
                        strv2 = strv3;
                    }
                    catch(System.Exception)
                    {
                    }
                }
            }
            // This overload labels the direction with the Japanese words for ascending and
            // descending, while the array overload and JudgeVDT write "Asc" and "Desc".
            if(ord == 1){ ss = "昇順"; }
            else if(ord == 2){ ss = "降順"; }
            else if(ord == 0){ ss = ""; }
            // Example: 1,2,2,4 gives ord 1 and eqflg true, so the result is the ascending label
            // followed by ":=".
            if(eqflg){ ss += ":="; }
            // Example: "5", "5", "5" never fixes a direction but sets eqflg, so the result is just
            // ":=".
            return ss;
        }

        /// <summary>
        /// CheckAsc
        /// </summary>
        public string CheckAsc(int type, int[] al, string[] stra, StringType st)
        {
            int i, count;
            int ord = 0;
            bool eqflg = false;
            int intv1 = 0, intv2 = Int32.MinValue, intv3;
            double dblv1 = 0, dblv3;
            DateTime dtv1 = DateTime.Now, dtv3;
            string strv1 = "", strv2 = "", strv3;
            string ss = "";

            // al lists, for each row, the index of that row's value in stra. Its length is the row
            // count, and each entry must be a valid index into stra.
            count  = al.Length;
            if(count == 0){ return ""; }
            for(i = 0; i < count; i++)
            {
                // The row's value text is read for every type, though the int branch below does
                // not use it.
                strv3 = stra[al[i]];
                if(type == AscInt)
                {
                    try
                    {
                        // In the int case, the index al[i] itself is compared, not the text of
                        // stra.
                        intv3 = al[i];
                        if(intv1 == 0){ intv1 = 1; }
                        else if(intv1 == 1)
                        {
                            if(intv2 < intv3){ ord = 1; intv1 = 2; }
                            else if(intv2 > intv3){ ord = 2; intv1 = 2; }
                            else{ eqflg = true; }
                        }
                        else if(intv1 == 2)
                        {
                            // Example: rows {0,1,0,1,1} fix ascending at the second row and return
                            // "" at the third, where index 1 is followed by 0.
                            if(intv2 < intv3 && ord != 1){ return ""; }
                            if(intv2 > intv3 && ord != 2){ return ""; }
                            if(intv2 == intv3){ eqflg = true; }
                        }
                        intv2 = intv3;
                    }
                    catch(System.Exception)
                    {
                    }
                }
                else if(type == AscDbl)
                {
                    try
                    {
                        // Unlike the int case, the double and date cases parse the text in stra,
                        // so they compare values rather than indices.
                        dblv3 = double.Parse(strv3);
                        if(intv1 == 0){ intv1 = 1; }
                        else if(intv1 == 1)
                        {
                            if(dblv1 < dblv3){ ord = 1; intv1 = 2; }
                            else if(dblv1 > dblv3){ ord = 2; intv1 = 2; }
                            else{ eqflg = true; }
                        }
                        else if(intv1 == 2)
                        {
                            if(dblv1 < dblv3 && ord != 1){ return ""; }
                            if(dblv1 > dblv3 && ord != 2){ return ""; }
                            if(dblv1 == dblv3){ eqflg = true; }
                        }
                        dblv1 = dblv3;
                    }
                    catch(System.Exception)
                    {
                    }
                }
                else if(type == AscDate)
                {
                    try
                    {
                        dtv3 = DateTime.Parse(strv3);
                        if(intv1 == 0){ intv1 = 1; }
                        else if(intv1 == 1)
                        {
                            if(dtv1 < dtv3){ ord = 1; intv1 = 2; }
                            else if(dtv1 > dtv3){ ord = 2; intv1 = 2; }
                            else{ eqflg = true; }
                        }
                        else if(intv1 == 2)
                        {
                            if(dtv1 < dtv3 && ord != 1){ return ""; }
                            if(dtv1 > dtv3 && ord != 2){ return ""; }
                            if(dtv1 == dtv3){ eqflg = true; }
                        }
                        dtv1 = dtv3;
                    }
                    catch(System.Exception)
                    {
                    }
                }
                else if(type == AscStr)
                {
                    try
                    {
                        // In this overload strv2 takes the current value and strv1 the previous
                        // one, the reverse of the list overload. strv1 starts empty but is first
                        // compared only after it holds the first value.
                        strv2 = strv3;
                        if(intv1 == 0){ intv1 = 1; }
                        else if(intv1 == 1)
                        {
                            if(string.Compare(strv1, strv2)  < 0){ ord = 1; intv1 = 2; }
                            else if(string.Compare(strv1, strv2)  > 0){ ord = 2; intv1 = 2; }
                            else{ eqflg = true; }
                        }
                        else if(intv1 == 2)
                        {
                            if(string.Compare(strv1, strv2)  < 0 && ord != 1){ return ""; }
                            if(string.Compare(strv1, strv2)  > 0 && ord != 2){ return ""; }
                            if(string.Compare(strv1, strv2)  == 0){ eqflg = true; }
                        }
                        strv1 = strv2;
                    }
                    catch(System.Exception)
                    {
                    }
                }
            }
            // These labels match the ones JudgeVDT writes, so all array-based results read alike
            // in ToProperty.
            if(ord == 1){ ss = "Asc"; }
            else if(ord == 2){ ss = "Desc"; }
            else if(ord == 0){ ss = ""; }
            if(eqflg){ ss += ":="; }
            return ss;
        }

        /// <summary>
        /// JudgeStringType
        /// </summary>
        public string JudgeStringType(System.Collections.ArrayList al, CharType sumct, StringType st, int colc, int sumc, bool all1, bool all1l, string[] sortstra)
        {
            // xx holds a ratio; the other locals are the seven output fields or scratch values for
            // the SortInt call.
            double xx = 0;
            string ss = "";
            string cc = "";
            string jj = "";
            // vv starts as "～". If no branch writes a range, ToProperty splits it into an empty
            // MaxValue and MinValue.
            string vv = "～";
            string tf = "";
            // pp starts as ":", which gives an empty SortPrefix and SortSuffix unless SortInt
            // accepts a prefix pattern.
            string pp = ":";
            string sr = "";
            string[] fa = null;
            string op = "";
            // AttrSorter is used only by the two numbered-text branches.
            AttrSorter aso = new AttrSorter();

            // cc is the distinct count, while colc, the total count, appears only in the ratio
            // below.
            cc = sumc.ToString();
            // Every distinct value is an int and no value repeats (all1), so the column is an
            // index. If every value also matched CheckIntTime with a digit count, it is a date
            // instead.
            if(sumc == st.IsIntNum && all1 != false)
            {
                // All counters count distinct values, so sumc == IsIntNum means every distinct
                // value parsed as int, and all1 adds that no value repeats.
                jj = "Index:int:int";
                ss = CheckAsc(AscInt, al, st);
                vv = st.MaxInt.ToString() + "～" + st.MinInt.ToString();
                if(sumc == st.IsIntTimeNum && st.IntTimeDigit > 0)
                {
                    jj = "Date:str:";
                    ss = CheckAsc(AscDate, al, st);
                    vv = st.MaxDate.ToString() + "～" + st.MinDate.ToString();
                    tf = MakeVMSTypeAttr(st);
                }
            }
            else if(sumc == st.IsIntNum)
            {
                // Ratio of distinct values to all values.
                xx = sumc; xx = xx / colc;
                if(xx < 2)
                {
                    // Ints with repeats become an ID compared as strings when every value has the
                    // same length, as with "10", "20", "10". Mixed lengths such as "5", "10", "5"
                    // give plain Int.
                    if(all1l)
                    {
                        // The ID order uses the string comparison; for digit strings of equal
                        // length this matches numeric order.
                        ss = CheckAsc(AscStr, al, st);
                        jj = "ID:int:String";
                        if(sumc == st.IsIntTimeNum && st.IntTimeDigit > 0)
                        {
                            jj = "Date:str:";
                            ss = CheckAsc(AscDate, al, st);
                            vv = st.MaxDate.ToString() + "～" + st.MinDate.ToString();
                            tf = MakeVMSTypeAttr(st);
                        }
                    }
                    else
                    {
                        jj = "Int:int:int";
                    }
                }
                else
                {
                    jj = "Int:int:int";
                }
                // "～" is the untouched initial value of vv, meaning no range was written yet. It
                // is replaced by the int range here.
                if(vv == "～")
                {
                     vv = st.MaxInt.ToString() + "～" + st.MinInt.ToString();
                }
            }
            else if(sumc == st.IsIntNum + st.MaybeNANum + st.IsUnknown + st.IsStringNum && st.IsIntNum > 0)
            {
                // Ints mixed with at most three non-numeric distinct values stay text, but keep
                // the int order check and int range.
                if(st.MaybeNANum + st.IsUnknown + st.IsStringNum <= 3)
                {
                    if(st.MinInt >= 0 && st.MaxInt - st.MinInt < 100)
                    {
                        jj = "String:str:String";
                    }
                    // The int order check skips non-numeric values. For example, "1", "2", "2",
                    // "x" orders as ascending with ties even though "x" is text.
                    ss = CheckAsc(AscInt, al, st);
                    jj = "String:str:String";
                }
                // The int range is written even when more than three non-numeric values left jj
                // empty. That case becomes plain text below but keeps this range.
                vv = st.MaxInt.ToString() + "～" + st.MinInt.ToString();
            }
            else if(sumc == st.IsIntStringNum + st.MaybeNANum + st.IsUnknown + st.IsStringNum && st.IsIntStringNum > 0)
            {
                // Only numbered text with no plain text, unknown or empty values reaches the
                // prefix pattern check.
                if(st.MaybeNANum + st.IsUnknown + st.IsStringNum <= 0)
                {
                    // Reached only when every distinct value is numbered text, such as "第3回" or
                    // "第10回", with no empty, unknown or plain-text value.
                    jj = "IntStrNA:str:int";

                    // SortInt receives all distinct values, sorted and joined with commas.
                    sr = string.Join(",", sortstra);
                    // The distinct values go to SortInt as one comma-joined string in sorted
                    // order. Only fields 0, 6, 7 and 15 of the returned array are read here.
                    fa = aso.SortInt(sr, null, null, "", "", "");
                    // When the first element is null, the column falls back to plain text without
                    // reading fields 6, 7 or 15.
                    if(fa[0] != null)
                    {
                        op = fa[15];
                        // An empty fa[15] is taken as the pattern being accepted. Fa[6] and fa[7]
                        // become the prefix:suffix field that ToProperty splits into SortPrefix
                        // and SortSuffix.
                        if(op == "")
                        {
                            pp = fa[6] + ":" + fa[7];
                            vv = st.MaxIntString.ToString() + "～" + st.MinIntString.ToString();
                        }
                        else
                        {
                            jj = "String:str:String";
                        }
                    }
                    else
                    {
                        jj = "String:str:String";
                    }
                }
            }
            else if(sumc == st.IsIntStringNum + st.MaybeNANum + st.IsUnknown + st.IsStringNum + st.MaybeDateNum && st.IsIntStringNum > 0)
            {
                // This branch also admits values that parsed as dates, so a numbered-text column
                // in which some values also parse as dates can still be judged numbered text.
                if(st.MaybeNANum + st.IsUnknown + st.IsStringNum <= 0)
                {
                    jj = "IntStrNA:str:int";
                    // Unlike the branch above, this one writes the numbered-text range before
                    // SortInt. The range therefore stays in the result even when the pattern is
                    // rejected and the kind falls back to plain text.
                    vv = st.MaxIntString.ToString() + "～" + st.MinIntString.ToString();
                    sr = string.Join(",", sortstra);
                    fa = aso.SortInt(sr, null, null, "", "", "");
                    if(fa[0] != null)
                    {
                        op = fa[15];
                        if(op == "")
                        {
                            pp = fa[6] + ":" + fa[7];
                            vv = st.MaxIntString.ToString() + "～" + st.MinIntString.ToString();
                        }
                        else
                        {
                            jj = "String:str:String";
                        }
                    }
                    else
                    {
                        jj = "String:str:String";
                    }
                }
            }
            else if(sumc == st.IsDblNum + st.IsIntNum + st.MaybeNANum + st.IsUnknown + st.IsStringNum && st.IsDblNum + st.IsIntNum > 0)
            {
                // A double column whose every distinct value matched CheckIntTime is judged a date
                // first.
                if(sumc == st.IsIntTimeNum && st.IntTimeDigit > 0)
                {
                    jj = "Date:str:";
                    ss = CheckAsc(AscDate, al, st);
                    vv = st.MaxDate.ToString() + "～" + st.MinDate.ToString();
                    tf = MakeVMSTypeAttr(st);
                }
                else if(st.MaybeNANum + st.IsUnknown + st.IsStringNum <= 0)
                {
                    // This branch is reached only when some distinct value is a double, because
                    // ints mixed with non-numeric values and no double matched an earlier branch.
                    // Any non-numeric value here leaves jj empty, so the result becomes plain
                    // text.
                    ss = CheckAsc(AscDbl, al, st);
                    jj = "DblNA:dbl:";
                    vv = st.MaxDbl.ToString() + "～" + st.MinDbl.ToString();
                }
            }
            else if(sumc == st.MaybeDateNum + st.MaybeNANum + st.IsUnknown + st.IsStringNum && st.MaybeDateNum > 0)
            {
                if(st.MaybeNANum + st.IsUnknown + st.IsStringNum <= 0)
                {
                    // Dates mixed with any non-numeric value leave jj empty and fall back to plain
                    // text. Only pure date columns get the date order, precision and range.
                    ss = CheckAsc(AscDate, al, st);
                    jj = "Date:str:";
                    tf = MakeVMSTypeAttr(st);
                    vv = st.MaxDate.ToString() + "～" + st.MinDate.ToString();
                }
            }
            else
            {
                // Anything not matched above is plain text with no order check, so the order field
                // stays empty.
                jj = "String:str:String";
            }
            // An empty kind, from a branch whose inner test failed, falls back to plain text.
            if(jj == ""){ jj = "String:str:String"; }
            // Result layout, seven '#' fields: kind:type:sorttype # order # distinct count #
            // max～min # date precision # time format # prefix:suffix. Example:
            // "Int:int:int#Asc#5#5～1###:". ToProperty depends on this field count and order.
            return jj + "#" + ss + "#" + cc + "#" + vv + "#" + tf + "#" + st.TimeFormat + "#" + pp;
        }

        /// <summary>
        /// MakeVMSTypeAttr
        /// </summary>
        public string MakeVMSTypeAttr(StringType st)
        {
            string ss1 = "";
            string ss2 = "";
            // Returns "" while Prev1Date is still DateTime.MinValue.
            if(st.Prev1Date == DateTime.MinValue){ return ""; }
            // Each set flag appends all letters down to its own unit, so a finer flag also implies
            // the coarser ones.
            if(st.YearDiff){ ss1 += "y"; }
            if(st.MonthDiff){ ss1 += "yM"; }
            if(st.DayDiff){ ss1 += "yMd"; }
            if(st.HourDiff){ ss1 += "yMdH"; }
            if(st.MinDiff){ ss1 += "yMdHm"; }
            if(st.SecDiff){ ss1 += "yMdHms"; }
            // These lines keep each letter once, in fixed order. Example: DayDiff and HourDiff set
            // give ss1 "yMdyMdH" and the result "yMdH"; MonthDiff alone gives "yM"; no flag gives
            // "".
            if(ss1.IndexOf("y") >= 0){ ss2 += "y"; }
            if(ss1.IndexOf("M") >= 0){ ss2 += "M"; }
            if(ss1.IndexOf("d") >= 0){ ss2 += "d"; }
            if(ss1.IndexOf("H") >= 0){ ss2 += "H"; }
            if(ss1.IndexOf("m") >= 0){ ss2 += "m"; }
            if(ss1.IndexOf("s") >= 0){ ss2 += "s"; }
            return ss2;
        }

        /// <summary>
        /// MatchChar
        /// </summary>
        public bool MatchChar(char c, char[] ca)
        {
            int i, j;
            // A linear scan; an empty array returns false, and a null array throws on its Length.
            j = ca.Length;
            for(i = 0; i < j; i++)
            {
                if(c == ca[i]){ return true; }
            }
            return false;
        }

        /// <summary>
        /// CheckCharType
        /// </summary>
        public void CheckCharType(string s, CharType cj)
        {
            // cj is only added to, never cleared, so the caller resets it with InitCharType before
            // each value, as Judge and JudgeVDTString do.
            int l = s.Length;
            int index;
            char ch;
            char[] dc = m_dc;
            char[] dc2 = m_dc2;
            char[] dc0 = m_dc0;
            bool inti = false;
            // sb collects the digits of the first digit run, which become IntString at the end.
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            // cnt counts only unit characters from m_dc2, for the single-unit rule at the end.
            int cnt = 0;
            for(index = 0; index < l; index++)
            {
                ch = s[index];
                // char.IsDigit accepts any Unicode decimal digit, not only ASCII 0 to 9.
                if(char.IsDigit(ch))
                {
                    // The digit run is captured only while no digit has been counted yet. IsIntNum
                    // is incremented below, after this test, so the order of these two steps
                    // matters.
                    if(cj.IsIntNum == 0 && ! inti)
                    {
                        inti = true;
                        cj.IntConti++;
                        sb.Append(ch);
                    }
                    else if(cj.IsIntNum > 0 && ! inti)
                    {
                        // A digit after a non-digit, once digits were already seen, empties the
                        // buffer and appends nothing. Inti stays false, so the rest of that run
                        // also lands here. Only a value with exactly one digit run keeps
                        // IntString: "第07回" gives 7, while "a8b9" ends with an empty buffer and
                        // IntConti reset to 0.
                        sb.Length = 0;
                    }
                    else if(inti)
                    {
                        // While the first run continues, each further digit is appended and
                        // extends IntConti; "123abc" ends with IntConti 3 and IntString 123.
                        cj.IntConti++;
                        sb.Append(ch);
                    }
                    // Every digit counts toward IsIntNum, whichever case above applied.
                    cj.IsIntNum++;
                }
                else if(ch == '-' || ch == '+' || char.IsWhiteSpace(ch)){ cj.MaybeNum++; inti = false; }
                else if(ch == 'e' || ch == 'E' || ch == '.'){ cj.MaybeDbl++; inti = false; }
                else if(index == 0 && MatchChar(ch, dc0) ==  true){ cj.MaybeTime++; inti = false; }
                else if(MatchChar(ch, dc) ==  true)
                {
                    // Cnt counts only the characters of m_dc2, so the single-character rule below
                    // can tell "8月" from "2009/1/1".
                    if(MatchChar(ch, dc2) ==  true){ cnt++; }
                    // Any other m_dc character is a time marker. Characters in no set are letters,
                    // and every non-digit ends the current digit run.
                    cj.MaybeTime++; inti = false;
                }
                else{ cj.IsLetter++; inti = false; }
            }
            // Length comes from the string, so the class counts sum to it: "123e+3" gives IsIntNum
            // 4, MaybeDbl 1, MaybeNum 1 and Length 6.
            cj.Length = s.Length;
            if(sb.Length > 0)
            {
                // A digit run longer than int allows makes int.Parse throw, and IntString then
                // falls back to 0.
                try{ cj.IntString = int.Parse(sb.ToString()); }
                catch(System.Exception){ cj.IntString = 0; }
            }
            else
            {
                // With no captured run, because the value has no digit or a later run emptied the
                // buffer, IntConti is reset so CheckStringTypeSumup does not treat the value as
                // numbered text. Example: "2009/1/1 10:12:11" captures "2009", the next run
                // empties it, and IntConti ends at 0.
                cj.IntConti = 0;
            }
            // A single time character that is one of 年月日時分秒 is counted as a letter instead, so
            // "8月" gives MaybeTime 0 and IsLetter 1 and is judged as numbered text rather than a
            // date. "09月23日" has two such characters and keeps MaybeTime 2.
            if(cj.MaybeTime == 1 && cj.MaybeTime == cnt){ cj.MaybeTime = 0; cj.IsLetter++; }
        }

        /// <summary>
        /// JudgeVDT
        /// </summary>
        public string JudgeVDT(int type, System.Array ar, int[] m0p)
        {
            int[] intar = null;
            double[] dblar = null;
            // ar must be an int[] when type is VDTInt and a double[] when type is VDTDbl; any
            // other array type makes the cast throw InvalidCastException.
            if(type == VDTInt){ intar = (int[])ar; }
            if(type == VDTDbl){ dblar = (double[])ar; }
            // hta counts occurrences per value, keyed by the boxed int or double. Its Count
            // becomes the distinct count.
            System.Collections.Hashtable hta = new System.Collections.Hashtable();
            int tmp = 0;
            object intobj = null;
            int lc = 0;
            // GetLength(0) is the element count of the one-dimensional array.
            int len = ar.GetLength(0);
            int l = 0;
            // The extremes start at opposite ends, so the first value replaces both. An empty int
            // array leaves them unchanged and writes "-2147483648～2147483647" as the range.
            int intmax = int.MinValue;
            int intmin = int.MaxValue;
            // Double.MinValue is the most negative double, so these start values also hold for
            // negative data.
            double dblmax = Double.MinValue;
            double dblmin = Double.MaxValue;
            int ord = 0;
            bool eqflg = false;
            int intval = 0;
            int pluscount = 0;
            int minuscount = 0;
            int prevint = 0;
            int ordstate = 0;
            double dblval = 0, prevdbl = 0;

            l = 0;
            for(l = 0; l < len; l++)
            {
                if(type == VDTInt)
                {
                    // m0p must be at least as long as ar, since each element's sign is written to
                    // it at the same position.
                    intval = intar[l];
                    intobj = hta[intval];
                    if(intobj == null){ tmp = 0; }
                    else{ tmp = (int)intobj; }
                    tmp++;
                    hta[intval] = tmp;
                    // The order state: 0 first value, 1 second, 2 direction fixed, 3
                    // mixed. In state 3 no branch matches any more, so the order stays OrderNon.
                    if(ordstate == 0){ ordstate = 1; }
                    else if(ordstate == 1)
                    {
                        // A tie before any direction is fixed sets eqflg and stays in state 1, so
                        // {3,3,5} gives ascending with ties.
                        if(prevint < intval)
                        {
                            ord = OrderAsc;
                            ordstate = 2;
                        }
                        else if(prevint > intval)
                        {
                            ord = OrderDesc;
                            ordstate = 2;
                        }
                        else{ eqflg = true; }
                    }
                    else if(ordstate == 2)
                    {
                        // Example: {1,2,1,4,5} fixes ascending at 2, then 2 > 1 moves to state 3,
                        // and the result has no direction.
                        if(prevint < intval && ord != OrderAsc)
                        {
                            ordstate = 3;
                            ord = OrderNon;
                        }
                        else if(prevint > intval && ord != OrderDesc)
                        {
                            ordstate = 3;
                            ord = OrderNon;
                        }
                        else if(prevint == intval){ eqflg = true; }
                    }
                    prevint = intval;
                    // m0p receives 0 for zero, 1 for positive and -1 for negative. lc counts zeros
                    // here but is replaced by the distinct count after the loop.
                    if(intval == 0){ lc++; m0p[l] = 0; }
                    else if(intval > 0){ pluscount++; m0p[l] = 1; }
                    else { minuscount++; m0p[l] = -1; }
                    intmax = System.Math.Max(intval, intmax);
                    intmin = System.Math.Min(intval, intmin);
                }
                else if(type == VDTDbl)
                {
                    dblval = dblar[l];
                    intobj = hta[dblval];
                    if(intobj == null){ tmp = 0; }
                    else{ tmp = (int)intobj; }
                    tmp++;
                    hta[dblval] = tmp;
                    if(ordstate == 0){ ordstate = 1; }
                    else if(ordstate == 1)
                    {
                        // 0.0 and -0.0 are equal under <, > and ==, so in {0,0,0,-0.0,1e-8} every
                        // step before the last is a tie and the result is ascending with ties.
                        if(prevdbl < dblval)
                        {
                            ord = OrderAsc;
                            ordstate = 2;
                        }
                        else if(prevdbl > dblval)
                        {
                            ord = OrderDesc;
                            ordstate = 2;
                        }
                        else{ eqflg = true; }
                    }
                    else if(ordstate == 2)
                    {
                        if(prevdbl < dblval && ord != OrderAsc)
                        {
                            ordstate = 3;
                            ord = OrderNon;
                        }
                        else if(prevdbl > dblval && ord != OrderDesc)
                        {
                            ordstate = 3;
                            ord = OrderNon;
                        }
                        else if(prevdbl == dblval){ eqflg = true; }
                    }
                    prevdbl = dblval;
                    // -0.0 == 0 is true, so a negative zero is recorded as 0 in m0p and counted
                    // with the zeros.
                    if(dblval == 0){ lc++; m0p[l] = 0; }
                    else if(dblval > 0){ pluscount++; m0p[l] = 1; }
                    else { minuscount++; m0p[l] = -1; }
                    dblmax = System.Math.Max(dblval, dblmax);
                    dblmin = System.Math.Min(dblval, dblmin);
                }
            }
            string str = "";
            string tk = "";
            string tv = "";
            string op = "";
            // vt is the empty prefix:suffix field, which ToProperty splits into two empty strings.
            string vt = ":";
            // Lc counted zeros during the loop but is reused here as the number of distinct
            // values.
            lc = hta.Count;
            if(ord == OrderAsc){ op = "Asc"; }
            else if(ord == OrderDesc){ op = "Desc"; }
            else if(ord == OrderNon){ op = ""; }
            if(eqflg){ op += ":="; }
            // tv is the distinct count, matching the count field written by JudgeStringType.
            tv = lc.ToString();
            if(type == VDTInt)
            {
                str = "Int:int:int";
                // Int values become an index when no value repeats (l, the full length, equals the
                // distinct count) and none is negative. Example: {1,2,2,4,5} has 4 distinct
                // values, so it gives "Int:int:int#Asc:=#4#5～1###:".
                if(l == lc && minuscount == 0){ str = "Index:int:int"; }
                tk = intmax.ToString() + "～" + intmin.ToString();
            }
            else if(type == VDTDbl)
            {
                // Doubles are never judged an index; the kind is always "DblNA:dbl:" with an empty
                // sort type.
                str = "DblNA:dbl:";
                // Example: {-1.1,-2.2,-3.3,-4.4,-5.5} gives the range -1.1～-5.5 in the current
                // culture's number format, with a descending order.
                tk = dblmax.ToString() + "～" + dblmin.ToString();
            }
            // Builds the same seven-field layout as JudgeStringType, with empty precision and
            // format and an empty prefix:suffix, so ToProperty can read it.
            string[] fa = new string[13];
            fa[0] = str;
            fa[1] = "#";
            fa[2] = op;
            fa[3] = "#";
            fa[4] = tv;
            fa[5] = "#";
            fa[6] = tk;
            fa[7] = "#";
            fa[8] = "";
            fa[9] = "#";
            fa[10] = "";
            fa[11] = "#";
            fa[12] = vt;
            // Example, in a culture with '.' as decimal separator: five values of 0.11 give
            // "DblNA:dbl:#:=#1#0.11～0.11###:".
            m_judge = string.Concat(fa);
            return m_judge;
        }

        /// <summary>
        /// JudgeVDTString
        /// </summary>
        public string JudgeVDTString(int[] line, string[] stra, int[] pat, int[] len, int[] num)
        {
            // stra holds the distinct values and line holds, for each row, an index into stra.
            // pat, len and num are written per row, so they need at least line.Length elements.
            int datac = stra.Length;
            int dataline = line.Length;
            int[] ibuf  = new int[datac];
            int i;
            // ibuf holds each distinct value's length, shared by the row fill below and the
            // equal-length test.
            for(i = 0; i < datac; i++){ ibuf[i] = stra[i].Length; }
            // Example: lines {0,1,0,1,1} with stra {"男性","女性"} give len {2,2,2,2,2}.
            for(i = 0; i < dataline; i++){ len[i] = ibuf[line[i]]; }
            // pa and nu hold the pattern code and number per distinct value. Each is computed once
            // and then copied to every row that uses that value.
            int[] pa = new int[datac];
            int[] nu = new int[datac];
            bool all1 = false;
            // Every row has its own value only when the distinct count equals the row count.
            if(datac == dataline){ all1 = true; }
            // All distinct values have one length (all1l), as Judge() finds from its length table.
            bool all1l = false;
            if(datac > 0 && Array.TrueForAll(ibuf, l => l == ibuf[0])){ all1l = true; }
            CharType ct  = new CharType(); ct.InitCharType();
            CharType sumct = new CharType(); sumct.InitCharType();
            StringType st = new StringType(); st.InitStringType();
            int calc = StrPat.Str;
            int intstr = 0;
            string s;
            // Each distinct value is classified exactly once, so st's counters count distinct
            // values, as in Judge().
            for(i = 0; i < datac; i++)
            {
                s = stra[i];
                ct.InitCharType();
                CheckCharType(s, ct);
                sumct.Add(ct);
                // intstr is the parsed int or the captured digit-run number, and 0 otherwise.
                calc = CheckStringTypeSumup(s, ct, sumct, st, out intstr);
                // "NA" is counted by its characters first. Only its row pattern code is overridden
                // afterwards.
                if(s == "NA"){ calc = StrPat.StrNA; }
                pa[i] = calc;
                nu[i] = intstr;
            }
            // Example: with lines {0,1,0,1,1}, rows 0 and 2 copy pa[0], and rows 1, 3 and 4 copy
            // pa[1].
            for(i = 0; i < dataline; i++){ pat[i] = pa[line[i]]; num[i] = nu[line[i]]; }
            // line serves as the order list, so the array overload of CheckAsc walks the rows by
            // index. colc is the row count and sumc the distinct count, as in Judge().
            m_judge = JudgeStringTypeVDT(line, stra, sumct, st, line.Length, stra.Length, all1, all1l);
            return m_judge;
        }

        /// <summary>
        /// JudgeStringTypeVDT
        /// </summary>
        public string JudgeStringTypeVDT(int[] al, string[] stra, CharType sumct, StringType st, int colc, int sumc, bool all1, bool all1l)
        {
            double xx = 0;
            string ss = "";
            string cc = "";
            string jj = "";
            string vv = "～";
            string tf = "";
            string pp = ":";
            string sr = "";
            string[] fa = null;
            // Sorted on a copy because the row indices in al refer to positions in the unsorted
            // stra.
            string[] StrSorted = new string[stra.Length];
            System.Array.Copy(stra, StrSorted, stra.Length);
            System.Array.Sort(StrSorted);
            string op = "";
            AttrSorter aso = new AttrSorter();

            cc = sumc.ToString();
            if(sumc == st.IsIntNum && all1 != false)
            {
                jj = "Index:int:int";
                // For an index column the reported order is that of the row indices in al, not of
                // the values, so rows {0,1,2,3,4} read as ascending whatever stra holds.
                ss = CheckAsc(AscInt, al, stra, st);
                vv = st.MaxInt.ToString() + "～" + st.MinInt.ToString();
                if(sumc == st.IsIntTimeNum && st.IntTimeDigit > 0)
                {
                    jj = "Date:str:";
                    ss = CheckAsc(AscDate, al, stra, st);
                    vv = st.MaxDate.ToString() + "～" + st.MinDate.ToString();
                    tf = MakeVMSTypeAttr(st);
                }
            }
            else if(sumc == st.IsIntNum)
            {
                // colc is the row count here, so the ratio is distinct values per row.
                xx = sumc; xx = xx / colc;
                if(xx < 2)
                {
                    if(all1l)
                    {
                        // The string order check compares the stra text row by row through the
                        // indices.
                        ss = CheckAsc(AscStr, al, stra, st);
                        jj = "ID:int:String";
                        if(sumc == st.IsIntTimeNum && st.IntTimeDigit > 0)
                        {
                            jj = "Date:str:";
                            ss = CheckAsc(AscDate, al, stra, st);
                            vv = st.MaxDate.ToString() + "～" + st.MinDate.ToString();
                            tf = MakeVMSTypeAttr(st);
                        }
                    }
                    else
                    {
                        jj = "Int:int:int";
                    }
                }
                else
                {
                    jj = "Int:int:int";
                }
                if(vv == "～")
                {
                     vv = st.MaxInt.ToString() + "～" + st.MinInt.ToString();
                }
            }
            else if(sumc == st.IsIntNum + st.MaybeNANum + st.IsUnknown + st.IsStringNum && st.IsIntNum > 0)
            {
                if(st.MaybeNANum + st.IsUnknown + st.IsStringNum <= 3)
                {
                    if(st.MinInt >= 0 && st.MaxInt - st.MinInt < 100)
                    {
                        jj = "String:str:String";
                    }
                    // The int order check here compares row indices, so non-numeric values are not
                    // skipped as they are in the list-based path.
                    ss = CheckAsc(AscInt, al, stra, st);
                    jj = "String:str:String";
                }
                vv = st.MaxInt.ToString() + "～" + st.MinInt.ToString();
            }
            else if(sumc == st.IsIntStringNum + st.MaybeNANum + st.IsUnknown + st.IsStringNum && st.IsIntStringNum > 0)
            {
                if(st.MaybeNANum + st.IsUnknown + st.IsStringNum <= 0)
                {
                    jj = "IntStrNA:str:int";
                    // StrSorted is the sorted copy, so SortInt sees the distinct values in the
                    // same sorted form as in Judge().
                    sr = string.Join(",", StrSorted);
                    fa = aso.SortInt(sr, null, null, "", "", "");
                    if(fa[0] != null)
                    {
                        op = fa[15];
                        if(op == "")
                        {
                            pp = fa[6] + ":" + fa[7];
                            vv = st.MaxIntString.ToString() + "～" + st.MinIntString.ToString();
                        }
                        else
                        {
                            jj = "String:str:String";
                        }
                    }
                    else
                    {
                        jj = "String:str:String";
                    }
                }
            }
            else if(sumc == st.IsIntStringNum + st.MaybeNANum + st.IsUnknown + st.IsStringNum + st.MaybeDateNum && st.IsIntStringNum > 0)
            {
                if(st.MaybeNANum + st.IsUnknown + st.IsStringNum <= 0)
                {
                    jj = "IntStrNA:str:int";
                    sr = string.Join(",", StrSorted);
                    fa = aso.SortInt(sr, null, null, "", "", "");
                    if(fa[0] != null)
                    {
                        op = fa[15];
                        if(op == "")
                        {
                            pp = fa[6] + ":" + fa[7];
                            vv = st.MaxIntString.ToString() + "～" + st.MinIntString.ToString();
                        }
                        else
                        {
                            jj = "String:str:String";
                        }
                    }
                    else
                    {
                        jj = "String:str:String";
                    }
                }
            }
            else if(sumc == st.IsDblNum + st.IsIntNum + st.MaybeNANum + st.IsUnknown + st.IsStringNum && st.IsDblNum + st.IsIntNum > 0)
            {
                if(sumc == st.IsIntTimeNum && st.IntTimeDigit > 0)
                {
                    jj = "Date:str:";
                    ss = CheckAsc(AscDate, al, stra, st);
                    vv = st.MaxDate.ToString() + "～" + st.MinDate.ToString();
                    tf = MakeVMSTypeAttr(st);
                }
                else if(st.MaybeNANum + st.IsUnknown + st.IsStringNum <= 0)
                {
                    // The double order check parses the stra text through the row indices and
                    // skips rows whose text double.Parse rejects.
                    ss = CheckAsc(AscDbl, al, stra, st);
                    jj = "DblNA:dbl:";
                    vv = st.MaxDbl.ToString() + "～" + st.MinDbl.ToString();
                }
            }
            else if(sumc == st.MaybeDateNum + st.MaybeNANum + st.IsUnknown + st.IsStringNum && st.MaybeDateNum > 0)
            {
                if(st.MaybeNANum + st.IsUnknown + st.IsStringNum <= 0)
                {
                    // The date order check also parses the row text and skips rows that
                    // DateTime.Parse rejects.
                    ss = CheckAsc(AscDate, al, stra, st);
                    jj = "Date:str:";
                    tf = MakeVMSTypeAttr(st);
                    vv = st.MaxDate.ToString() + "～" + st.MinDate.ToString();
                }
            }
            else
            {
                jj = "String:str:String";
            }
            if(jj == ""){ jj = "String:str:String"; }
            // Same seven-field layout as JudgeStringType, so ToProperty reads both alike.
            return jj + "#" + ss + "#" + cc + "#" + vv + "#" + tf + "#" + st.TimeFormat + "#" + pp;
        }

        //-- Test --//

        /// <summary>
        /// DebugClass
        /// </summary>
        public static bool DebugClass()
        {
            // Sorting a copy leaves strarr1 untouched, the same copy-then-sort step
            // JudgeStringTypeVDT uses.
            string[] strarr1 = {"foo", "bar", "baz"};
            string[] strarr2 = new string[strarr1.Length];
            System.Array.Copy(strarr1, strarr2, strarr1.Length);
            strarr2[0] = "xxx";
            System.Array.Sort(strarr2);
            ColumnTypeJudge ctj = new ColumnTypeJudge();
            // dataidx is passed as m0p, so each JudgeVDT call overwrites it with the signs of its
            // input.
            int[] dataidx = {1,2,3,4,5};
            int[] intary = {1,2,3,4,5};
            // The results are discarded; each call only overwrites m_judge on ctj. {1,2,3,4,5}
            // gives "Index:int:int#Asc#5#5～1###:".
            ctj.JudgeVDT(VDTInt, intary, dataidx);
            intary = new int[] {-1,-2,-3,-4,-5};
            // Negative values rule out the index kind, so this gives
            // "Int:int:int#Desc#5#-1～-5###:".
            ctj.JudgeVDT(VDTInt, intary, dataidx);
            intary = new int[] {-5,-1,0,1,5};
            // The order is ascending across zero, but the two negatives keep the kind Int, and
            // dataidx becomes {-1,-1,0,1,1}.
            ctj.JudgeVDT(VDTInt, intary, dataidx);
            intary = new int[] {1,2,2,4,5};
            ctj.JudgeVDT(VDTInt, intary, dataidx);
            intary = new int[] {1,2,1,4,5};
            // The step from 2 back to 1 leaves no direction: "Int:int:int##4#5～1###:".
            ctj.JudgeVDT(VDTInt, intary, dataidx);
            double[] dblary = {1,2,3,4,5};
            ctj.JudgeVDT(VDTDbl, dblary, dataidx);
            dblary = new double[] {-1.1,-2.2,-3.3,-4.4,-5.5};
            ctj.JudgeVDT(VDTDbl, dblary, dataidx);
            dblary = new double[] {0.11,0.11,0.11,0.11,0.11};
            // Five equal doubles give one distinct value, no direction and the tie mark ":=".
            ctj.JudgeVDT(VDTDbl, dblary, dataidx);
            dblary = new double[] {0,0,0,-0.0,.00000001};
            ctj.JudgeVDT(VDTDbl, dblary, dataidx);

            int[] lines1 = {0,1,0,1,1};
            string[] strs1 = {"男性","女性"};
            int[] pat1 = new int[lines1.Length];
            int[] len1 = new int[lines1.Length];
            int[] num1 = new int[lines1.Length];
            // Both distinct values are letters only, so each is counted in IsStringNum and the
            // column falls to plain text. pat gets StrPat.Str for every row, and num stays 0.
            ctj.JudgeVDTString(lines1, strs1, pat1, len1, num1);

            int[] lines2 = {0,1,2,3,4};
            // Digits with '/' send each value to the DateTime.Parse attempt in
            // CheckStringTypeSumup.
            string[] strs2 = {"2010/05/01","2010/05/02","2010/06/01","2010/06/10","2010/07/01"};
            int[] pat2 = new int[lines2.Length];
            int[] len2 = new int[lines2.Length];
            int[] num2 = new int[lines2.Length];
            ctj.JudgeVDTString(lines2, strs2, pat2, len2, num2);

            int[] lines3 = {0,1,2,3,4};
            // Each value is letters around one digit run, so all become numbered text with intstr
            // 3, 1, 10, 9 and 7 and reach the SortInt pattern check.
            string[] strs3 = {"第3回","第1回","第10回","第9回","第7回"};
            int[] pat3 = new int[lines3.Length];
            int[] len3 = new int[lines3.Length];
            int[] num3 = new int[lines3.Length];
            ctj.JudgeVDTString(lines3, strs3, pat3, len3, num3);

            int[] lines4 = {0,1,2,3,4};
            // A leading 's' is in m_dc0, so it counts as MaybeTime and these values reach the
            // DateTime.Parse branch. The second digit run empties the capture, so they cannot
            // become numbered text there.
            string[] strs4 = {"s1.1","s1.2","s1.10","s1.100","s1.1000"};
            int[] pat4 = new int[lines4.Length];
            int[] len4 = new int[lines4.Length];
            int[] num4 = new int[lines4.Length];
            ctj.JudgeVDTString(lines4, strs4, pat4, len4, num4);

            int[] lines5 = {0,1,2,3,4};
            // With the letter 'k' in place of 's', the values match no numeric or date branch and
            // are counted as plain text.
            string[] strs5 = {"k1.1","k1.2","k1.10","k1.100","k1.1000"};
            int[] pat5 = new int[lines5.Length];
            int[] len5 = new int[lines5.Length];
            int[] num5 = new int[lines5.Length];
            ctj.JudgeVDTString(lines5, strs5, pat5, len5, num5);
            
            string[] strcsvary = null;

            char.GetUnicodeCategory('-');
            char.IsDigit('1');
            char.IsDigit('-');
            char.IsNumber('a');
            char.IsNumber('1');
            char.IsNumber('-');
            char.IsNumber('e');
            char.IsWhiteSpace(' ');
            char.IsWhiteSpace('\t');
            // This overload tests the character at the given index. The ideographic space U+3000
            // is white space, so CheckCharType counts it as MaybeNum.
            char.IsWhiteSpace("　",0);
            
            CharType ct = new CharType();
            CharType sumct = new CharType();

            // Every character here is a letter, so IsLetter equals Length 7 and no digit run is
            // captured.
            ct.InitCharType(); ctj.CheckCharType("aあiいうえお", ct);
            ct.InitCharType(); ctj.CheckCharType("123abc", ct);
            // "123e+3" captures "123", then the run after '+' empties the capture, so IntConti
            // ends at 0 and the value is later judged a double.
            ct.InitCharType(); ctj.CheckCharType("123e+3", ct);
            ct.InitCharType(); ctj.CheckCharType("2009/1/1 10:12:11", ct);
            // This call fills sumct instead of ct and gives IntString 7 from "07".
            sumct.InitCharType(); ctj.CheckCharType("第07回", sumct);
            ct.InitCharType(); ctj.CheckCharType("8月", ct);
            ct.InitCharType(); ctj.CheckCharType("a8b9", ct);
            // "08月" gives IntString 8 and, by the single-unit rule, IsLetter 1 and MaybeTime 0.
            ct.InitCharType(); ctj.CheckCharType("08月", ct);
            ct.InitCharType(); ctj.CheckCharType("09月23日", ct);
            // "223日" likewise gives IntString 223 and is later classed as numbered text.
            ct.InitCharType(); ctj.CheckCharType("223日", ct);
            // '平' at index 0 and '成' both count as MaybeTime along with the two unit characters.
            // MaybeTime is therefore 4, the single-unit rule does not apply, and the second digit
            // run empties the capture.
            ct.InitCharType(); ctj.CheckCharType("平成12年12月", ct);

            string str = "abc";
            try
            {
                // The exception is caught at once, and nothing depends on it.
                throw new System.Exception();
            }
            catch(System.Exception)
            {
            }

            int  intnum = 0;
            try
            {
                // Under the default NumberStyles.Integer, int.Parse accepts a leading sign and
                // surrounding white space, so " -21   " gives -21; "2147483647" is int.MaxValue.
                intnum = int.Parse("2147483647");
                intnum = int.Parse("-21");
                intnum = int.Parse("+23");
                intnum = int.Parse(" -21   ");
                intnum = int.Parse("  +23 ");

                // All probes share one try block, so the first parse that throws jumps to the
                // empty catch and skips everything after it, including the Put runs further down.
                str = "2009/08/07"; DateTime.Parse(str);
                str = "2009/08/07 12:34:56"; DateTime.Parse(str);
                // ParseExact with a null provider uses the current culture.
                str = "20090815"; DateTime.ParseExact(str,"yyyyMMdd",null);
                str = "12231023"; DateTime.ParseExact(str,"MMddHHmm",null);
                str = "12231023"; DateTime.ParseExact(str,"yyyyMMdd",null);
                str = "20091323";
                str = "09/08/06"; DateTime.Parse(str);
                str = "09/08"; DateTime.Parse(str);
                str = "2009-08-07"; DateTime.Parse(str);
                str = "2009-08-10-12:34:56"; DateTime.Parse(str);
                str = "2009年8月12日12時34分56秒"; DateTime.Parse(str);
                str = "8/9"; DateTime.Parse(str);
                str = "12:34"; DateTime.Parse(str);
                str = "12-30"; DateTime.Parse(str);
                str = "12月"; DateTime.Parse(str);
                str = "2008年"; DateTime.Parse(str);
                str = "平成20年"; DateTime.Parse(str);
                str = "昭和20年"; DateTime.Parse(str);
                str = "明治20年"; DateTime.Parse(str);
                str = "2009.08.10"; DateTime.Parse(str);
                str = "平成20/08/10"; DateTime.Parse(str);
                str = "平成21.08.11"; DateTime.Parse(str);
                str = "H21.08.11"; DateTime.Parse(str);
                str = "h21.08.11"; DateTime.Parse(str);
                str = "S21.08.11"; DateTime.Parse(str);
                str = "S55/01/11"; DateTime.Parse(str);
                str = "T10.08.11"; DateTime.Parse(str);
                str = "M10.08.11"; DateTime.Parse(str);
                str = "平21.08.11"; DateTime.Parse(str);
                str = "平22/09";
                // A ja-JP culture with its calendar set to JapaneseCalendar lets the "gg" era
                // specifier in "ggyy/MM" be parsed against that calendar's eras.
                System.Globalization.CultureInfo ci = new System.Globalization.CultureInfo("ja-JP",true); ci.DateTimeFormat.Calendar = new System.Globalization.JapaneseCalendar();
                DateTime.ParseExact(str, "ggyy/MM", ci);
                str = "h20";
                str = "平成20";
                str = "平成20年11月"; DateTime.Parse(str);
                str = "昭21.08.11"; DateTime.Parse(str);
                str = "大10.03.11"; DateTime.Parse(str);
                // These double.Parse probes cover a sign, a leading '.', and an exponent in either
                // case.
                str = "123"; double.Parse(str);
                str = "123.456"; double.Parse(str);
                str = "-0.456"; double.Parse(str);
                str = "+12.456"; double.Parse(str);
                str = ".789"; double.Parse(str);
                str = "1.50e+3"; double.Parse(str);
                str = "1.50E-3"; double.Parse(str);
                str = "1.50E-3"; double.Parse(str);
                // Long digit strings parse as doubles even when they exceed int, which is the
                // fallback CheckStringTypeSumup uses for all-digit values.
                str = "9912311034"; double.Parse(str);
                str = "200912311034"; double.Parse(str);
                str = "200912311034"; double.Parse(str);
                str = "20091231103455"; double.Parse(str);

                // Each Setup clears the tables before a single Put, so these calls exercise only
                // the counting in Put, and no judge runs on the result.
                ctj.Setup("foo"); ctj.Put("04月");
                ctj.Setup("foo"); ctj.Put("4月");
                ctj.Setup("foo"); ctj.Put("A4月5");
                ctj.Setup("foo"); ctj.Put("第04月");
                ctj.Setup("foo"); ctj.Put("第04");
                // PickupCSVColumn is given a path relative to the working directory and a column
                // selector, here a string.
                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\dat07.csv", "月");
                // Each column is loaded into freshly cleared tables through Setup and Put, without
                // a call to Judge.
                ctj.Setup("foo"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }
                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\times.csv", "h1");
                ctj.Setup("foo"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }
                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\times.csv", "h2");
                ctj.Setup("foo"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }
             
                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\dat07.csv", "日");
                ctj.Setup("foo"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }
                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\dat07.csv", "第nn回");
                ctj.Setup("foo"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }

                // This overload of PickupCSVColumn takes an int as the column selector.
                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\dat09.csv", 15);
                ctj.Setup("foo"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }

                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\オリジナルテキスト.wtl.atr", 2);
                ctj.Setup("foo"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }

                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\jk10.csv", "項番");
                ctj.Setup("foo"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }

                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\オリジナルテキスト.wtl.atr", 3);
                ctj.Setup("foo"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }
                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\オリジナルテキスト.wtl.atr", 4);
                ctj.Setup("foo"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }
                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\jk10.csv", "年第x週");
                ctj.Setup("foo"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }
                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\jk10.csv", "年通算日");
                ctj.Setup("foo"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }
                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\jk10.csv", "日時");
                ctj.Setup("foo"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }

                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\times.csv", "yyMMddhhmm");
                // Here Setup also records the column name in ColName.
                ctj.Setup("yyMMddhhmm"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }
                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\dat08.csv", "日付4桁");
                ctj.Setup("日付4桁"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }
                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\dat08.csv", "日付6桁");
                ctj.Setup("日付6桁"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }
                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\dat08.csv", "日付14桁");
                ctj.Setup("日付14桁"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }
                strcsvary = Func.PickupCSVColumn(@"..\..\..\testdata\dat08.csv", "個数");
                ctj.Setup("個数"); for(intnum = 0; intnum < strcsvary.Length; intnum++){ ctj.Put(strcsvary[intnum]); }
            }
            catch(System.Exception)
            {
            }

            // The method returns true on every path, whether or not a probe threw.
            return true;
        }
    }
}
