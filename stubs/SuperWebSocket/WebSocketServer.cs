// Stand-in for SuperWebSocket's server: a small RFC 6455 WebSocket server over TcpListener, with only the members the bridge calls.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using SuperSocket.SocketBase;

namespace SuperWebSocket
{
	public class WebSocketServer
	{
		private TcpListener m_listener;

		public ServerState State { get; private set; }
		public event SessionHandler<WebSocketSession, string> NewMessageReceived;
		public event SessionHandler<WebSocketSession, CloseReason> SessionClosed;

		/// <summary>
		/// The factory, filter, logging and loader arguments are ignored in this stub, unlike
		/// SuperWebSocket's Setup, which uses them to build the server; here Setup only creates the
		/// listener and returns true.
		/// </summary>
		public bool Setup(string ip, int port, object socketServerFactory = null, object receiveFilterFactory = null,
			object logFactory = null, object connectionFilters = null, object commandLoaders = null)
		{
			m_listener = new TcpListener(IPAddress.Parse(ip), port);
			return true;
		}

		public bool Start()
		{
			try { m_listener.Start(); }
			catch (SocketException) { return false; }
			State = ServerState.Running;
			new Thread(Accept) { IsBackground = true }.Start();
			return true;
		}

		// stops accepting; the sessions end with their clients or the process
		public void Stop()
		{
			// Only the state flag changes here; the accept loop notices it on its next pass and
			// stops the listener itself. SuperSocket's Stop also closes the sessions that are
			// still open.
			State = ServerState.NotStarted;
		}

		private void Accept()
		{
			while (State == ServerState.Running)
			{
				// no blocking accept, no lock, and the listener is closed on this thread: under Mono, Stop called
				// while the process exits could otherwise wait on a thread that the exit has suspended
				TcpClient client;
				try { client = m_listener.Pending() ? m_listener.AcceptTcpClient() : null; }
				catch (Exception) { break; }
				if (client == null) { Thread.Sleep(10); continue; }
				WebSocketSession session = new WebSocketSession(client);
				new Thread(() => Serve(session)) { IsBackground = true }.Start();
			}
			m_listener.Stop();
		}

		private void Serve(WebSocketSession session)
		{
			CloseReason reason = session.Run(message => NewMessageReceived?.Invoke(session, message));
			SessionClosed?.Invoke(session, reason);
		}
	}

	public class WebSocketSession
	{
		private const string AcceptGuid = "258EAFA5-E914-47DA-95CA-C5AB0DC85B11";
		private readonly TcpClient m_client;
		private readonly Stream m_stream;
		private bool m_closeSent = false;

		public bool Connected { get; private set; }

		internal WebSocketSession(TcpClient client)
		{
			m_client = client;
			m_stream = client.GetStream();
		}

		public void Send(string message)
		{
			SendFrame(0x1, Encoding.UTF8.GetBytes(message));
		}

		// close frame, then no more sending; the socket closes when the client answers
		public void Close()
		{
			Connected = false;
			try
			{
				SendFrame(0x8, new byte[0]);
				m_client.Client.Shutdown(SocketShutdown.Send);
			}
			catch (Exception) { }
		}

		// handshake, then read frames until the close; text messages go to received
		internal CloseReason Run(Action<string> received)
		{
			try
			{
				if (!Handshake()) return CloseReason.ClientClosing;
				Connected = true;
				MemoryStream message = new MemoryStream();
				int messageOpcode = 0;
				while (true)
				{
					byte[] head = Read(2);
					int opcode = head[0] & 0x0F;
					long length = head[1] & 0x7F;
					if (length >= 126)
					{
						byte[] extended = Read(length == 126 ? 2 : 8);
						length = 0;
						foreach (byte b in extended) length = (length << 8) | b;
					}
					byte[] mask = (head[1] & 0x80) != 0 ? Read(4) : null;
					byte[] payload = Read(length);
					for (int i = 0; mask != null && i < payload.Length; i++) payload[i] ^= mask[i % 4];
					if (opcode == 0x8) break;
					if (opcode == 0x9) SendFrame(0xA, payload);
					if (opcode > 0x2) continue;
					if (opcode != 0) messageOpcode = opcode;
					message.Write(payload, 0, payload.Length);
					if ((head[0] & 0x80) == 0) continue;
					if (messageOpcode == 0x1) received(Encoding.UTF8.GetString(message.ToArray()));
					message.SetLength(0);
				}
			}
			catch (Exception) { }
			CloseReason reason = m_closeSent ? CloseReason.ServerClosing : CloseReason.ClientClosing;
			Close();
			m_client.Close();
			return reason;
		}

		private bool Handshake()
		{
			StringBuilder request = new StringBuilder();
			while (!request.ToString().EndsWith("\r\n\r\n", StringComparison.Ordinal))
			{
				int b = m_stream.ReadByte();
				if (b < 0) return false;
				request.Append((char)b);
			}
			string key = null, protocol = null;
			foreach (string line in request.ToString().Split(new[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries))
			{
				int colon = line.IndexOf(':');
				if (colon < 0) continue;
				string name = line.Substring(0, colon).Trim().ToLowerInvariant(), value = line.Substring(colon + 1).Trim();
				if (name == "sec-websocket-key") key = value;
				if (name == "sec-websocket-protocol") protocol = value.Split(',')[0].Trim();
			}
			if (key == null) return false;
			string accept = Convert.ToBase64String(SHA1.Create().ComputeHash(Encoding.ASCII.GetBytes(key + AcceptGuid)));
			byte[] response = Encoding.ASCII.GetBytes("HTTP/1.1 101 Switching Protocols\r\nUpgrade: websocket\r\nConnection: Upgrade\r\n"
				+ "Sec-WebSocket-Accept: " + accept + "\r\n" + (protocol != null ? "Sec-WebSocket-Protocol: " + protocol + "\r\n" : "") + "\r\n");
			m_stream.Write(response, 0, response.Length);
			return true;
		}

		private byte[] Read(long count)
		{
			byte[] buffer = new byte[count];
			for (int done = 0, n; done < count; done += n)
			{
				if ((n = m_stream.Read(buffer, done, (int)(count - done))) <= 0) throw new EndOfStreamException();
			}
			return buffer;
		}

		private void SendFrame(int opcode, byte[] payload)
		{
			lock (m_stream)
			{
				if (m_closeSent) return;
				m_closeSent = opcode == 0x8;
				MemoryStream frame = new MemoryStream();
				frame.WriteByte((byte)(0x80 | opcode));
				int lengthBytes = payload.Length < 126 ? 0 : payload.Length <= 0xFFFF ? 2 : 8;
				frame.WriteByte((byte)(lengthBytes == 0 ? payload.Length : lengthBytes == 2 ? 126 : 127));
				for (int i = lengthBytes - 1; i >= 0; i--) frame.WriteByte((byte)((long)payload.Length >> (8 * i)));
				frame.Write(payload, 0, payload.Length);
				m_stream.Write(frame.ToArray(), 0, (int)frame.Length);
			}
		}
	}
}
