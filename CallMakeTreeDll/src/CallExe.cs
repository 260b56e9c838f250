/*
 * Runs an analysis function in a server process through a vmsNodeRun node and waits for it by
 * polling files. setSystemParam builds the paths of a status file, a stop file and a result file
 * under one folder. startDllRuning clears old files, writes the stop file and starts the call. It
 * then loops every 100 ms until one of these happens: a "<status>.finished" file appears, the
 * status value passes 100, the server process exits or the stop file disappears. setSystemParam
 * must be called before startDllRuning, because the paths are null until then.
 */
using System;
using System.Text;
using Microsoft.Win32.SafeHandles;
using VMSDLLNode;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.IO;

namespace CallMakeTreeDll
{
    class CallExe
    {
        // プログレスバーウィンドウ
        private ProgressDialog pd = new ProgressDialog();

        // プロセスIDを取得するためのライブラリ関数
        [DllImport("user32.dll")]
        public static extern int GetWindowThreadProcessId(IntPtr hWnd, out int lpdwProcessId);

        // DLL実行の証拠ファイル
        private string statusF;               // DLL実行ステータスファイルのパス
        private string exeF;                  // コール先のexeファイル
        private string parmF;                 // 実行パラメータファイル
        private string ansF;                  // 実行結果ファイルパス
        /// <summary>
        /// Public so callers can read the stop-file path. Removing this file while a run is in
        /// progress ends the wait loop in startDllRuning.
        /// </summary>
        public  string stopF;                // 実行停止ファイルパス
        /// <summary>
        /// Joins each file name onto systemPath with a forward slash, so systemPath "C:/work" and
        /// resultFile "ans.txt" give "C:/work/ans.txt". The parameter file name is a fixed marker,
        /// since arguments go to the DLL directly.
        /// </summary>
        public void setSystemParam(string systemPath, string resultFile, string stopFile, string exeStatusFile)
        {
            statusF = systemPath + "/" + exeStatusFile;
            stopF = systemPath + "/" + stopFile;
            parmF = "NoParameterFile";
            ansF = systemPath + "/" + resultFile;
        }
        /// <summary>
        /// Returns an empty string on success and a Japanese message asking the user to close the
        /// window and retry when file cleanup, the process check or the run throws. The dialog is
        /// closed before every return. When the node reports a zero result, the int, double and
        /// long arrays in dllArgs are overwritten with the values the node returns.
        /// </summary>
        public string startDllRuning(vmsNodeRun dllRunNode, ref int resultPointer, ref DllArgument dllArgs)
        {
            // 引数での実行のため、パラメータファイルは不要

            // 以前出力した解析解ファイルがあれば削除
            StreamWriter writer = null;

            try
            {
                File.Delete(ansF);
                File.Delete(statusF);
                File.Delete(statusF + ".finished");
                // The stop file works as a keep-running flag. Its absence is one of the loop's
                // exit conditions, so it must exist before the run starts, and a new one holding
                // "0" is written when none is there.
                if (!File.Exists(stopF))
                {
                    using (writer = new StreamWriter(stopF, false, Encoding.GetEncoding("Shift_JIS")))
                    {
                        writer.WriteLine("0");
                    }
                }
            }
            catch
            {
                // A file that can't be removed would end the wait with an old result.
                if (pd.isVisible)
                {
                    pd.Close();
                }
                return "実行できませんでした。ウィンドウを閉じて、再度実行してください。";
            }
            finally
            {
                if (writer != null)
                {
                    writer.Close();
                }
            }

            // サーバ上にあるdllプロセスのハンドル値から、プロセスオブジェクトを取得する
            IntPtr server_hWnd = dllRunNode.getServerHwnd();
            int service_PID;
            // The server window handle leads to its owning process id. That process is watched
            // during the wait so the loop can end if the server dies.
            GetWindowThreadProcessId(server_hWnd, out service_PID); //PIDの取得
            Process srv_process = Process.GetProcessById(service_PID);

            // サーバ上のプロセスが生きているかどうか
            try
            {
                // Reading HasExited throws when the process cannot be queried. That throw is what
                // the catch turns into the failure message; the value itself is discarded.
                Boolean exf = srv_process.HasExited;
            }
            catch
            {
                // ProgressDialogを閉じる。
                if (pd.isVisible)
                {
                    pd.Close();
                }
                return "実行できませんでした。ウィンドウを閉じて、再度実行してください。";
            }

            // A cycling counter for the progress bar, not a measure of real progress.
            int start = 0;
            try
            {
                // 分析実行（次からはサーバのdllが行う処理）
                // クライアント側からパス等を引き渡しているため、このような方法になる
                dllRunNode.startRuning(dllArgs.funName, dllArgs.dllPath, ref dllArgs.argIntLen, ref dllArgs.argDblLen, ref dllArgs.argLngLen, ref dllArgs.strArg1, ref dllArgs.strArg2, ref dllArgs.intArgs, ref dllArgs.dblArgs, ref dllArgs.lngArgs, ref resultPointer, ref statusF, ref ansF, ref stopF);
                // The finished marker is checked first, so a completed run ends the wait before
                // the dialog or Cancel is looked at.
                while (dllRunNode != null)
                {
                    // 結果ファイルができたら抜ける
                    if (File.Exists(statusF + ".finished"))
                    {
                        break;
                    }

                    // ProgressDialogでCancelボタンが押された場合、ProgressDialogを閉じて終了
                    if (pd.isVisible)
                    {
                        // progressBar
                        if (start > 100)
                        {
                            // Wraps the counter so the bar never gets a value above 100. After the
                            // bar shows 100 the counter is 101, drops to 1, and the bar restarts
                            // from 1.
                            start -= 100;
                        }
                        pd.Value = start++;

                        // On Cancel the stop file, whose path was handed to the run, is deleted,
                        // and then the whole process ends with exit code 0.
                        if (pd.Canceled)
                        {
                            // ProgressDialogを閉じる。
                            pd.Close();

                            // stopF ファイルを削除して終了する
                            if (File.Exists(stopF))
                            {
                                File.Delete(stopF);
                            }
                            // 終了するときに、SYSTEM CLOSED_ERRORを出さないために、Exitを呼ぶ。
                            Environment.Exit(0);
                            return "";
                        }
                    }

                    // status() gives 0 while the status file is missing or unreadable, so through
                    // this test only a parsed value above 100 ends the loop.
                    float status_value = status();
                    // サーバ上のプロセスが終了した、または状態ファイルが書き込まれたら実行が終了していると判断し、抜ける
                    if ((status_value > 100) || (srv_process.HasExited) || !File.Exists(stopF))
                    {
                        break;
                    }
                    // 100ms sleep
                    System.Threading.Thread.Sleep(100);
                }

                // 実行プロセスが終わるまで待機
                if (dllRunNode != null && srv_process != null && !srv_process.HasExited)
                {
                    while (dllRunNode.isRunning()) ;
                }

                // resultPointer=0はエラーではなく計算が成功している事を示すため成功なら結果を受け取り、複写バッファを開放
                if (dllRunNode.getResult() == 0)
                {
                    // Values are copied back only on a zero result. For any other result dllArgs
                    // keeps the arrays it was passed with, and the method still returns an empty
                    // string.
                    dllRunNode.setResultValues(ref dllArgs.intArgs, ref dllArgs.dblArgs, ref dllArgs.lngArgs);
                }
            }
            catch (Exception)
            {
                // ProgressDialogを閉じる。
                if (pd.isVisible)
                {
                    pd.Close();
                }
                return "実行できませんでした。ウィンドウを閉じて、再度実行してください。";
            }

            // ProgressDialogを閉じる。
            if (pd.isVisible)
            {
                pd.Close();
            }
            return "";
        }

        // DLLの進捗状況を０～１００％で返す
        private float status()
        {
            // Reads the whole status file as one number. The file is opened with ReadWrite sharing
            // so it can be read while the server keeps writing it. Text that does not parse, and
            // values of zero or below, leave the result at 0.
            float percent = 0;

            if (!File.Exists(statusF))
            {
                return 0;
            }

            using (FileStream fs = new FileStream(statusF, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            using (StreamReader sr = new StreamReader(fs, Encoding.GetEncoding("shift-jis")))
            {
                try
                {
                    string percentString = sr.ReadToEnd();
                    if (float.Parse(percentString) > 0)
                    {
                        percent = float.Parse(percentString);
                    }
                }
                catch
                {
                }
                finally
                {
                    if (sr != null)
                    {
                        fs.Close();
                        sr.Close();
                    }
                }
            }
            return percent;
        }

        /// <summary>
        /// Call this before startDllRuning if the bar and Cancel button should take part in the
        /// wait loop, since the loop touches the dialog only while it is visible.
        /// </summary>
        public void ShowProgressDialog()
        {
            pd.Show();
        }
        public void CloseProgressDialog()
        {
            // ProgressDialogを閉じる。
            if (pd.isVisible)
            {
                pd.Close();
            }
        }

    }
}
