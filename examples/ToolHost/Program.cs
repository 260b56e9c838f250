using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Text;
using VMSToolLib;
using VMSToolLib.Param;
using VMSToolLib.Sys;
using VMSToolLib.Util;

namespace ToolHost
{
	/// <summary>
	/// The host's part for VMSToolLib on a CSV table or a data sheet: session start, column analysis,
	/// a bar graph's tally of one column and a cross table of two, the column panel, the final script
	/// and the session end. Usage: ToolHost.exe [--dialog] [table.csv or table.vdt [X column [Y column]]]
	/// --dialog (on a .vdt) opens the sort and fill-in dialog on X and tallies X again after it.
	/// </summary>
	class Program
	{
		static int Main(string[] args)
		{
			string here = AppDomain.CurrentDomain.BaseDirectory;
			bool dialog = args.Length > 0 && args[0] == "--dialog";
			if (dialog) args = args.Skip(1).ToArray();
			string table = Path.GetFullPath(args.Length > 0 ? args[0] : Path.Combine(here, "sample.csv"));
			// A data sheet (.vdt, stubs/VDT.md) is analysed through the VDT jobs.
			bool vdt = table.EndsWith(".vdt");
			string work = Path.Combine(Path.GetTempPath(), "ToolHost");
			Directory.CreateDirectory(work);

			VMSToolSystem sys = VMSToolSystem.GetVMSToolSystem();
			sys.VMSToolLib = here;
			sys.VMSSystemCmd = here;
			sys.VMSToolWorkDirectory = work;
			sys.VMSToolProjectDirectory = Path.Combine(work, "vmstool");
			sys.VMSToolInfoDirectory = Path.Combine(sys.VMSToolProjectDirectory, "info");
			sys.VMSToolIfoFile = Path.Combine(work, "result.ifo");
			sys.VMSToolInputVdtFile = vdt ? table : Path.Combine(work, "input.vdt");
			File.WriteAllText(sys.VMSToolIfoFile, table + "\n");

			Check("VMSCOMInitialize", VMSToolAPIX.VMSCOMInitialize(sys, true));
			string outdir = Path.Combine(sys.VMSToolProjectDirectory, sys.VMSToolStartNode);
			VMSToolTinyController vtc = new VMSToolTinyController();
			if (vdt) {
				int fcol;
				Check("VMSInputAnalyzeVDT1", VMSToolAPIX.VMSInputAnalyzeVDT1(sys, vtc, out fcol));
				Check("SetupVDTAll", VMSToolAPIX.SetupVDTAll(sys, vtc));
			} else {
				File.Copy(table, Path.Combine(outdir, "input.csv"), true);
				Check("VMSInputAnalyze1", VMSToolAPIX.VMSInputAnalyze1(sys));
			}
			vtc.sys = sys;
			vtc.prjdir = sys.VMSToolProjectDirectory;
			vtc.node = sys.VMSToolStartNode;
			vtc.infodir = sys.VMSToolInfoDirectory;
			Check("InitializeSystem", vtc.InitializeSystem());
			Check("Startup", vtc.Startup());
			Console.WriteLine("== column types");
			foreach (ColumnInfo ci in vtc.AnaDataColumns) {
				if (ci.Origin == "1") Console.WriteLine(ci.ColName + "\t" + vtc.typeh[ci.VMSUtilType] + " (" + ci.VMSUtilType + ")");
			}

			string x = args.Length > 1 ? args[1] : vtc.AnaDataColumns[1].ColName;
			string y = args.Length > 2 ? args[2] : vtc.AnaDataColumns[2].ColName;
			Check("LoadInput", vdt ? vtc.LoadInputVDT(x, y) : vtc.LoadInput(x, y));
			MakeData(vtc, x, "");
			MakeData(vtc, x, y);
			if (dialog) {
				Check("SortCompToolBar_ButtonClick " + x, SortCompDialog.Open(vtc, x));
				MakeData(vtc, x, "");
			}
			Check("MakeOutColInfo", vtc.MakeOutColInfo("input", "graph") ? 0 : 1);

			// The host keeps its input as a data sheet and records what the graph used.
			Hashtable conv = new Hashtable();
			conv["InputCsvFile"] = Func.ToVMSPath(table);
			conv["OutputVdtFile"] = Func.ToVMSPath(sys.VMSToolInputVdtFile);
			if (!vdt) Check("CallVMS Csv2Vdt2", VMSToolAPIX.CallVMS(sys, "Csv2Vdt2", conv));
			File.WriteAllLines(Path.Combine(sys.VMSToolInfoDirectory, "vmsoutput.txt"),
				new string[] { sys.VMSToolInputVdtFile, vtc.useddata });
			string final = VMSToolAPIX.VMSFinalScript(sys);
			Console.WriteLine("== " + final);
			Console.Write(File.ReadAllText(final, Encoding.Default));

			Check("VMSCOMFinalize", VMSToolAPIX.VMSCOMFinalize(sys, true));
			Console.WriteLine("== saved " + Path.Combine(work, "result.vs2.$$$.ifo"));
			return 0;
		}

		static void MakeData(VMSToolTinyController vtc, string x, string y)
		{
			Hashtable cmdinfo = new Hashtable();
			Hashtable resulth = new Hashtable();
			cmdinfo["SumupX"] = x;
			cmdinfo["SumupY"] = y;
			cmdinfo["GraphType"] = "bar";
			cmdinfo["MakeInput"] = "1";
			vtc.MakeData(cmdinfo, resulth);
			Check("MakeData bar " + x + (y != "" ? " x " + y : ""), int.Parse((string)resulth["Return"]));
			Console.Write(File.ReadAllText((string)resulth["OutputCSVFile"], Encoding.Default));
		}

		static void Check(string step, int rc)
		{
			Console.WriteLine("== " + step + ": " + rc);
			if (rc != 0) {
				Environment.Exit(rc);
			}
		}
	}
}
