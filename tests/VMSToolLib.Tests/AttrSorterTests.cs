/*
 * Checks AttrSorter's value ordering and the controller steps around it. A rule is either a
 * SortAttrInfo value list or a SortAttrIntInfo number pattern; RecommendInfo picks one for a
 * column's values and returns ordered and range-completed lists. Further tests cover numbers
 * inside text, ordering tally rows by count with catch-all rows kept last, reordering tally rows
 * with zero-filled gaps, and the toolbar count text that MakeGraphArgs turns into a trim mode.
 * Files go through folders from TestDir.
 */
using System;
using System.Collections;
using System.IO;
using VMSToolLib.Cmd;
using VMSToolLib.Cui;
using VMSToolLib.Param;
using VMSToolLib.Util;
using Xunit;

namespace VMSToolLib.Tests
{
	public class AttrSorterTests
	{
		static SortAttrInfo Rule(string name, string expect, string range)
		{
			SortAttrInfo r = new SortAttrInfo();
			r.DefType = "システム標準";
			r.SortName = name;
			r.SortExpect = expect;
			r.SortCompleteRange = range;
			return r;
		}

		[Fact]
		public void ControllerOrdersAColumnByItsRuleAndFillsTheRange()
		{
			// GetSortedColumns as MakeData calls it, with the tally already newer than the split file.
			string d = TestDir.Make();
			VMSToolTinyController vtc = new VMSToolTinyController();
			vtc.prjdir = d;
			vtc.node = "node0001";
			vtc.nodedir = Path.Combine(d, "node0001");
			vtc.m_ga = new GraphArgs();
			ColumnInfo ci = new ColumnInfo();
			ci.ColName = ci.ColFileName = "曜日";
			ci.VMSType = "str";
			ci.VMSUtilType = "String";
			ci.UserSortEnable = "1";
			vtc.AnaDataColumns = new ColumnInfo[] { ci };
			vtc.SortResults = new AttrSorter.AttrSortResult[1];
			// Rule 1 carries the column's name, so it is picked. Its Range completion fills from
			// the first value present to the last.
			vtc.SysSortAttr = new SortAttrInfo[] { Rule("月名", "1月|2月|3月", "ALL"), Rule("曜日", "月|火|水|木|金|土|日", "Range") };
			string split = TestDir.Write(vtc.nodedir, "VMSSplit/input-曜日.vdt", "vdt");
			// Backdated by an hour so the tally written next is clearly the newer file.
			File.SetLastWriteTime(split, DateTime.Now.AddHours(-1));
			TestDir.Write(vtc.nodedir, "Sumup1/Sumup1-曜日.csv", "曜日,件数", "金,5", "月,2", "水,7");

			ControllerSortInfo csi = vtc.GetSortedColumns(0, true, -1, -1);
			Assert.True(csi.Asr.Found);
			Assert.Same(vtc.SysSortAttr[1], csi.Asr.SAInfo);
			// The tally holds 金, 月 and 水. Entry 0 orders just those by the rule, the Range entries
			// fill 月 to 金, and the remaining entries list the whole week.
			Assert.Equal(new[] { "月,水,金", "月,火,水,木,金", "月,火,水,木,金,土,日", "月,火,水,木,金", "月,火,水,木,金,土,日" }, csi.Asr.CompletedAttrs);
			Assert.Equal(1, csi.Recommend);
			Assert.Equal(0, csi.SortIndex);
			Assert.Equal("月,火,水,木,金", csi.Recommends);
			// By count: 水 7, 金 5, 月 2, then 火 and 木, which the range adds.
			Assert.Equal("水,金,月,火,木", csi.MuchOrderRecommends);
			Assert.Equal(new[] { "[0112]", "[1]" }, VCUtil.MakeCompleteToolBarSetting(csi.Recommend, csi.Asr.CompletedAttrs, csi.Asr.RecommendCompleteType));
		}

		[Fact]
		public void StringRuleNamedByTheColumnWinsElseTheFirstHoldingEveryValue()
		{
			AttrSorter s = new AttrSorter();
			// B holds a, b and c while A does not; u1 is picked only when named.
			SortAttrInfo[] rules = { Rule("A", "x|y", "ALL"), Rule("B", "c|b|a|d", ""), Rule("u1", "a|b|c", "LeftRange") };
			AttrSorter.AttrSortResult r = s.RecommendInfo("a,b,c", rules, "");
			Assert.Same(rules[1], r.SAInfo);
			Assert.Equal(1, r.RecommendCompleteType);
			// The empty range gives type 1, as Range did above. Entries 2 and 4 list the whole
			// rule, d included.
			Assert.Equal(new[] { "c,b,a", "c,b,a", "c,b,a,d", "c,b,a", "c,b,a,d" }, r.CompletedAttrs);
			// A named rule is taken even when a value is missing from it; that value goes last.
			r = s.RecommendInfo("a,z,b", rules, "u1");
			Assert.Same(rules[2], r.SAInfo);
			Assert.Equal(3, r.RecommendCompleteType);
			// z is missing from u1, so it follows a, b and c.
			Assert.Equal("a,b,c,z", r.Outs[3]);
			Assert.Equal(new[] { "a,b,z", "a,b,c,z", "a,b,c,z", "a,b,c,z", "a,b,c,z" }, r.CompletedAttrs);
			// q fits no rule, so every list keeps the input order.
			r = s.RecommendInfo("q,a", rules, "");
			Assert.False(r.Found);
			Assert.Equal("q,a", r.Outs[3]);
			Assert.Equal(new[] { "q,a", "q,a", "q,a", "q,a", "q,a" }, r.CompletedAttrs);
			// The update dialog's check: how many existing values the edited order lacks.
			Assert.Equal("1", s.SortAttr("a,b,c", "c,a")[6]);
		}

		[Fact]
		public void NumberInTextIsOrderedCompletedAndRejectedWhenAmbiguous()
		{
			AttrSorter s = new AttrSorter();
			string[] fa = s.SortInt("第07回,第01回,第03回", null, null, "", "", "");
			// Ordered by the number between prefix and suffix. Slots 6, 7, 10 and 11 give the
			// prefix, the suffix, step 2 and the zero-padded format.
			Assert.Equal("第01回,第03回,第07回", fa[0]);
			Assert.Equal(new[] { "第", "回", "2", "00" }, new[] { fa[6], fa[7], fa[10], fa[11] });
			// Completion steps by 2 from 01 to 07, which adds 05.
			Assert.Equal("第01回,第03回,第05回,第07回", fa[3]);
			Assert.Equal("", fa[15]);
			// Numbers compare by value, so 9 comes before 10 and 100.
			Assert.Equal("No9,No10,No100", s.SortInt("No10,No100,No9", null, null, "", "", "")[0]);
			// Mixed suffixes give no order.
			Assert.Null(s.SortInt("第1回,第2話", null, null, "", "", "")[0]);
			// 1 and 01 are the same number, so slot 15 reports a problem.
			Assert.NotEqual("", s.SortInt("第1回,第01回", null, null, "", "", "")[15]);
			// Two texts for one number make the column plain text in type judging.
			string d = TestDir.Make();
			// Column kai holds both 第1回 and 第01回, so it is judged String; column ok has one text
			// for each number.
			ColumnInfo[] cis = new CSVColumnJudge().MakeCSVInfo(TestDir.Write(d, "in.csv", "kai,ok", "第1回,第1回", "第01回,第2回", "第2回,第3回"), 0, -1, "", "", "", false);
			Assert.Equal("String", cis[0].VMSUtilType);
			Assert.Equal("IntStrNA", cis[1].VMSUtilType);
		}

		[Fact]
		public void IntegerRuleMatchesByPatternAndRange()
		{
			SortAttrIntInfo other = new SortAttrIntInfo();
			other.SortPrefix = "第";
			other.SortSuffix = "回";
			SortAttrIntInfo month = new SortAttrIntInfo();
			month.SortSuffix = "月";
			month.SortMinValue = "1";
			month.SortMaxValue = "12";
			month.SortStep = "1";
			month.SortFormat = "0";
			month.SortCompleteRange = "ALL";
			SortAttrIntInfo[] rules = { other, month };
			// 3月 and 1月 don't fit the first rule's prefix, but they fit month's suffix and its
			// range of 1 to 12.
			AttrSorter.AttrSortResult r = new AttrSorter().RecommendInfo("3月,1月", rules, "");
			Assert.True(r.Found);
			Assert.Same(month, r.SAIntInfo);
			Assert.Equal(2, r.RecommendCompleteType);
			Assert.Equal("1月,3月", r.CompletedAttrs[0]);
			Assert.Equal("1月,2月,3月", r.CompletedAttrs[1]);
			// ALL completion lists every step from SortMinValue to SortMaxValue.
			Assert.Equal("1月,2月,3月,4月,5月,6月,7月,8月,9月,10月,11月,12月", r.CompletedAttrs[2]);
			// 13 lies past SortMaxValue, so no rule is found.
			Assert.False(new AttrSorter().RecommendInfo("3月,13月", rules, "").Found);
		}

		[Fact]
		public void CountOrderKeepsSonotaLastAndOtherValuesGoLast()
		{
			AttrSorter s = new AttrSorter();
			string[] lines = { "店舗,一般,会員", "その他,50,0", "池袋,1,2", "新宿,6,0", "渋谷,1,3" };
			// Totals across the count columns are 新宿 6, 渋谷 4 and 池袋 3; その他 stays last despite its
			// 50. The second call orders them ascending.
			Assert.Equal(new[] { "新宿", "渋谷", "池袋", "その他" }, s.SortByCount(lines, true, true));
			Assert.Equal(new[] { "池袋", "渋谷", "新宿", "その他" }, s.SortByCount(lines, true, false));
			Assert.Null(s.SortByCount(Path.Combine(TestDir.Make(), "none.csv"), true, true));
			// Values in the given list move to the end; with 2 levels, x-不明 is moved by its last
			// part.
			Assert.Equal(new[] { "a", "b", "不明" }, s.SortSonotaN(1, new[] { "a", "不明", "b" }, new[] { "不明" }));
			Assert.Equal(new[] { "x-a", "y-a", "x-不明" }, s.SortSonotaN(2, new[] { "x-不明", "x-a", "y-a" }, new[] { "不明" }));
			string[] same = { "b", "a" };
			// A null list returns the same array object.
			Assert.Same(same, s.SortSonotaN(1, same, null));
		}

		[Fact]
		public void RowsFollowTheOrderMissingValuesAreZeroFilledAndOthersStayLast()
		{
			AttrSorter s = new AttrSorter();
			// c is absent, so it gets zeros; z is outside the order, so it stays after it.
			Assert.Equal(new[] { "k,c1,c2", "a,3,4", "b,1,2", "c,0,0", "z,5,5" },
				s.SortRowAttrSumup(new[] { "k,c1,c2", "b,1,2", "z,5,5", "a,3,4" }, new[] { "a,b,c" }, 1, true));
			string[] two = { "x,y,n", "M,A,1", "F,B,2" };
			// With two key columns every M/F and A/B pair appears. true varies the first key
			// fastest, and false varies the second.
			Assert.Equal(new[] { "x,y,n", "M,A,1", "F,A,0", "M,B,0", "F,B,2" }, s.SortRowAttrSumup(two, new[] { "M,F", "A,B" }, 1, true));
			Assert.Equal(new[] { "x,y,n", "M,A,1", "M,B,0", "F,A,0", "F,B,2" }, s.SortRowAttrSumup(two, new[] { "M,F", "A,B" }, 1, false));
			string d = TestDir.Make();
			string f = TestDir.Write(d, "in.csv", "k,n", "b,1", "a,2");
			// The file form reads the input, reorders it, writes out.csv and returns true.
			Assert.True(s.SortRowAttrSumup(f, Path.Combine(d, "out.csv"), "a,b", true));
			Assert.Equal(new[] { "k,n", "a,2", "b,1" }, TestDir.Read(Path.Combine(d, "out.csv")));
		}

		// MakeGraphArgs parses the toolbar's CountX text; MakeData then picks the trimmer by ctypex.
		class Controller : VMSToolTinyController
		{
			/// <summary>
			/// Feeds MakeGraphArgs a table holding only CountX.
			/// </summary>
			public GraphArgs Args(string countx)
			{
				Hashtable h = new Hashtable();
				h["CountX"] = countx;
				GraphArgs ga = new GraphArgs();
				MakeGraphArgs(h, ga);
				return ga;
			}
		}

		static string[] Trim(string countx, string[] names, out int count)
		{
			GraphArgs ga = new Controller().Args(countx);
			AttrSorter s = new AttrSorter();
			string[] lines = { "店舗,一般,会員", "品川,1,0", "池袋,0,2", "渋谷,1,3", "新宿,6,0" };
			count = -1;
			if (ga.ctypex == "Top") return s.TopN(ga.topx, lines, "新宿,渋谷,池袋,品川", 1, ga.otherx, names, out count);
			if (ga.ctypex == "件以上") return s.MoreThanN(ga.mtx, lines, 1, ga.otherx, names, out count);
			if (ga.ctypex == "Match") return s.MatchN(ga.matchx, lines, 1, ga.otherx, names, out count);
			if (ga.ctypex == "FromTo") return s.FromToN(ga.fromx, ga.tox, lines, 1, ga.otherx, names, out count);
			return null;
		}

		[Fact]
		public void ToolbarCountTextTrimsRowsAndATrailingCommaSumsTheRestIntoSonota()
		{
			int n;
			// Top 2 by the order 新宿,渋谷 keeps those two rows in file order. The trailing comma adds
			// その他 = 品川 1,0 + 池袋 0,2 = 1,2.
			Assert.Equal(new[] { "店舗,一般,会員", "渋谷,1,3", "新宿,6,0", "その他,1,2" }, Trim("T2,", null, out n));
			Assert.Equal(2, n);
			// Full-width text with no trailing comma gives no その他 row.
			Assert.Equal(new[] { "店舗,一般,会員", "渋谷,1,3", "新宿,6,0" }, Trim("ｔｏｐ2", null, out n));
			// All rows are kept, with a count of 4.
			Assert.Equal(5, Trim("すべて", null, out n).Length);
			Assert.Equal(4, n);
			string[] atleast = { "店舗,一般,会員", "渋谷,1,3", "新宿,6,0" };
			// M3, >=3 and 3件以上 all keep the rows whose total reaches 3: 渋谷 4 and 新宿 6.
			Assert.Equal(atleast, Trim("M3", null, out n));
			Assert.Equal(atleast, Trim(">=3", null, out n));
			Assert.Equal(atleast, Trim("3件以上", null, out n));
			// The pattern 宿|袋 keeps 池袋 and 新宿, and その他 sums 品川 and 渋谷 to 2,3.
			Assert.Equal(new[] { "店舗,一般,会員", "池袋,0,2", "新宿,6,0", "その他,2,3" }, Trim("p宿|袋,", null, out n));
			Assert.Equal(new[] { "店舗,一般,会員", "渋谷,1,3" }, Trim("渋谷", null, out n));
			// F3-2 with the name list keeps two rows, renamed from the list as 02_池袋 and 03_渋谷.
			Assert.Equal(new[] { "店舗,一般,会員", "02_池袋,0,2", "03_渋谷,1,3" }, Trim("F3-2", new[] { "01_品川", "02_池袋", "03_渋谷", "04_新宿" }, out n));
			Assert.Equal(2, n);
		}
	}
}
