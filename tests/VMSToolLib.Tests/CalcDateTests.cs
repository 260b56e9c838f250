/*
 * Checks CalcDate's date items: basic items chosen by name, with holidays from a CSV file;
 * business periods from a start month; full-period spans and signed differences; and formatted
 * offsets.
 */
using System;
using VMSToolLib.Util;
using Xunit;

namespace VMSToolLib.Tests
{
	public class CalcDateTests
	{
		static CalcDate WithHolidays()
		{
			string d = TestDir.Make();
			// The third line holds no date, yet loading still succeeds, as canProcessHoliday
			// shows.
			return new CalcDate(true, TestDir.Write(d, "holiday.csv", "2009/1/1,元日", "2009/1/12,成人の日", "bad line"));
		}

		[Fact]
		public void BasicItemsAreChosenByNameAndHolidaysComeFromTheFile()
		{
			CalcDate cd = WithHolidays();
			Assert.True(cd.canProcessHoliday());
			DateTime dt = new DateTime(2009, 1, 12, 13, 5, 9);
			string[] names = { "calcBasicInfoYear", "calcBasicInfoMonth", "calcBasicInfoDay", "calcBasicInfoHour",
				"calcBasicInfoMinutes", "calcBasicInfoSecond", "calcBasicInfoGozenGogo", "calcBasicInfoDayOfWeek",
				"calcBasicInfoSumWeekOfYear", "calcBasicInfoSumMonthOfYear", "calcBasicInfoSumDayOfYear",
				"calcBasicInfoHolidayFlag", "calcBasicInfoHolidayName", "calcBasicInfoTimeOfMonth" };
			string[] got = new string[names.Length];
			// SetBasicInfoFunction returns a function from DateTime to text, or null for an
			// unknown name.
			for (int i = 0; i < names.Length; i++) got[i] = cd.SetBasicInfoFunction(names[i])(dt);
			// 2009-01-12 is a Monday listed in the file, so it is a holiday and carries that name;
			// day 12 falls in the middle third of the month.
			Assert.Equal(new[] { "2009", "01", "12", "13", "05", "09", "午後", "月", "3", "3", "12", "休日", "成人の日", "中旬" }, got);
			Assert.Equal("平日", cd.calcBasicInfoHolidayFlag(new DateTime(2009, 1, 13)));
			// 2009-01-10 is a Saturday, so it counts as a holiday even though it is not in the
			// file.
			Assert.Equal("休日", cd.calcBasicInfoHolidayFlag(new DateTime(2009, 1, 10)));
			Assert.Null(cd.SetBasicInfoFunction("nothing"));
		}

		[Fact]
		public void BusinessPeriodsFollowCloseDayAndStartMonth()
		{
			CalcDate cd = new CalcDate();
			cd.BusinessStartMonth = 4;
			DateTime mar = new DateTime(2010, 3, 21);
			// With the business year starting in April, March 2010 falls in the fourth quarter and
			// second half of business year 2009.
			Assert.Equal("4", cd.calcBasicInfoCloseDay(mar));
			Assert.Equal("4", cd.calcBasicInfoQuarter(mar));
			Assert.Equal("下期", cd.calcBasicInfoHalf(mar));
			Assert.Equal("2009", cd.calcBasicInfoBusinessYear(mar));
			Assert.Equal("1", cd.calcBasicInfoQuarter(new DateTime(2010, 4, 1)));
			Assert.Equal("2009/02/28", cd.calcBasicInfoEndOfMonth(new DateTime(2009, 2, 3), "yyyy/MM/dd"));
			Assert.Equal("2009/02/01", cd.calcBasicInfoStartOfMonth(new DateTime(2009, 2, 3), "yyyy/MM/dd"));
			cd.DoubleStartDate = new DateTime(2009, 1, 1);
			// Days since DoubleStartDate as a fraction: 1 day and 12 hours gives 1.5.
			Assert.Equal(1.5, cd.calcBasicInfoDouble0(new DateTime(2009, 1, 2, 12, 0, 0)));
		}

		[Fact]
		public void FullPeriodsCountDaysFromTheLastWholeMonth()
		{
			CalcDate cd = new CalcDate();
			// From 2008-01-15 to 2009-03-20: one year to 2009-01-15, two months to 03-15, then 5
			// days.
			Assert.Equal("1,2,5", cd.calcPeriodSecondFullYear(new DateTime(2008, 1, 15), new DateTime(2009, 3, 20)));
			// Ten months reach 2009-01-15; then 16 days to the end of January plus 10 in February
			// gives 26.
			Assert.Equal("0,10,26", cd.calcPeriodSecondFullYear(new DateTime(2008, 3, 15), new DateTime(2009, 2, 10)));
			Assert.Equal("-1,-2,-5", cd.calcPeriodSecondFullYear(new DateTime(2009, 3, 20), new DateTime(2008, 1, 15)));
			Assert.Equal("2,5", cd.calcPeriodSecondFullMonth(new DateTime(2009, 1, 15), new DateTime(2009, 3, 20)));
			// 14 months from 2008-01-15 reach 2009-03-15, then 5 more days.
			Assert.Equal("14,5", cd.calcPeriodSecondFullMonth(new DateTime(2008, 1, 15), new DateTime(2009, 3, 20)));
		}

		[Fact]
		public void ReversedDatesGiveNegativeSpans()
		{
			CalcDate cd = new CalcDate();
			DateTime a = new DateTime(2009, 1, 1), b = new DateTime(2009, 1, 15);
			// 14 days make 2 weeks and 0 days.
			Assert.Equal("2,0", cd.calcPeriodSecondFullWeek(a, b));
			Assert.Equal("-2,0", cd.calcPeriodSecondFullWeek(b, a));
			Assert.Equal("-2", cd.calcPeriodWeek(b, a));
			Assert.Equal("-14", cd.calcPeriodDay(b, a));
			Assert.Equal("-1", cd.calcPeriodMonth(new DateTime(2009, 2, 1), a));
		}

		[Fact]
		public void OffsetsAreFormatted()
		{
			CalcDate cd = new CalcDate();
			DateTime dt = new DateTime(2009, 1, 31, 10, 0, 0);
			// Adding a month to 31 January clamps to the last day of February.
			Assert.Equal("2009/02/28", cd.calcOffsetMonth(dt, 1, "yyyy/MM/dd"));
			Assert.Equal("2009/01/17", cd.calcOffsetWeek(dt, -2, "yyyy/MM/dd"));
			// 22 hours after 10:00 crosses into 2009-02-01 at 08.
			Assert.Equal("2009/02/01 08", cd.calcOffsetHour(dt, 22, "yyyy/MM/dd HH"));
		}
	}
}
