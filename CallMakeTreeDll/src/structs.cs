/*
 * Plain value types that carry data between the node's parts. DSInfo describes a table's columns,
 * and DllArgument packs the function name and typed argument arrays that CallExe.startDllRuning
 * hands to the server DLL. TreeParam groups a run's file names, and TreeWorkPlace holds system
 * folders, process and client identity, and server settings.
 */
using System;
using Array = System.Array;

namespace CallMakeTreeDll
{
    public struct DSInfo
    {
        public int nCols;
        public int nRows;
        public string[] colNames;
        public short[] colTypes;
    }

    // dllへ渡すパラメータ構造体
    public struct DllArgument
    {
        public string funName;     // 実行する関数名
        public Object dllPath;    // dllのパス
        /// <summary>
        /// Counts of entries to pass from the matching arrays below.
        /// </summary>
        public short argIntLen;     // 渡すIntの数
        public short argDblLen;     // 渡すDoubleの数
        public short argLngLen;     // 渡すLongの数
        /// <summary>
        /// Kept as System.Array so they can be passed by ref to the node. After a zero result
        /// startDllRuning passes them to setResultValues, so they carry the results back.
        /// </summary>
        public Array intArgs;       // Int配列
        public Array dblArgs;       // Double配列
        public Array lngArgs;       // Long配列
        public string strArg1;      // 渡す文字列その１
        public string strArg2;      // 渡す文字列その２
    }

    //パラメータファイルと工程データのリストをまとめたもの。

    public struct TreeParam
    {
        public string fileName;     // ファイル名
        public int dataSheetP;      // dataファイルのシート位置
        public string parmFileName; // パラメータファイル名
        public string ansFileName;  // 解析結果ファイル名
        public string restartCdFile;// ユーザー定義関数等のリスタート用ファイル名
        public string tr1RefPath;   // 参照するtr1ファイルのパス
        public string smyFileName;  // パラメータファイル用の要約ファイル名
        public int addrOfTree;
    }

    //pathfinderProcのサーバー／クライアントのパラメータが入っているWPLACEがオブジェクトに入っている。

    public struct TreeWorkPlace
    {
        public string systemCmd;    // システムコマンドパス
        public string systemTemp;   // SystemTemp
        public string systemIcon;   // システムアイコンパス
        public string systemRoot;   // インストールフォルダ
        public string systemWork;   // Intermediateフォルダ
        public string systemDummyData;  // Installation/temp/werwork
        public string systemUserRoot;
        public int max_memory_size;
        public int myProcId;        // プロセスID
        public string myClientName;     // クライアント名
        public string srvRootDir;   // サーバーパス
        public string srvClientDir; // クライアントパス

        /// <summary>
        /// Typed as Object, so users cast it to the client type they need.
        /// </summary>
        public Object mSoapClient; // SOAP Client

        public string srvAnswerMask;    // サーバーの解析解ファイル名枠
        public bool setParFlg;          // パラメータ設定のフラグ
    }
}
