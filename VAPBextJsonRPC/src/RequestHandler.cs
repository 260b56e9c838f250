/*
 * Bridges GUI requests to an ActiveX object passed to Start, calling that object's methods by name
 * through Type.InvokeMember. Start stores the object, creates a RequestHandleServer bound to this
 * handler and starts it. Each incoming message is handled on its own thread. Run writes the ifo
 * file and calls BextRun; Exit and ExitWithDelFile end the process; every other name goes to
 * CallActiveXMethod, and its result is sent back as JSON. All state is static and shared with
 * Proxy, which calls PrtMessage and Exit on connection failures. Exit calls BextExit, tears down
 * Proxy and the server, and ends the process with Environment.Exit(0).
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Linq;
using System.Text;
using System.Reflection;
using System.IO;
using Newtonsoft.Json;
using System.Threading;
using SuperWebSocket;
using SuperSocket.SocketBase;

namespace VAP.Bext.JsonRPC
{
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class RequestHandler : RequestHandlerBase
    {
        // PrjBextActiveXで公開するメソッド
        private static string PrjBextActiveXName = "prjBextActiveX.clsStart";
        /// <summary>
        /// These method names must exist on the ActiveX object, or InvokeMember throws.
        /// </summary>
        private static string RunMethodName = "BextRun";
        private static string ExitMethodName = "BextExit";
        private static string PrtMessageMethodName = "PrtMessage";
        private static string CallActiveXMethodName = "CallActiveXMethod";

        /// <summary>
        /// PrtMessage and Exit check this field, so before Start or after Exit they skip the
        /// ActiveX calls.
        /// </summary>
        private static object m_prjBextActiveXObj = null;
        private static Type m_prjBextActiveXClassType = null;
        private static RequestHandleServer m_server = null;

        /// <summary>
        /// Resets the static state, so a new instance drops any object and server stored by an
        /// earlier one.
        /// </summary>
        public RequestHandler()
        {
            m_prjBextActiveXObj = null;
            m_server = null;
        }

        /// <summary>
        /// Finalizing any instance runs Exit, which ends the process.
        /// </summary>
        ~RequestHandler()
        {
            Exit();
        }

        public void Start(System.Object prjBextActiveXObj)
        {
            if (prjBextActiveXObj == null)
            {
                throw new ArgumentNullException("prjBextActiveXObj is null");
            }
            m_prjBextActiveXObj = prjBextActiveXObj;
            m_server = new RequestHandleServer(this);
            // The type comes from the object instance and is used for every later InvokeMember
            // call on that object.
            m_prjBextActiveXClassType = prjBextActiveXObj.GetType();
            if (m_prjBextActiveXClassType == null)
            {
                throw new ApplicationException("fail to GetTypeFromProgID(" + PrjBextActiveXName + ")");
            }
            // GetLocalIP and GetLocalPort below delegate to m_server, so they work only after
            // Start has set it.
            m_server.Start();
        }

        public string GetLocalIP()
        {
            return m_server.GetLocalIP();
        }

        public int GetLocalPort()
        {
            return m_server.GetLocalPort();
        }

        /// <summary>
        /// Invoked on a request-handling thread after the GUI's session has been closed; once
        /// BextRun returns, Terminate releases Proxy.Show's wait.
        /// </summary>
        public static void Run()
        {
            //** app側 prjBextActiveX.clsStart::BextRun()は結果を返さないように実装すること！
            m_prjBextActiveXClassType.InvokeMember(RunMethodName, BindingFlags.InvokeMethod, null, m_prjBextActiveXObj, null);
            Proxy.Terminate();
        }

        /// <summary>
        /// Clearing the object before Proxy.Terminate matters: if closing the socket runs Proxy's
        /// Closed handler, its PrtMessage and nested Exit find the object gone and skip the ActiveX
        /// calls.
        /// </summary>
        public static void Exit()
        {
            if (m_prjBextActiveXObj != null)
            {
                m_prjBextActiveXClassType.InvokeMember(ExitMethodName, BindingFlags.InvokeMethod, null, m_prjBextActiveXObj, null);
            }
            m_prjBextActiveXObj = null;
            Proxy.Terminate();
            if (m_server != null) { m_server.Stop(); m_server = null; }
            // Ends the process, so code after any call to Exit never runs.
            Environment.Exit(0);
        }

        public static void DeleteFile(string delFileFullPathName)
        {
            if (delFileFullPathName == null)
            {
                throw new ArgumentNullException("delFileFullPathName is null");
            }
            try
            {
                System.IO.FileInfo file = new System.IO.FileInfo(delFileFullPathName);
                if (file.Exists)
                {
                    // FileInfo.Delete refuses read-only files, so the attribute is reset to Normal
                    // first.
                    if ((file.Attributes & System.IO.FileAttributes.ReadOnly) == System.IO.FileAttributes.ReadOnly)
                    {
                        //読み取り専用だったら読み取り専用属性を削除する
                        file.Attributes = System.IO.FileAttributes.Normal;
                    }
                    file.Delete();
                    // Refresh reloads the cached Exists value, which would otherwise still report
                    // the file present.
                    file.Refresh();
                    // Polls every 100 ms. After 100 sleeps, about 10 seconds, it throws
                    // IOException. A file that was already missing is skipped without error.
                    for (int wait = 0; file.Exists; wait++)
                    {
                        // 0.1s待つ(10秒で諦める)
                        if (wait == 100) { throw new System.IO.IOException("削除できません: " + delFileFullPathName); }
                        System.Threading.Thread.Sleep(100);
                        file.Refresh();
                    }
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Forwards the text to the ActiveX PrtMessage. Before Start, or after Exit has cleared the
        /// object, the message is dropped.
        /// </summary>
        public static void PrtMessage(string message)
        {
            if (message == null)
            {
                throw new ArgumentNullException("message is null");
            }
            if (m_prjBextActiveXClassType != null && m_prjBextActiveXObj != null)
            {
                object[] args = new object[1] { message };
                m_prjBextActiveXClassType.InvokeMember(PrtMessageMethodName, BindingFlags.InvokeMethod, null, m_prjBextActiveXObj, args);
            }
        }

        // このインスタンスを作ったスレッドと起動・終了スレッドがクロスしないため
        // 読み込み(connect)スレッドを2つに分けた。
        public override void HandleRequest(WebSocketSession session, string jsonMessage)
        {
            Thread thread = new Thread(_HandleRequest);
            object[] callargs = new object[] { session, jsonMessage };
            thread.Start(callargs);
        }

        public void _HandleRequest(object callargs)
        {
            object[] _callargs = (object[])callargs;
            WebSocketSession session = (WebSocketSession)_callargs[0];
            string jsonMessage = (string)_callargs[1];

            if (session == null)
            {
                throw new ArgumentNullException("session is null");
            }
            if (jsonMessage == null)
            {
                throw new ArgumentNullException("jsonMessage is null");
            }

            RequestFromClient request = null;
            try
            {
                // Newtonsoft maps JSON keys onto RequestFromClient's properties by name; a JSON
                // null yields a null request, which is turned into an exception.
                request = Newtonsoft.Json.JsonConvert.DeserializeObject<RequestFromClient>(jsonMessage);
                if (request == null)
                {
                    throw new ArgumentNullException("request is null");
                }
            }
            catch (Exception ex)
            {
                RequestHandler.PrtMessage("GUIから要求された処理を実行できませんでした。（" + ex.Message + "：" + jsonMessage + "）");
                if (session.Connected)
                {
                    string err = "fail to parse json message:" + ex.Message;
                    session.Send(Newtonsoft.Json.JsonConvert.SerializeObject(err));
                }
                // Exit ends the process, so the code below never sees a null request.
                Exit();
            }

            try
            {
                // Dispatches on method_name. For example,
                // {"method_name":"Run","ifo_filename":"a.ifo","ifo_contents":["x","y"]} overwrites
                // a.ifo with two lines, then runs BextRun.
                if (request.method_name == "Run")
                {
                    // INPファイル出力
                    var ifo_pathname = request.ifo_filename;
                    var ifo_text = request.ifo_contents;
                    // The file is written only when there are lines; it is overwritten, not
                    // appended, using code page 932.
                    if (ifo_text != null && ifo_text.Count > 0)
                    {
                        var encoding = Encoding.GetEncoding(932);
                        var ifo_writer = new StreamWriter(ifo_pathname, false, encoding);
                        for (int i = 0; i < ifo_text.Count; i++)
                        {
                            ifo_writer.WriteLine(ifo_text.ElementAt(i));
                        }
                        ifo_writer.Close();
                    }
                    //** 特別なrequestなのでprjBextActiveXで制御
                    session.Send(Newtonsoft.Json.JsonConvert.SerializeObject(true));
                    session.Close();
                    RequestHandler.Run();
                }
                else if (request.method_name == "Exit")
                {
                    session.Send(Newtonsoft.Json.JsonConvert.SerializeObject(true));
                    session.Close();
                    RequestHandler.Exit();
                }
                else if (request.method_name == "ExitWithDelFile")
                {
                    session.Send(Newtonsoft.Json.JsonConvert.SerializeObject(true));
                    session.Close();
                    // The first argument must be the path string. A failed delete throws into the
                    // catch below, which also ends the process.
                    RequestHandler.DeleteFile((string)request.method_args.ElementAt(0));
                    RequestHandler.Exit();
                }
                else
                {
                    //** その他のメソッドはprjBextActiveXのCallActiveXMethodの中でdispatchする
                    object[] arg = new object[2];
                    arg[0] = request.method_name;
                    // The JSON arguments are copied into one object array, which is passed to
                    // CallActiveXMethod as its second parameter; a missing method_args makes Count
                    // throw.
                    object[] method_args = new object[request.method_args.Count];
                    if (request.method_args.Count != 0)
                    {
                        method_args = new object[request.method_args.Count];
                        for (int i = 0; i < request.method_args.Count; i++)
                        {
                            method_args[i] = request.method_args.ElementAt(i);
                        }
                    }
                    arg[1] = method_args;
                    // Calls CallActiveXMethod(name, args) on the ActiveX object. Its return value
                    // is sent back as JSON, so a result of 42 is sent as 42.
                    object ret = m_prjBextActiveXClassType.InvokeMember(
                       CallActiveXMethodName, // "CallActiveXMethod"
                       BindingFlags.InvokeMethod, null, m_prjBextActiveXObj, arg);
                    session.Send(Newtonsoft.Json.JsonConvert.SerializeObject(ret));
                }
            }
            catch (Exception ex)
            {
                // Any failure is shown through PrtMessage and sent back as a JSON string while the
                // session is connected, and then the process ends.
                RequestHandler.PrtMessage("GUIから要求された処理が失敗しました。（" + ex.Message + "：" + jsonMessage + "）");
                if (session.Connected)
                {
                    string err = "fail to handle message:" + ex.Message;
                    session.Send(Newtonsoft.Json.JsonConvert.SerializeObject(err));
                }
                Exit();
            }
            return;
        }
    }
}
