/*
 * Connects as a WebSocket client to the GUI on this machine and sends it a "Show" request
 * describing the input files and the callback address where this process listens. The GUI's port
 * is read from a file in the temp directory. Init must run before Show or Call: it ends any
 * earlier connection, reads the port and builds the client. Show opens the connection, waits for
 * the handshake, sends the JSON and then blocks on a static event until Terminate sets it.
 * RequestHandler's Run and Exit call Terminate. The socket and event are static, so every Proxy
 * instance and the static Terminate work on the same connection. On any connection failure the
 * code reports through RequestHandler.PrtMessage and calls RequestHandler.Exit, which ends the
 * process.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.Text;
using System.Runtime.InteropServices;
using System.Threading;
using WebSocket4Net;
using System.IO;
using Newtonsoft.Json;
using System.Net.Sockets;

namespace VAP.Bext.JsonRPC
{
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class Proxy
    {
        // GUIのポート番号が不定のため、接続時に格納したポートデータを使用する。
        private const string RemotePortTempDirName = "VAPFramework";
        private const string RemotePortTempFileName = "gv3server.port.txt";

        /// <summary>
        /// Static, and set to null whenever it is closed, so a second close attempt finds null and
        /// does nothing.
        /// </summary>
        private static WebSocket m_websocket; // 送信・受信
        /// <summary>
        /// Together with m_localPort this is the callback address placed in the Show request, so
        /// the GUI can connect back to this process's RequestHandleServer.
        /// </summary>
        private string m_localIP = null; // GUI側からの接続用入り
        private string m_remoteIP = "127.0.0.1"; // GUI側のIP（同一PC)
        private int m_remotePort = -1; // GUI側のPort番号
        private int m_localPort = -1; // GUI側からの接続用ポート番号
        /// <summary>
        /// While Show is waiting, this holds the event that Terminate sets to release it; it is
        /// null at all other times.
        /// </summary>
        private static ManualResetEventSlim MRES = null;

        public Proxy()
        {
        }

        /// <summary>
        /// Because the socket is static, finalizing any Proxy closes the connection shared by all
        /// instances.
        /// </summary>
        ~Proxy()
        {
            Terminate();
        }

        public void Init(string localIP, int localPort)
        {
            // Closing first releases any pending Show wait and drops the old socket before
            // m_websocket is replaced below.
            Terminate();
            m_remotePort = GetStoredRemotePort();
            // A result of 0 means the port file could not be read; any value of 0 or below ends
            // the process through Exit.
            if (m_remotePort <= 0)
            {
                RequestHandler.PrtMessage("GUIに接続できませんでした。VAPを再起動してください。（接続先ポート番号 " + m_remotePort + " が不適当です）");
                RequestHandler.Exit();
            }
            m_localIP = localIP; // GUI側からの接続用入り
            m_localPort = localPort; // GUI側からの接続用ポート番号
            string wsuri = string.Format("ws://{0}:{1}/websocket", m_remoteIP, m_remotePort);
            // This only constructs the client; the connection itself is opened later by Open
            // inside Show.
            m_websocket = new WebSocket(wsuri, "basic", null, null, "", "", WebSocketVersion.None);
        }

        // GUIが起動時にポート番号ファイルを作成しておきVAPから特定できるようにする
        public static int GetStoredRemotePort()
        {
            // The value stays 0 if reading fails, and Init treats 0 as an error.
            int recv_port = 0;
            string tempDir = Environment.ExpandEnvironmentVariables( @"%temp%" );
            string portFilePath = Path.Combine(tempDir, Proxy.RemotePortTempDirName, Proxy.RemotePortTempFileName);

            try
            {
                using (FileStream fs = new FileStream(portFilePath, FileMode.Open))
                using (StreamReader reader = new StreamReader(fs, Encoding.GetEncoding(932)))
                {
                    // Only the first line is parsed. An empty file or a non-numeric line makes
                    // int.Parse throw, and the catch below handles it.
                    recv_port = int.Parse(reader.ReadLine());
                }
            }
            catch (Exception ex)
            {
                RequestHandler.PrtMessage("GUIに接続できませんでした。VAPを再起動してください。（GUIポート番号が特定できません）");
                RequestHandler.Exit();
            }
            return recv_port;
        }

        /// <summary>
        /// The arrays are parallel, with index i describing input file i. Each ar_colNames[i] must
        /// be a string array and each ar_colTypes[i] a short array, or the casts throw.
        /// </summary>
        public void Show(
            string activeAppName,
            string ifoFileName,
            string[] inputFileNames,
            string[] inputFileArgNames,
            int[] nRowNums,
            int[] nColNums,
            object[] ar_colNames,
            object[] ar_colTypes)
        {
            try
            {
                // prepare
                int nFile = 0;
                // Counts the non-null names. The loop below fills that many entries from index 0:
                // for names {"a","b",null}, nFile is 2 and entries 0 and 1 are built.
                for (int i = 0; i < inputFileNames.Length; i++) { if (inputFileNames[i] != null) nFile++; }
                ShowRequestInputFileInfo[] inputFiles = new ShowRequestInputFileInfo[nFile];
                for (int i = 0; i < nFile; i++)
                {
                    string[] colNames = (string[])ar_colNames[i];
                    // Copies only the first nColNums[i] names. A source array shorter than that
                    // throws, which is caught below and ends the process.
                    string[] colNamesTmp = new string[nColNums[i]];
                    for (int j = 0; j < nColNums[i]; j++)
                    {
                        colNamesTmp[j] = colNames[j];
                    }
                    short[] colTypes = (short[])ar_colTypes[i];
                    // Widens each short type code to int before it is serialized.
                    int[] colTypesTmp = new int[nColNums[i]];
                    for (int j = 0; j < nColNums[i]; j++)
                    {
                        colTypesTmp[j] = colTypes[j];
                    }
                    inputFiles[i] = new ShowRequestInputFileInfo(
                        inputFileNames[i], inputFileArgNames[i], nRowNums[i], nColNums[i], colNamesTmp, colTypesTmp);
                }

                // open
                Open();
                // Waits up to 10 seconds for the state to leave Connecting. A timeout is not
                // reported here; the Handshaked check below decides whether to send.
                SpinWait.SpinUntil(() => m_websocket.State != WebSocketState.Connecting, 10000); // ハンドシェイク完了まで待つ
                ShowRequest showRequest = new ShowRequest(m_localIP, m_localPort, activeAppName, ifoFileName, inputFiles);
                // The JSON is written on a single line, with keys taken from ShowRequest's
                // property names.
                string json_out = Newtonsoft.Json.JsonConvert.SerializeObject(showRequest, Newtonsoft.Json.Formatting.None);
                if (m_websocket.Handshaked)
                {
                    // The event exists before Send, so a reply that ends in Terminate finds it to set.
                    ManualResetEventSlim mres = MRES = new ManualResetEventSlim(false);
                    m_websocket.Send(json_out);
                    // Blocks with no timeout until Terminate sets the event, which happens in
                    // RequestHandler.Run, RequestHandler.Exit or the next Init.
                    mres.Wait();
                    MRES = null;
                }
                else
                {
                    RequestHandler.PrtMessage("GUIに接続できませんでした。VAPを再起動してください。(Not Handshaked)");
                    RequestHandler.Exit();
                }
            }
            catch (Exception ex)
            {
                RequestHandler.PrtMessage("GUIに接続できませんでした。VAPを再起動してください。(" + ex.Message + ")");
                RequestHandler.Exit();
            }
        }

        /// <summary>
        /// With no arguments, an empty list is sent, which serializes as "method_args":[].
        /// </summary>
        public void Call(string methodName)
        {
            IList<object> args = new List<object>();
            Call(methodName, args);
        }

        /// <summary>
        /// For example, Call("Foo", 3) sends {"method_name":"Foo","method_args":[3]}.
        /// </summary>
        public void Call(string methodName, object arg)
        {
            IList<object> args = new List<object>();
            args.Add(arg);
            Call(methodName, args);
        }

        public void Call(string methodName, IList<object> args)
        {
            // Sends without waiting for a reply and needs the socket opened by Show; after
            // Terminate, m_websocket is null and this throws.
            m_websocket.Send(Newtonsoft.Json.JsonConvert.SerializeObject(new { method_name = methodName, method_args = args }));
        }

        /// <summary>
        /// Attaches the Closed handler, then starts the asynchronous connect.
        /// </summary>
        private static void Open()
        {
            // ややこしいがここで、Closedのイベントハンドラを登録することで、
            // 非同期でイベントハンドラがcallされる
            m_websocket.Closed += (s, e) =>
            {
                // Runs on the socket's own thread whenever the connection closes, including a
                // close made through Terminate.
                RequestHandler.PrtMessage("GUIに接続できませんでした。VAPを再起動してください。（" + "websocket.Closed" + "）");
                // Swapping the field to null before Close keeps this handler and Terminate from
                // closing the same socket twice.
                if (m_websocket != null) { WebSocket websocket = m_websocket; m_websocket = null; websocket.Close(); }
                RequestHandler.Exit();
            };

            // 送信開始
            m_websocket.Open();

            // Right after Open the state should be Connecting; any other state means the connect
            // failed at once.
            if (m_websocket.State != WebSocketState.Connecting)
            {
                RequestHandler.PrtMessage("GUIに接続できませんでした。VAPを再起動してください。（" + m_websocket.State.ToString() + ")");
                RequestHandler.Exit();
            }
        }

        /// <summary>
        /// Static, and a repeat call does nothing, because both fields are null after the first
        /// call.
        /// </summary>
        public static void Terminate()
        {
            if (m_websocket != null) { WebSocket websocket = m_websocket; m_websocket = null; websocket.Close(); }
            // Releases Proxy.Show's Wait so the COM caller's thread can return.
            if (MRES != null) { MRES.Set(); MRES = null; }
        }
    }
}
