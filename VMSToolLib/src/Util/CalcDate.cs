/*
 * Turns a DateTime into calendar strings (padded parts, 午前/午後, weekday, week of year or month,
 * holiday flag or name, closing month, fiscal quarter, half and year), measures the gap between
 * two dates, and shifts a date by an offset. Holidays come from a two-column comma-separated file
 * loaded into a table keyed by "yyyy/M/d" text. The one-argument calculators are registered by
 * name in BasicInfoHashtable, so a caller can pick one with SetBasicInfoFunction and then call
 * CalcBasicInfoFunc. Those registered overloads read CloseDay, BusinessStartMonth and
 * DoubleStartDate at call time, and the parameterless constructor loads the static HolidayFile,
 * which must therefore be set before construction.
 */
using System;
using System.Collections;
using System.IO;

namespace VMSToolLib.Util
{
	public sealed class CalcDate
	{

		/// <summary>
		/// Holiday names keyed by the first column of the holiday file; calcBasicInfoHolidayFlag
		/// and calcBasicInfoHolidayName look dates up here.
		/// </summary>
		private Hashtable m_holidayTable;
		/// <summary>
		/// Indexed by (int)DayOfWeek, where Sunday is 0: each value is the number of days to the
		/// next Sunday, so Sunday gives 7 and Saturday gives 1.
		/// </summary>
		private int[] m_weekTable;
		/// <summary>
		/// Indexed by (int)DayOfWeek: Sunday and Saturday map to 休日, Monday to Friday to 平日.
		/// </summary>
		private string[] m_holiMap;

		/// <summary>
		/// Monday-first names. calcBasicInfoDayOfWeek only reads indexes 0 to 6, but it needs more
		/// than 7 entries before it uses the array at all, which the eighth entry provides.
		/// </summary>
		public string[] WeekName = { "月", "火", "水", "木", "金", "土", "日", "error" };
		/// <summary>
		/// Default last day of a billing period for the one-argument calcBasicInfoCloseDay; day 20
		/// counts as the current month and day 21 as the next.
		/// </summary>
		public int CloseDay=20;
		/// <summary>
		/// Month the fiscal year starts in (1 to 12), read by the one-argument quarter, half and
		/// business-year methods.
		/// </summary>
		public int BusinessStartMonth=1;

		public delegate string calcBasicInfoDelegate(DateTime dt);
		/// <summary>
		/// Set by SetBasicInfoFunction; it stays null until that method has been called with a
		/// registered name.
		/// </summary>
		public calcBasicInfoDelegate CalcBasicInfoFunc;
		public Hashtable BasicInfoHashtable;
		/// <summary>
		/// Base date for the one-argument calcBasicInfoDouble and calcBasicInfoDouble0.
		/// </summary>
		public System.DateTime DoubleStartDate;
		/// <summary>
		/// Read only by the parameterless constructor and the parameterless loadHolidayFile, so
		/// assign it before creating instances.
		/// </summary>
		public  static string HolidayFile="";


		/// <summary>
		/// Each registered delegate binds the one-argument overload that matches
		/// calcBasicInfoDelegate, so the overloads that take a close day, start month or start date
		/// are not in the table.
		/// </summary>
		public CalcDate()
		{
			m_holidayTable = new Hashtable();
			m_weekTable = new int[] { 7, 6 , 5 , 4 , 3 , 2 , 1};
			this.m_holiMap = "休日,平日,平日,平日,平日,平日,休日".Split(',');
			this.BasicInfoHashtable = new Hashtable();
			this.BasicInfoHashtable["calcBasicInfoYear"]=new calcBasicInfoDelegate(calcBasicInfoYear) ;
			this.BasicInfoHashtable["calcBasicInfoMonth"]=new calcBasicInfoDelegate(calcBasicInfoMonth) ;
			this.BasicInfoHashtable["calcBasicInfoDay"]=new calcBasicInfoDelegate(calcBasicInfoDay) ;
			this.BasicInfoHashtable["calcBasicInfoHour"]=new calcBasicInfoDelegate(calcBasicInfoHour) ;
			this.BasicInfoHashtable["calcBasicInfoMinutes"]=new calcBasicInfoDelegate(calcBasicInfoMinutes) ;
			this.BasicInfoHashtable["calcBasicInfoSecond"]=new calcBasicInfoDelegate(calcBasicInfoSecond) ;
			this.BasicInfoHashtable["calcBasicInfoGozenGogo"]=new calcBasicInfoDelegate(calcBasicInfoGozenGogo) ;
			this.BasicInfoHashtable["calcBasicInfoDayOfWeek"]=new calcBasicInfoDelegate(calcBasicInfoDayOfWeek) ;
			this.BasicInfoHashtable["calcBasicInfoSumWeekOfYear"]=new calcBasicInfoDelegate(calcBasicInfoSumWeekOfYear) ;
			this.BasicInfoHashtable["calcBasicInfoSumMonthOfYear"]=new calcBasicInfoDelegate(calcBasicInfoSumMonthOfYear);
			this.BasicInfoHashtable["calcBasicInfoSumDayOfYear"]=new calcBasicInfoDelegate(calcBasicInfoSumDayOfYear);
			this.BasicInfoHashtable["calcBasicInfoHolidayFlag"]=new calcBasicInfoDelegate(calcBasicInfoHolidayFlag) ;
			this.BasicInfoHashtable["calcBasicInfoHolidayName"]=new calcBasicInfoDelegate(calcBasicInfoHolidayName) ;
			this.BasicInfoHashtable["calcBasicInfoCloseDay"]=new calcBasicInfoDelegate(calcBasicInfoCloseDay) ;
			this.BasicInfoHashtable["calcBasicInfoTimeOfMonth"]=new calcBasicInfoDelegate(calcBasicInfoTimeOfMonth) ;
			this.BasicInfoHashtable["calcBasicInfoQuarter"]=new calcBasicInfoDelegate(calcBasicInfoQuarter) ;
			this.BasicInfoHashtable["calcBasicInfoBusinessYear"]=new calcBasicInfoDelegate(calcBasicInfoBusinessYear) ;
			this.BasicInfoHashtable["calcBasicInfoHalf"]=new calcBasicInfoDelegate(calcBasicInfoHalf) ;
			this.BasicInfoHashtable["calcBasicInfoDouble"]=new calcBasicInfoDelegate(calcBasicInfoDouble) ;
			// Loads the static HolidayFile; if that file is missing, the table stays empty and
			// canProcessHoliday returns false.
			loadHolidayFile();
		}


		/// <summary>
		/// this() runs first and loads HolidayFile; an existing propFileName then replaces that
		/// table completely.
		/// </summary>
		public CalcDate(bool readHolidayFile, string propFileName)
		:this()
		{
			//	 Calendar プロパティ ファイルを読み込みます。
			if (readHolidayFile) loadHolidayFile( propFileName );
		}


		public calcBasicInfoDelegate SetBasicInfoFunction(string methodName)
		{
			// An unknown name gives null from the Hashtable, so CalcBasicInfoFunc becomes null
			// without an exception and the next call through it fails.
			this.CalcBasicInfoFunc=(calcBasicInfoDelegate)this.BasicInfoHashtable[methodName];
			return this.CalcBasicInfoFunc;
		}

		/**
	     * 休日ファイルを読み込む。
		 * ・",で区切った項目数が2でないなら登録しない。
	     */
		public bool loadHolidayFile( string propFileName )
		{
			// Both early returns leave the current holiday table untouched.
			if (propFileName==null)return false;
			if (!File.Exists(propFileName))return false;
			bool sucess=true;
			// The table is replaced only once the file exists. If reading throws later, the
			// entries read so far stay and the method returns false.
			m_holidayTable=new Hashtable();
			//StreamReader
			StreamReader srUserSection=null;
			try
			{
					srUserSection =
							new StreamReader(
							propFileName,
							System.Text.Encoding.Default
							);
           			string sline ;
				while (srUserSection.Peek() >= 0)
				{
					sline = srUserSection.ReadLine();
					string[] arrLine=sline.Split(',');
					// Lines without exactly one comma are skipped. Keys are not trimmed, so they
					// must match "yyyy/M/d" exactly, for example "2009/1/1", and a later duplicate
					// date overwrites an earlier one.
					if (2==arrLine.Length)
					{		
						this.m_holidayTable[arrLine[0]]=arrLine[1];
					}
				}
			}
			catch (Exception)
			{
				sucess=false;
			}
			finally
			{
				if (srUserSection != null)srUserSection.Close();
			}
			return sucess;
		}
		public bool loadHolidayFile()
		{
			return this.loadHolidayFile(	CalcDate.HolidayFile);
		}
		public bool canProcessHoliday()
		{
			// True once at least one holiday entry has been loaded.
			return this.m_holidayTable.Count>0;
		}
		/// <summary>
		/// addzero pads only values below 10, so year 2009 stays "2009" and year 5 becomes "05".
		/// </summary>
		public string calcBasicInfoYear(DateTime date)
		{
			//基本情報（年）
			return addzero(date.Year);
		}
		public string calcBasicInfoMonth(DateTime date)
		{
			//基本情報（月）
			return date.Month.ToString("D2");
		}
		public string calcBasicInfoDay(DateTime date)
		{
			//基本情報（日）
			return date.Day.ToString("D2");
		}
		public string calcBasicInfoHour(DateTime date)
		{
			//基本情報（時）
			return date.Hour.ToString("D2");
		}
		public string calcBasicInfoMinutes(DateTime date)
		{
			//基本情報（分）
			return date.Minute.ToString("D2");
		}
		public string calcBasicInfoSecond(DateTime date)
		{
			//基本情報（秒）
			return date.Second.ToString("D2");
		}
		/// <summary>
		/// Hours 0 to 11 and exactly 12:00:00 give 午前; 12:00:01 onward gives 午後. Milliseconds are
		/// ignored.
		/// </summary>
		public string calcBasicInfoGozenGogo(DateTime date)
		{
			//基本情報（午前午後）
			if (
				(date.Hour<=11) ||
				((date.Hour==12 )&&(date.Minute==0)&&(date.Second==0))
			)	{
				return "午前";
			}
			else
			{
				return "午後";
			}
		}
		/// <summary>
		///日付の情報を調べる。第二引数を設定しないと日本語の曜日になる。
		/// </summary>
		/// <param name="date">計算したい日付オブジェクト</param>
		/// <param name="weekName">曜日の文字列（月から日の順、8個以上）</param>
		public string calcBasicInfoDayOfWeek(DateTime date, string[] weekName)
		{
			//基本情報（曜日）
			string retweek=date.DayOfWeek.ToString();
			// With 7 or fewer names, the English enum name such as "Monday" is returned instead.
			if (weekName.GetLength(0)>7)
			{
				// 6 minus the days to next Sunday gives a Monday-first index: Monday 6-6=0 and
				// Saturday 6-1=5. Sunday gives 6-7=-1, so it takes index 6.
				if ((6- this.m_weekTable[(int)date.DayOfWeek])>=0)
				{
					retweek= weekName[6- this.m_weekTable[(int)date.DayOfWeek]];
				}
				else
				{
					retweek=weekName[6];
				}
			}
			return retweek;
		}

		public string calcBasicInfoDayOfWeek(DateTime date)
		{
			return this.calcBasicInfoDayOfWeek(date,this.WeekName );
		}
		public string calcBasicInfoSumWeekOfYear(DateTime date)
		{
			//基本情報（累計週）
			//その年の初日は？
			int fday=(int)System.DateTime.Parse(date.Year.ToString() +"/01/01").DayOfWeek ;
			//指定された日は今年の何日か
			int dday=date.DayOfYear;
			// Weeks run Sunday to Saturday, and week 1 is the partial week containing January 1.
			// In 2009 January 1 was a Thursday (fday=4): January 3 gives (4+3-1)/7+1=1, and Sunday
			// January 4 gives 7/7+1=2.
			int ret=(fday+ dday-1 )/7 +1;
			return ret.ToString() ;
		}
		public string calcBasicInfoSumMonthOfYear(DateTime date)
		{
			//その月の初日の曜日
			int fday=(int)System.DateTime.Parse(date.Year.ToString() +"/"+date.Month.ToString()+"/01").DayOfWeek ;
			
			//指定された日はその月の何週目か
			int dday=date.Day;
			// Same Sunday-start counting within the month. October 1, 2009 was a Thursday
			// (fday=4), so October 11 gives (4+11-1)/7+1=3.
			int ret=(fday+dday-1)/7+1;
			return ret.ToString();
		}
		/// <summary>
		/// Whole days since January 1 plus one; the time of day is dropped by .Days, so January 1
		/// at 23:00 still gives "1".
		/// </summary>
		public string  calcBasicInfoSumDayOfYear(DateTime date)
		{
			//基本情報（累計日数）
			return ((date-new DateTime(date.Year,1,1)).Days+1).ToString ();
		}
		public string calcBasicInfoHolidayFlag(DateTime date)
		{
			//基本情報（休日平日のフラグ）
			string fmt = date.ToString("yyyy/M/d", System.Globalization.CultureInfo.InvariantCulture);
			// The key is built with the invariant culture, so it matches file keys like "2009/1/1"
			// whatever the current culture is.
			string hname = (string)m_holidayTable[fmt];//祝日の名称
			// A date in the table counts as 休日 even on a weekday; otherwise only Saturday and
			// Sunday are 休日.
			if (hname==null)return this.m_holiMap[(int)date.DayOfWeek];
			else return "休日";
		}
		public string calcBasicInfoHolidayName(DateTime date)
		{
			//基本情報（休日の名称）
			string fmt = date.Year.ToString()+"/" +date.Month.ToString()+"/"+date.Day.ToString();
			
			// The key is built from unpadded parts and matches the invariant "yyyy/M/d" form used
			// by calcBasicInfoHolidayFlag for four-digit years.
			string hname =(string)(m_holidayTable[fmt]);
			if (hname==null)
			{
				// "ddd" gives the current culture's abbreviated day name, so 日 and 土 match only
				// when that culture uses Japanese day names; in any other case the result is 平日.
				if (date.ToString("ddd")=="日")
				{
					return "日";
				}
				else if (date.ToString("ddd")=="土")
				{
					return "土";
				}
				return "平日";
			}
			else return hname;
		}
		/// <summary>
		/// Only the date part of the input is kept, so the time is midnight before formatting.
		/// </summary>
		public string calcBasicInfoEndOfMonth(DateTime date, string dateFormat)
		{
			int maxDay= DateTime.DaysInMonth(date.Year ,date.Month );
			DateTime dat=new DateTime(date.Year,date.Month,maxDay);
			return dat.ToString(dateFormat);
		}
		public string calcBasicInfoStartOfMonth(DateTime date, string dateFormat)
		{
			int maxDay= DateTime.DaysInMonth(date.Year ,date.Month );
			DateTime dat=new DateTime(date.Year,date.Month,maxDay);
			// Steps back from the last day to day 1, e.g. maxDay 30 gives AddDays(-29).
			dat=dat.AddDays(1.0-maxDay);
			return dat.ToString(dateFormat);
		}
		public string calcBasicInfoCloseDay(DateTime date,int closeDay)
		{
			if (date.Day <= closeDay)
			{
				return date.Month.ToString();
			}
			else
			{
				// Returns only the month number, with no year: with closeDay 20, March 21 gives
				// "4" and December 25 gives "1".
				return (date.AddMonths(1).Month).ToString();
			}
		}
		public string calcBasicInfoCloseDay(DateTime date)
		{
			return this.calcBasicInfoCloseDay(date,this.CloseDay);
		}
		public string calcBasicInfoTimeOfMonth(DateTime date)
		{
			if (date.Day <= 10)
			{
				return "初旬";
			}
			else if (10 <= date.Day && date.Day <= 20)
			{
				// Day 10 is already taken by the first branch, so 中旬 covers days 11 to 20 and 下旬
				// covers day 21 onward.
				return "中旬";
			}
			else
			{
				return "下旬";
			}
		}

		public double calcBasicInfoDouble0(DateTime date,System.DateTime startdt)
		{
			// The difference in OLE Automation dates is in days, with the time of day as a
			// fraction: 12 hours after startdt gives 0.5.
			return date.ToOADate() -startdt.ToOADate();
		}

		public double calcBasicInfoDouble0(DateTime date)
		{
			return this.calcBasicInfoDouble0(date,this.DoubleStartDate);

		}
		
		public string calcBasicInfoDouble(DateTime date,System.DateTime startdt)
		{
			return (date.ToOADate()-startdt.ToOADate()).ToString();
		}

		public string calcBasicInfoDouble(DateTime date)
		{
			return this.calcBasicInfoDouble(date,this.DoubleStartDate);

		}
		
		public string calcBasicInfoQuarter(DateTime date,int startMonth)
		{
			// Shifting back by startMonth-1 months makes the fiscal start month become January.
			// With startMonth 4, May becomes February, quarter (2-1)/3+1=1, and January becomes
			// October, quarter 4.
			DateTime date2=date.AddMonths(1-startMonth);
			int month=date2.Month;
			return ( (month-1)/3+1).ToString();
		}
		public string calcBasicInfoHalf(DateTime date,int startMonth)
		{
			// With startMonth 4, April to September map to months 1 to 6 (上期), and October to
			// March map to months 7 to 12 (下期).
			DateTime date2=date.AddMonths(1-startMonth);
			int month=date2.Month;
			if (month>6)
			{
				return "下期";
			}
			else
			{
				return "上期";
			}
		}
		public string calcBasicInfoHalf(DateTime date)
		{
			return this.calcBasicInfoHalf(date,this.BusinessStartMonth) ;
		}

		public string calcBasicInfoQuarter(DateTime date)
		{
			return this.calcBasicInfoQuarter(date,this.BusinessStartMonth) ;
		}
		
		public string calcBasicInfoBusinessYear(DateTime date,int startMonth)
		{
			// With startMonth 4, January 2010 shifts to October 2009, so it belongs to business
			// year 2009.
			DateTime date2=date.AddMonths(1-startMonth);
			return date2.Year.ToString();
		}
		public string calcBasicInfoBusinessYear(DateTime date)
		{
			return this.calcBasicInfoBusinessYear(date,this.BusinessStartMonth);
		}

		public string calcPeriodYear(DateTime fromDate, DateTime toDate)
		{
			// Only the year numbers are compared: December 31, 2008 to January 1, 2009 gives "1".
			int i = toDate.Year - fromDate.Year;
			return i.ToString();
		}

		/// <summary>
		/// Days are ignored: January 31 to February 1 counts as one month.
		/// </summary>
		public string calcPeriodMonth(DateTime fromDate, DateTime toDate)
		{
			//計算期間（月）
			int i = ((toDate.Year - fromDate.Year) * 12) + (toDate.Month - fromDate.Month);
			return i.ToString();
		}

		public string calcPeriodWeek(DateTime fromDate, DateTime toDate)
		{
			//計算期間（週）
			bool bMi = false;
			// The dates are swapped so the count runs forward from the earlier date; the sign is
			// restored at the end.
			if (fromDate.CompareTo(toDate) > 0)
			{
				bMi = true;
				DateTime dtW = fromDate;
				fromDate = toDate;
				toDate = dtW;
			}
			// The time of day is dropped so that TotalDays is a whole number.
			DateTime dayFrom = new DateTime(fromDate.Year, fromDate.Month, fromDate.Day);
			DateTime dayTo = new DateTime(toDate.Year, toDate.Month, toDate.Day);
			TimeSpan ts = dayTo - dayFrom;
			long i = (long)ts.TotalDays;
			if (bMi)
			{
				// This counts the Sunday week boundaries crossed, starting with the first Sunday
				// after the earlier date. Saturday, October 10, 2009 to the next day gives i=1 and
				// a gap of 1, so 1 week. Sunday to the following Saturday gives 6-7<0, so 0.
				if ((i - m_weekTable[(int)fromDate.DayOfWeek]) < 0)
				{
					return "0";
				}
				else
				{
					// This is the same count as the forward case, negated because the dates were
					// swapped.
					long j = -((i - m_weekTable[(int)fromDate.DayOfWeek]) / 7 + 1);
					return j.ToString();
				}
			}
			else
			{
				if ((i - m_weekTable[(int)fromDate.DayOfWeek]) < 0)
				{
					return "0";
				}
				else
				{
					return ((i - m_weekTable[(int)fromDate.DayOfWeek]) / 7 + 1).ToString();
				}
			}
		}

		public string calcPeriodDay(DateTime fromDate, DateTime toDate)
		{
			//計算期間（日）
			DateTime dayFrom = new DateTime(fromDate.Year, fromDate.Month, fromDate.Day);
			DateTime dayTo = new DateTime(toDate.Year, toDate.Month, toDate.Day);
			// Because both times are truncated to midnight, 23:59 to 00:01 on the next day counts
			// as 1 day.
			return  ((long)(dayTo - dayFrom).TotalDays).ToString();
		}

		/// <summary>
		/// The long cast truncates toward zero, so -90 minutes gives -1 hour.
		/// </summary>
		public string calcPeriodHour(DateTime fromDate, DateTime toDate)
		{
			//計算期間（時）
			
			return ((long)((toDate - fromDate)).TotalHours).ToString();
		}

		public string calcPeriodMinutes(DateTime fromDate, DateTime toDate)
		{
			//計算期間（分）
			return ((long)((toDate - fromDate)).TotalMinutes ).ToString();
		}

		public string calcPeriodSecond(DateTime fromDate, DateTime toDate)
		{
			//計算期間（秒）
			return ((long)((toDate - fromDate)).TotalSeconds ).ToString();
		}

		public string calcPeriodSecondFullYear(DateTime fromDate, DateTime toDate)
		{
			//計算期間（年）
			bool bMinus = false;
			if (fromDate.CompareTo(toDate) > 0)
			{
				bMinus = true;
				DateTime dayTemp = fromDate;
				fromDate = toDate;
				toDate = dayTemp;
			}
			// years is lowered when the earlier date's month and day, read as MMDD (e.g. 315),
			// fall after the later date's (e.g. 210).
			int years = toDate.Year - fromDate.Year;
			int fromMonthDay = int.Parse(fromDate.Month.ToString("D2") + fromDate.Day.ToString("D2"));
			int toMonthDay = int.Parse(toDate.Month.ToString("D2") + toDate.Day.ToString("D2"));
			int months = toDate.Month - fromDate.Month;
			if (fromMonthDay > toMonthDay)
			{
				years--;
			}
			// A zero or negative difference gets 12 added; if it is still 12 after the day check,
			// it becomes 0. 2008/3/15 to 2009/3/20 gives 12, then 0, for "1,0,5", while 2009/3/10
			// gives 11 for "0,11,23".
			if (months <= 0)
			{
				months += 12;
			}
			if (toDate.Day < fromDate.Day)
			{
				months--;
			}
			if (months == 12)
			{
				months = 0;
			}
			// The days are counted from the last whole month: 2008/3/15 to 2009/2/10 gives 0,10,26.
			DateTime dateWork = fromDate.AddYears(years).AddMonths(months);
			TimeSpan span = toDate - dateWork;
			// The time of day is kept in the subtraction, and the cast truncates partial days.
			int days = (int)span.TotalDays;
			// All three parts get the same sign, so reversing the earlier example gives
			// "0,-10,-26".
			if (bMinus)
			{
				years = -years;
				months = -months;
				days = -days;
			}
			return years.ToString() + "," + months.ToString() + "," + days.ToString();
		}

		public string calcPeriodSecondFullMonth(DateTime fromDate, DateTime toDate)
		{
			//計算期間（月）
			bool bMinus = false;
			if (fromDate.CompareTo(toDate) > 0)
			{
				bMinus = true;
				DateTime dayTemp = fromDate;
				fromDate = toDate;
				toDate = dayTemp;
			}
			int firstYear = toDate.Year - fromDate.Year;
			int fromMonthDay = int.Parse(fromDate.Month.ToString("D2") + fromDate.Day.ToString("D2"));
			int toMonthDay = int.Parse(toDate.Month.ToString("D2") + toDate.Day.ToString("D2"));
			int lastMonth = toDate.Month - fromDate.Month;
			if (fromMonthDay > toMonthDay)
			{
				firstYear--;
			}
			if (lastMonth <= 0)
			{
				lastMonth += 12;
			}
			if (toDate.Day < fromDate.Day)
			{
				lastMonth--;
			}
			if (lastMonth == 12)
			{
				lastMonth = 0;
			}
			DateTime dateWork = fromDate.AddYears(firstYear).AddMonths(lastMonth);
			TimeSpan span = toDate - dateWork;
			int days = (int)span.TotalDays;
			// Whole years are folded into months, so 2008/3/15 to 2009/2/10 returns "10,26". The
			// negated firstYear is not part of the result.
			lastMonth += firstYear * 12;
			if (bMinus)
			{
				firstYear = -firstYear;
				lastMonth = -lastMonth;
				days = -days;
			}
			return lastMonth.ToString() + "," + days.ToString();
		}

		public string calcPeriodSecondFullWeek(DateTime fromDate, DateTime toDate)
		{
			//計算期間（週）
			bool bMinus = false;
			if (fromDate.CompareTo(toDate) > 0)
			{
				bMinus = true;
				DateTime dayTemp = fromDate;
				fromDate = toDate;
				toDate = dayTemp;
			}
			TimeSpan span = toDate - fromDate;
			if (bMinus)
			{
				// Both parts are taken from the absolute span and then negated: 17 days back gives
				// "-2,-3".
				long minusWeeks = -((long)span.TotalDays / 7L);
				long minusDays = -((long)span.TotalDays % 7L);
				return (minusWeeks.ToString() + "," + minusDays.ToString());
			}
			// TotalDays is truncated before dividing, so 17.9 days gives "2,3".
			long weeks = (long)span.TotalDays / 7L;
			long days = (long)span.TotalDays % 7L;
			return (weeks.ToString() + "," + days.ToString());
		}

		public string calcOffsetYear(DateTime fromDate, int offset, string dateFormat)
		{
			//オフセット年
			fromDate = fromDate.AddYears(offset);
			return fromDate.ToString(dateFormat);
		}

		/// <summary>
		/// AddMonths clamps to the end of the target month: January 31 plus 1 gives February 28 or
		/// 29.
		/// </summary>
		public string calcOffsetMonth(DateTime fromDate, int offset, string dateFormat)
		{
			//オフセット月
			fromDate = fromDate.AddMonths(offset);
			return fromDate.ToString(dateFormat);
		}

		public string calcOffsetWeek(DateTime fromDate, int offset, string dateFormat)
		{
			//オフセット週
			fromDate = fromDate.AddDays(offset * 7);
			return fromDate.ToString(dateFormat);
		}

		public string calcOffsetDay(DateTime fromDate, int offset, string dateFormat)
		{
			//オフセット日
			fromDate = fromDate.AddDays(offset);
			return fromDate.ToString(dateFormat);
		}

		public string calcOffsetHour(DateTime fromDate, int offset, string dateFormat)
		{
			//オフセット時
			fromDate = fromDate.AddHours(offset);
			return fromDate.ToString(dateFormat);
		}

		public string calcOffsetMinutes(DateTime fromDate, int offset,  string dateFormat)
		{
			//オフセット分
			fromDate = fromDate.AddMinutes(offset);
			return fromDate.ToString(dateFormat);
		}

		public string calcOffsetSecond(DateTime fromDate, int offset,  string dateFormat)
		{
			//オフセット秒
			fromDate = fromDate.AddSeconds(offset);
			return fromDate.ToString(dateFormat);
		}

		/// <summary>
		/// Method to add '0' to number less than 10.
		/// </summary>
		/// <param name="num"></param>
		/// <returns></returns>
		private static string addzero(int num)
		{
			//ten or more.
			if (10 <= num)
			{
				return num.ToString();
			}
			//single digit.
			else
			{
				// Only years below 10 reach here through calcBasicInfoYear.
				return '0' + num.ToString();
			}
		}
		/// <summary>
		/// Sets HolidayFile and loads the holiday file, then calls calcBasicInfoYear four ways:
		/// directly, via reflection, via a created delegate, and via SetBasicInfoFunction. It
		/// discards each result and returns true.
		/// </summary>
		public static bool DebugClass()
		{
			System.DateTime dt;
			string ymd="091011";
			dt=DateTime.ParseExact(ymd,"yyMMdd",null);	
			// The path is relative to the working directory, and it is assigned before
			// construction so that the constructor loads it.
			CalcDate.HolidayFile ="..\\..\\..\\libdata\\jp1970-2050.csv";
			CalcDate calcdate=new CalcDate();
			calcdate=new CalcDate();
			calcdate.loadHolidayFile("..\\..\\..\\libdata\\jp1970-2050.csv");
			int i=0;
			int j=0;
			int iLoopCount=10;

			for (i=0;i<iLoopCount;i++)
			{
				dt=DateTime.ParseExact(ymd,"yyMMdd",null);	
				string retstring=calcdate.calcBasicInfoYear(dt);
				j=i%2;
				if (j==0)
				{
					ymd="091028";
				}
				else
				{
					ymd="091029";
				}
			}
				//リフレクションを使って、メソッドを取得
			System.Type measure =calcdate.GetType() ;
			// The search stops at the first public method named calcBasicInfoYear; the
			// single-argument MethodInfo takes arParam's DateTime.
			System.Reflection.MethodInfo[] mi =  measure.GetMethods() ;
			System.Reflection.MethodInfo targetmethodInfo=null;
			for (i=0;i<mi.Length;i++)
			{
				targetmethodInfo=mi[i] ;
				if (targetmethodInfo.Name=="calcBasicInfoYear")
				{
					break;
				}
			}
			Object[] arParam=new Object[1];
			arParam[0]="";
			for (i=0;i<iLoopCount;i++)
			{
				dt=DateTime.ParseExact(ymd,"yyMMdd",null);	
				arParam[0]=dt;
				string retstring=(string)targetmethodInfo.Invoke(calcdate,arParam);
				j=i%2;
				if (j==0)
				{
					ymd="091028";
				}
				else
				{
					ymd="091029";
				}
			}
			//データソースを関数型で指定して演算させるとき
			Delegate targetDelegate=Delegate.CreateDelegate( typeof(calcBasicInfoDelegate) ,calcdate,"calcBasicInfoYear");
			for (i=0;i<iLoopCount;i++)
			{
				dt=DateTime.ParseExact(ymd,"yyMMdd",null);	
				arParam[0]=dt;
				string retstring=(string)targetDelegate.DynamicInvoke(arParam);
				j=i%2;
				if (j==0)
				{
					ymd="091028";
				}
				else
				{
					ymd="091029";
				}
			}

			// The call selects the delegate registered by the constructor, so the loop below calls
			// through CalcBasicInfoFunc.
			calcdate.SetBasicInfoFunction("calcBasicInfoYear");
			for (i=0;i<iLoopCount;i++)
			{
				dt=DateTime.ParseExact(ymd,"yyMMdd",null);	
				calcdate.CalcBasicInfoFunc(dt);
				j=i%2;
				if (j==0)
				{
					ymd="091028";
				}
				else
				{
					ymd="091029";
				}
			}

			DateTime dateFrom;
			dateFrom=DateTime.Parse("2009/1/31");
			for (i=1;i<=12;i++)
			{
				dateFrom=DateTime.Parse("2009/"+ i.ToString() +"/1");
			}
			for (i=1;i<=12;i++)
			{
				dateFrom=DateTime.Parse("2009/"+ i.ToString() +"/1");
			}
			for (i=1;i<=12;i++)
			{
				dateFrom=DateTime.Parse("2009/"+ i.ToString() +"/1");
			}
			for (i=1;i<=12;i++)
			{
				dateFrom=DateTime.Parse("2009/"+ i.ToString() +"/1");
			}
			for (i=1;i<=12;i++)
			{
				dateFrom=DateTime.Parse("2009/"+ i.ToString() +"/1");
			}
			calcdate.BusinessStartMonth =4 ;
			for (i=1;i<=12;i++)
			{
				dateFrom=DateTime.Parse("2009/"+ i.ToString() +"/1");
			}
			for (i=1;i<=12;i++)
			{
				dateFrom=DateTime.Parse("2009/"+ i.ToString() +"/1");
			}
			for (i=1;i<=12;i++)
			{
				dateFrom=DateTime.Parse("2009/"+ i.ToString() +"/1");
			}

			for (i=1;i<=12;i++)
			{
				dateFrom=DateTime.Parse("2009/"+ i.ToString() +"/1");
			}

			return true;
		}
	}
}
