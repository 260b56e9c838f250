/*
 * Derives per-date columns such as "<col>.年" from date columns. It describes them as ColumnInfo
 * rows and writes their values to CSV or VDT files. The m_subcols table ties each derived-column
 * name to a CalcDate function name and to the precision letter that must appear in the source
 * column's VMSTypeAttr. SubIndex finds a table row by name. MakeCalc turns that row into a
 * CalcDate delegate whose numeric start is seeded from the column minimum. MakeDateCSV and
 * MakeDateVDT read the source column, parse each value with ParseDate, and write either calc(dt)
 * or 空欄.
 */
using System;
using System.Collections;
using System.Globalization;

using VMSToolLib.Param;
using VMSToolLib.Util;

namespace VMSToolLib.Cmd
{
	/// <summary>
	/// DateJudge
	/// 日付列から派生列(&lt;列名&gt;.年 など)を作る。値は CalcDate で計算する。
	/// </summary>
	public class DateJudge
	{
		/// <summary>
		/// 派生列の名前、CalcDate の関数名、日付精度(VMSTypeAttr)に要る文字。"" は常に作る。
		/// </summary>
		protected static string[,] m_subcols = {
			{ "年", "calcBasicInfoYear", "y" },
			{ "年度", "calcBasicInfoBusinessYear", "y" },
			{ "月", "calcBasicInfoMonth", "M" },
			{ "四半期", "calcBasicInfoQuarter", "M" },
			{ "上期下期", "calcBasicInfoHalf", "M" },
			{ "日", "calcBasicInfoDay", "d" },
			{ "曜日", "calcBasicInfoDayOfWeek", "d" },
			{ "旬", "calcBasicInfoTimeOfMonth", "d" },
			{ "締め月", "calcBasicInfoCloseDay", "d" },
			{ "年通算日", "calcBasicInfoSumDayOfYear", "d" },
			{ "年通算週", "calcBasicInfoSumWeekOfYear", "d" },
			{ "月通算週", "calcBasicInfoSumMonthOfYear", "d" },
			{ "休日フラグ", "calcBasicInfoHolidayFlag", "d" },
			{ "休日名", "calcBasicInfoHolidayName", "d" },
			{ "時", "calcBasicInfoHour", "H" },
			{ "午前・午後", "calcBasicInfoGozenGogo", "H" },
			{ "分", "calcBasicInfoMinutes", "m" },
			{ "秒", "calcBasicInfoSecond", "s" },
			{ "数値", "calcBasicInfoDouble", "" },
		};

		/// <summary>
		/// 数値(最小の日付からの日数)の派生列名
		/// </summary>
		protected const string Numeric = "数値";

		/// <summary>
		/// 読めない日付の値
		/// </summary>
		protected const string Blank = "空欄";

		public DateJudge()
		{
		}

		/// <summary>
		/// Linear search on the table's first column by exact string match; returns the row index,
		/// or -1 when no row matches.
		/// </summary>
		protected static int SubIndex(string subcol)
		{
			for(int i = 0; i < m_subcols.GetLength(0); i++){
				if(m_subcols[i, 0] == subcol){ return i; }
			}
			return -1;
		}

		/// <summary>
		/// 派生列 coln.subcol の列情報。subcol が不明なら null。
		/// </summary>
		public ColumnInfo MakeDateColumnInfo(string coln, string subcol)
		{
			if(SubIndex(subcol) < 0){ return null; }
			ColumnInfo ci = new ColumnInfo();
			ci.ColName = coln + "." + subcol;
			ci.ColFileName = Func.FStrEncode(ci.ColName);
			// The 数値 column is typed as a double column and every other derived column as a string
			// column, matching the double/string split in MakeDateVDT.
			ci.VMSType = (subcol == Numeric) ? "dbl" : "str";
			ci.VMSTypeNum = (subcol == Numeric) ? "3" : "1";
			// Attr keeps the source column name, so a derived column can be traced back to the
			// column it came from.
			ci.Attr = coln;
			ci.Origin = "0";
			ci.Display = "1";
			return ci;
		}

		/// <summary>
		/// Date 列ごとに、その精度で意味のある派生列の列情報を作る。
		/// fdate なら cis の各列の後に派生列を置いた全体、そうでなければ派生列だけを返す。
		/// </summary>
		public ColumnInfo[] MakeDateSubColInfo(ColumnInfo[] cis, bool fdate)
		{
			if(cis == null){ return null; }
			ArrayList ret = new ArrayList();
			foreach(ColumnInfo ci in cis){
				// With fdate the output order is each original column followed by its derived
				// columns, then the next original column.
				if(fdate){ ret.Add(ci); }
				if(ci.VMSUtilType != "Date"){ continue; }
				for(int i = 0; i < m_subcols.GetLength(0); i++){
					// For example, VMSTypeAttr "yyyy/MM/dd" contains y, M and d, so the year,
					// month and day rows are added but not 時, 分 or 秒. IndexOf("") is 0, so the 数値
					// row always passes.
					if(ci.VMSTypeAttr.IndexOf(m_subcols[i, 2]) < 0){ continue; }
					ret.Add(MakeDateColumnInfo(ci.ColName, m_subcols[i, 0]));
				}
			}
			return (ColumnInfo[])ret.ToArray(typeof(ColumnInfo));
		}

		/// <summary>
		/// subcol の計算関数。数値は minValue(元の列の最小値)からの日数。
		/// </summary>
		protected CalcDate.calcBasicInfoDelegate MakeCalc(string subcol, string minValue)
		{
			int i = SubIndex(subcol);
			if(i < 0){ return null; }
			CalcDate cd = new CalcDate();
			DateTime dt;
			// If minValue does not parse, DoubleStartDate is left as CalcDate sets it.
			if(DateTime.TryParse(minValue, out dt)){ cd.DoubleStartDate = dt; }
			// The delegate is selected by the function name in the table's second column.
			return cd.SetBasicInfoFunction(m_subcols[i, 1]);
		}

		/// <summary>
		/// 1値の日付を読む(format があればその書式、無ければ一般の日付)
		/// </summary>
		protected static bool ParseDate(string s, string format, out DateTime dt)
		{
			// A null or empty format falls back to TryParse with the current culture. A given
			// format must match exactly.
			if(format != null && format != ""){
				return DateTime.TryParseExact(s, format, null, DateTimeStyles.None, out dt);
			}
			return DateTime.TryParse(s, out dt);
		}

		/// <summary>
		/// incsv(1行目ヘッダ)の col 列の日付から派生列 subcol の値を outcsv に書く。
		/// ヘッダは 元の列名.subcol、読めない値は 空欄。
		/// </summary>
		public bool MakeDateCSV(string subcol, string format, string incsv, int col, string outcsv, string minValue)
		{
			CalcDate.calcBasicInfoDelegate calc = MakeCalc(subcol, minValue);
			string[] lines = Func.File2Line(incsv);
			if(calc == null || lines == null || lines.Length < 1){ return false; }
			string[] outl = new string[lines.Length];
			for(int i = 0; i < lines.Length; i++){
				// Output row i matches input row i. A row with fewer than col+1 fields gives "",
				// which fails to parse and becomes 空欄.
				string[] f = lines[i].Split(',');
				string v = (col < f.Length) ? f[col] : "";
				DateTime dt;
				if(i == 0){
					// The header row supplies the name, e.g. "受注日" with subcol 年 gives "受注日.年".
					outl[i] = v + "." + subcol;
				} else {
					outl[i] = ParseDate(v, format, out dt) ? calc(dt) : Blank;
				}
			}
			return Func.Line2File(outl, outcsv);
		}

		/// <summary>
		/// MakeDateCSV の VDT 版。数値は実数列、その他は文字列列の VDT を作る。
		/// </summary>
		public bool MakeDateVDT(string vmsroot, string subcol, string format, string invdt, int col, string outvdt, string minValue)
		{
			CalcDate.calcBasicInfoDelegate calc = MakeCalc(subcol, minValue);
			if(calc == null){ return false; }
			// The root must be set before any DataSheet call.
			if(!VDTAPI.SetRoot(vmsroot)){ return false; }
			IntPtr p = IntPtr.Zero;
			try{
				VDTAPI.DataSheet_new(100000000, out p);
				// If no sheet handle was created, the method returns false and the finally block
				// has nothing to reset.
				if(p == IntPtr.Zero){ return false; }
				VDTAPI.DataSheet_read_binary(p, Func.ToVMSPath(invdt));
				int nl = 0, type = 0;
				VDTAPI.DataSheet_num_rows(p, out nl);
				VDTAPI.DataSheet_get_column_type(p, col, out type);
				string[] vals = new string[nl];
				int[] ia = new int[nl];
				double[] da = new double[nl];
				// Type 3 is read as doubles and other types as ints. For type 1 the ints are
				// indexes into the column's string hash.
				if(type == 3){
					VDTAPI.DataSheet_get_dbl_array(p, col, 0, nl, da);
				} else {
					VDTAPI.DataSheet_get_num_array(p, col, 0, nl, ia);
				}
				string[] hash = (type == 1) ? VDTAPI.DataSheet_get_string_hash(p, col) : null;
				for(int i = 0; i < nl; i++){
					// An index outside the hash becomes "", which later fails to parse and gives
					// 空欄.
					if(type == 1){ vals[i] = (ia[i] >= 0 && ia[i] < hash.Length) ? hash[ia[i]] : ""; }
					else if(type == 2){ vals[i] = ia[i].ToString(); }
					else { vals[i] = da[i].ToString(); }
				}
				string[] titles = VDTAPI.DataSheet_get_titles(p);
				// A col beyond the titles still produces a name, ".<subcol>".
				string colname = ((col < titles.Length) ? titles[col] : "") + "." + subcol;
				string outp = Func.ToVMSPath(outvdt);
				DateTime dt;
				if(subcol == Numeric){
					double[] dd = new double[nl];
					for(int i = 0; i < nl; i++){
						// The calc text is parsed back to a double, and unreadable dates become
						// NaN. An exception from double.Parse falls into the catch and returns
						// false.
						dd[i] = ParseDate(vals[i], format, out dt) ? double.Parse(calc(dt)) : double.NaN;
					}
					return VDTAPI.DtSheet_make_dbl1(outp, colname, dd, nl) == 0;
				}
				IntPtr q = IntPtr.Zero;
				// String output is built through a second handle, filled row by row, then written.
				VDTAPI.DtSheet_init_str1(colname, nl, out q);
				for(int i = 0; i < nl; i++){
					VDTAPI.DtSheet_set_str1(q, i, ParseDate(vals[i], format, out dt) ? calc(dt) : Blank);
				}
				return VDTAPI.DtSheet_write_str1(q, outp) == 0;
			}catch(Exception){
				return false;
			}finally{
				// Runs on every exit after creation, including returns from inside the try.
				if(p != IntPtr.Zero){ VDTAPI.DataSheet_reset(p); }
			}
		}
	}
}
