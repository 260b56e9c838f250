/*
 * Exercises CSVColumnJudge, which reads a CSV, judges each column's type, distinct count and range
 * into ColumnInfo records, and writes output files only for the paths it is given: a normalised
 * copy, the column and file parameter CSVs, and a row/column count file. Each test writes a small
 * inline table through TestDir and checks what is returned. The main test also reads the saved
 * files back with ParamLoader. The last two tests cover converting an attribute file with
 * TMSAtr2CSV and resetting a node's Choose flags with VMSToolAPIX.DefaultColumnChoose.
 */
using System;
using System.IO;
using VMSToolLib.Cmd;
using VMSToolLib.Param;
using VMSToolLib.Sys;
using VMSToolLib.Util;
using Xunit;

namespace VMSToolLib.Tests
{
	public class ColumnJudgeTests
	{
		/// <summary>
		/// Five data rows chosen so each column is judged differently: name has one blank cell,
		/// price mixes decimals, day and ymd are dates in two formats, and kai wraps a number in a
		/// fixed prefix and suffix.
		/// </summary>
		static readonly string[] Input = {
			"id,grp,name,price,day,kai,ymd",
			"1,10,apple,3.5,2009/01/15,第1回,20090115",
			"2,7,pear,97.5,2009/02/01,第2回,20090201",
			"3,10,,12.25,2009/03/20,第3回,20090320",
			"4,10,apple,50.5,2009/01/15,第10回,20090115",
			"5,7,fig,3.2,2009/02/01,第2回,20090201",
		};

		static ColumnInfo Find(ColumnInfo[] cis, string name)
		{
			return Array.Find(cis, c => c.ColName == name);
		}

		[Fact]
		public void CSVInputIsJudgedColumnByColumnAndFilesAreWritten()
		{
			// As VMSInputAnalyze1 calls it: no column dropped, Index added, all four files written.
			string d = TestDir.Make();
			string incsv = TestDir.Write(d, "input.csv", Input);
			string cinfo = Path.Combine(d, "ColumnInfo.csv");
			string iinfo = Path.Combine(d, "InputFileInfo.csv");
			// With true an Index column is prepended, so eight records come back for the seven
			// source columns. The last path receives the row and column counts.
			ColumnInfo[] cis = new CSVColumnJudge().MakeCSVInfo(incsv, 0, -1, Path.Combine(d, "input1.csv"), cinfo, iinfo, true, Path.Combine(d, "input_rc.csv"));
			Assert.Equal(new[] { "Index", "id", "grp", "name", "price", "day", "kai", "ymd" }, VMSToolLib.Cui.VCUtil.MakeColNameList(cis));
			string[] got = new string[cis.Length];
			for (int i = 0; i < cis.Length; i++)
			{
				ColumnInfo c = cis[i];
				got[i] = string.Join("|", new[] { c.VMSUtilType, c.VMSType, c.Count, c.MaxValue, c.MinValue, c.Asc, c.SortPrefix, c.SortSuffix, c.VMSTypeAttr, c.VMSTypeFormat });
			}
			// The generated Index numbers the five rows 1..5, so it is ascending with five
			// distinct values.
			Assert.Equal("Index|int|5|5|1|昇順||||", got[0]);
			// id holds 1..5 with no repeat, so it is judged exactly like the generated Index.
			Assert.Equal("Index|int|5|5|1|昇順||||", got[1]);
			// grp has only the values 10 and 7, so Count is the number of distinct values (2), not
			// of rows.
			Assert.Equal("Int|int|2|10|7|||||", got[2]);
			// name's distinct values are apple, pear, fig and the blank cell, giving 4. Strings
			// keep no max or min.
			Assert.Equal("String|str|4|||||||", got[3]);
			// A decimal column is typed DblNA with numeric bounds 97.5 and 3.2.
			Assert.Equal("DblNA|dbl|5|97.5|3.2|||||", got[4]);
			// Dates stay str. Only three distinct days occur among the five rows.
			Assert.StartsWith("Date|str|3|", got[5]);
			Assert.EndsWith("|yMd|", got[5]);
			// 第1回..第10回 share the prefix 第 and suffix 回, so the number between them is ranged
			// 1..10 while the type stays str. 第2回 repeats, giving Count 4.
			Assert.Equal("IntStrNA|str|4|10|1||第|回||", got[6]);
			Assert.StartsWith("Date|str|3|", got[7]);
			// A compact yyyyMMdd date is recognised and its format recorded, while the slash form
			// in day leaves the format empty.
			Assert.EndsWith("|yMd|yyyyMMdd", got[7]);
			// For name, Display and Origin are both 1.
			Assert.Equal("11", cis[3].Display + cis[3].Origin);
			string[] input1 = TestDir.Read(Path.Combine(d, "input1.csv"));
			Assert.Equal("Index,id,grp,name,price,day,kai,ymd", input1[0]);
			// Row 3's empty name is written as 空欄 in the copy, behind the prepended Index value.
			Assert.Equal("3,3,10,空欄,12.25,2009/03/20,第3回,20090320", input1[3]);
			// The header is not counted as a row and Index is not counted as a column, giving 5
			// and 7.
			Assert.Equal(new[] { "Row,Column", "5,7" }, TestDir.Read(Path.Combine(d, "input_rc.csv")));
			// Reading ColumnInfo.csv back shows the sort prefix is saved, not only set on the
			// returned objects.
			ColumnInfo[] saved = (ColumnInfo[])new ParamLoader().LoadCSVParams(cinfo, "VMSToolLib.Param.ColumnInfo");
			Assert.Equal("第", saved[6].SortPrefix);
			// Running again on the same input still leaves one record in InputFileInfo.csv, and an
			// empty row/column path is accepted.
			new CSVColumnJudge().MakeCSVInfo(incsv, 0, -1, Path.Combine(d, "input1.csv"), cinfo, iinfo, true, "");
			InputFileInfo[] files = (InputFileInfo[])new ParamLoader().LoadCSVParams(iinfo, "VMSToolLib.Param.InputFileInfo");
			Assert.Single(files);
			Assert.Equal(Path.GetFullPath(incsv), files[0].AbsFileName);
			// ContentsLength is the number of data rows.
			Assert.Equal("5", files[0].ContentsLength);
		}

		[Fact]
		public void StringColumnWithMoreThan30ValuesCannotBeUserSorted()
		{
			string d = TestDir.Make();
			string[] lines = new string[32];
			lines[0] = "few,many";
			// Column few holds only a and b. Column many gets 31 distinct values, e.g. i=1 gives
			// "vba" and i=27 gives "vbb".
			for (int i = 1; i < 32; i++) lines[i] = (i % 3 == 0 ? "a" : "b") + ",v" + (char)('a' + i % 26) + (char)('a' + i / 26);
			// With empty paths and false, nothing is written and no Index is added, so cis[0] is
			// few.
			ColumnInfo[] cis = new CSVColumnJudge().MakeCSVInfo(TestDir.Write(d, "in.csv", lines), 0, -1, "", "", "", false);
			// Two distinct values allow user sorting, while the 31 in many turn it off.
			Assert.Equal("1", cis[0].UserSortEnable);
			Assert.Equal("0", cis[1].UserSortEnable);
		}

		[Fact]
		public void OneArgumentFormKeepsEveryColumn()
		{
			string d = TestDir.Make();
			ColumnInfo[] cis = new CSVColumnJudge().MakeCSVInfo(TestDir.Write(d, "input.csv", Input));
			Assert.Equal(new[] { "id", "grp", "name", "price", "day", "kai", "ymd" }, VMSToolLib.Cui.VCUtil.MakeColNameList(cis));
		}

		[Fact]
		public void ARowShortOfTheHeaderHasItsMissingCellsEmpty()
		{
			string d = TestDir.Make();
			string outcsv = Path.Combine(d, "input1.csv");
			// The last row has one cell, so the missing b and c are filled with the 空欄 marker.
			Assert.NotNull(new CSVColumnJudge().MakeCSVInfo(TestDir.Write(d, "in.csv", "a,b,c", "1,x,y", "2"), 0, -1, outcsv, "", "", false));
			Assert.Equal(new[] { "a,b,c", "1,x,y", "2,空欄,空欄" }, TestDir.Read(outcsv));
		}

		[Fact]
		public void AttributeFileDropsTwoLeadingColumnsAndTextNameAndRenamesIndex()
		{
			string d = TestDir.Make();
			// No, 文書 and テキスト名 are dropped. The existing Index is renamed Index_0 beside the new
			// Index, and the ASCII bar in a|b becomes the full-width ｜.
			string atr = TestDir.Write(d, "in.atr", "No,文書,Index,a|b,テキスト名", "1,x,5,p,t1", "2,y,6,q,t2");
			string outcsv = Path.Combine(d, "input.csv");
			Assert.True(new CSVColumnJudge().TMSAtr2CSV(atr, outcsv, Path.Combine(d, "ColumnInfo.csv"), Path.Combine(d, "InputFileInfo.csv")));
			Assert.Equal(new[] { "Index,Index_0,a｜b", "1,5,p", "2,6,q" }, TestDir.Read(outcsv));
		}

		[Fact]
		public void DefaultColumnChooseMarksAllChosenAndKeepsOldFile()
		{
			string d = TestDir.Make();
			// Before the call, Choose is 0 for a and empty for b.
			string cinfo = TestDir.Write(d, "node0001/ColumnInfo.csv", "ColName,Choose,Gotten", "a,0,1", "b,,1");
			Assert.Equal(0, VMSToolAPIX.DefaultColumnChoose(new VMSToolSystem(), d, "node0001"));
			ColumnInfo[] cis = (ColumnInfo[])new ParamLoader().LoadCSVParams(cinfo, "VMSToolLib.Param.ColumnInfo");
			// Both columns end with Choose 1, and Gotten is left as it was.
			Assert.Equal(new[] { "a10", "b10" }, Array.ConvertAll(cis, c => c.ColName + c.Choose + c.Gotten));
			// The file as it stood before the call is copied into a DefaultColumnChoose folder
			// under the node.
			Assert.Equal(new[] { "ColName,Choose,Gotten", "a,0,1", "b,,1" }, TestDir.Read(Path.Combine(d, "node0001/DefaultColumnChoose/ColumnInfo.csv")));
		}
	}
}
