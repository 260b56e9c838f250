/*
 * Unit checks of the Func string and CSV helpers, of VCUtil's parameter builders and ColumnInfo
 * merge, and of the comparers used for sorting. Cols builds three ColumnInfo records whose file
 * names come from FStrEncode, and the parameter tests compare against those names.
 */
using System;
using System.Collections;
using VMSToolLib.Cmd;
using VMSToolLib.Cui;
using VMSToolLib.Param;
using VMSToolLib.Util;
using Xunit;

namespace VMSToolLib.Tests
{
	public class FuncTests
	{
		[Fact]
		public void ColumnFileNamesEncodeReservedCharacters()
		{
			// Each reserved character becomes % plus its hex code and 00: space gives %2000, (
			// gives %2800, comma gives %2C00, colon gives %3A00. Letters and kanji stay as they
			// are.
			Assert.Equal("年齢%2000%2800歳%2900%2C00a%3A00b", Func.FStrEncode("年齢 (歳),a:b"));
			Assert.Equal("c:/x/y", Func.ToVMSPath(@"c:\x\y"));
		}

		[Fact]
		public void CSVHelpersPickTransposeOrderAndNumber()
		{
			string d = TestDir.Make();
			string csv = TestDir.Write(d, "h.csv", "品目,件数", "b,2", "a,1", "c,3");
			Assert.Equal(new[] { "2", "1", "3" }, Func.PickupCSVColumn(csv, "件数"));
			Assert.Equal(new[] { "品目", "件数" }, Func.PickupCSVHeader(csv));
			// TransCSV swaps rows and columns. The short third row leaves row b with an empty
			// trailing cell.
			Assert.Equal(new[] { "a,1,3", "b,2," }, Func.TransCSV(new[] { "a,b", "1,2", "3" }));
			string outcsv = System.IO.Path.Combine(d, "o.csv");
			// Data rows are reordered to follow the listed keys in column 0, with the header kept
			// first.
			Assert.True(Func.OrderCSVRow(csv, outcsv, 0, new[] { "a", "b", "c" }, true));
			Assert.Equal(new[] { "品目,件数", "a,1", "b,2", "c,3" }, TestDir.Read(outcsv));
			// b,0 is dropped for its zero count, and c,x is dropped for its non-numeric count.
			Assert.Equal(new[] { "h,x", "a,1" }, Func.RemoveCount0(new[] { "h,x", "a,1", "b,0", "c,x" }));
			Assert.Equal(new[] { "01_男性", "02_女性" }, Func.MakeWithIndex(new[] { "男性", "女性" }));
			// Numbers between 第 and 回 are zero-padded to the three digits of 100. Text without the
			// pattern is kept.
			Assert.Equal(new[] { "第007回", "第100回", "その他" }, Func.MakeSameFigure(new[] { "第7回", "第100回", "その他" }, "100", "第", "回"));
			long rows; int cols;
			Assert.True(Func.GetRowColumn(csv, out rows, out cols));
			// 3 data rows, header excluded, and 2 columns.
			Assert.Equal("3,2", rows + "," + cols);
		}

		static ColumnInfo[] Cols()
		{
			string[] names = { "性別", "年齢 (歳)", "地域" };
			ColumnInfo[] cis = new ColumnInfo[names.Length];
			for (int i = 0; i < names.Length; i++)
			{
				cis[i] = new ColumnInfo();
				cis[i].ColName = names[i];
				cis[i].ColFileName = Func.FStrEncode(names[i]);
			}
			return cis;
		}

		[Fact]
		public void SumupAndCrossParametersNameTheEngineFiles()
		{
			// Col1 lists 性別 and 年齢 (歳), and only the second gets .hist. FNBody joins the file
			// names, while XColName joins the display names.
			Hashtable p = VCUtil.SetSumupParam(1, new[] { 0 }, ".hist", new[] { "" }, Cols(), @"a\b.vdt");
			Assert.Equal("\"性別\", \"年齢 (歳)\"", p["Col1"]);
			Assert.Equal("\"\", \".hist\"", p["Col1Hist"]);
			Assert.Equal("性別-年齢%2000%2800歳%2900.hist", p["FNBody"]);
			Assert.Equal("性別-年齢 (歳).hist", p["XColName"]);
			// MakeInput is converted to forward slashes.
			Assert.Equal("a/b.vdt", p["MakeInput"]);
			Hashtable c = VCUtil.SetCrossParam(0, null, "", null, new[] { 2 }, new[] { "" }, "マトリックス", Cols());
			// The cross FNBody joins the X and Y names with a double hyphen.
			Assert.Equal("性別--地域", c["FNBody"]);
			Assert.Equal("\"地域\"", c["Col2"]);
			Assert.Equal("マトリックス", c["ResultType"]);
		}

		[Fact]
		public void ColumnInfoMergeKeepsMasterAndLooksUpByName()
		{
			ColumnInfo[] ana = Cols(), master = Cols();
			ana[0].Gotten = "1"; ana[0].Count = "2";
			master[1].Gotten = "1"; master[1].Count = "9"; ana[1].Count = "5";
			// Master lists 年齢 (歳) before 性別, but the result follows ana's order.
			ColumnInfo[] merged = VCUtil.MergeColumnInfo(ana, new[] { master[1], master[0] });
			// Where master holds the column, its object is used. 性別's Count of 2 matches ana's.
			Assert.Same(master[0], merged[0]);
			Assert.Equal("2", merged[0].Count);
			Assert.Equal("9", merged[1].Count);
			// A column absent from master keeps ana's object.
			Assert.Same(ana[2], merged[2]);
			Assert.Equal(1, VCUtil.ColumnName2Index("年齢 (歳)", ana));
			// An empty name is not found and gives -1.
			Assert.Equal(-1, VCUtil.ColumnName2Index("", ana));
		}

		[Fact]
		public void ComparersOrderNumbersCountsAndRuleNames()
		{
			string[] nums = { "11.5", "4", "x", "0.1" };
			Array.Sort(nums, new NumericComparer());
			// Numbers sort by value, and non-numeric text goes last.
			Assert.Equal(new[] { "0.1", "4", "11.5", "x" }, nums);
			string[] rows = { "その他,9,9", "a,1,2", "b,5,0", "c,2,1" };
			Array.Sort(rows, new AttrComparer(true, true));
			// (true,true) orders by the second field descending. その他 stays last in both orders.
			Assert.Equal(new[] { "b,5,0", "c,2,1", "a,1,2", "その他,9,9" }, rows);
			Array.Sort(rows, new AttrComparer(false, false));
			// (false,false) orders by the second field ascending: 1, 2, 5.
			Assert.Equal(new[] { "a,1,2", "c,2,1", "b,5,0", "その他,9,9" }, rows);
			SortAttrInfo s1 = new SortAttrInfo(); s1.SortName = "2009/1/2@pc";
			SortAttrInfo s2 = new SortAttrInfo(); s2.SortName = "2009/1/1@pc";
			// 2009/1/2@pc compares after 2009/1/1@pc.
			Assert.True(new SortAttrInfo().Compare(s1, s2) > 0);
		}
	}
}
