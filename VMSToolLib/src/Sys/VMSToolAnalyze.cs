using System;
using Infragistics.Win.UltraWinTabControl;
using Infragistics.Win.UltraWinGrid;
using System.IO;
using System.Windows.Forms;
using VMSToolLib.Util;

namespace VMSToolLib.Sys
{
	public class VMSToolSpecialParam
	{
		public string AnalyzeClass;
		public VMSToolSpecialParam()
		{
		}
	}

	/// <summary>
	/// Prepares an analysis script in a work folder and runs the scripting engine as a hidden
	/// process, or shows a configured file dialog.
	/// </summary>
	public class VMSToolAnalyze
	{
		// コンストラクタで設定する
		private VMSToolSystem m_sys;
		// プロパティで設定可
		protected string[] Argv;
		protected string Script = ""; ///< VMStudioスクリプト実行時のコマンド位置
		protected string m_analyzeClass = "";  ///< 解析実行時のクラス。ライブラリで使用
		protected string m_analyzeSuffix = ".vms";  ///< 解析用スクリプトのファイル接尾辞

		/// <summary>
		/// コンストラクタ
		/// </summary>
		public VMSToolAnalyze(VMSToolSystem sys)
		{
			m_sys = sys;
			if (m_sys != null) {
				AnalyzeSuffix = ".vms";
			}
		}

		/// <summary>
		/// 解析実行時のクラス
		/// </summary>
		public string AnalyzeClass
		{
			get {
				return m_analyzeClass;
			}
			set {
				if (value == null) {
					value = "";
				}

				m_analyzeClass = value;
			}
		}

		/// <summary>
		/// 解析用スクリプトのファイル接尾辞
		/// </summary>
		public string AnalyzeSuffix
		{
			get {
				return m_analyzeSuffix;
			}
			set {
				if (value == null) {
					value = "";
				}

				// Null and "" both fall back to ".vms", so the suffix is never empty.
				if (value == "") {
					value = ".vms";
				}

				m_analyzeSuffix = value;

				// This setter reads m_sys, so m_sys must be non-null. Script is set only for
				// ".vms" with a known system root; otherwise it keeps its previous value,
				// initially "".
				if (m_analyzeSuffix == ".vms" && m_sys.VMSSystemRoot != null) {
					Script = Path.Combine(m_sys.VMSSystemCmd, "vmsScript.exe");
				}
			}
		}

		/// <summary>
		/// 解析処理メイン
		/// </summary>
		/// <param name="libdir">
		/// 解析用ライブラリのライブラリディレクトリ名
		/// </param>
		/// <param name="ananame">
		/// 解析用ライブラリ名
		/// </param>
		/// <param name="workdir">
		/// 作業用ディレクトリ
		/// </param>
		/// <param name="input">
		/// 実行にあたり別途参照させたいパラメータ
		/// </param>
		/// <param name="output">
		/// 解析結果
		/// </param>
		/// <returns>
		/// 0　： 処理成功
		/// 0以外： 処理失敗
		/// </returns>
		public int Exec(string libdir, string ananame, string workdir, Object input, Object output)
		{
			// An empty pidfile means no PID file is written.
			return Exec(libdir, ananame, workdir, input, output, "");
		}

		/// <summary>
		/// 解析処理メイン
		/// </summary>
		/// <param name="libdir">
		/// 解析用ライブラリのライブラリディレクトリ名
		/// </param>
		/// <param name="ananame">
		/// 解析用ライブラリ名
		/// </param>
		/// <param name="workdir">
		/// 作業用ディレクトリ
		/// </param>
		/// <param name="input">
		/// 実行にあたり別途参照させたいパラメータ
		/// </param>
		/// <param name="output">
		/// 解析結果
		/// </param>
		/// <param name="pidfile">
		/// 解析プロセスのプロセスID を保存するファイル名
		/// </param>
		/// <returns>
		/// 0　： 処理成功
		/// 0以外： 処理失敗
		/// </returns>
		public int Exec(string libdir, string ananame, string workdir, Object input, Object output, string pidfile)
		{
			// 1 means failure. Missing names or folders return it before anything runs.
			int rc = 1;

			if (ananame == null) {
				return rc;
			}

			string anadir = Path.Combine(libdir, ananame);

			if (! Directory.Exists(anadir)) {
				return rc;
			}

			if (! Directory.Exists(workdir)) {
				return rc;
			}


			// 特殊パラメータファイルを読む
			string paramfile = Path.Combine(anadir, "special.txt");
			ParamLoader objLoad = new ParamLoader();

			if (File.Exists(paramfile)) {
				//パラメータファイルが存在している
				objLoad.LoadParam(paramfile, this);
			}

			// This check must come after loading special.txt, because the loader may set
			// AnalyzeClass. The value also persists on this instance into later calls.
			if (AnalyzeClass == "") {
				// 解析用スクリプトファイル
				string anafile = Path.Combine(anadir, ananame + this.AnalyzeSuffix);

				if (! File.Exists(anafile)) {
					return rc;
				}

				rc = Exec(libdir, ananame, anafile, workdir, input, output, pidfile);

			} else if (AnalyzeClass == "System.Windows.Forms.OpenFileDialog") {
				OpenFileDialog oFile = null;

				try {
					oFile = (OpenFileDialog)Func.CreateInstance(AnalyzeClass);
					// パラメータファイルをロードする
					objLoad.LoadParam(oFile);
					oFile.ShowDialog();
				} catch(System.Exception) {
				} finally {
					if (oFile != null) oFile.Dispose();
				}
			}

			return rc;
		}


		/// <summary>
		/// ユーザの解析処理呼び出し
		/// </summary>
		/// <param name="libdir">
		/// 解析用ライブラリのライブラリディレクトリ名
		/// </param>
		/// <param name="ananame">
		/// 解析用ライブラリ名
		/// </param>
		/// <param name="anafiletmpl">
		/// 解析用スクリプトファイル名
		/// </param>
		/// <param name="workdir">
		/// 作業用ディレクトリ
		/// </param>
		/// <param name="input">
		/// 実行にあたり別途参照させたいパラメータ
		/// </param>
		/// <param name="output">
		/// 解析結果
		/// </param>
		/// <param name="pidfile">
		/// 解析プロセスのプロセスID を保存するファイル名
		/// </param>
		/// <returns>
		/// 0　： 処理成功
		/// 0以外： 処理失敗
		/// </returns>
		public int Exec(string libdir, string ananame, string anafiletmpl, string workdir, Object input, Object output, string pidfile)
		{
			int rcode = 1;

			string anadir = Path.Combine(libdir, ananame);

			string anafileante = anafiletmpl;
			// 作業用ディレクトリに展開したスクリプトファイル名
			string anafilepost = Path.Combine(workdir, Path.GetFileName(anafiletmpl));

			ParamExpander obj = new ParamExpander();

			// If the template already sits in the work folder, expansion is skipped and the file
			// is run as is, since expanding would overwrite its own source.
			if (anafileante != anafilepost) {
				if (! obj.ExpandFile(anafileante, input, anafilepost)) {
					return rcode;
				}
			}

			// Each argument is already wrapped in double quotes here, which is why RunCommand is
			// called with argwrap false, so they are not quoted twice.
			this.Argv = new string[]
			{ "\"" + m_sys.VMSSystemUserRoot + "\"", "\"" + anafilepost + "\"", "\"" + m_sys.VMSMaxWorkMemory + "\"", "\"InternalCallFromNuopt20040203\"" };
			rcode = RunCommand(Script, this.Argv, output, workdir, false, pidfile);

			return rcode;
		}
		/// <summary>
		/// 外部ツール実行
		/// </summary>
		/// <param name="arg0">
		/// 引数０ 実行プログラム名
		/// </param>
		/// <param name="argv">
		/// 引数
		/// </param>
		/// <param name="output">
		/// ハンドル
		/// </param>
		/// <param name="workDir">
		/// 作業用ディレクトリ
		/// </param>
		/// <param name="argwrap">
		/// DOS"で囲むかどうか
		/// </param>
		/// <returns>
		/// 戻り値
		/// </returns>
		public int RunCommand(string arg0, string[] argv, Object output, string workDir, bool argwrap)
		{
			// An empty pidfile means no PID file is written.
			return RunCommand(arg0, argv, output, workDir, argwrap, "");

		}
		/// <summary>
		/// 外部ツール実行
		/// </summary>
		/// <param name="arg0">
		/// 引数０ 実行プログラム名
		/// </param>
		/// <param name="argv">
		/// 引数
		/// </param>
		/// <param name="output">
		/// ハンドル
		/// </param>
		/// <param name="workDir">
		/// 作業用ディレクトリ
		/// </param>
		/// <param name="argwrap">
		/// DOS"で囲むかどうか
		/// </param>
		/// <param name="pidfile">
		/// プロセスID を保管するファイル
		/// </param>
		/// <returns>
		/// 戻り値
		/// </returns>
		public int RunCommand(string arg0, string[] argv, Object output, string workDir, bool argwrap, string pidfile)
		{
			int rcode = 1;

			string cmdLine = arg0;

			if (argwrap) {
				argv = Func.DOSQuote(argv);
			}

			string cmdLC = cmdLine.ToLower();
			cmdLC = cmdLC.Replace("\"", "");

			bool isExe = cmdLC.EndsWith("vmsscript.exe");
			bool isScript = cmdLC.EndsWith("vmsscript");

			// Arguments are joined with single spaces, so any spaces inside them must already be
			// quoted, either by the caller or by argwrap.
			string param = string.Join(" ", argv);

			System.Diagnostics.Process process = new System.Diagnostics.Process();

			bool okflag = false;

			if (workDir == null) {
				workDir = "";
			}

			System.Diagnostics.ProcessStartInfo info = new System.Diagnostics.ProcessStartInfo(cmdLine);
			info.Arguments = param;
			info.UseShellExecute = false;
			info.RedirectStandardOutput = true;
			info.CreateNoWindow = true;
			process.StartInfo = info;
		
			// An empty or null workDir leaves the child in this process's current directory.
			if (workDir != "") {
				info.WorkingDirectory = workDir;
			}

			int pid = 0;

			try {
				process.Start();
				pid = process.Id;

				if (pidfile == null) {
					pidfile = "";
				}

				// The PID file is written only after Start succeeds. It is deleted only on the
				// normal path, so an exception after this point leaves it in place.
				if (pidfile != "") {
					// ＰＩＤを記録しておく
					string[] s = {pid.ToString()};
					Func.Line2File(s, pidfile);
				}

				System.IO.StreamReader sr = process.StandardOutput;
				string line = "";
				
				// Standard output is read to the end before WaitForExit so the child cannot block
				// on a full pipe while this side waits for it to exit.
				while ((line = sr.ReadLine()) != null) {
					if (line == "VMStudioスクリプト実行正常終了") {
						okflag = true;
					}
				}

				process.WaitForExit(); //プロセスが終了するまで待機
				rcode = process.ExitCode;	//プロセスの終了コードを調べる

				if (pidfile != "") {
					// ＰＩＤファイルを削除
					File.Delete(pidfile);
				}

			} catch(System.Exception) {
			}
			process.Close();

			// A completion line seen on standard output forces 0 even when the exit code is
			// non-zero, or when an exception follows reading it. Without that line the engine's
			// own exit code is returned, or 1 if the process never started.
			if (okflag) {
				return rcode = 0;
			}

			return rcode;
		}
		/// <summary>
		/// デバッグ用
		/// </summary>
		public bool DebugClass()
		{
			// システム情報
			VMSToolSystem vmssys = VMSToolSystem.GetVMSToolSystem();
			// パラメータ取得
			vmssys.LoadVMSParam("..\\..\\..\\testdata\\systemInformationsForActiveX.txt");

			// 解析取得
			VMSToolAnalyze obj = new VMSToolAnalyze(vmssys);
			string libdir = "..\\..\\..\\libdata";
			string libname = "集計";
			string ananame = "集計01.vms";
			string workdir = Path.Combine(libdir, libname);
			obj.Exec(libdir, libname, ananame, workdir, null, null, null);

			obj.RunCommand(@"c:\opt\Python25\python.exe", new string[] { @"vs2.py", @"C:\PROGRA~1\VENDOR~1\VISUAL~1\Users\user01\temp\vmstool1\vmstool\info\VMSToolInfo.txt", "nogui" },
				null,
				@"k:\user01\workspace\ptest1\src", true);

			obj.RunCommand(@"C:\PROGRA~1\VENDOR~1\VISUAL~1\libdata\TMSAnalyzeVMSTool.VMSTool1\tar11.exe",
				new string[]  { "-c", "sample1.tgz", "-z", "--display-dialog=0", "kekka" },
				null,
				@"O:\user01\test\tms.current2\tm\src\TextMiningStudio\TMSResultViewer\VMSToolLib\testdata", false);

			obj.RunCommand(@"C:\PROGRA~1\VENDOR~1\VISUAL~1\libdata\TMSAnalyzeVMSTool.VMSTool1\tar11.exe",
				new string[]  { "-c", "sample2.tgz", "-z", "--display-dialog=0", "kekka" },
				null,
				@"O:\user01\test\tms.current2\tm\src\TextMiningStudio\TMSResultViewer\VMSToolLib\testdata", true);

			obj.RunCommand(@"C:\PROGRA~1\VENDOR~1\VISUAL~1\libdata\TMSAnalyzeVMSTool.VMSTool1\tar11.exe",
				new string[]  { "-x", @"..\sample2.tgz", "-z", "--display-dialog=0"},
				null,
				@"O:\user01\test\tms.current2\tm\src\TextMiningStudio\TMSResultViewer\VMSToolLib\testdata\sample", true);
			return true;
		}
	}
}
