/*
 * Checks date sub-columns. VMSToolAPIX.MakeDateSubColumn derives one value per row from a node's
 * split date file, reading the format from ColumnInfo.csv. DateJudge.MakeDateSubColInfo appends
 * sub-column records whose number depends on the date's precision attribute.
 */
using System;
using System.IO;
using System.Linq;
using VMSToolLib.Cmd;
using VMSToolLib.Param;
using VMSToolLib.Sys;
using Xunit;

namespace VMSToolLib.Tests
{
	public class DateJudgeTests
	{
		[Fact]
		public void DateSubColumnIsComputedFromTheSplitFileInTheColumnsFormat()
		{
			// MakeDateSubColumn as LoadInput calls it, on the split CSV the engine left in VMSSplit.
			string prj = TestDir.Make();
			string node = Path.Combine(prj, "node0001");
			TestDir.Write(node, "ColumnInfo.csv", "ColName,ColFileName,VMSUtilType,VMSTypeAttr,VMSTypeFormat,MinValue",
				"受付日,受付日,Date,yMd,yyyyMMdd," + new DateTime(2009, 1, 1).ToString());
			TestDir.Write(node, "VMSSplit/input-受付日.csv", "受付日", "20090101", "20090115", "空欄", "20090301");
			VMSToolSystem sys = new VMSToolSystem();
			Assert.Equal(0, VMSToolAPIX.MakeDateSubColumn(sys, prj, "node0001", "受付日", "数値"));
			// 数値 is the day count from 2009-01-01: Jan 15 gives 14 and Mar 1 gives 31+28 = 59. The
			// blank stays 空欄.
			Assert.Equal(new[] { "受付日.数値", "0", "14", "空欄", "59" }, TestDir.Read(Path.Combine(node, "VMSSplit", "input-受付日.数値.csv")));
			Assert.Equal(0, VMSToolAPIX.MakeDateSubColumn(sys, prj, "node0001", "受付日", "曜日"));
			// 曜日 gives the weekday: 2009-01-01 and 01-15 were Thursdays (木), 03-01 a Sunday (日).
			Assert.Equal(new[] { "受付日.曜日", "木", "木", "空欄", "日" }, TestDir.Read(Path.Combine(node, "VMSSplit", "input-受付日.曜日.csv")));
			// An unknown sub-column kind returns 1.
			Assert.Equal(1, VMSToolAPIX.MakeDateSubColumn(sys, prj, "node0001", "受付日", "週末"));
		}

		[Fact]
		public void SubColumnsFollowTheDatePrecision()
		{
			ColumnInfo idx = new ColumnInfo();
			idx.ColName = "Index";
			idx.VMSUtilType = "Index";
			ColumnInfo ym = new ColumnInfo();
			ym.ColName = "月次 日付";
			ym.VMSUtilType = "Date";
			ym.VMSTypeAttr = "yM";
			ColumnInfo[] all = new DateJudge().MakeDateSubColInfo(new[] { idx, ym }, true);
			// A year-month date gets six sub-columns, each named source name, a dot and the kind.
			Assert.Equal(new[] { "Index", "月次 日付", "月次 日付.年", "月次 日付.年度", "月次 日付.月", "月次 日付.四半期", "月次 日付.上期下期", "月次 日付.数値" },
				all.Select(c => c.ColName).ToArray());
			ColumnInfo sub = all[4];
			// The file name encodes the space as %2000, Attr points back to the source column, and
			// Origin is 0.
			Assert.Equal(new[] { "月次%2000日付.月", "月次 日付", "0", "str" }, new[] { sub.ColFileName, sub.Attr, sub.Origin, sub.VMSType });
			Assert.Equal("dbl", all[7].VMSType);
			ym.VMSTypeAttr = "yMdHms";
			// Full yMdHms precision yields 19 records, the two inputs included.
			Assert.Equal(19, new DateJudge().MakeDateSubColInfo(new[] { idx, ym }, false).Length);
		}
	}
}
