using System;
using System.Runtime.InteropServices;
using System.Text;

namespace VMSToolLib.Util
{
	/// <summary>
	/// Win32API に関する処理。
	/// .NET Framework から Win32API を使用する方法については以下の URL を参照。
	/// http://support.microsoft.com/kb/815393/ja
	/// </summary>
	public sealed class Win32API
	{
		/// <summary>
		/// もう一方のプロセスで Pipe を書き込みのみで開きます。
		/// </summary>
		public const uint PIPE_ACCESS_INBOUND = 0x00000001;

		/// <summary>
		/// 書き込みメッセージ
		/// </summary>
		public const uint PIPE_TYPE_BYTE = 0x00000000;
		public const uint PIPE_READMODE_BYTE = 0x00000000;

		/// <summary>
		/// ブロッキング モードでのパイプ操作を行います。
		/// 操作が終了するまでスレッドをブロックします。
		/// これがデフォルトのモードです。
		/// </summary>
		public const uint PIPE_WAIT = 0x00000000;

		/// <summary>
		/// API 呼び出しが失敗した場合。
		/// </summary>
		public const int INVALID_HANDLE_VALUE = -1;

		/// <summary>
		/// 作成できるパイプ インスタンスの最大数。
		/// </summary>
		public const uint PIPE_UNLIMITED_INSTANCES = 255;

		/// <summary>
		/// 最後のデータ読み込みし終わったあとに終点がくる。
		/// </summary>
		public const uint ERROR_HANDLE_EOF = 38;

		/// <summary>
		/// Win32API の WaitForSingleObject 関数を呼び出し
		/// </summary>
		/// <param name="hHandle">イベントオブジェクトのハンドル</param>
		/// <param name="dwMilliseconds">待ち時間 [msec]</param>
		/// <returns></returns>
		[DllImport("kernel32.dll", SetLastError = true)]
		static extern uint WaitForSingleObject(IntPtr hHandle, uint dwMilliseconds);

		/// <summary>
		/// 環境変数を参照する。
		/// </summary>
		/// <param name="lpName">参照する環境変数の名前</param>
		/// <param name="lpBuffer">環境変数の値を格納するバッファへのポインタ</param>
		/// <param name="nSize">環境変数の文字列の格納先のバッファのサイズ</param>
		/// <returns>0 ... 参照する環境変数が指定されていない場合
		///	lpBufferで指定されたバッファのサイズが足りない場合、nSizeに必要なバッファサイズが格納されている。
		/// 指定された環境変数の値の文字数</returns>
		[DllImport("kernel32.dll")]
		public static extern uint GetEnvironmentVariable(string lpName, [Out()]StringBuilder lpBuffer, uint nSize);

		/// <summary>
		/// 環境変数を設定する。
		/// </summary>
		/// <param name="lpName">設定する環境変数の名前</param>
		/// <param name="lpValue">指定された環境変数にセットする値（NULLの場合はセットしない）</param>
		/// <returns></returns>
		[DllImport("kernel32.dll", SetLastError = true)]
		public static extern bool SetEnvironmentVariable(string lpName, string lpValue);

		/// <summary>
		/// Returns the calling thread's last error code as it stands when this call runs. It is a
		/// uint, so it compares directly with ERROR_HANDLE_EOF. SetLastError = true on the other
		/// declarations makes the runtime save the code right after each of those calls, and
		/// Marshal.GetLastWin32Error returns that saved value.
		/// </summary>
		[DllImport("kernel32.dll", SetLastError = true)]
		public static extern uint GetLastError();

		/// <summary>
		/// オブジェクト ハンドルを閉じる。
		/// </summary>
		/// <param name="hNamedPipe">閉じるオブジェクト</param>
		/// <returns></returns>
		[DllImport("kernel32.dll", SetLastError = true)]
		public static extern bool CloseHandle(IntPtr hNamedPipe);

		/// <summary>
		/// ファイルの指定された位置からデータを読み込む。
		/// </summary>
		/// <param name="hFile">ファイルのハンドル</param>
		/// <param name="lpBuffer">受信データバッファへのポインタ</param>
		/// <param name="nNumberOfBytesToRead">読み込むバイト数</param>
		/// <param name="lpNumberOfBytesRead">読み込んだバイト数が格納される変数へのポインタ。
		/// 同期ハンドルを使用していて lpOverlapped に 値 NULL を指定している場合、NULL にはできません。
		/// この値が NULL であると、ReadFile が正常終了しますが戻り値のバイト数が不正確になる場合があります。</param>
		/// <param name="lpOverlapped">OVERLAPPED 構造体へのポインタ
		///	同期ハンドルを使用していて lpOverlapped に 値 NULL を指定している場合、読み込みはファイルポインタから始まります。</param>
		/// <returns></returns>
		[DllImport("kernel32.dll", SetLastError = true)]
		public static extern bool ReadFile(IntPtr hFile, [Out()]byte[] lpBuffer, uint nNumberOfBytesToRead, out uint lpNumberOfBytesRead, IntPtr lpOverlapped);

		/// <summary>
		/// 指定されたファイルのバッファをフラッシュし、
		/// バッファにあるすべてのデバイス ドライバにバッファされているデータを
		/// ディスクに書き込ませます。
		/// </summary>
		/// <param name="handle">ファイルのハンドル</param>
		/// <returns></returns>
		[DllImport("kernel32.dll", SetLastError = true)]
		public static extern bool FlushFileBuffers(IntPtr handle);

		/// <summary>
		/// クライアント パイプを閉じる。
		/// </summary>
		/// <param name="hHandle">パイプのハンドル</param>
		/// <returns></returns>
		[DllImport("kernel32.dll", SetLastError = true)]
		public static extern bool DisconnectNamedPipe(IntPtr hHandle);

		/// <summary>
		/// 名前付きパイプ サーバーを作成し、最初のパイプ インスタンスのハンドルを返します。
		/// </summary>
		/// <param name="lpName">パイプの名前</param>
		/// <param name="dwOpenMode">パイプ アクセスのためのオープン モード</param>
		/// <param name="dwPipeMode">パイプのハンドル状態</param>
		/// <param name="nMaxInstances">作成できるパイプ インスタンスの最大数</param>
		/// <param name="nOutBufferSize">外部バッファのバイト数</param>
		/// <param name="nInBufferSize">内部バッファのバイト数</param>
		/// <param name="nDefaultTimeOut">タイムアウト値</param>
		/// <param name="lpSecurityAttributes"></param>
		/// <returns></returns>
		[DllImport("kernel32.dll", SetLastError = true)]
		public static extern IntPtr CreateNamedPipe(
			String lpName,
			uint dwOpenMode,
			uint dwPipeMode,
			uint nMaxInstances,
			uint nOutBufferSize,
			uint nInBufferSize,
			uint nDefaultTimeOut,
			IntPtr lpSecurityAttributes);

		/// <summary>
		/// クライアントのプロセスで使用可能な名前付きパイプのサーバー終端を待ちます。
		/// </summary>
		/// <param name="hNamedPipe">名前付きパイプ インスタンスへのハンドル</param>
		/// <param name="lpOverlapped"></param>
		/// <returns></returns>
		[DllImport("kernel32.dll", SetLastError = true)]
		public static extern bool ConnectNamedPipe(IntPtr hNamedPipe, IntPtr lpOverlapped);

		/// <summary>
		/// コモン コントロールを初期化する。
		/// </summary>
		/// <returns></returns>
		[DllImport("comctl32.dll")]
		public static extern bool InitCommonControls();

		/// <summary>
		/// ドラッグ開始時の処理
		/// </summary>
		/// <param name="himlTrack"></param>
		/// <param name="iTrack"></param>
		/// <param name="dxHotspot"></param>
		/// <param name="dyHotspot"></param>
		/// <returns></returns>
		[DllImport("Comctl32", CharSet = CharSet.Auto)]
		public static extern bool ImageList_BeginDrag(IntPtr himlTrack, int iTrack, int dxHotspot, int dyHotspot);

		/// <summary>
		/// ドラッグ中の処理
		/// </summary>
		/// <param name="x">ドラッグ中の画像の X 座標</param>
		/// <param name="y">ドラッグ中の画像の Y座標</param>
		/// <returns></returns>
		[DllImport("Comctl32", CharSet = CharSet.Auto)]
		public static extern bool ImageList_DragMove(int x, int y);

		/// <summary>
		/// ドラッグ終了時の処理
		/// </summary>
		[DllImport("Comctl32", CharSet = CharSet.Auto)]
		public static extern void ImageList_EndDrag();

		/// <summary>
		/// ドラッグ中の画像をウィンドウにロックすることに関する処理。
		/// </summary>
		/// <param name="hwndLock">ドラッグ中の画像をロックするウィンドウのハンドル。</param>
		/// <param name="x">ドラッグ中の画像のウィンドウ位置への X 座標。</param>
		/// <param name="y">ドラッグ中の画像のウィンドウ位置への Y 座標。</param>
		/// <returns>ドラッグ中の画像が、ロックされる場合は TRUE、それ以外の場合は FALSE </returns>
		[DllImport("Comctl32", CharSet = CharSet.Auto)]
		public static extern bool ImageList_DragEnter(IntPtr hwndLock, int x, int y);

		/// <summary>
		/// ロックしないようにドラッグ中の画像を設定する処理。
		/// </summary>
		/// <param name="hwndLock">ドラッグ中の画像のロックを解除したいウィンドウのハンドル。</param>
		/// <returns>ドラッグ中の画像のロックが解除されている場合は TRUE、それ以外の場合は FALSE </returns>
		[DllImport("Comctl32", CharSet = CharSet.Auto)]
		public static extern bool ImageList_DragLeave(IntPtr hwndLock);

		/// <summary>
		/// The call is synchronous and returns only after the target window's procedure has handled
		/// the message. If that window's thread is blocked, the caller blocks too. The meaning of
		/// wParam, lParam and the int result depends on msg.
		/// </summary>
		[DllImport("user32.dll", SetLastError = true)]
		public static extern int SendMessage(IntPtr window, int msg, IntPtr wParam, IntPtr lParam);

		/// <summary>
		/// Edit control message that asks for the character nearest a point in client coordinates.
		/// Pass wParam as zero and pack the point into lParam, with x in the low 16 bits and y in
		/// the high 16 bits, so (10, 20) becomes 0x0014000A. The result holds the zero-based
		/// character index in its low word and the line index in its high word, so 0x00030015 means
		/// character 21 on line 3.
		/// </summary>
		public static int EM_CHARFROMPOS = 0x00D7;

		/// <summary>
		/// コンストラクタ
		/// </summary>
		private Win32API() { }
	}
}
