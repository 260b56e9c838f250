/*
 * Receives text messages over a Windows named pipe and hands them to subscribers through events.
 * MsgPipeServer.Start loops: it creates a pipe instance, waits for a client, gives the connected
 * handle to a new MsgPipe on its own thread, then creates the next instance. Each MsgPipe reads
 * until the client's end closes, decodes the bytes and raises PipeEvent, which the server forwards
 * as its own PipeEvent. Read errors reach the server's PipeError the same way.
 */
using System;
using System.IO;
using System.Text;
using System.Threading;

namespace VMSToolLib.Util
{
    // EventArgsクラスから継承し、イベントデータを格納するクラスを定義する
    public class MsgPipeServerEventArgs : System.EventArgs
    {
        public string Message;
    }

    public class MsgPipeServer
    {
        // 独自のデリゲートを使うのなら、delegateキーワードでデリゲート型を定義する
        // デリゲート型を他のクラスに公開したければpublicにすればよい
        public delegate void MsgPipeServerEventHandler(object sender, MsgPipeServerEventArgs e);
        // デリゲートの定義で指定したシグネチャと一致したメソッドをアタッチすることにより、イベントを購読できるようになる
        public event MsgPipeServerEventHandler PipeError;
        public event MsgPipeServerEventHandler PipeEvent;
        /// <summary>
        /// Holds only the most recently created instance. The next loop overwrites it, and each
        /// connected handle belongs to the MsgPipe that closes it.
        /// </summary>
        public IntPtr m_w32pipe;
        /// <summary>
        /// \\.\pipe\ is the local machine's named-pipe namespace; the other constructor replaces
        /// the whole name.
        /// </summary>
        protected string m_pipeName = @"\\.\pipe\vmsutil";

        public MsgPipeServer()
        {
        }

        public MsgPipeServer(string pipeName)
        {
            m_pipeName = pipeName;
        }

        protected void OnPipeError(MsgPipeServerEventArgs e)
        {
            if (PipeError != null)
            {
                PipeError(this, e);
            }
        }

        /// <summary>
        /// This method does not return unless creating or connecting an instance fails, which
        /// raises PipeError and ends the loop, so the calling thread stays here.
        /// </summary>
        public void Start()
        {
            IntPtr pipe;
            MsgPipeServerEventArgs e = new MsgPipeServerEventArgs();

            while (true)
            {
                pipe = Win32API.CreateNamedPipe(
                    m_pipeName,
                    Win32API.PIPE_ACCESS_INBOUND,
                    Win32API.PIPE_TYPE_BYTE|Win32API.PIPE_READMODE_BYTE|Win32API.PIPE_WAIT,
                    3,
                    0,
                    0, 150, IntPtr.Zero);
                m_w32pipe = pipe;

                if (m_w32pipe.ToInt32() == Win32API.INVALID_HANDLE_VALUE)
                {
                    e.Message = "err: create" + Win32API.GetLastError();
                    this.OnPipeError(e);
                    return;
                }

                // A client that connected before this call leaves ERROR_PIPE_CONNECTED (535): the pipe is connected.
                if (!Win32API.ConnectNamedPipe(m_w32pipe, IntPtr.Zero) && Win32API.GetLastError() != 535)
                {
                    e.Message = "err connect" + Win32API.GetLastError();
                    // The handle is closed here because no MsgPipe owns it yet.
                    Win32API.CloseHandle(m_w32pipe);
                    this.OnPipeError(e);
                    return;
                }

                MsgPipe pipeInfo = new MsgPipe(m_w32pipe);
                // Handlers are attached before the thread starts, so no message or error from this
                // client is raised without them. The new thread is a foreground thread, so a read
                // in progress keeps the process alive.
                pipeInfo.PipeEvent += new MsgPipe.MsgPipeEventHandler(pipeInfo_PipeEvent);
                pipeInfo.PipeError += new MsgPipe.MsgPipeEventHandler(pipeInfo_PipeError);

                ThreadStart ts = new ThreadStart(pipeInfo.Start);
                Thread myThread = new Thread(ts);
                myThread.Start();
            }
        }

        // 受け取ったメッセージを PipeEvent で渡す
        private void pipeInfo_PipeEvent(object sender, MsgPipeEventArgs e)
        {
            // This runs on the MsgPipe's reading thread, so PipeEvent subscribers are called on
            // that thread, not on the thread running Start.
            MsgPipeServerEventArgs se = new MsgPipeServerEventArgs();
            se.Message = e.Message;
            if (PipeEvent != null)
            {
                PipeEvent(this, se);
            }
        }

        // 読み込みエラーを PipeError で渡す
        private void pipeInfo_PipeError(object sender, MsgPipeEventArgs e)
        {
            MsgPipeServerEventArgs se = new MsgPipeServerEventArgs();
            se.Message = e.Message;
            this.OnPipeError(se);
        }
    }

    public class MsgPipeEventArgs : System.EventArgs
    {
        public string Message;
    }

    public class MsgPipe
    {
        // 独自のデリゲートを使うのなら、delegateキーワードでデリゲート型を定義する
        // デリゲート型を他のクラスに公開したければpublicにすればよい
        public delegate void MsgPipeEventHandler(object sender, MsgPipeEventArgs e);
        // デリゲートの定義で指定したシグネチャと一致したメソッドをアタッチすることにより、イベントを購読できるようになる
        public event MsgPipeEventHandler PipeError;
        public event MsgPipeEventHandler PipeEvent;
        public IntPtr m_w32pipe;

        public MsgPipe(IntPtr w32pipe)
        {
            m_w32pipe = w32pipe;
        }

        protected void OnPipeError(MsgPipeEventArgs e)
        {
            if (PipeError != null)
            {
                PipeError(this, e);
            }
        }

        protected void OnPipeEvent(MsgPipeEventArgs e)
        {
            if (PipeEvent != null)
            {
                PipeEvent(this, e);
            }
        }

        /// <summary>
        /// Runs on its own thread and reads until ReadFile fails. Error 38 (end of file) or 109 (the
        /// client closed its end, the normal end of a message) ends the loop without PipeError; any
        /// other error raises PipeError. PipeEvent is still raised afterwards with
        /// whatever text was read.
        /// </summary>
        public void Start()
        {
            MemoryStream msg = new MemoryStream();
            // The buffer size matches the 4096 passed to ReadFile, so a read never writes past it.
            byte[] apipemessage = new byte[4096];
            MsgPipeEventArgs e = new MsgPipeEventArgs();
            uint result = 0;
            bool ret = false;

            while (true)
            {
                ret = Win32API.ReadFile(
                    m_w32pipe,
                    apipemessage,
                    4096,
                    out result,
                    IntPtr.Zero);
                if (!ret)
                {
                    uint eret = Win32API.GetLastError();
                    if (eret == Win32API.ERROR_HANDLE_EOF || eret == 109)
                    {
                        break;
                    }
                    e.Message = "err: create" + Win32API.GetLastError();
                    this.OnPipeError(e);
                    break;
                }

                // Each read returns up to 4096 bytes; msg collects them, and the whole message is decoded
                // with code page 932 at the end, so a double-byte character split between two reads stays whole.
                msg.Write(apipemessage, 0, (int)result);
            }

            // Flush, disconnect, then close: each instance serves one message. In this code, the
            // handle the server passed in is released only here.
            Win32API.FlushFileBuffers(m_w32pipe);
            Win32API.DisconnectNamedPipe(m_w32pipe);
            Win32API.CloseHandle(m_w32pipe);

            // Decoding happens after the handle is closed, so a subscriber's work never holds the
            // pipe instance open.
            e.Message = Encoding.GetEncoding(932).GetString(msg.ToArray());

            this.OnPipeEvent(e);
        }
    }

}
