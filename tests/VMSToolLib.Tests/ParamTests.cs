/*
 * Covers the parameter layer. It checks key/value settings on VMSToolSystem, CSV rows mapped onto
 * ColumnInfo by header, and template expansion by ParamExpander through a layered lookup. It also
 * checks ValueFinder and the append and unshift writers of CSVParamFunc.
 */
using System.Collections;
using System.IO;
using VMSToolLib.Param;
using VMSToolLib.Sys;
using VMSToolLib.Util;
using Xunit;

namespace VMSToolLib.Tests
{
	public class ParamTests
	{
		[Fact]
		public void SystemSettingsLoadFromKeyValueFileAndSaveBack()
		{
			string d = TestDir.Make();
			// Both = and , separate key from value. The # line, the empty line and the unknown key
			// are skipped, and the load still succeeds.
			string f = TestDir.Write(d, "sys.txt", "# comment", "VMSToolLib=/lib/vms", "", "VMSSystemCmd,/opt/cmd", "Unknown=1");
			VMSToolSystem sys = new VMSToolSystem();
			Assert.True(sys.LoadVMSParam(f));
			Assert.Equal("/lib/vms", sys.VMSToolLib);
			Assert.Equal("/opt/cmd", sys.VMSSystemCmd);
			sys.VMSToolStartNode = "node0002";
			// SaveVMSParam writes back to the file it loaded, so a fresh load sees the changed
			// start node.
			Assert.True(sys.SaveVMSParam());
			VMSToolSystem again = new VMSToolSystem();
			new ParamLoader().LoadParam(f, again);
			Assert.Equal("node0002", again.VMSToolStartNode);
			Assert.Equal("/lib/vms", again.VMSToolLib);
		}

		[Fact]
		public void LoadCSVParamsFillsByHeaderNameAndShortRowsFillLeadingFields()
		{
			string d = TestDir.Make();
			string f = TestDir.Write(d, "ColumnInfo.csv", "VMSUtilType,ColName,Count", "Int,age,12", "String,name");
			// Fields are matched by header name, not by position. A row missing trailing cells
			// leaves those fields empty.
			ColumnInfo[] cis = (ColumnInfo[])new ParamLoader().LoadCSVParams(f, "VMSToolLib.Param.ColumnInfo");
			Assert.Equal(2, cis.Length);
			Assert.Equal("age", cis[0].ColName);
			Assert.Equal("12", cis[0].Count);
			Assert.Equal("name", cis[1].ColName);
			Assert.Equal("", cis[1].Count);
		}

		[Fact]
		public void TemplateIsExpandedFromCallerParamThenBaseParamThenSystem()
		{
			// The order CallVMS hands to the engine: caller param, VMSCmdBaseParam, VMSToolSystem.
			string d = TestDir.Make();
			string tmpl = TestDir.Write(d, "Startup.vms", "in=%InputFile% name=%AnalyzeName% lib=%VMSToolLib% node=%Node% keep=%Nothing%");
			Hashtable param = new Hashtable();
			param["InputFile"] = "a/input1.csv";
			param["Node"] = "fromParam";
			VMSToolSystem sys = new VMSToolSystem();
			sys.VMSToolLib = "/lib";
			// Lookups go through the list in order: param's Node wins over the base param,
			// AnalyzeName comes from VMSCmdBaseParam, and VMSToolLib from the system.
			object[] all = new object[] { param, new VMSCmdBaseParam("Startup", "/prj", "node0001"), sys };
			string outf = Path.Combine(d, "out.vms");
			Assert.True(new ParamExpander().ExpandFile(tmpl, all, outf));
			// The unresolved %Nothing% stays as written.
			Assert.Equal("in=a/input1.csv name=Startup lib=/lib node=fromParam keep=%Nothing%", TestDir.Read(outf)[0]);
			// A missing template gives false.
			Assert.False(new ParamExpander().ExpandFile(Path.Combine(d, "none.vms"), all, outf));
		}

		[Fact]
		public void ValueFinderReadsKeyValueStringsAndFirstArrayHit()
		{
			ValueFinder vf = new ValueFinder();
			// The key must match exactly, and the value ends at the next comma.
			Assert.Equal("ff", vf.Find("FFF", "FFF=ff,Bbb=xxx"));
			// Because the split is at commas, f(x,y) yields only f(x.
			Assert.Equal("f(x", vf.Find("a", "a=f(x,y)"));
			// The null entry is skipped and the first b wins.
			Assert.Equal("2", vf.Find("b", new object[] { null, "a=1", "b=2", "b=3" }));
			// No match gives null.
			Assert.Null(vf.Find("z", new object[] { "a=1" }));
		}

		static ColumnInfo Col(string name, string count)
		{
			ColumnInfo ci = new ColumnInfo();
			ci.ColName = name;
			ci.Count = count;
			return ci;
		}

		static string[] Names(string f)
		{
			ColumnInfo[] cis = (ColumnInfo[])new ParamLoader().LoadCSVParams(f, "VMSToolLib.Param.ColumnInfo");
			string[] r = new string[cis.Length];
			for (int i = 0; i < r.Length; i++) r[i] = cis[i].ColName + ":" + cis[i].Count;
			return r;
		}

		[Fact]
		public void CSVFilesAreWrittenAppendedByKeyAndUnshifted()
		{
			string d = TestDir.Make();
			string f = Path.Combine(d, "ColumnInfo.csv");
			Assert.True(CSVParamFunc.AppendCSVFile(new ColumnInfo[] { Col("a", "1"), Col("b", "2") }, f, "ColName"));
			// A new file is written with the full ColumnInfo header.
			Assert.StartsWith("ColName,ColFileName,", TestDir.Read(f)[0]);
			// With a key column, b's row is replaced where it stands and c is appended.
			Assert.True(CSVParamFunc.AppendCSVFile(new ColumnInfo[] { Col("b", "20"), Col("c", "3") }, f, "ColName"));
			Assert.Equal(new[] { "a:1", "b:20", "c:3" }, Names(f));
			// Unshift with a key moves the updated c to the top.
			Assert.True(CSVParamFunc.UnshiftCSVFile(new ColumnInfo[] { Col("c", "30") }, f, "ColName"));
			Assert.Equal(new[] { "c:30", "a:1", "b:20" }, Names(f));
			// Without a key, rows are added even though a already exists.
			Assert.True(CSVParamFunc.UnshiftCSVFile(new ColumnInfo[] { Col("a", "9") }, f));
			Assert.True(CSVParamFunc.AppendCSVFile(new ColumnInfo[] { Col("a", "8") }, f));
			Assert.Equal(new[] { "a:9", "c:30", "a:1", "b:20", "a:8" }, Names(f));
			// A null array gives false.
			Assert.False(CSVParamFunc.AppendCSVFile(null, f, "ColName"));
		}
	}
}
