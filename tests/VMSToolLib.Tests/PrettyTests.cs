/*
 * Tests histogram binning. PrettyJudge decides which columns get bins, and Func.Pretty picks round
 * tick values. MakePrettyRange turns ticks into labels, and VMSToolAPIX.MakePrettyInfo writes one
 * PrettyInfo row per binned column into the node.
 */
using System.IO;
using VMSToolLib.Cmd;
using VMSToolLib.Param;
using VMSToolLib.Sys;
using VMSToolLib.Util;
using Xunit;

namespace VMSToolLib.Tests
{
	public class PrettyTests
	{
		[Fact]
		public void MakePrettyInfoWritesHistogramBinsOnceForANumericColumn()
		{
			string d = TestDir.Make();
			// 年齢 (歳) is a DblNA column ranged 3.2..97, and name is a String.
			TestDir.Write(d, "node0001/ColumnInfo.csv", "ColName,ColFileName,VMSUtilType,VMSTypeNum,MaxValue,MinValue", "年齢 (歳),年齢%2000%2800歳%2900,DblNA,3,97,3.2", "name,name,String,1,,");
			TestDir.Write(d, "node0001/PrettyInfo.csv", new PrettyInfo().GetCSVHeader());
			TestDir.Write(d, "node0001/VMSSplit/input-" + Func.FStrEncode("年齢 (歳)") + ".csv", "年齢 (歳)", "3.2", "97");
			bool makeForce;
			Assert.Equal(0, VMSToolAPIX.MakePrettyInfo(new VMSToolSystem(), d, "node0001", "年齢 (歳)", out makeForce));
			string pretty = Path.Combine(d, "node0001/PrettyInfo.csv");
			PrettyInfo[] pis = (PrettyInfo[])new ParamLoader().LoadCSVParams(pretty, "VMSToolLib.Param.PrettyInfo");
			Assert.Single(pis);
			PrettyInfo pi = pis[0];
			Assert.Equal("年齢 (歳).hist", pi.ColName);
			Assert.Equal("年齢%2000%2800歳%2900.hist", pi.ColFileName);
			Assert.Equal("年齢 (歳)", pi.SourceColName);
			// The range 3.2..97 is widened to 0..100 in 5 steps of 20.
			Assert.Equal("100|0|5", pi.PrettyMax + "|" + pi.PrettyMin + "|" + pi.PrettyNDiv);
			Assert.Equal("0～|20～|40～|60～|80～", pi.PrettyRange);
			// The grouping rule names the source column, the kind and the target column, then the
			// cut points 20, 40, 60 and 80 with a label for each span from -inf up.
			Assert.Equal("年齢 (歳)|数値|年齢 (歳).Grp|10|5|-inf|0～|20|20～|40|40～|60|60～|80|80～", pi.VMSGroupingColumn1);
			Assert.Equal("2", pi.Version);
			string before = File.ReadAllText(pretty);
			Assert.Equal(0, VMSToolAPIX.MakePrettyInfo(new VMSToolSystem(), d, "node0001", "年齢 (歳)", out makeForce));
			// A second call finds the row already there and leaves the file byte for byte the
			// same.
			Assert.False(makeForce);
			Assert.Equal(before, File.ReadAllText(pretty));
			// A String column gives 1.
			Assert.Equal(1, VMSToolAPIX.MakePrettyInfo(new VMSToolSystem(), d, "node0001", "name", out makeForce));
		}

		[Fact]
		public void PrettyTargetsAreDoublesOrWideNonDateRanges()
		{
			PrettyJudge pj = new PrettyJudge();
			Assert.True(pj.IsPrettyTarget("DblNA", "2", "1"));
			// An Int column needs a wide range: a span of 32 (8..40) qualifies, while 31 (8..39)
			// does not.
			Assert.True(pj.IsPrettyTarget("Int", "40", "8"));
			Assert.False(pj.IsPrettyTarget("Int", "39", "8"));
			// Date and String are rejected here, as is a non-numeric max.
			Assert.False(pj.IsPrettyTarget("Date", "20091231", "20090101"));
			Assert.False(pj.IsPrettyTarget("String", "100", "1"));
			Assert.False(pj.IsPrettyTarget("Int", "x", "1"));
			ColumnInfo ci = new ColumnInfo();
			ci.ColName = "n"; ci.VMSUtilType = "Int"; ci.MaxValue = "100"; ci.MinValue = "1";
			ColumnInfo hist = new ColumnInfo();
			Assert.True(pj.IsPrettyTarget(ci, hist, null));
			// The hist record is named n.hist, with Attr n and both Origin and Display 0.
			Assert.Equal("n.hist|n|0|0", hist.ColName + "|" + hist.Attr + "|" + hist.Origin + "|" + hist.Display);
		}

		[Fact]
		public void PrettyTicksAndLabels()
		{
			double lo = -111.11, up = 75.2;
			int n = 10;
			double[] ticks = Func.Pretty(ref lo, ref up, ref n);
			// -111.11..75.2 is widened to -120..80 in steps of 20, and n reports 10 intervals.
			Assert.Equal(new double[] { -120, -100, -80, -60, -40, -20, 0, 20, 40, 60, 80 }, ticks);
			Assert.Equal(10, n);
			ticks = new double[] { 0, 0.5, 1 };
			// There is one label fewer than there are ticks, because the last tick gets none.
			Assert.Equal(new[] { "0～", "0.5～" }, Func.MakePrettyRange(ticks, "dbl", "", ""));
			// int labels show whole numbers, so 0.5 shows as 0 between the prefix and suffix.
			Assert.Equal(new[] { "a0b～", "a0b～" }, Func.MakePrettyRange(ticks, "int", "a", "b"));
		}
	}
}
