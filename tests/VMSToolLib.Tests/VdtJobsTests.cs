/*
 * Tests the VDT path from a raw input file to per-column split files, column types and the message
 * pipe. Session gives each test a new temporary work folder and a configured system with node0001
 * as its start node. Analysis writes ColumnInfo.csv, input_rc.csv, InputFileInfo.csv and
 * VMSSplit/input-<column>.vdt under that node, and setup then reads those splits to set each
 * column's VMSUtilType, so analysis has to come first. The helpers read the node files back for
 * the asserts. The class implements IStatusChecker with an empty SendStatus so it can be passed as
 * the status receiver.
 */
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using VMSToolLib.Cmd;
using VMSToolLib.Param;
using VMSToolLib.Sys;
using VMSToolLib.Util;
using Xunit;

namespace VMSToolLib.Tests
{
	// The VDT jobs (native stand-ins stubs/VDTLibvc0 and stubs/kernel32, engine stand-in stubs/vmsScript) and the message pipe.
	public class VdtJobsTests : IStatusChecker
	{
		// 5 rows: 店舗 3 values, 売上 int, 日付 date text, 回 number in text.
		const string Input = "VDTSTUB\n店舗,売上,日付,回\n1,2,1,1\n新宿,120,2009/01/05,第1回\n渋谷,45,2009/01/06,第2回\n"
			+ "新宿,120,2009/01/13,第10回\n池袋,80,2009/02/02,第3回\n渋谷,15,2009/02/10,第1回\n";

		/// <summary>
		/// Status lines are dropped; the tests check only return codes and files.
		/// </summary>
		public void SendStatus(string msg1line)
		{
		}

		// A fresh session on a VDT input (the stand-ins' format, stubs/VDT.md).
		internal static VMSToolSystem Session(string input)
		{
			// The library and command paths point at the test output folder, while everything the
			// session writes goes under a new temporary folder, so tests do not share files.
			string here = AppDomain.CurrentDomain.BaseDirectory;
			string work = TestDir.Make();
			VMSToolSystem sys = VMSToolSystem.GetVMSToolSystem();
			sys.VMSToolLib = here;
			sys.VMSSystemCmd = here;
			sys.VMSSystemUserRoot = work;
			sys.VMSToolWorkDirectory = work;
			sys.VMSToolProjectDirectory = Path.Combine(work, "vmstool");
			sys.VMSToolInfoDirectory = Path.Combine(sys.VMSToolProjectDirectory, "info");
			sys.VMSToolIfoFile = TestDir.Write(work, "t.ifo", "ifo");
			sys.VMSToolVisualDataFile = "";
			sys.VMSToolInputVdtFile = Path.Combine(work, "input.vdt");
			File.WriteAllText(sys.VMSToolInputVdtFile, input);
			// The loaded parameter sets the start node that Node builds paths from, and it has to
			// load before COM initialisation.
			Assert.True(sys.LoadVMSParam(TestDir.Write(work, "vms.txt", "VMSToolStartNode=node0001")));
			Assert.Equal(0, VMSToolAPIX.VMSCOMInitialize(sys, false));
			return sys;
		}

		/// <summary>
		/// names may hold several parts, e.g. "VMSSplit", "input-売上.vdt", which are joined below
		/// the start node folder.
		/// </summary>
		static string Node(VMSToolSystem sys, params string[] names)
		{
			return Path.Combine(Path.Combine(sys.VMSToolProjectDirectory, sys.VMSToolStartNode), Path.Combine(names));
		}

		static ColumnInfo[] ColumnInfos(VMSToolSystem sys)
		{
			return (ColumnInfo[])new ParamLoader().LoadCSVParams(Node(sys, "ColumnInfo.csv"), "VMSToolLib.Param.ColumnInfo");
		}

		static ColumnInfo Column(VMSToolSystem sys, string name)
		{
			// If a name occurs on several rows, the last row wins.
			return ColumnInfos(sys).Last(ci => ci.ColName == name);
		}

		static string[] VdtLines(string file)
		{
			// Drops the file's first line. What remains starts with the column name and a number
			// line, then holds one value per input row, e.g. Index, 2, 1…5.
			return File.ReadAllLines(file).Skip(1).ToArray();
		}

		[Fact]
		public void InputAnalyzeVdtWritesColumnInfoAndSplitsEveryColumn()
		{
			VMSToolSystem sys = Session(Input);
			int fcol;
			Assert.Equal(0, VMSToolAPIX.VMSInputAnalyzeVDT1(sys, this, out fcol));
			// 店舗 has the fewest distinct strings (3): ColumnInfo row 1.
			Assert.Equal(1, fcol);
			Assert.Equal(new[] { "Index:int", "店舗:str", "売上:int", "日付:str", "回:str" },
				ColumnInfos(sys).Select(ci => ci.ColName + ":" + ci.VMSType).ToArray());
			Assert.Equal("Row,Column,LastWriteTime", TestDir.Read(Node(sys, "input_rc.csv"))[0]);
			// 5 data rows and the 4 sheet columns; Index is not counted here.
			Assert.StartsWith("5,4,", TestDir.Read(Node(sys, "input_rc.csv"))[1]);
			InputFileInfo ii = (InputFileInfo)new ParamLoader().LoadCSVParams(Node(sys, "InputFileInfo.csv"), "VMSToolLib.Param.InputFileInfo").GetValue(0);
			Assert.Equal("5", ii.ContentsLength);
			Assert.Equal(new[] { "Index", "2", "1", "2", "3", "4", "5" }, VdtLines(Node(sys, "VMSSplit", "input-Index.vdt")));
			Assert.Equal(new[] { "売上", "2", "120", "45", "120", "80", "15" }, VdtLines(Node(sys, "VMSSplit", "input-売上.vdt")));
			Assert.True(File.Exists(Node(sys, "VMSSplit", "input-回.vdt")));
			// A file that is no data sheet gives no column info.
			File.WriteAllText(sys.VMSToolInputVdtFile, "no sheet\n");
			// A file with no sheet makes analysis return 1 instead of 0.
			Assert.Equal(1, VMSToolAPIX.VMSInputAnalyzeVDT1(sys, this, out fcol));
		}

		[Fact]
		public void SetupVdtJudgesEachColumnFromItsSplit()
		{
			VMSToolSystem sys = Session(Input);
			int fcol;
			Assert.Equal(0, VMSToolAPIX.VMSInputAnalyzeVDT1(sys, this, out fcol));
			Assert.Equal(0, VMSToolAPIX.SetupVDTAll(sys, this));
			Assert.Equal("String", Column(sys, "店舗").VMSUtilType);
			Assert.Equal("Int", Column(sys, "売上").VMSUtilType);
			Assert.Equal("Date", Column(sys, "日付").VMSUtilType);
			Assert.Equal("IntStrNA", Column(sys, "回").VMSUtilType);
			// Skip(2) drops the name and number lines, leaving the digits taken from 第1回, 第2回,
			// 第10回, 第3回 and 第1回.
			Assert.Equal(new[] { "1", "2", "10", "3", "1" }, VdtLines(Node(sys, "VMSSplit", "input-回-numeric.vdt")).Skip(2).ToArray());
			// A split that is gone is made again from its own column.
			File.Delete(Node(sys, "VMSSplit", "input-売上.vdt"));
			// Deleting a split and running setup on that one column writes the file again with the
			// same contents. An unknown column name returns 3.
			Assert.Equal(0, VMSToolAPIX.SetupVDT(sys, "売上", "0", this));
			Assert.Equal(new[] { "売上", "2", "120", "45", "120", "80", "15" }, VdtLines(Node(sys, "VMSSplit", "input-売上.vdt")));
			// A date sub-column comes from the date column's split.
			Assert.Equal(0, VMSToolAPIX.SetupVDT(sys, "日付.年", "0", this));
			// Each date is in 2009, so the year split holds 2009 five times and its Count is "1".
			Assert.Equal(new[] { "日付.年", "1", "2009", "2009", "2009", "2009", "2009" }, VdtLines(Node(sys, "VMSSplit", "input-日付.年.vdt")));
			Assert.Equal("1", Column(sys, "日付.年").Count);
			Assert.Equal(3, VMSToolAPIX.SetupVDT(sys, "no such column", "0", this));
		}

		[Fact]
		public void StartupVdtRecordsTheInputOnlyWhenItChanged()
		{
			VMSToolSystem sys = Session(Input);
			bool update;
			// The first startup reports an update and records the input file's size, with the CSV
			// size as "0", plus each column's type. A second call on the same file reports none,
			// and appending a row changes the size, so the call after that reports one again.
			Assert.Equal(0, VMSToolAPIX.VMSStartupVDT(sys, this, out update));
			Assert.True(update);
			Hashtable size = (Hashtable)new ParamLoader().LoadCSVParams(Node(sys, "input_size.csv"), "System.Collections.Hashtable").GetValue(0);
			Assert.Equal(new FileInfo(sys.VMSToolInputVdtFile).Length.ToString(), size["InputVdtFileSize"]);
			Assert.Equal("0", size["InputCSVFileSize"]);
			Assert.Equal(new[] { "Title,TypeName", "店舗,str", "売上,int", "日付,str", "回,str" }, TestDir.Read(Node(sys, "input_type.csv")));
			Assert.False(File.Exists(Node(sys, "input.csv")));
			Assert.Equal(0, VMSToolAPIX.VMSStartupVDT(sys, this, out update));
			Assert.False(update);
			File.AppendAllText(sys.VMSToolInputVdtFile, "新宿,1,2009/03/01,第4回\n");
			Assert.Equal(0, VMSToolAPIX.VMSStartupVDT(sys, this, out update));
			Assert.True(update);
		}

		[Fact]
		public void ControllerLoadsVdtColumnsAndCombinesThem()
		{
			VMSToolSystem sys = Session(Input);
			int fcol;
			Assert.Equal(0, VMSToolAPIX.VMSInputAnalyzeVDT1(sys, this, out fcol));
			Assert.Equal(0, VMSToolAPIX.SetupVDTAll(sys, this));
			VMSToolTinyController vtc = EngineJobsTests.Controller(sys);
			// The sub-column is the 日付 column whose Origin is not "1".
			ColumnInfo sub = vtc.AnaDataColumns.First(ci => ci.Attr == "日付" && ci.Origin != "1");
			// Column names are comma-separated. Loading writes the sub-column's split and a .hist
			// split for 売上.
			Assert.Equal(0, vtc.LoadInputVDT("売上," + sub.ColName, ""));
			Assert.True(File.Exists(Node(sys, "VMSSplit", "input-" + sub.ColFileName + ".vdt")));
			Assert.True(File.Exists(Node(sys, "VMSSplit", "input-売上.hist.vdt")));
			string combi = Node(sys, "VMSSplit", "input-回-店舗.vdt");
			// Row values of the two columns are joined with "-" under the header 回-店舗, e.g. the
			// first two rows give 第1回-新宿 and 第2回-渋谷.
			Assert.True(vtc.MakeCombinationInputVDT(new[] { 1, 4 }, new[] { "", "" }, vtc.AnaDataColumns, combi));
			Assert.Equal(new[] { "回-店舗", "1", "第1回-新宿", "第2回-渋谷" }, VdtLines(combi).Take(4).ToArray());
		}

		[Fact]
		public void ColumnJudgeReadsTheSheetAndJudgesOneColumn()
		{
			string dir = TestDir.Make();
			string input = Path.Combine(dir, "input.vdt");
			File.WriteAllText(input, Input);
			VDTColumnJudge cj = new VDTColumnJudge();
			int fc;
			// Index comes first in the result, and fc is 0 here. A missing input file gives null
			// with fc set to -1.
			ColumnInfo[] cis = cj.MakeVDTInfo(dir, input, Path.Combine(dir, "index.vdt"), null, null, null, out fc);
			Assert.Equal(new[] { "Index", "店舗", "売上", "日付", "回" }, cis.Select(ci => ci.ColName).ToArray());
			Assert.Equal(0, fc);
			Assert.Null(cj.MakeVDTInfo(dir, Path.Combine(dir, "none.vdt"), Path.Combine(dir, "index.vdt"), null, null, null, out fc));
			Assert.Equal(-1, fc);

			int[] m0p, pat, len, num;
			File.WriteAllText(input, "VDTSTUB\n率\n3\n0.5\n-1.25\n0\n");
			// m0p holds each value's sign: 0.5 gives 1, -1.25 gives -1 and 0 gives 0. No string
			// patterns are returned.
			ColumnInfo ci1 = cj.SetupVDT1(dir, input, new ColumnInfo(), out m0p, out pat, out len, out num);
			Assert.Equal("DblNA", ci1.VMSUtilType);
			Assert.Equal(new[] { 1, -1, 0 }, m0p);
			Assert.Null(pat);
			File.WriteAllText(input, "VDTSTUB\n性別\n1\n男\nNA\n女性\n男\n");
			ColumnInfo old = new ColumnInfo();
			old.VMSType = "str";
			old.VMSTypeNum = "1";
			// len holds each value's length: 男 1, NA 2, 女性 2, 男 1. The NA row gets the StrNA
			// pattern, and Count is 3.
			ci1 = cj.SetupVDT1(dir, input, old, out m0p, out pat, out len, out num);
			Assert.Equal("String", ci1.VMSUtilType);
			Assert.Equal("3", ci1.Count);
			Assert.Equal(new[] { 1, 2, 2, 1 }, len);
			Assert.Equal(StrPat.StrNA, pat[1]);
			Assert.Null(m0p);
			// Repeated numbers of one length, as the CSV path judges them.
			File.WriteAllText(input, "VDTSTUB\n番号\n1\n101\n102\n101\n");
			Assert.Equal("ID", cj.SetupVDT1(dir, input, old, out m0p, out pat, out len, out num).VMSUtilType);
		}

		// A client's end of a pipe of the kernel32 stand-in: the Unix socket /tmp/<name>.pipe.
		class PipeEndPoint : EndPoint
		{
			/// <summary>
			/// Keeps the socket file path that Serialize writes into the address.
			/// </summary>
			string m_path;

			public PipeEndPoint(string name)
			{
				m_path = "/tmp/" + name + ".pipe";
			}

			public override AddressFamily AddressFamily
			{
				get { return AddressFamily.Unix; }
			}

			public override SocketAddress Serialize()
			{
				byte[] b = Encoding.UTF8.GetBytes(m_path);
				// The size covers the two family bytes that the SocketAddress constructor fills,
				// the path from offset 2, and one zero byte to end the path.
				SocketAddress sa = new SocketAddress(AddressFamily.Unix, b.Length + 3);
				for (int i = 0; i < b.Length; i++) sa[i + 2] = b[i];
				return sa;
			}

			public override EndPoint Create(SocketAddress sa)
			{
				// Returns the same instance, since the tests only connect through it.
				return this;
			}
		}

		[Fact]
		public void PipeServerHandsOnEachClientsMessage()
		{
			// A random name keeps separate runs from sharing a socket file.
			string name = "vmstest" + Guid.NewGuid().ToString("N").Substring(0, 8);
			MsgPipeServer server = new MsgPipeServer(@"\\.\pipe\" + name);
			// Synchronized, since PipeEvent fires on the server's thread.
			ArrayList got = ArrayList.Synchronized(new ArrayList());
			string error = null;
			server.PipeEvent += delegate(object sender, MsgPipeServerEventArgs e) { got.Add(e.Message); };
			server.PipeError += delegate(object sender, MsgPipeServerEventArgs e) { error = e.Message; };
			Thread t = new Thread(server.Start);
			t.IsBackground = true;
			t.Start();
			// The long message's double-byte characters straddle the 4096-byte reads.
			string longmsg = "x" + string.Concat(Enumerable.Repeat("解析が終了しました", 334));
			foreach (string msg in new[] { longmsg, "second" }) {
				using (Socket so = new Socket(AddressFamily.Unix, SocketType.Stream, ProtocolType.Unspecified)) {
					// Waits up to 5 seconds for the server to create the socket file.
					for (int i = 0; !File.Exists("/tmp/" + name + ".pipe") && i < 50; i++) Thread.Sleep(100);
					so.Connect(new PipeEndPoint(name));
					so.Send(Encoding.GetEncoding(932).GetBytes(msg));
				}
			}
			for (int i = 0; got.Count < 2 && i < 50; i++) Thread.Sleep(100);
			// Arrival order is not fixed, so the messages are sorted before the compare.
			got.Sort();
			Assert.Equal(new[] { "second", longmsg }, got.ToArray());
			// A client closing its end is the normal end of its message, no error.
			Assert.Null(error);
			// Disconnecting the instance that waits for the next client ends Start through PipeError.
			Thread.Sleep(200);
			// Disconnects the pipe instance waiting for a third client, which makes Start report
			// "err connect…" through PipeError and return within the 5-second join.
			Win32API.DisconnectNamedPipe(server.m_w32pipe);
			Assert.True(t.Join(5000));
			Assert.StartsWith("err connect", error);
		}
	}
}
