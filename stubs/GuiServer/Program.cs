// Stand-in for the GUI program: a WebSocket server on 127.0.0.1 that writes its port file, takes Show,
// then connects back to the host's callback address and sends its requests, printing what it gets.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using SuperWebSocket;
using WebSocket4Net;

namespace GuiServer
{
	class Program
	{
		static readonly ManualResetEventSlim m_hostGone = new ManualResetEventSlim(false);
		static List<string> m_requests;

		// args: the requests (JSON) to send after Show; none: a method call, then Run
		static void Main(string[] args)
		{
			m_requests = new List<string>(args);
			TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
			probe.Start();
			int port = ((IPEndPoint)probe.LocalEndpoint).Port;
			probe.Stop();
			WebSocketServer server = new WebSocketServer();
			server.Setup("127.0.0.1", port);
			server.NewMessageReceived += OnMessage;
			server.SessionClosed += (session, reason) => m_hostGone.Set();
			server.Start();
			string dir = Path.Combine(Environment.ExpandEnvironmentVariables("%temp%"), "VAPFramework");
			string portFile = Path.Combine(dir, "gv3server.port.txt");
			Directory.CreateDirectory(dir);
			File.WriteAllText(portFile + ".tmp", port + Environment.NewLine);
			File.Delete(portFile);
			File.Move(portFile + ".tmp", portFile);
			Console.WriteLine("GUI: listening on 127.0.0.1:" + port);
			m_hostGone.Wait(30000);
			server.Stop();
		}

		static void OnMessage(WebSocketSession session, string message)
		{
			Console.WriteLine("GUI received: " + message);
			JObject request = JObject.Parse(message);
			if ((string)request["method_name"] != "Show") return;
			if (m_requests.Count == 0)
			{
				m_requests.Add("{\"method_name\":\"Echo\",\"method_args\":[\"abc\",42]}");
				m_requests.Add(JsonConvert.SerializeObject(new { method_name = "Run", ifo_filename = (string)request["ifo_filename"], ifo_contents = new[] { "[VAP]", "出力=あいう" } }));
			}
			WebSocket callback = new WebSocket(string.Format("ws://{0}:{1}/websocket", request["callback_ip"], request["callback_port"]), "basic", WebSocketVersion.None);
			callback.Opened += (s, e) => SendNext(callback);
			callback.MessageReceived += (s, e) => { Console.WriteLine("GUI got reply: " + e.Message); SendNext(callback); };
			callback.Open();
		}

		static void SendNext(WebSocket callback)
		{
			if (m_requests.Count == 0) return;
			Console.WriteLine("GUI sends: " + m_requests[0]);
			callback.Send(m_requests[0]);
			m_requests.RemoveAt(0);
		}
	}
}
