// Example: does the ActiveX host's part with the stand-ins: starts the GUI stand-in and the callback server, then shows the GUI for a table.
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;
using prjBextActiveX;
using VAP.Bext.JsonRPC;

namespace BridgeHost
{
	// the host answers the GUI's method calls (telling the GUI through Proxy.Call) and reads the ifo file on BextRun
	class Host : clsStart
	{
		public Proxy Proxy;
		public string IfoFileName;

		public override object CallActiveXMethod(string name, object[] args)
		{
			Proxy.Call("Status", "called " + name);
			return base.CallActiveXMethod(name, args);
		}

		public override void BextRun()
		{
			base.BextRun();
			Console.WriteLine("ifo file " + IfoFileName + ":");
			Console.Write(File.ReadAllText(IfoFileName, Encoding.GetEncoding(932)));
		}
	}

	class Program
	{
		// args: the requests (JSON) that the GUI stand-in sends after Show; none: a method call, then Run
		static void Main(string[] args)
		{
			string temp = Environment.ExpandEnvironmentVariables("%temp%");
			string portFile = Path.Combine(temp, "VAPFramework", "gv3server.port.txt");
			if (File.Exists(portFile)) File.Delete(portFile);
			ProcessStartInfo info = new ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GuiServer.exe"));
			foreach (string arg in args) info.Arguments += " \"" + arg.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";
			info.UseShellExecute = false;
			Process gui = Process.Start(info);
			while (!File.Exists(portFile) && !gui.HasExited) Thread.Sleep(50);

			Host host = new Host();
			host.IfoFileName = Path.Combine(temp, "BridgeHost.ifo");
			RequestHandler handler = new RequestHandler();
			GC.SuppressFinalize(handler); // under Mono its finalizer runs at exit too, and its Exit there stalls the exit for 40 s
			handler.Start(host);
			host.Proxy = new Proxy();
			GC.SuppressFinalize(host.Proxy);
			host.Proxy.Init(handler.GetLocalIP(), handler.GetLocalPort());
			host.Proxy.Show("BridgeHost", host.IfoFileName, new[] { "table.csv" }, new[] { "input1" }, new[] { 3 }, new[] { 2 },
				new object[] { new[] { "name", "price" } }, new object[] { new short[] { 1, 2 } });
			Console.WriteLine("Show returned");
			Thread.Sleep(Timeout.Infinite); // the process ends in RequestHandler.Exit
		}
	}
}
