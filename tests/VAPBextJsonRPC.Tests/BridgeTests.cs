/*
 * Tests RequestHandler, the WebSocket bridge between a GUI and the host clsStart, in two ways. The
 * in-process tests share one started handler: a WebSocket client sends a method call, then the
 * test checks the JSON reply and the host's call log. Paths that end the process run
 * BridgeHost.exe as a child process with its temp folder redirected and the GUI requests passed as
 * arguments. Those tests check the child's combined console output, the written .ifo file and a
 * zero exit code.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using prjBextActiveX;
using VAP.Bext.JsonRPC;
using WebSocket4Net;
using Xunit;

namespace VAPBextJsonRPC.Tests
{
	public class BridgeTests
	{
		// one RequestHandler a process (its state is static); its finalizer would call Exit
		static readonly clsStart Host = new clsStart();
		static readonly RequestHandler Handler = new RequestHandler();

		static BridgeTests()
		{
			// Runs once per process before any test; Start then wires the shared handler to Host
			// for all the in-process tests.
			GC.SuppressFinalize(Handler);
			Handler.Start(Host);
		}

		[Fact]
		public void Start_ServesGuiMethodCallThroughHost()
		{
			// The handler listens on loopback, and its port is read back to build the client URL.
			Assert.Equal("127.0.0.1", Handler.GetLocalIP());
			string reply = null;
			ManualResetEventSlim replied = new ManualResetEventSlim(false);
			WebSocket gui = new WebSocket("ws://127.0.0.1:" + Handler.GetLocalPort() + "/websocket", "basic", WebSocketVersion.None);
			// The request is sent only once the socket opens. The reply is the method's return
			// value, serialized as a JSON string.
			gui.Opened += (s, e) => gui.Send("{\"method_name\":\"Echo\",\"method_args\":[\"abc\",42]}");
			gui.MessageReceived += (s, e) => { reply = e.Message; replied.Set(); };
			gui.Open();
			// Waits up to 10 seconds, so a missing reply fails the test instead of hanging it.
			Assert.True(replied.Wait(10000), "no reply");
			gui.Close();
			Assert.Equal("\"Echo(abc,42)\"", reply);
			Assert.Contains("CallActiveXMethod Echo(abc,42)", Host.Calls);
		}

		[Fact]
		public void PrtMessage_ForwardsToHost()
		{
			RequestHandler.PrtMessage("メッセージ");
			Assert.Contains("PrtMessage メッセージ", Host.Calls);
		}

		// the paths below end the process: the BridgeHost example runs them in a child process
		[Fact]
		public void Show_ReachesGui_GuiCallsHost_RunWritesIfoAndCallsBextRun()
		{
			string temp = NewTempDir();
			string output = RunBridgeHost(temp);
			Assert.Contains("GUI received: {\"method_name\":\"Show\",\"callback_ip\":\"127.0.0.1\",\"callback_port\":", output);
			// Show lists each input file with its row and column counts, column names and type
			// codes, and gives the ifo path under the redirected temp folder.
			Assert.Contains("\"icon_name\":\"BridgeHost\",\"ifo_filename\":\"" + temp + "/BridgeHost.ifo\",\"input_files\":[{\"filename\":\"table.csv\","
				+ "\"fileargname\":\"input1\",\"rownum\":3,\"colnum\":2,\"colnames\":[\"name\",\"price\"],\"coltypes\":[1,2]}]}", output);
			Assert.Contains("host: CallActiveXMethod Echo(abc,42)", output);
			Assert.Contains("GUI got reply: \"Echo(abc,42)\"", output);
			Assert.Contains("GUI received: {\"method_name\":\"Status\",\"method_args\":[\"called Echo\"]}", output); // Proxy.Call
			Assert.Contains("host: BextRun", output);
			// Code page 932 is Shift_JIS. The run writes a [VAP] section with one key.
			Assert.Equal(new[] { "[VAP]", "出力=あいう" }, File.ReadAllLines(Path.Combine(temp, "BridgeHost.ifo"), Encoding.GetEncoding(932)));
		}

		[Fact]
		public void GuiExit_CallsBextExitAndEndsProcess()
		{
			// An Exit request ends the session without BextRun and without any host message.
			string output = RunBridgeHost(NewTempDir(), "{\"method_name\":\"Exit\"}");
			Assert.Contains("host: BextExit", output);
			Assert.DoesNotContain("host: BextRun", output);
			Assert.DoesNotContain("host: PrtMessage", output);
		}

		[Fact]
		public void GuiExitWithDelFile_DeletesFileThenExits()
		{
			string temp = NewTempDir();
			string file = Path.Combine(temp, "result.csv");
			File.WriteAllText(file, "a,b");
			// JsonConvert builds the request so the backslashes in the file path are escaped
			// inside the JSON.
			string output = RunBridgeHost(temp, JsonConvert.SerializeObject(new { method_name = "ExitWithDelFile", method_args = new[] { file } }));
			Assert.False(File.Exists(file));
			Assert.Contains("host: BextExit", output);
		}

		[Fact]
		public void GuiSendsBadJson_HostToldThenExit()
		{
			// A body that isn't JSON is reported to the host with the raw text quoted, and then
			// the bridge exits.
			string output = RunBridgeHost(NewTempDir(), "not json");
			Assert.Contains("host: PrtMessage GUIから要求された処理を実行できませんでした。", output);
			Assert.Contains("：not json）", output);
			Assert.Contains("host: BextExit", output);
		}

		[Fact]
		public void NoPortFile_HostToldThenExit()
		{
			string temp = NewTempDir();
			File.WriteAllText(Path.Combine(temp, "VAPFramework"), ""); // the GUI stand-in can't write its port file
			string output = RunBridgeHost(temp);
			Assert.Contains("host: PrtMessage GUIに接続できませんでした。VAPを再起動してください。（GUIポート番号が特定できません）", output);
			Assert.Contains("host: BextExit", output);
			Assert.DoesNotContain("GUI received", output);
		}

		static string NewTempDir()
		{
			return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "VAPBextJsonRPC.Tests", Guid.NewGuid().ToString("N"))).FullName;
		}

		// runs BridgeHost with %temp% = temp and checks that it ended through RequestHandler.Exit (exit code 0);
		// guiRequests: what the GUI stand-in sends after Show
		static string RunBridgeHost(string temp, params string[] guiRequests)
		{
			ProcessStartInfo info = new ProcessStartInfo(Path.Combine(Path.GetDirectoryName(typeof(BridgeTests).Assembly.Location), "BridgeHost.exe"));
			// Each request becomes one quoted argument, with backslashes and quotes escaped.
			foreach (string arg in guiRequests) info.Arguments += " \"" + arg.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";
			info.UseShellExecute = false;
			info.RedirectStandardOutput = info.RedirectStandardError = true;
			info.StandardOutputEncoding = info.StandardErrorEncoding = Encoding.UTF8;
			// Redirecting temp makes the child write its files under this test's folder.
			info.EnvironmentVariables["temp"] = temp;
			StringBuilder output = new StringBuilder();
			// Each redirected stream ends with a null Data event, so two signals mean both streams
			// have closed.
			CountdownEvent streamsClosed = new CountdownEvent(2);
			DataReceivedEventHandler read = (s, e) => { if (e.Data == null) streamsClosed.Signal(); else lock (output) output.AppendLine(e.Data); };
			Process process = Process.Start(info); // not disposed: the GUI stand-in may still write to its streams
			process.OutputDataReceived += read;
			process.ErrorDataReceived += read;
			process.BeginOutputReadLine();
			process.BeginErrorReadLine();
			// Kills the child after a minute; the exit-code assert then fails instead of the test
			// hanging.
			if (!process.WaitForExit(60000)) process.Kill();
			process.WaitForExit(5000);
			streamsClosed.Wait(5000); // the GUI stand-in shares the streams and may end a little later
			lock (output)
			{
				Assert.True(process.ExitCode == 0, "exit code " + process.ExitCode + "\n" + output);
				return output.ToString();
			}
		}
	}
}
