using System;
using System.Net;
using System.Net.Sockets;
using SuperWebSocket;
using SuperSocket.SocketBase;
using System.Runtime.InteropServices;

namespace VAP.Bext.JsonRPC
{
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class RequestHandleServer
    {
        private string localIP = "127.0.0.1";
        private int localPort = -1;
        private RequestHandlerBase m_requestHandler;
        /// <summary>
        /// Static, so Stop on any instance, including through a finalizer, shuts down the one
        /// shared server.
        /// </summary>
        private static WebSocketServer server = null;

        public RequestHandleServer(RequestHandlerBase requestHandler)
        {
            m_requestHandler = requestHandler;
        }

        ~RequestHandleServer()
        {
            Stop();
        }

        public string GetLocalIP()
        {
            return localIP;
        }
        public int GetLocalPort()
        {
            // The first call picks and stores a port; later calls return the same number.
            if (localPort < 0)
            {
                localPort = FindFreePort(GetLocalIP());
            }
            return localPort;
        }

        /// <summary>
        /// Binds a socket to port 0 so the OS assigns a free port, reads that number and releases
        /// the socket; the server binds to it later in Start.
        /// </summary>
        private int FindFreePort(string ip)
        {
            int port = -1;
            System.Net.Sockets.Socket sock = new System.Net.Sockets.Socket(AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp);
            sock.SetSocketOption(System.Net.Sockets.SocketOptionLevel.Socket, System.Net.Sockets.SocketOptionName.ReuseAddress, true);
            sock.Bind(new IPEndPoint(IPAddress.Parse(ip), 0));
            port = ((IPEndPoint)sock.LocalEndPoint).Port;
            sock.Close();
            sock.Dispose();
            return port;
        }

        public void Start()
        {
            if (server == null)
            {
                server = new WebSocketServer();
                // Setup must succeed before the handler is attached; on failure, server stays
                // non-null but unstarted.
                if (!server.Setup(GetLocalIP(), GetLocalPort(), null, null, null, null, null))
                {
                    throw new ApplicationException(string.Format("fail to appServer.Setup({0}, {1})", GetLocalIP(), GetLocalPort()));
                }
                // The message handler is attached before Start, so no message arrives without it.
                server.NewMessageReceived += new SessionHandler<WebSocketSession, string>(HandleReceivedRequest);
                if (!server.Start())
                {
                    // Resetting to null lets a later Start build a fresh server.
                    server = null;
                    throw new ApplicationException("fail to appServer.Start()");
                }
                //サーバのイベントハンドラを登録
                server.SessionClosed += new SessionHandler<WebSocketSession, CloseReason>(socketServer_SessionClosed);
            }
            
            // This check also runs when the server was created by an earlier Start.
            if (server.State != ServerState.Running)
            {
                throw new ApplicationException("fail to be ServerState.Running");
            }
        }

        private void socketServer_SessionClosed(WebSocketSession session, CloseReason reason)
        {
            // セッション切断の処理
            string s = reason.ToString();
        }

        /// <summary>
        /// The field is nulled so a later Start creates a new server.
        /// </summary>
        public void Stop()
        {
            if (server != null)
            {
                server.Stop();
                server = null;
            }
        }

        // セッション毎の処理
        private void HandleReceivedRequest(WebSocketSession session, string message)
        {
            try
            {
                m_requestHandler.HandleRequest(session, message);
            }
            catch (Exception ex)
            {
                if (session.Connected)
                {
                    String err = "fail to call HandleRequest:" + ex.Message;
                    session.Send(err);
                }
            }
        }
    }
}
