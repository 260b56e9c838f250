/*
 * Runs a progress window with a Cancel button on its own message-loop thread. Show starts the
 * thread and waits until the window appears. Value and Close post their work to that thread with
 * BeginInvoke. The Cancel button only sets a flag, which the caller reads through Canceled.
 */
using System;
using System.Threading;
using System.Windows.Forms;

namespace CallMakeTreeDll
{
    /// <summary>
    /// DLL実行中のプログレスバー（Cancelボタン付き）。
    /// 呼び出し側の待機ループはメッセージを処理しないため、画面は専用のスレッドで動かす。Close後も再度Showできる。
    /// </summary>
    class ProgressDialog
    {
        private Form form;
        private ProgressBar bar;
        /// <summary>
        /// Volatile because it is written on the dialog thread and read on the caller's.
        /// </summary>
        private volatile bool canceled;

        public bool isVisible
        {
            get { return form != null; }
        }

        public bool Canceled
        {
            get { return canceled; }
        }

        public int Value
        {
            set
            {
                // Copied to a local so a concurrent Close cannot null it between the check and the
                // call; a value of 130 is clamped to 100.
                Form f = form;
                if (f != null)
                    f.BeginInvoke((MethodInvoker)delegate { bar.Value = Math.Min(Math.Max(value, 0), 100); });
            }
        }

        public void Show()
        {
            if (form != null)
                return;
            canceled = false;
            ManualResetEvent shown = new ManualResetEvent(false);
            Thread thread = new Thread(() =>
            {
                Form f = new Form();
                f.Text = "実行中";
                f.ControlBox = false;
                f.FormBorderStyle = FormBorderStyle.FixedDialog;
                f.StartPosition = FormStartPosition.CenterScreen;
                f.ClientSize = new System.Drawing.Size(320, 80);
                bar = new ProgressBar();
                bar.SetBounds(10, 10, 300, 23);
                Button cancel = new Button();
                cancel.Text = "Cancel";
                cancel.SetBounds(235, 45, 75, 25);
                cancel.Click += delegate { canceled = true; };
                f.Controls.Add(bar);
                f.Controls.Add(cancel);
                // The form is published only once it is shown, so Value and Close reach it only
                // after its window handle exists.
                f.Shown += delegate { form = f; shown.Set(); };
                Application.Run(f);
            });
            thread.IsBackground = true;
            thread.Start();
            shown.WaitOne();
        }

        public void Close()
        {
            Form f = form;
            // Cleared first so Show can open a new dialog and Value stops posting to the closing
            // one.
            form = null;
            if (f != null)
                f.BeginInvoke((MethodInvoker)f.Close);
        }
    }
}
