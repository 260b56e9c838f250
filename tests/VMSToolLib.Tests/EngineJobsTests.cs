/*
 * Runs VMSToolAPIX jobs and VMSToolTinyController end to end against the scripted engine. Each
 * test builds a session around a generated sales table, usually runs input analysis, then drives
 * one job and reads the CSV, VDT and parameter files it leaves in the node folder. Session and
 * Analysed build that fixture, Controller brings a controller through InitializeSystem and
 * Startup, and the two Make overloads fill the keys MakeData reads. The engine's VDT files are
 * text starting with a VDTSTUB line, so assertions read them line by line.
 */
using System;
using System.Collections;
using System.IO;
using System.Linq;
using VMSToolLib.Param;
using VMSToolLib.Sys;
using VMSToolLib.Util;
using Xunit;

namespace VMSToolLib.Tests
{
	// The jobs that run the engine (stand-in stubs/vmsScript, copied beside the tests with the lib/ templates).
	public class EngineJobsTests
	{
		// 12 rows: 新宿 6 (all 一般), 渋谷 3 and 池袋 3 (all 会員); 売上 10..259; one date a day from 2009/01/01.
		static string[] Table(int n)
		{
			// Row 0 is the header, so n data rows need n+1 lines.
			string[] lines = new string[n + 1];
			lines[0] = "店舗,顧客 区分,売上,日付,サイズ";
			for (int i = 0; i < n; i++) {
				// i%4==3 gives 池袋 (i=3,7,11 of 12). Otherwise even i is 新宿 and odd i is 渋谷.
				string shop = i % 4 == 3 ? "池袋" : i % 2 == 0 ? "新宿" : "渋谷";
				// 売上 is (i*37)%250+10, e.g. i=7 gives 259%250+10 = 19. サイズ is 小 every third row (4
				// of 12) and 大 otherwise.
				lines[i + 1] = shop + "," + (i % 2 == 0 ? "一般" : "会員") + "," + ((i * 37) % 250 + 10) + "," + new DateTime(2009, 1, 1).AddDays(i).ToString("yyyy/MM/dd") + "," + (i % 3 == 0 ? "小" : "大");
			}
			return lines;
		}

		// A fresh session (VdtJobsTests.Session) with the table as input.csv in the node folder.
		static VMSToolSystem Session(int rows)
		{
			// The table is written into the node folder, which Node derives from the session's
			// project directory and start node.
			VMSToolSystem sys = VdtJobsTests.Session("");
			TestDir.Write(Node(sys), "input.csv", Table(rows));
			return sys;
		}

		static VMSToolSystem Analysed()
		{
			VMSToolSystem sys = Session(12);
			// Analysis must return 0 before any test that reads split files or ColumnInfo.csv.
			Assert.Equal(0, VMSToolAPIX.VMSInputAnalyze1(sys));
			return sys;
		}

		static string Node(VMSToolSystem sys)
		{
			return Path.Combine(sys.VMSToolProjectDirectory, sys.VMSToolStartNode);
		}

		static string Split(VMSToolSystem sys, string file)
		{
			return Path.Combine(Node(sys), "VMSSplit", file);
		}

		/// <summary>
		/// Copies the session's folders onto the controller before InitializeSystem and Startup,
		/// and both must return 0. It is internal so other test classes can reuse it.
		/// </summary>
		internal static VMSToolTinyController Controller(VMSToolSystem sys)
		{
			VMSToolTinyController vtc = new VMSToolTinyController();
			vtc.sys = sys;
			vtc.prjdir = sys.VMSToolProjectDirectory;
			vtc.node = sys.VMSToolStartNode;
			vtc.infodir = sys.VMSToolInfoDirectory;
			Assert.Equal(0, vtc.InitializeSystem());
			Assert.Equal(0, vtc.Startup());
			return vtc;
		}

		[Fact]
		public void CallVMSRunsNamedScriptsAndInitialCheckRunsOnA100LineCopy()
		{
			VMSToolSystem sys = Session(150);
			Assert.Equal(0, VMSToolAPIX.VMSInputAnalyze1(sys));
			string node = Node(sys);
			Hashtable conv = new Hashtable();
			// Paths handed to the engine go through ToVMSPath for forward slashes.
			conv["InputCsvFile"] = Func.ToVMSPath(Path.Combine(node, "input_rc.csv"));
			conv["OutputVdtFile"] = Func.ToVMSPath(Path.Combine(node, "rc.vdt"));
			// This overload takes its keys from a Hashtable. The next call passes them as
			// comma-separated key=value pairs with file names that land in the node folder.
			Assert.Equal(0, VMSToolAPIX.CallVMS(sys, "Csv2Vdt2", conv));
			Assert.Equal(0, VMSToolAPIX.CallVMS(sys, sys.VMSToolProjectDirectory, sys.VMSToolStartNode, "Vdt2Csv",
				"InputVdtFile=rc.vdt,OutputCsvFile=rc.csv,OutputCsvTypeFile=rc_type.csv"));
			// Round-tripping input_rc.csv shows analysis recorded 150 rows and 5 source columns.
			Assert.Equal(new[] { "Row,Column", "150,5" }, TestDir.Read(Path.Combine(node, "rc.csv")));
			Assert.Equal(new[] { "Title,TypeName", "Row,int", "Column,int" }, TestDir.Read(Path.Combine(node, "rc_type.csv")));
			Assert.Equal(0, VMSToolAPIX.InputFile(sys, sys.VMSToolProjectDirectory, sys.VMSToolStartNode));
			Assert.Equal(0, VMSToolAPIX.CheckVMSToolType1(sys, sys.VMSToolProjectDirectory, sys.VMSToolStartNode));
			// InitialCheck works on a copy of input.csv that is 100 lines long.
			Assert.Equal(0, VMSToolAPIX.InitialCheck(sys, sys.VMSToolProjectDirectory, sys.VMSToolStartNode));
			Assert.Equal(100, TestDir.Read(Path.Combine(node, "InitialCheck", "input.csv")).Length);
			// No template, no run; a script that fails gives the engine's exit code.
			Assert.Equal(1, VMSToolAPIX.CallVMS(sys, sys.VMSToolProjectDirectory, sys.VMSToolStartNode, "NoSuchScript"));
			// With input.csv gone, InputFile returns 1.
			File.Delete(Path.Combine(node, "input.csv"));
			Assert.Equal(1, VMSToolAPIX.InputFile(sys, sys.VMSToolProjectDirectory, sys.VMSToolStartNode));
		}

		[Fact]
		public void FinalizePacksTheProjectAndInitializeExtractsIt()
		{
			VMSToolSystem sys = Session(3);
			string kept = TestDir.Write(Node(sys), "kept.txt", "state");
			// With true, Finalize removes the project folder and leaves a .ifo pack in the work
			// directory. Initialize with true restores it, so kept.txt comes back.
			Assert.Equal(0, VMSToolAPIX.VMSCOMFinalize(sys, true));
			Assert.False(Directory.Exists(sys.VMSToolProjectDirectory));
			Assert.True(File.Exists(Path.Combine(sys.VMSToolWorkDirectory, "t.vs2.$$$.ifo")));
			Assert.Equal(0, VMSToolAPIX.VMSCOMInitialize(sys, true));
			Assert.Equal(new[] { "state" }, TestDir.Read(kept));
			// lastcommand.txt holds ifo after the restore.
			Assert.Equal(new[] { "ifo" }, TestDir.Read(Path.Combine(sys.VMSToolInfoDirectory, "lastcommand.txt")));
			// With false the project folder is removed too.
			Assert.Equal(0, VMSToolAPIX.VMSCOMFinalize(sys, false));
			Assert.False(Directory.Exists(sys.VMSToolProjectDirectory));
		}

		[Fact]
		public void StartupConvertsTheInputVdtOnlyWhenItChanged()
		{
			VMSToolSystem sys = Session(3);
			string node = Node(sys);
			File.Delete(Path.Combine(node, "input.csv"));
			// The VDT holds column names, type codes 1 and 2 (later shown as str and int) and two
			// rows. input.csv is deleted, so analysis is due.
			File.WriteAllText(sys.VMSToolInputVdtFile, "VDTSTUB\n店舗,売上\n1,2\n新宿,120\n渋谷,45\n");
			Assert.True(VMSToolAPIX.VMSMustAnalyze(sys));
			Assert.Equal(0, VMSToolAPIX.VMSStartup(sys));
			Assert.Equal(new[] { "店舗,売上", "新宿,120", "渋谷,45" }, TestDir.Read(Path.Combine(node, "input.csv")));
			Assert.Equal(new[] { "Title,TypeName", "店舗,str", "売上,int" }, TestDir.Read(Path.Combine(node, "input_type.csv")));
			long vdt = new FileInfo(sys.VMSToolInputVdtFile).Length;
			Assert.Equal("InputVdtFileSize,InputCSVFileSize,InputTypeFileSize", TestDir.Read(Path.Combine(node, "input_size.csv"))[0]);
			// The first field of the size record is the VDT's own length.
			Assert.StartsWith(vdt + ",", TestDir.Read(Path.Combine(node, "input_size.csv"))[1]);
			Assert.Equal(sys.VMSToolInputCSVFile, Path.Combine(node, "input.csv"));
			Assert.Equal(0, VMSToolAPIX.VMSInputAnalyze1(sys));
			// After analysis nothing is pending. Deleting input.csv makes analysis due again, and
			// Startup regenerates the file.
			Assert.False(VMSToolAPIX.VMSMustAnalyze(sys));
			File.Delete(Path.Combine(node, "input.csv"));
			Assert.True(VMSToolAPIX.VMSMustAnalyze(sys));
			Assert.Equal(0, VMSToolAPIX.VMSStartup(sys));
			Assert.True(File.Exists(Path.Combine(node, "input.csv")));
		}

		[Fact]
		public void InputAnalysisSplitsEveryColumnAndAddsDateSubColumns()
		{
			VMSToolSystem sys = Analysed();
			ColumnInfo[] cis = (ColumnInfo[])new ParamLoader().LoadCSVParams(Path.Combine(Node(sys), "ColumnInfo.csv"), "VMSToolLib.Param.ColumnInfo");
			// Index is prepended before the source columns. 日付 is judged Date and gets at least
			// one sub-column with Attr 日付 and Origin 0.
			Assert.Equal(new[] { "Index", "店舗", "顧客 区分", "売上", "日付" }, cis.Take(5).Select(c => c.ColName).ToArray());
			Assert.Equal("Date", cis[4].VMSUtilType);
			Assert.Contains(cis, c => c.Origin == "0" && c.Attr == "日付");
			string[] shop = TestDir.Read(Split(sys, "input-店舗.csv"));
			// Split files keep the header and the rows in source order.
			Assert.Equal(new[] { "店舗", "新宿", "渋谷", "新宿", "池袋" }, shop.Take(5).ToArray());
			// Split file names go through FStrEncode, so the space in 顧客 区分 is encoded.
			Assert.Equal(new[] { "VDTSTUB", "顧客 区分", "1", "一般" }, TestDir.Read(Split(sys, "input-" + Func.FStrEncode("顧客 区分") + ".vdt")).Take(4).ToArray());
			// Analysis run as a job leaves no input1.csv behind.
			Assert.False(File.Exists(Path.Combine(Node(sys), "input1.csv")));
		}

		[Fact]
		public void TMSAttributeFileAndOneDerivedColumnAreSplit()
		{
			VMSToolSystem sys = Session(3);
			string node = Node(sys);
			string atr = TestDir.Write(sys.VMSToolWorkDirectory, "t.atr", "No,文書,店舗,売上,テキスト名", "1,a,新宿,120,x", "2,b,渋谷,45,y");
			// TMSStartup splits the attribute file's columns straight away, with no input.csv in
			// the node.
			Assert.Equal(0, VMSToolAPIX.TMSStartup(sys, new VMSToolTinyController(), sys.VMSToolProjectDirectory, sys.VMSToolStartNode, atr));
			Assert.Equal(new[] { "売上", "120", "45" }, TestDir.Read(Split(sys, "input-売上.csv")));
			Assert.False(File.Exists(Path.Combine(node, "input.csv")));
			string sub = TestDir.Write(Path.Combine(node, "VMSSplit"), "input-売上.倍.csv", "売上.倍", "240", "90");
			Hashtable sdic = new Hashtable();
			sdic["Attr"] = "売上";
			sdic["Origin"] = "0";
			// Startup1 registers a derived split file already on disk. Attr and Origin from sdic
			// go into ColumnInfo.csv, and a VDT of the column is made beside it.
			Assert.Equal(0, VMSToolAPIX.Startup1(sys, sys.VMSToolProjectDirectory, sys.VMSToolStartNode, sub, sdic));
			ColumnInfo[] cis = (ColumnInfo[])new ParamLoader().LoadCSVParams(Path.Combine(node, "ColumnInfo.csv"), "VMSToolLib.Param.ColumnInfo");
			ColumnInfo d = cis.Single(c => c.ColName == "売上.倍");
			Assert.Equal("売上0", d.Attr + d.Origin);
			Assert.Equal(new[] { "VDTSTUB", "売上.倍", "2", "240", "90" }, TestDir.Read(Split(sys, "input-売上.倍.vdt")));
		}

		[Fact]
		public void HistogramBinsFollowThePrettyRanges()
		{
			VMSToolSystem sys = Analysed();
			string prj = sys.VMSToolProjectDirectory, node = sys.VMSToolStartNode;
			bool force;
			// The force flag from MakePrettyInfo is passed straight on to MakePrettyInput.
			Assert.Equal(0, VMSToolAPIX.MakePrettyInfo(sys, prj, node, "売上", out force));
			Assert.Equal(0, VMSToolAPIX.MakePrettyInput(sys, prj, node, "売上", force));
			// 売上 of rows 0..11: 10,47,84,121,158,195,232,19,56,93,130,167 in bins of 50 from 0.
			string[] hist = TestDir.Read(Split(sys, "input-売上.hist.csv"));
			// Each row's value becomes the label of its bin: 10 and 47 give 0～, 84 gives 50～, 121
			// gives 100～, 158 gives 150～.
			Assert.Equal(new[] { "売上.hist", "0～", "0～", "50～", "100～", "150～" }, hist.Take(6).ToArray());
			Assert.Equal(0, VMSToolAPIX.Histgram1(sys, prj, node, "TargetColumn=売上"));
			// 0～ holds 10, 47 and 19. 50～ holds 84, 56 and 93. 100～ holds 121 and 130. 150～ holds
			// 158, 195 and 167. 200～ holds 232.
			Assert.Equal(new[] { "売上.hist,件数", "0～,3", "50～,3", "100～,2", "150～,3", "200～,1" },
				TestDir.Read(Path.Combine(Node(sys), "Histgram1", "売上-hist.csv")));
		}

		[Fact]
		public void FilterFlagsAreBuiltAndRebuiltOnlyWhenStale()
		{
			VMSToolSystem sys = Analysed();
			string dir = Path.Combine(Node(sys), "CFilter1");
			string kb = Func.FStrEncode("顧客 区分");
			// One 0/1 flag per row for equality with 会員. Rows alternate 一般/会員, so the flags begin
			// 0,1.
			Assert.Equal(0, VMSToolAPIX.MakeCFilter1(sys, "顧客 区分", "str", "会員"));
			Assert.Equal(new[] { "VDTSTUB", "顧客 区分==会員", "2", "0", "1" }, TestDir.Read(Path.Combine(dir, kb + "==会員.vdt")).Take(5).ToArray());
			Assert.Equal(0, VMSToolAPIX.MakeTFilter1(sys, "店舗", "1"));
			// Top1 of 店舗 is 新宿, the most frequent shop, so the flags follow the even rows. Skip(3)
			// passes the VDTSTUB, name and type lines.
			Assert.Equal(new[] { "1", "0", "1", "0" }, TestDir.Read(Path.Combine(dir, "店舗==Top1.vdt")).Skip(3).Take(4).ToArray());
			Assert.Equal(0, VMSToolAPIX.MakeOFilter1(sys, "売上", "1"));
			// y/n picks equality or its negation, and T/C a top or value filter. Joined with and,
			// the file name uses ∩ and != for the negated part. The even 新宿 rows are all 一般, so
			// the flags again start 1,0,1,0.
			Assert.Equal(0, VMSToolAPIX.MakeFilter1(sys, new[] { "店舗", "顧客 区分" }, new[] { "str", "str" }, new[] { "1", "会員" },
				new[] { "y", "n" }, new[] { "T", "C" }, "and"));
			string both = Path.Combine(dir, "店舗==Top1∩" + kb + "!=会員.vdt");
			Assert.Equal(new[] { "1", "0", "1", "0" }, TestDir.Read(both).Skip(3).Take(4).ToArray());
			DateTime made = new FileInfo(both).LastWriteTime;
			// Waits long enough that a rebuild would change LastWriteTime.
			System.Threading.Thread.Sleep(1100);
			Assert.Equal(0, VMSToolAPIX.MakeFilter1(sys, new[] { "店舗", "顧客 区分" }, new[] { "str", "str" }, new[] { "1", "会員" },
				new[] { "y", "n" }, new[] { "T", "C" }, "and"));
			// The same request with no newer input leaves the file untouched.
			Assert.Equal(made, new FileInfo(both).LastWriteTime);
			// Making a source VDT newer than the filter file forces a rebuild.
			File.SetLastWriteTime(Split(sys, "input-店舗.vdt"), DateTime.Now.AddSeconds(1));
			Assert.Equal(0, VMSToolAPIX.MakeFilter1(sys, new[] { "店舗", "顧客 区分" }, new[] { "str", "str" }, new[] { "1", "会員" },
				new[] { "y", "n" }, new[] { "T", "C" }, "and"));
			Assert.NotEqual(made, new FileInfo(both).LastWriteTime);
		}

		[Fact]
		public void FinalScriptNamesTheInputAndTheUsedData()
		{
			VMSToolSystem sys = Session(3);
			File.WriteAllText(sys.VMSToolInputVdtFile, "VDTSTUB\na\n1\nx\n");
			string used = TestDir.Write(sys.VMSToolInfoDirectory, "useddata.vdt", "VDTSTUB", "a", "1", "x");
			// vmsoutput.txt lists the input VDT and then a used-data VDT.
			TestDir.Write(sys.VMSToolInfoDirectory, "vmsoutput.txt", sys.VMSToolInputVdtFile, used);
			string final = VMSToolAPIX.VMSFinalScript(sys);
			Assert.Equal(Path.Combine(sys.VMSToolInfoDirectory, "VMSFinalScript.vms"), final);
			string[] lines = TestDir.Read(final);
			Assert.Contains("InputVdtFile=" + Func.ToVMSPath(sys.VMSToolInputVdtFile), lines);
			Assert.Contains("UsedDataFile=" + Func.ToVMSPath(used), lines);
			File.Delete(used);
			// Once the used file is gone, the script still carries an empty UsedDataFile= line.
			Assert.Contains("UsedDataFile=", TestDir.Read(VMSToolAPIX.VMSFinalScript(sys)));
		}

		/// <summary>
		/// Starts from an empty command table.
		/// </summary>
		static Hashtable Make(VMSToolTinyController vtc, string x, string y, string count)
		{
			return Make(vtc, x, y, count, new Hashtable());
		}

		/// <summary>
		/// Sets the sum-up keys and defaults GraphType to bar, then requires MakeData to return
		/// "0". The result table names the output files.
		/// </summary>
		static Hashtable Make(VMSToolTinyController vtc, string x, string y, string count, Hashtable cmdinfo)
		{
			Hashtable resulth = new Hashtable();
			cmdinfo["SumupX"] = x;
			cmdinfo["SumupY"] = y;
			if (cmdinfo["GraphType"] == null) cmdinfo["GraphType"] = "bar";
			cmdinfo["CountX"] = count;
			vtc.MakeData(cmdinfo, resulth);
			Assert.Equal("0", resulth["Return"]);
			return resulth;
		}

		[Fact]
		public void ControllerTalliesOneColumnAndCrossesTwo()
		{
			VMSToolSystem sys = Analysed();
			VMSToolTinyController vtc = Controller(sys);
			// LoadInput binds the split files of the two columns that MakeData then tallies.
			Assert.Equal(0, vtc.LoadInput("店舗", "顧客 区分"));
			Hashtable r = Make(vtc, "店舗", "", "すべて");
			// One count per shop, written in the order 渋谷, 新宿, 池袋.
			Assert.Equal(new[] { "店舗,件数", "渋谷,3", "新宿,6", "池袋,3" }, TestDir.Read((string)r["OutputCSVFile"]));
			Assert.Equal(new[] { "Title,TypeName", "店舗,str", "件数,int" }, TestDir.Read((string)r["OutputCSVTypeFile"]));
			Assert.Equal(new[] { "X,Y", "店舗,件数" }, TestDir.Read((string)r["OutputCSVLabelFile"]));
			Assert.Equal(new[] { "Row,Column", "3,2" }, TestDir.Read((string)r["OutputCSVRowColumnFile"]));
			Assert.True(File.Exists((string)r["OutputVDTFile"]));
			// The toolbar state file records the bar graph button as pushed.
			Assert.Contains("GraphToolBar,[0],Pushed,1,1", TestDir.Read(vtc.outtoolbar));
			// T1 gives three lines: the header, 新宿,6 and one more row whose count is also 6.
			r = Make(vtc, "店舗", "", "T1,");
			string[] top = TestDir.Read((string)r["OutputCSVFile"]);
			Assert.Equal(3, top.Length);
			Assert.Equal("新宿,6", top[1]);
			Assert.EndsWith(",6", top[2]);
			r = Make(vtc, "店舗", "顧客 区分", "すべて");
			// The cross table has one column per 顧客 区分 value. 新宿 is all 一般, and the other shops
			// are all 会員.
			Assert.Equal(new[] { "店舗.Key,顧客 区分.一般,顧客 区分.会員", "渋谷,0,3", "新宿,6,0", "池袋,0,3" }, TestDir.Read((string)r["OutputCSVFile"]));
			Assert.True(vtc.MakeOutColInfo("input", "graph"));
			string[] list = TestDir.Read(Path.Combine(vtc.outinfodir, "input", "list.txt"));
			// list.txt starts with the number of analysed columns.
			Assert.Equal(vtc.AnaDataColumns.Length.ToString(), list[0]);
			Hashtable c = new Hashtable();
			c["CompleteType"] = "設定範囲";
			r = Make(vtc, "サイズ", "", "すべて", c);
			// 設定範囲 adds 中 with count 0 between 大 (8) and 小 (4).
			Assert.Equal(new[] { "サイズ,件数", "大,8", "中,0", "小,4" }, TestDir.Read((string)r["OutputCSVFile"]));
			Assert.Contains("XCountToolBar,[0],Enabled,1,0", TestDir.Read(vtc.outtoolbar));
			// The first data row of combi.csv joins the two chosen columns' values with a hyphen.
			Assert.True(vtc.MakeCombinationInput(new[] { 1, 2 }, new[] { "", "" }, vtc.AnaDataColumns, Path.Combine(Node(sys), "combi.csv")));
			Assert.Equal("一般-新宿", TestDir.Read(Path.Combine(Node(sys), "combi.csv"))[1]);
			// Scatter binds the two split files and counts what it bound, not the previous table.
			Hashtable sc = new Hashtable();
			sc["GraphType"] = "scatter";
			Assert.Equal(0, vtc.LoadInput("売上", "Index"));
			r = Make(vtc, "売上", "Index", "すべて", sc);
			// The bound VDT's first row is row 0: 売上 10 with Index 1.
			Assert.Equal(new[] { "VDTSTUB", "売上,Index", "2,2", "10,1" }, TestDir.Read((string)r["OutputVDTFile"]).Take(4).ToArray());
			// All 12 rows are counted in two columns.
			Assert.Equal(new[] { "Row,Column", "12,2" }, TestDir.Read((string)r["OutputCSVRowColumnFile"]));
		}
	}
}
