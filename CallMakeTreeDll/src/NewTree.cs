/*
 * Drives a native tree-building library for a host node. loadObject gathers paths, file names and
 * column info from the host object; run and callOperationSwitch then send numbered operations
 * through CallExe to the library's treeOperations or treeAutoRun1 entry. Each call fills the
 * shared dllArgs with an operation code, integer pointers and one or two path strings, and
 * switches to the command folder for the call. It reads a status and a returned pointer back from
 * the same arrays. The data sheet pointer and tree pointer kept in treeParam link the calls, and
 * results pass through the parameter, .mod, .tr1 and .smy files that getJsonTreeModel and print
 * read back.
 */
using System;
using System.IO;
using System.Text;
using prjBextActiveX;
using System.Collections.Generic;
using System.Reflection;
using VMSDLLNode;
namespace CallMakeTreeDll
{
    partial class NewTree
    {
        /// <summary>
        /// Host object supplying paths, memory size, file names and messaging; assigned in
        /// loadObject, which must run before any other public method because most methods
        /// dereference it.
        /// </summary>
        prjBextActiveX.clsVmsObj m_vmsObj = null;

        /// <summary>
        /// Reported by isSuccessed; loadObject clears it and only a run() that reaches its end sets
        /// it to true.
        /// </summary>
        bool m_success = false;
        /// <summary>
        /// Run node handed to every library call. releaseDllRunNode sets it to null, and each call
        /// wrapper treats a null node after its call as a reason to tear down and return 0.
        /// </summary>
        VMSDLLNode.vmsNodeRun dllRunNode = null;
        /// <summary>
        /// Runner for library calls and the progress dialog; created in the constructor and given
        /// its temp folder and status file names in parameter_list_set.
        /// </summary>
        CallExe callExe;
        /// <summary>
        /// One argument buffer reused by every library call: each wrapper overwrites the fields it
        /// needs, then reads the status and outputs back from intArgs and lngArgs before any other
        /// call replaces them.
        /// </summary>
        DllArgument dllArgs;
        /// <summary>
        /// Folder paths taken from the host, with backslashes turned into forward slashes in
        /// parameter_list_set.
        /// </summary>
        TreeWorkPlace treeWorkPlace;
        /// <summary>
        /// File names plus the two pointers that link calls: dataSheetP for the loaded data sheet
        /// and addrOfTree for the current tree, where 0 means not yet loaded or built.
        /// </summary>
        TreeParam treeParam;
        /// <summary>
        /// Row count, column count, names and types of the input data sheet, filled by
        /// setColInfoFromVdt; nCols is also passed to the root-building call.
        /// </summary>
        DSInfo dsInfo;
        /// <summary>
        /// Row data sheet returned by operation 7 and consumed by operation 8; operation 7 resets
        /// it to 0 first, so a failed 7 makes 8 fall back to the whole data sheet.
        /// </summary>
        int includedDs = 0;

        /// <summary>
        /// Set by loadInfo from the generation method; selects the restart-file branch of run()
        /// instead of the automatic run.
        /// </summary>
        bool interactive;
        bool isRunning = false;
        string errMsg = "";

        /// <summary>
        /// Library file loaded from the command folder by every call wrapper.
        /// </summary>
        private string dllName = "makeTreeFromDS.dll";
        /// <summary>
        /// Result file in the temp folder; interactiveGenerate parses its second comma field as a
        /// status code.
        /// </summary>
        private string dllResultText = "runDllResult.txt";
        private string runextStatusFile = "vdmRunExeStatusFile.txt";
        private string runStopFile = "vdmRuNExeStopFile.txt";
        /// <summary>
        /// Output file for operation 7, placed in the temp folder by callDllCandiCollect.
        /// </summary>
        private string forciblyFile = "NewTreeTemp.txt";

        private string excelFileName = string.Empty;

        /// <summary>
        /// Year, month and day of the cutoff date in fileIsValid; a file last written on or before
        /// it is deleted and treated as invalid.
        /// </summary>
        private static int PARAMETER_VERSION_RELEASE_TIME_YY = 2003;
        private static int PARAMETER_VERSION_RELEASE_TIME_MM = 1;
        private static int PARAMETER_VERSION_RELEASE_TIME_DD = 13;

        /// <summary>
        /// True only during operation -1; callOperationSwitch resets it on every call, and run()
        /// skips the progress dialog while it is set.
        /// </summary>
        private bool randomForest = false;
        /// <summary>
        /// Root of the model tree built by makeModel2JSON from the .mod file; null until a parse
        /// has assigned a root.
        /// </summary>
        private JsonTree jsonTree = null;

        /// <summary>
        /// When non-empty, loadInfo uses it as the generation method instead of reading the host
        /// info; operation -1 sets it and nothing shown clears it afterwards.
        /// </summary>
        private string generate = "";
        private string vmsDllNodeProcessName;



    /// <summary>
    /// Only creates the runner; paths, file names and the run node are filled in later by
    /// loadObject.
    /// </summary>
    public NewTree()
        {
            dllRunNode = null;
            errMsg = "";
            callExe = new CallExe();
        }

        /// <summary>
        /// printf-style number format sent to the library, such as "%.3f"; built by
        /// number_prt_format from the user's system parameters.
        /// </summary>
        private string number_print_format;

        #region vmsDLL処理 引数

        //◆DLL処理 引数

        //vmsおよび、dllRunNodeの利用に備える（dll使用時のみ）
        //     メイン処理の前に呼ばれる
        public bool loadObject(clsVmsObj vmsObj)
        {
            // The host must be stored first because every following step reads from it.
            m_vmsObj = vmsObj;
            // Cleared so isSuccessed reports false until run() completes.
            m_success = false;

            // Paths come first: setTreeParameters and the later library calls build file names
            // from treeWorkPlace.
            parameter_list_set();

            // The host supplies the run node as an object, so it is cast to the node type used by
            // CallExe.
            dllRunNode = (vmsNodeRun)m_vmsObj.getDllRunNode();

            isRunning = true;

            // Must precede setColInfoFromVdt, which asks the host about treeParam.fileName set
            // here.
            setTreeParameters();

            // Without the column header the root-building call has no column count, so loading
            // fails here.
            if (!setColInfoFromVdt()) 
                return false;

            return true;

        }

        public bool run()
        {
            // Decides interactive from the generation method and rewrites the parameter file with
            // the current paths.
            loadInfo();

            // The progress dialog is skipped for operation -1.
            if (!randomForest)
                callExe.ShowProgressDialog();
            // Non-interactive path: the library builds the tree in one call, after which the run
            // node is released.
            if (!interactive)
            {
                // 0 from the automatic run is failure: quitTreeProc(false) releases the node but
                // keeps the restart file, and run() returns false.
                if ( callAutoRun() == 0)
                {
                    quitTreeProc(false);
                    isRunning = false;
                    return isRunning;
                }

                // Cleared so getAnsFiles and getTr1Ref report no restart file after an automatic
                // run.
                treeParam.tr1RefPath = "";

                // Deletes the restart file written for this node's earlier tree.
                if (File.Exists(treeParam.restartCdFile))
                    File.Delete(treeParam.restartCdFile);

                isRunning = false;
                
                // Releasing the node leaves it null, so later operations through
                // callOperationSwitch go to their null-node teardown.
                releaseDllRunNode();
                removeALiveFile();
                
               }
            else
            {

                // Interactive rerun needs the restart file at tr1RefPath; without it a warning
                // goes to the host and run() returns false before success is set.
                if (!File.Exists(treeParam.tr1RefPath))
                {
                    callExe.CloseProgressDialog();
                    string msg = "Warning: モデルファイルがないため、「対話的生成」の場合に再実行はできません。";
                    m_vmsObj.printMsgToVMS(ref msg);
                    return false;
                }
                // Reads the tree back from the restart file; a non-zero pointer means the tree is
                // in memory, so its model is dumped to the .mod file and kept as the current tree.
                int ptr = callDllReadReStartCode();
                if (ptr != 0)
                {
                    callDllDumpModelCode(ptr);
                    treeParam.addrOfTree = ptr;
                }
            }

            // Tells the host this run completed; set together with m_success on both successful
            // branches.
            m_vmsObj.runIsOK = true;      //true;

            m_success = true;

            return true;
        }
        #endregion vmsDLL処理 引数

        //----------------------------------------------------------------------------


        #region 追加/変更可能な共通処理

        /// <summary>
        /// run()の戻りの設定クラス
        /// </summary>
        /// <returns></returns>
        public bool isSuccessed()
        {
            // Result of the last run(): false after loadObject, true only when run() reached its
            // end.
            return m_success;
        }
        /// <summary>
        /// ICONの最上部をクリック時の処理（notepad起動処理など）を書く
        /// </summary>
        /// <returns></returns>
        public bool iconCallMethod()
        {
            // Returns false without doing anything.
            return false;
        }

        /// <summary>
        /// モデル停止処理
        /// </summary>
        public void exit()
        {
            // Creates an empty marker file next to the restart file (.tr1.isCanceled); the stream
            // is closed at once so only its presence remains.
            FileStream fs = File.Create(treeParam.restartCdFile + ".isCanceled");
            if (fs != null) fs.Close();

            isRunning = false;

            // Normal teardown: the restart file is kept, the run node is released and temp files
            // are deleted.
            quitTreeProc(false);
        }
        /// <summary>
        /// Builds the tree from the .mod file and serializes it to one line of JSON; returns an
        /// empty string when serialization throws.
        /// </summary>
        public string getJsonTreeModel()
        {
            string json = "";
            // The return value is not checked: a failed parse leaves jsonTree null or with only
            // part of the tree.
            makeModel2JSON();

            try
            {
                Newtonsoft.Json.JsonSerializerSettings jSettings = new Newtonsoft.Json.JsonSerializerSettings();
                // Nodes link to their parent and the parent lists them as children, so Objects
                // mode writes $id and $ref entries instead of looping on the cycle.
                jSettings.PreserveReferencesHandling = Newtonsoft.Json.PreserveReferencesHandling.Objects;
                json = Newtonsoft.Json.JsonConvert.SerializeObject(jsonTree, Newtonsoft.Json.Formatting.None, jSettings);
                
            }
            catch (Exception)
            {

            }
            return json;
        }
        /// <summary>
        /// Shows the print form for the .mod file and disposes it after myShow returns; any
        /// exception is swallowed.
        /// </summary>
        public void print()
        {
            try
            {
                DTreePrint.DecisionTreePrintForm form = new DTreePrint.DecisionTreePrintForm();
                form.init(treeParam.ansFileName, this);
                form.myShow();
                form.Dispose();
            }
            catch (Exception)
            {

            }
        }
        /// <summary>
        /// Returns an empty string without doing anything.
        /// </summary>
        public string toExcel()
        {
            return "";
        }
        /// <summary>
        /// Returns two entries: the restart file path if that file exists, otherwise an empty
        /// string, and the runner's stop file.
        /// </summary>
        public object[] getAnsFiles()
        {
            object[] ret = { "", "" };
            if (File.Exists(treeParam.tr1RefPath))
                ret[0] = treeParam.tr1RefPath;
            ret[1] = callExe.stopF;
            return ret;
        }

        /// <summary>
        /// Returns one entry: the restart file path if that file exists, otherwise an empty string.
        /// </summary>
        public object[] getTr1Ref()
        {
            object[] ret = { "" };
            if (File.Exists(treeParam.tr1RefPath))
                ret[0] = treeParam.tr1RefPath;
            return ret;
        }


        /// <summary>
        /// Dispatches one tree operation: args[0] is the operation code, and args[1..3] carry the
        /// node number, variable number and split definition for the operations that need them.
        /// Returns result, operation, errMsg, the .mod and .smy paths, and for 7 the candidate file
        /// or for 8 the included rows value. A result of 0 means failure, and unknown codes return
        /// 0 with nothing done.
        /// </summary>
        public object[] callOperationSwitch(object[] args)
        {
            int operation = Convert.ToInt32(args[0]);
            int result = 0;

            // Each call starts with no message, so errMsg in the reply reflects only this
            // operation.
            errMsg = "";
            randomForest = false;

            object[] ret;
            int nodeNo;
            string resultFile = "";

            switch (operation)
            {
                // Operation -1 builds the root, then runs the automatic generation through run();
                // the fixed generation method makes loadInfo choose the non-interactive branch.
                // The result becomes 1 or 0 from run()'s bool.
                case -1:
                    randomForest = true;
                    generate = "一括自動生成";
                    if ((result = makeRootNode()) != 0)
                    {
                        bool success = run();
                        result = Convert.ToInt32(success);
                    }

                    break;
                // Operations 0, 1, 4, 5, 6, 8, 9, 10 and 15 refresh the .smy summary after a
                // non-zero result.
                case 0:
                    result = autoGenerate();
                    if (result != 0)
                        callDllTreeModelDisp();
                    break;
                case 1:
                    result = interactiveGenerate();
                    if (result != 0)
                        callDllTreeModelDisp();
                    break;
                case 4:
                    nodeNo = Convert.ToInt32(args[1]);
                    // Grows the whole subtree below the given node.
                    result = callDllSplitAll(nodeNo);
                    if (result != 0)
                        callDllTreeModelDisp();
                    break;
                case 5:
                    nodeNo = Convert.ToInt32(args[1]);
                    result = callDllSplitNode(nodeNo);
                    if (result != 0)
                        callDllTreeModelDisp();
                    break;
                case 6:
                    nodeNo = Convert.ToInt32(args[1]);
                    result = callDllMakeNodeLeaf(nodeNo);
                    if (result != 0)
                        callDllTreeModelDisp();
                    break;
                case 7:
                    // Reset before the call so a failure leaves 0 for the next operation 8.
                    includedDs = 0;
                    nodeNo = Convert.ToInt32(args[1]);
                    result = callDllCandiCollect(nodeNo, ref includedDs, ref resultFile);
                    // On failure the candidate file written for the temp folder is removed, though
                    // its path is still returned.
                    if (result == 0)
                    {
                        if (File.Exists(resultFile))
                            File.Delete(resultFile);
                    }
                    break;
                case 8:
                    nodeNo = Convert.ToInt32(args[1]);
                    int varNo = Convert.ToInt32(args[2]);
                    string splitDef = Convert.ToString(args[3]);
                    // Uses the row data sheet from the last operation 7; when that was 0 the call
                    // falls back to the whole data sheet.
                    result = callDllForceSplit(nodeNo, varNo, includedDs, splitDef);
                    if (result != 0)
                        callDllTreeModelDisp();
                    break;
                case 9:
                    nodeNo = Convert.ToInt32(args[1]);
                    result = callDllMakeNodeLeafInHeight(nodeNo);
                    if (result != 0)
                        callDllTreeModelDisp();
                    break;
                case 10:
                    // Writes the restart code only when a tree exists.
                    if (treeParam.addrOfTree != 0)
                    {
                        result = callDllDumpReStartCode();
                        if (result != 0)
                            callDllTreeModelDisp();
                    }
                    break;
                case 11:
                    // Loads the data sheet only once; a 0 result leaves dataSheetP at 0 and skips
                    // the restart read below.
                    if (treeParam.dataSheetP == 0)
                    {
                        result = callReadDataSheetBinary();
                        if (result != 0)
                            treeParam.dataSheetP = result;
                    }
                    if (treeParam.dataSheetP != 0)
                    {
                        // Same steps as interactive run(): read the tree from the restart file,
                        // dump its model, and keep the pointer.
                        result = callDllReadReStartCode();
                        if (result != 0)
                        {
                            callDllDumpModelCode(result);
                            treeParam.addrOfTree = result;
                        }
                    }
                    break;
                case 15:
                    nodeNo = Convert.ToInt32(args[1]);
                    result = callDllMakeNodeLeafAuto(nodeNo);
                    if (result != 0)
                        callDllTreeModelDisp();
                    break;
                default:
                    break;
            }


            // Operations 7 and 8 add one extra value to the reply; the first five entries are the
            // same for every code.
            if (operation == 7)
                ret = new object[] { result, operation, errMsg,
                                                treeParam.ansFileName, treeParam.smyFileName, resultFile};
            else if (operation == 8)
                ret = new object[] { result, operation, errMsg,
                                                treeParam.ansFileName, treeParam.smyFileName, includedDs};
            else
                ret = new object[] { result, operation, errMsg,
                                                treeParam.ansFileName, treeParam.smyFileName};

            //VMSNode内のinfo----tmpのmsg ver閉じるのを回避→このprocOfVmsMethodを抜けるときにrunIsOK = trueにしておく
            if ( !m_vmsObj.runIsOK && result != 0)
                m_vmsObj.runIsOK = true;

            // Each reply uses the current treeParam file names, so the caller always gets the
            // paths the library wrote to.
            return ret;
        }

        //-----------------END-------------------
        //--------------以下は内部封鎖で書く-----------
        //-------もしくは独自関数が必要なとき---------
        //---------注意して追加/編集をする------------

        #endregion 追加/変更可能な共通処理


        #region private

        /// <summary>
        /// ＤＳのヘッダ部取得
        /// </summary>
        /// <returns></returns>
        private bool setColInfoFromVdt()
        {
            // Fills dsInfo from the host's description of the input data sheet; returns false when
            // the host call fails or any step throws, such as a null array or an array of another
            // element type.
            try
            {
                //設計書情報から変数名称一覧を取得
                Array colNames = null;
                Array colTypes = null;
                // Emptied first so a failure below leaves no column info from an earlier load.
                Array.Resize(ref dsInfo.colNames, 0);
                Array.Resize(ref dsInfo.colTypes, 0);

                if (!m_vmsObj.getDataSheetInfoByFileName(ref treeParam.fileName, ref dsInfo.nRows, ref dsInfo.nCols, ref colNames, ref colTypes))
                    return false;
                // Copies so later changes to the host's arrays do not reach dsInfo.
                dsInfo.colNames = (string[])colNames.Clone();
                dsInfo.colTypes = (short[])colTypes.Clone();

                // Trims or pads both arrays to the reported column count; padding adds null names
                // and 0 types.
                Array.Resize(ref dsInfo.colNames, dsInfo.nCols);
                Array.Resize(ref dsInfo.colTypes, dsInfo.nCols);

            }
            catch
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// info.tmpから情報取得
        /// </summary>
        private void loadInfo()
        {
            // The host info key read to choose the generation method.
            string selParmKey = "生成方法";
            string selectMethod = "";
            // A preset method from operation -1 takes priority over the host info.
            if (generate == "") m_vmsObj.readInfoMsg(ref selParmKey, ref selectMethod);
            else selectMethod = generate;
            if (selectMethod == "対話画面での生成")
                interactive = true;
            else
                interactive = false;

            // Its bool result is ignored here; callDllStartByDs calls it again and stops on
            // failure.
            editInfoContents();
        }

        /// <summary>
        /// 初期木作成
        /// </summary>
        /// <returns>DLLからHEAPAdressポインタ</returns>
        private int makeRootNode()
        {
            // Old model and restart files are removed so a failed build leaves none behind for
            // getAnsFiles or the interactive run.
            if (File.Exists(treeParam.ansFileName))
                File.Delete(treeParam.ansFileName);
            if (File.Exists(treeParam.restartCdFile))
                File.Delete(treeParam.restartCdFile);

            // The data sheet is read into library memory at most once per loaded pointer.
            if (treeParam.dataSheetP == 0)
                treeParam.dataSheetP = callReadDataSheetBinary();

            // Returns the new tree's pointer, or 0 when the library reports failure.
            treeParam.addrOfTree = callDllStartByDs();
            if (treeParam.addrOfTree == 0)
            {
                // The library can leave an error text next to the parameter file; it is read as
                // Shift_JIS, used as the message and then deleted so the next attempt starts
                // clean.
                if (File.Exists(treeParam.parmFileName + ".ErrMsg"))
                {
                    using (StreamReader sr = new StreamReader(treeParam.parmFileName + ".ErrMsg", System.Text.Encoding.GetEncoding("Shift_JIS")))
                    {
                        errMsg = "初期木作成失敗：" + sr.ReadToEnd().TrimEnd();
                        sr.Close();
                    }
                    File.Delete(treeParam.parmFileName + ".ErrMsg");
                }
                else
                    errMsg = "初期木作成失敗：考えられる理由は以下のいずれかです。<br><br>"
                                            + "  1. 目的変数に欠損値が含まれている<br>"
                        + "  2. 目的変数に１種類の値しか含まれていない<br>"
                                            + "  3. 全データが欠損である数値列説明変数が含まれている";
                // With no error file, a fixed message lists likely causes in HTML-style line
                // breaks for the caller to show.
                return 0;

            }
            return treeParam.addrOfTree;
        }

        /// <summary>
        /// 対話的生成
        /// </summary>
        /// <returns></returns>
        private int interactiveGenerate()
        {
            // Builds the root, writes its restart code, and reads the library's status from the
            // result file in the temp folder.
            int hst = 0;
            
            try
            {
                hst = makeRootNode();
                if(hst == 0)
                    return hst;

                callDllDumpReStartCode();

                using (StreamReader sr = new StreamReader(
                        treeWorkPlace.systemTemp + "/" + dllResultText, System.Text.Encoding.GetEncoding("shift-jis")))
                {
                    string resultText = sr.ReadToEnd().TrimEnd();
                    sr.Close();

                    string[] cols = resultText.Split(',');
                    // The status is the second comma field; for example "x,6" gives 6, the
                    // no-splittable-node message, while 10 returns at once with no message.
                    long exResult = long.Parse(cols[1]);
                    if (exResult == 10)
                    {
                        // 10, 6 and other non-zero statuses return the root pointer, so the caller
                        // still refreshes the summary.
                        return hst;
                    }
                    else if (exResult == 6)
                    {
                        errMsg = "分岐条件を満たすノードが見つかりませんでした";
                        return hst;
                    }
                    else if (exResult != 0)
                    {
                        errMsg = "木モデルの生成に失敗しました";
                        return hst;
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure reading or parsing the result file lands here, returning the root
                // pointer if the build had already succeeded.
                errMsg = "データファイルの読み込みが失敗しました。 msg = " + ex.Message;
                return hst;
            }
            // Reached only for status 0; returns the current tree pointer.
            hst = treeParam.addrOfTree;
            return hst;
        }

        /// <summary>
        /// 自動生成
        /// </summary>
        /// <returns>DLLからHSTAdress</returns>
        private int autoGenerate()
        {
            // Builds the root, grows every node, and writes the restart code; returns the grow
            // result, or 0 if any step failed or threw.
            int hst = 0;

            try
            {
                hst = makeRootNode();
                if (hst == 0)
                    return hst;

                // -1 is passed as the node number for the full growth.
                hst = callDllSplitAll(-1);
                if (hst == 0)
                    return hst;

                callDllDumpReStartCode();
            }
            catch (Exception)
            {
                return hst;
            }
            return hst;
        }
        /// <summary>
        /// ファイルの有効性を判断
        /// </summary>
        /// <param name="fName">ファイルパス</param>
        /// <returns>有効性「true=有効：false=無効」</returns>
        private bool fileIsValid(string fName)
        {
            // A file counts as valid only if it exists and was last written after the cutoff date;
            // an older file is deleted.
            bool isValid = false;
            if (File.Exists(fName))
            {


                DateTime t1 = File.GetLastWriteTime(fName);
                DateTime t2 = new DateTime(PARAMETER_VERSION_RELEASE_TIME_YY, PARAMETER_VERSION_RELEASE_TIME_MM
                                                , PARAMETER_VERSION_RELEASE_TIME_DD);
                if (t1 <= t2)
                {
                    File.Delete(fName);
                    return isValid;
                }

                isValid = true;
            }

            return isValid;
        }

        /// <summary>
        /// Dllの引数設定
        /// </summary>
        private void parameter_list_set()
        {

            // Paths are normalised to forward slashes because later code joins them with "/".
            treeWorkPlace.systemRoot    = m_vmsObj.systemRoot.Replace("\\", "/");
            treeWorkPlace.systemCmd     = m_vmsObj.systemCmd.Replace("\\", "/");
            treeWorkPlace.systemIcon    = m_vmsObj.systemIcon.Replace("\\", "/");
            treeWorkPlace.systemTemp    = m_vmsObj.systemTemp.Replace("\\", "/");
            treeWorkPlace.systemUserRoot= m_vmsObj.systemUserRoot.Replace("\\", "/");
            treeWorkPlace.max_memory_size = m_vmsObj.memory_size;
            treeWorkPlace.setParFlg = true;
            // The runner gets the temp folder and the names of its result, stop and status files.
            callExe.setSystemParam(treeWorkPlace.systemTemp, dllResultText, runStopFile, runextStatusFile);
            // Needs systemUserRoot, set above, to find the parameters file.
            number_prt_format();
        }


        /// <summary>
        /// 計算に必要な情報をセット
        /// </summary>
        private void setTreeParameters()
        {
            // Every output file is named after the host info file: for "C:\w\node1.inf" the .mod,
            // .tr1 and .smy files become "C:/w/node1.mod", "C:/w/node1.tr1" and "C:/w/node1.smy".
            treeParam.parmFileName = m_vmsObj.getMyInfoFile().Replace("\\", "/");

            string setPath = Path.GetDirectoryName(treeParam.parmFileName).Replace("\\", "/");
            string fname = setPath + "/" + Path.GetFileNameWithoutExtension(treeParam.parmFileName);

            int md = 0;



            // md is passed by reference but its value is not read afterwards.
            treeParam.fileName = m_vmsObj.getInputVdtFile(ref md);
            // 0 marks the data sheet as not yet read, so makeRootNode and operation 11 load it on
            // first use.
            treeParam.dataSheetP = 0;

            treeParam.ansFileName = fname + ".mod";
            treeParam.restartCdFile = fname + ".tr1";
            treeParam.smyFileName = fname + ".smy";

            // The restart file used for reruns sits beside the real output data file, with its
            // extension replaced by .tr1.
            string tr1path = m_vmsObj.getOutputVdtFile(ref md);

            string rpath = m_vmsObj.getRealVdtPath(ref tr1path);

            setPath = Path.GetDirectoryName(rpath).Replace("\\", "/");
            fname = setPath + "/" + Path.GetFileNameWithoutExtension(rpath);
            treeParam.tr1RefPath = fname + ".tr1";

        }

        /// <summary>
        /// Dllで使うオブジェクトを新規作成する
        /// </summary>
        void makeInitDllRunNode()
        {
            // Drops the current node and its temp files before creating a new one.
            releaseDllRunNode();
            makeDllRunNode();
        }

        /// <summary>
        /// Dllで使ったオブジェクトを解放する
        /// </summary>
        private void releaseDllRunNode()
        {
            // Disconnects the run node and deletes the temp files left by library calls; every
            // error is swallowed so teardown never throws.
            try
            {
                if (dllRunNode != null)
                {
                    dllRunNode.Disconnect();
                    // Cleared so each later call wrapper sees null and takes its teardown branch.
                    dllRunNode = null;
                }

                // Empties the ds folder under the temp folder but keeps the folder itself.
                if (Directory.Exists(treeWorkPlace.systemTemp + "/ds"))
                {
                    foreach (string fn in Directory.GetFiles(treeWorkPlace.systemTemp + "/ds", "*"))
                    {
                        File.Delete(fn);
                    }
                }
                if (File.Exists(treeWorkPlace.systemTemp + "/" + dllResultText))
                    File.Delete(treeWorkPlace.systemTemp + "/" + dllResultText);
                if (File.Exists(treeWorkPlace.systemTemp + "/" + runextStatusFile))
                    File.Delete(treeWorkPlace.systemTemp + "/" + runextStatusFile);
                if (File.Exists(treeWorkPlace.systemTemp + "/" + runStopFile))
                    File.Delete(treeWorkPlace.systemTemp + "/" + runStopFile);

            }
            catch
            {
            }
        }

        /// <summary>
        /// ＤＬＬ呼び出し⇒２　メモリ読み込み確認
        /// </summary>
        /// <returns></returns>
        /// <remarks>呼び出しＤＬＬ仕様書（１做成_新気付が入る）</remarks>
        private int callDllStartByDs()
        {
            // Operation 1 builds the root tree from the loaded data sheet; returns its pointer, or
            // 0.
            int ptr = 0;
            int dllResult = 0;

            // The parameter file is rewritten with the current paths first because the library
            // reads it during this call.
            if (!editInfoContents())
                return ptr;

            //Dll移動
            string back = Environment.CurrentDirectory;
            // The library is run from its own folder; the previous directory is restored before
            // the normal returns.
            Directory.SetCurrentDirectory(treeWorkPlace.systemCmd);

            dllArgs.dllPath = treeWorkPlace.systemCmd + "/" + dllName;
            dllArgs.funName = "treeOperations";
            dllArgs.argIntLen = 1;
            dllArgs.intArgs = new Int16[] { 1 };
            dllArgs.argDblLen = 1;
            dllArgs.dblArgs = new Double[] { 0 };
            dllArgs.argLngLen = 2;
            // Inputs are the data sheet pointer and the column count from setColInfoFromVdt.
            dllArgs.lngArgs = new int[] { treeParam.dataSheetP, dsInfo.nCols };
            dllArgs.strArg1 = treeParam.parmFileName;
            // The number format the library uses when writing values.
            dllArgs.strArg2 = number_print_format; // "%.3f";

            errMsg = callExe.startDllRuning(dllRunNode, ref dllResult, ref dllArgs);

            // The node is passed by value, so this test sees the field after the call: null when
            // it had been released, which ends the tree work and returns 0.
            if (dllRunNode == null)
            {
                quitTreeProc(true);
                return ptr;
            }


            // A status of 0 in intArgs[0] after the call means success, and lngArgs[0] then holds
            // the result pointer.
            if (((Int16[])(dllArgs.intArgs))[0] == 0)
                ptr = ((int[])(dllArgs.lngArgs))[0];
            Directory.SetCurrentDirectory(back);

            return ptr;
        }

        /// <summary>
        /// ＤＬＬ呼び出し⇒全成長
        /// </summary>
        /// <param name="nodeNo">ノード番号</param>
        /// <remarks>呼び出しＤＬＬ仕様書（２　全成長）</remarks>
        private int callDllSplitAll(int nodeNo)
        {
            // Operation 4 grows every node below nodeNo in the current tree and writes the model
            // to the .mod file; returns the library's result, or 0.
            int hstType = 0;
            int dllResult = 0;

            //Dll移動
            string back = Environment.CurrentDirectory;
            Directory.SetCurrentDirectory(treeWorkPlace.systemCmd);

            dllArgs.dllPath = treeWorkPlace.systemCmd + "/" + dllName;
            dllArgs.funName = "treeOperations";
            dllArgs.argIntLen = 1;
            dllArgs.intArgs = new Int16[] { 4 };
            dllArgs.argDblLen = 1;
            dllArgs.dblArgs = new Double[] { 0 };
            dllArgs.argLngLen = 2;
            dllArgs.lngArgs = new int[] { treeParam.addrOfTree, nodeNo };
            dllArgs.strArg1 = treeParam.ansFileName;
            dllArgs.strArg2 = "";

            errMsg = callExe.startDllRuning(dllRunNode, ref dllResult, ref dllArgs);

            if (dllRunNode == null)
            {
                quitTreeProc(true);
                return hstType;
            }

            //念のため
            if (!File.Exists(treeParam.ansFileName))
            {
                errMsg = "全成長に失敗しました。";
                Directory.SetCurrentDirectory(back);
                return hstType;
            }

            if (((Int16[])(dllArgs.intArgs))[0] == 0)
                hstType = ((int[])(dllArgs.lngArgs))[0];
            Directory.SetCurrentDirectory(back);
            return hstType;
        }

        /// <summary>
        /// ＤＬＬ呼び出し⇒ノード成長
        /// </summary>
        /// <param name="nodeNo">ノード番号</param>
        /// <remarks>呼び出しＤＬＬ仕様書（３　ノード成長）</remarks>
        private int callDllSplitNode(int nodeNo)
        {
            // Operation 5 grows only the given node; same inputs and result rules as the full
            // growth.
            int hstType = 0;
            int dllResult = 0;

            //Dll移動
            string back = Environment.CurrentDirectory;
            Directory.SetCurrentDirectory(treeWorkPlace.systemCmd);

            dllArgs.dllPath = treeWorkPlace.systemCmd + "/" + dllName;
            dllArgs.funName = "treeOperations";
            dllArgs.argIntLen = 1;
            dllArgs.intArgs = new Int16[] { 5 };
            dllArgs.argDblLen = 1;
            dllArgs.dblArgs = new Double[] { 0 };
            dllArgs.argLngLen = 2;
            dllArgs.lngArgs = new int[] { treeParam.addrOfTree, nodeNo };
            dllArgs.strArg1 = treeParam.ansFileName;
            dllArgs.strArg2 = "";

            errMsg = callExe.startDllRuning(dllRunNode, ref dllResult, ref dllArgs);

            if (dllRunNode == null)
            {
                quitTreeProc(true);
                return hstType;
            }

            if (((Int16[])(dllArgs.intArgs))[0] == 0)
                hstType = ((int[])(dllArgs.lngArgs))[0];
            Directory.SetCurrentDirectory(back);

            return hstType;
        }

        /// <summary>
        /// ＤＬＬ呼び出し⇒葉化
        /// </summary>
        /// <param name="nodeNo">ノード番号</param>
        /// <remarks>呼び出しＤＬＬ仕様書（４　葉化）</remarks>
        private int callDllMakeNodeLeaf(int nodeNo)
        {
            // Operation 6 turns the given node into a leaf and writes the model to the .mod file.
            int hstType = 0;
            int dllResult = 0;

            //Dll移動
            string back = Environment.CurrentDirectory;
            Directory.SetCurrentDirectory(treeWorkPlace.systemCmd);

            dllArgs.dllPath = treeWorkPlace.systemCmd + "/" + dllName;
            dllArgs.funName = "treeOperations";
            dllArgs.argIntLen = 1;
            dllArgs.intArgs = new Int16[] { 6 };
            dllArgs.argDblLen = 1;
            dllArgs.dblArgs = new Double[] { 0 };
            dllArgs.argLngLen = 2;
            dllArgs.lngArgs = new int[] { treeParam.addrOfTree, nodeNo };
            dllArgs.strArg1 = treeParam.ansFileName;
            dllArgs.strArg2 = "";

            errMsg = callExe.startDllRuning(dllRunNode, ref dllResult, ref dllArgs);
            if (dllRunNode == null)
            {
                quitTreeProc(true);
                return hstType;
            }

            if (((Int16[])(dllArgs.intArgs))[0] == 0)
                hstType = ((int[])(dllArgs.lngArgs))[0];
            Directory.SetCurrentDirectory(back);

            return hstType;
        }

        /// <summary>
        /// ＤＬＬ呼び出し⇒CANDI 機能
        /// </summary>
        /// <param name="nodeNo">ノード番号</param>
        /// <param name="includedDs">含まれる行数</param>
        /// <param name="resultFile">チェック結果を含むファイル名</param>
        /// <remarks>呼び出しＤＬＬ仕様書（５　候補抽出）</remarks>
        private int callDllCandiCollect(int nodeNo, ref int includedDs, ref string resultFile)
        {
            // Operation 7 collects split candidates for a node into NewTreeTemp.txt in the temp
            // folder, also passing the data sheet pointer.
            int hstType = 0;
            int dllResult = 0;

            //Dll移動
            string back = Environment.CurrentDirectory;
            // Set before the call, so the caller gets the path even when the call fails.
            resultFile = treeWorkPlace.systemTemp + "/" + forciblyFile;
            Directory.SetCurrentDirectory(treeWorkPlace.systemCmd);

            dllArgs.dllPath = treeWorkPlace.systemCmd + "/" + dllName;
            dllArgs.funName = "treeOperations";
            dllArgs.argIntLen = 1;
            dllArgs.intArgs = new Int16[] { 7 };
            dllArgs.argDblLen = 1;
            dllArgs.dblArgs = new Double[] { 0 };
            dllArgs.argLngLen = 3;
            dllArgs.lngArgs = new int[] { treeParam.addrOfTree, nodeNo, treeParam.dataSheetP };
            dllArgs.strArg1 = resultFile;
            dllArgs.strArg2 = "";

            errMsg = callExe.startDllRuning(dllRunNode, ref dllResult, ref dllArgs);
            if (dllRunNode == null)
            {
                quitTreeProc(true);
                return hstType;
            }

            if (((Int16[])(dllArgs.intArgs))[0] == 0)
            {
                hstType = ((int[])(dllArgs.lngArgs))[0];
                // The second output is the included rows value that operation 8 later passes back.
                includedDs = ((int[])(dllArgs.lngArgs))[1];
            }
            Directory.SetCurrentDirectory(back);

            return hstType;
        }

        /// <summary>
        /// ＤＬＬ呼び出し⇒　強制分岐
        /// </summary>
        /// <param name="nodeNo">ノード番号</param>
        /// <param name="varNo">変数番号</param>
        /// <param name="nodeDs">DSの位置</param>
        /// <remarks>呼び出しＤＬＬ仕様書（６　CANDI結果に基づく強制成長機能）</remarks>
        private int callDllForceSplit(int nodeNo, int varNo, int nodeDs, string splitDef)
        {
            // Operation 8 splits a node on a chosen variable and split definition, passing both
            // the whole data sheet and a row data sheet.
            int hstType = 0;
            int dllResult = 0;

            //Dll移動
            string back = Environment.CurrentDirectory;
            Directory.SetCurrentDirectory(treeWorkPlace.systemCmd);

            int targetDS = nodeDs;
            // 0 means no row data sheet came from operation 7, so the whole data sheet is used for
            // both.
            if (targetDS == 0)
                targetDS = treeParam.dataSheetP;

            dllArgs.dllPath = treeWorkPlace.systemCmd + "/" + dllName;
            dllArgs.funName = "treeOperations";
            dllArgs.argIntLen = 1;
            dllArgs.intArgs = new Int16[] { 8 };
            dllArgs.argDblLen = 1;
            dllArgs.dblArgs = new Double[] { 0 };
            dllArgs.argLngLen = 5;
            dllArgs.lngArgs = new int[] { treeParam.addrOfTree, nodeNo, varNo
                                                        , treeParam.dataSheetP, targetDS };
            dllArgs.strArg1 = treeParam.ansFileName;
            dllArgs.strArg2 =  splitDef;

            // Removes an old answer file so the one read after the call can only come from this
            // call.
            if (File.Exists(treeParam.ansFileName+ ".fSpliterAnswer"))
                File.Delete(treeParam.ansFileName + ".fSpliterAnswer");

            errMsg = callExe.startDllRuning(dllRunNode, ref dllResult, ref dllArgs);

            // A message written by the library replaces the runner's message; the file is then
            // deleted.
            if (File.Exists(treeParam.ansFileName + ".fSpliterAnswer"))
            {
                using (StreamReader sr = new StreamReader(treeParam.ansFileName + ".fSpliterAnswer", System.Text.Encoding.GetEncoding("shift-jis")))
                {
                    errMsg = sr.ReadToEnd().TrimEnd();
                    sr.Close();
                }
                File.Delete(treeParam.ansFileName + ".fSpliterAnswer");
            }
            if (dllRunNode == null)
            {
                quitTreeProc(true);
                return hstType;
            }

            if (((Int16[])(dllArgs.intArgs))[0] == 0)
                hstType = ((int[])(dllArgs.lngArgs))[0];
            Directory.SetCurrentDirectory(back);

            return hstType;
        }


        /// <summary>
        /// ＤＬＬ呼び出し⇒　高さP以下の葉化
        /// </summary>
        /// <param name="nodeNo">ノード番号</param>
        /// <remarks>呼び出しＤＬＬ仕様書（７　高さP以下の葉化）</remarks>
        private int callDllMakeNodeLeafInHeight(int nodeNo)
        {
            // Operation 9 applies the leaf conversion by height from the given node, then writes
            // the model to the .mod file.
            int hstType = 0;
            int dllResult = 0;

            //Dll移動
            string back = Environment.CurrentDirectory;
            Directory.SetCurrentDirectory(treeWorkPlace.systemCmd);

            dllArgs.dllPath = treeWorkPlace.systemCmd + "/" + dllName;
            dllArgs.funName = "treeOperations";
            dllArgs.argIntLen = 1;
            dllArgs.intArgs = new Int16[] { 9 };
            dllArgs.argDblLen = 1;
            dllArgs.dblArgs = new Double[] { 0 };
            dllArgs.argLngLen = 2;
            dllArgs.lngArgs = new int[] { treeParam.addrOfTree, nodeNo };
            dllArgs.strArg1 = treeParam.ansFileName;
            dllArgs.strArg2 = "";

            errMsg = callExe.startDllRuning(dllRunNode, ref dllResult, ref dllArgs);

            if (dllRunNode == null)
            {
                quitTreeProc(true);
                return hstType;
            }

            if (((Int16[])(dllArgs.intArgs))[0] == 0)
                hstType = ((int[])(dllArgs.lngArgs))[0];
            Directory.SetCurrentDirectory(back);

            return hstType;
        }

        /// <summary>
        /// コードボランをダンプファイルに出力
        /// 又はダンプファイルからメモリにコピー
        /// </summary>
        /// <returns>処理結果</returns>
        private int callDllDumpReStartCode()
        {
            // Operation 10 passes the current tree pointer and the restart file path; returns the
            // library's result, or 0.
            int hstType = 0;
            int dllResult = 0;

            //Dll移動
            string back = Environment.CurrentDirectory;
            Directory.SetCurrentDirectory(treeWorkPlace.systemCmd);

            dllArgs.dllPath = treeWorkPlace.systemCmd + "/" + dllName;
            dllArgs.funName = "treeOperations";
            dllArgs.argIntLen = 1;
            dllArgs.intArgs = new Int16[] { 10 };
            dllArgs.argDblLen = 1;
            dllArgs.dblArgs = new Double[] { 0 };
            dllArgs.argLngLen = 1;
            dllArgs.lngArgs = new int[] { treeParam.addrOfTree };
            dllArgs.strArg1 = treeParam.restartCdFile;
            dllArgs.strArg2 = "";

            errMsg = callExe.startDllRuning(dllRunNode, ref dllResult, ref dllArgs);

            if (dllRunNode == null)
            {
                quitTreeProc(true);
                return hstType;
            }

            if (((Int16[])(dllArgs.intArgs))[0] == 0)
                hstType = ((int[])(dllArgs.lngArgs))[0];
            Directory.SetCurrentDirectory(back);

            return hstType;
        }

        /// <summary>
        /// Operation 11 reads a tree from the restart file at tr1RefPath and returns its pointer,
        /// or 0; callers pass a non-zero result to callDllDumpModelCode.
        /// </summary>
        public int callDllReadReStartCode()
        {
            int hstType = 0;
            int dllResult = 0;

            //Dll移動
            string back = Environment.CurrentDirectory;
            Directory.SetCurrentDirectory(treeWorkPlace.systemCmd);

            dllArgs.dllPath = treeWorkPlace.systemCmd + "/" + dllName;
            dllArgs.funName = "treeOperations";
            dllArgs.argIntLen = 1;
            dllArgs.intArgs = new Int16[] { 11 };
            dllArgs.argDblLen = 1;
            dllArgs.dblArgs = new Double[] { 0 };
            dllArgs.argLngLen = 1;
            dllArgs.lngArgs = new int[] { 0 };
            dllArgs.strArg1 = treeParam.tr1RefPath;

            // The early returns come after the directory change, so they change it back first.
            if (!File.Exists(treeParam.fileName))
            {
                Directory.SetCurrentDirectory(back);
                return hstType;
            }
            // An empty input data file is accepted only when no restart file exists; otherwise it
            // is reported as a restart error.
            FileInfo tr = new FileInfo(treeParam.fileName);

            if (tr.Length == 0) 
            {
                if ( File.Exists(treeParam.tr1RefPath))
                {
                    errMsg = "Restart File Error!";
                    Directory.SetCurrentDirectory(back);
                    return hstType;
                }
                else
                    dllArgs.strArg1 = treeParam.tr1RefPath;
            }
            // Same number format as the root-building call.
            dllArgs.strArg2 = number_print_format; //"%.3f";

            errMsg = callExe.startDllRuning(dllRunNode, ref dllResult, ref dllArgs);

            if (dllRunNode == null)
            {
                hstType = 0;
                quitTreeProc(true);
                return hstType;
            }

            if (((Int16[])(dllArgs.intArgs))[0] == 0)
                hstType = ((int[])(dllArgs.lngArgs))[0];
            Directory.SetCurrentDirectory(back);

            return hstType;
        }

        /// <summary>
        /// Operation 12 writes the model of the given tree to the .mod file; callers use it right
        /// after reading a tree from the restart file.
        /// </summary>
        public int callDllDumpModelCode(int addrOfTree)
        {
            int hstType = 0;
            int dllResult = 0;

            //Dll移動
            string back = Environment.CurrentDirectory;
            Directory.SetCurrentDirectory(treeWorkPlace.systemCmd);

            dllArgs.dllPath = treeWorkPlace.systemCmd + "/" + dllName;
            dllArgs.funName = "treeOperations";
            dllArgs.argIntLen = 1;
            dllArgs.intArgs = new Int16[] { 12 };
            dllArgs.argDblLen = 1;
            dllArgs.dblArgs = new Double[] { 0 };
            dllArgs.argLngLen = 1;
            dllArgs.lngArgs = new int[] { addrOfTree };
            dllArgs.strArg1 = treeParam.ansFileName;
            dllArgs.strArg2 = "";

            errMsg = callExe.startDllRuning(dllRunNode, ref dllResult, ref dllArgs);

            if (dllRunNode == null)
            {
                quitTreeProc(true);
                return hstType;
            }

            if (((Int16[])(dllArgs.intArgs))[0] == 0)
                hstType = ((int[])(dllArgs.lngArgs))[0];
            Directory.SetCurrentDirectory(back);

            return hstType;
        }

        /// <summary>
        /// ＤＬＬ呼び出し⇒設計書含有木自動生成
        /// </summary>
        /// <param name="nodeNo">ノード番号</param>
        /// <remarks></remarks>
        private int callDllMakeNodeLeafAuto(int nodeNo)
        {
            // Operation 15 passes the tree pointer and node number and writes the model to the
            // .mod file.
            int hstType = 0;
            int dllResult = 0;

            //Dll移動
            string back = Environment.CurrentDirectory;
            Directory.SetCurrentDirectory(treeWorkPlace.systemCmd);

            dllArgs.dllPath = treeWorkPlace.systemCmd + "/" + dllName;
            dllArgs.funName = "treeOperations";
            dllArgs.argIntLen = 1;
            dllArgs.intArgs = new Int16[] { 15 };
            dllArgs.argDblLen = 1;
            dllArgs.dblArgs = new Double[] { 0 };
            dllArgs.argLngLen = 2;
            dllArgs.lngArgs = new int[] { treeParam.addrOfTree, nodeNo };
            dllArgs.strArg1 = treeParam.ansFileName;
            dllArgs.strArg2 = "";

            errMsg = callExe.startDllRuning(dllRunNode, ref dllResult, ref dllArgs);

            if (dllRunNode == null)
            {
                quitTreeProc(true);
                return hstType;
            }

            if (((Int16[])(dllArgs.intArgs))[0] == 0)
                hstType = ((int[])(dllArgs.lngArgs))[0];
            Directory.SetCurrentDirectory(back);

            return hstType;
        }

        /// <summary>
        /// Operation 16 writes the summary of the current tree to the .smy file with 2 as its
        /// second argument.
        /// </summary>
        private int callDllTreeModelDisp()
        {
            int hstType = 0;
            int dllResult = 0;

            //Dll移動
            string back = Environment.CurrentDirectory;
            Directory.SetCurrentDirectory(treeWorkPlace.systemCmd);

            dllArgs.dllPath = treeWorkPlace.systemCmd + "/" + dllName;
            dllArgs.funName = "treeOperations";
            dllArgs.argIntLen = 1;
            dllArgs.intArgs = new Int16[] { 16 };
            dllArgs.argDblLen = 1;
            dllArgs.dblArgs = new Double[] { 0 };
            dllArgs.argLngLen = 2;
            dllArgs.lngArgs = new int[] { treeParam.addrOfTree, 2 };
            dllArgs.strArg1 = treeParam.smyFileName;
            dllArgs.strArg2 = "";

            // Appends rather than replaces, so a message from the preceding operation survives in
            // the reply.
            errMsg += callExe.startDllRuning(dllRunNode, ref dllResult, ref dllArgs);

            if (dllRunNode == null)
            {
                quitTreeProc(true);
                return hstType;
            }

            if (((Int16[])(dllArgs.intArgs))[0] == 0)
                hstType = ((int[])(dllArgs.lngArgs))[0];
            Directory.SetCurrentDirectory(back);

            return hstType;
        }

        /// <summary>
        /// 含まれない行DSの生成
        /// </summary>
        /// <param name="ds">含まれる行DS</param>
        /// <returns>処理結果</returns>
        private int callDeleteIncludedRowsDs(int ds)
        {
            // Operation 18 passes a row data sheet pointer and two zeros; it has no null-node
            // check and returns lngArgs[0] without looking at the status.
            int dllResult = 0;
            //Dll移動
            string back = Environment.CurrentDirectory;
            Directory.SetCurrentDirectory(treeWorkPlace.systemCmd);

            dllArgs.dllPath = treeWorkPlace.systemCmd + "/" + dllName;
            dllArgs.funName = "treeOperations";
            dllArgs.argIntLen = 1;
            dllArgs.intArgs = new Int16[] { 18 };
            dllArgs.argDblLen = 1;
            dllArgs.dblArgs = new Double[] { 0 };
            dllArgs.argLngLen = 3;
            dllArgs.lngArgs = new int[] { ds, 0, 0 };
            dllArgs.strArg1 = "";
            dllArgs.strArg2 = "";

            errMsg = callExe.startDllRuning(dllRunNode, ref dllResult, ref dllArgs);
            int result = ((int[])(dllArgs.lngArgs))[0];
            Directory.SetCurrentDirectory(back);

            return result;
        }

        /// <summary>
        /// ＤＳ取り込み
        /// </summary>
        /// <returns></returns>
        private int callReadDataSheetBinary()
        {
            // Operation 90 loads the input data file into library memory, passing the host memory
            // size, and returns the data sheet pointer from lngArgs[0] without checking the
            // status.
            int dtShtP = 0;
            int dllResult = 0;


            //Dll移動
            string back = Environment.CurrentDirectory;
            Directory.SetCurrentDirectory(treeWorkPlace.systemCmd);

            dllArgs.dllPath = treeWorkPlace.systemCmd + "/" + dllName;
            dllArgs.funName = "treeOperations";
            dllArgs.argIntLen = 1;
            dllArgs.intArgs = new Int16[] { 90 };
            dllArgs.argDblLen = 1;
            dllArgs.dblArgs = new Double[] { 0 };
            dllArgs.argLngLen = 1;
            dllArgs.lngArgs = new int[] { m_vmsObj.memory_size };
            dllArgs.strArg1 = treeParam.fileName;
            dllArgs.strArg2 = "";

            errMsg = callExe.startDllRuning(dllRunNode, ref dllResult, ref dllArgs);
            if (dllRunNode == null)
            {
                quitTreeProc(true);
                return dtShtP;
            }
            dtShtP = ((int[])(dllArgs.lngArgs))[0];
            Directory.SetCurrentDirectory(back);

            return dtShtP;
        }

        /// <summary>
        /// 自動計算開始
        /// </summary>
        /// <returns></returns>
        private int callAutoRun()
        {
            // Calls the treeAutoRun1 entry with the data sheet pointer and the parameter file;
            // lngArgs[0] after the call is the result, where 0 is failure in run().
            int retVal = 0;
            int dllResult = 0;

            //Dll移動
            string back = Environment.CurrentDirectory;
            Directory.SetCurrentDirectory(treeWorkPlace.systemCmd);

            dllArgs.dllPath = treeWorkPlace.systemCmd + "/" + dllName;
            dllArgs.funName = "treeAutoRun1";
            dllArgs.argIntLen = 1;
            dllArgs.intArgs = new Int16[] { 0 };
            dllArgs.argDblLen = 1;
            dllArgs.dblArgs = new Double[] { 0 };
            dllArgs.argLngLen = 1;
            dllArgs.lngArgs = new int[] { treeParam.dataSheetP };
            dllArgs.strArg1 = treeParam.parmFileName;
            dllArgs.strArg2 = "";

            errMsg = callExe.startDllRuning(dllRunNode, ref dllResult, ref dllArgs);
            if (dllRunNode == null)
            {
                quitTreeProc(true);
                return retVal;
            }
            retVal = ((int[])(dllArgs.lngArgs))[0];
            Directory.SetCurrentDirectory(back);


            return retVal;
        }

        /// <summary>
        /// 渡り情報を編集
        /// </summary>
        /// <returns></returns>
        private bool editInfoContents()
        {

            //値編集
            string allInfo;
            // Rewrites four key=value lines of the Shift_JIS parameter file with the current
            // input, restart, result and memory values; returns false if reading or writing
            // throws.
            int sttIdx, endIdx;
            string getInfo;

            try
            {
                using (StreamReader sr = new StreamReader(treeParam.parmFileName, System.Text.Encoding.GetEncoding("Shift_JIS")))
                {
                    allInfo = sr.ReadToEnd();
                    sr.Close();

                    string[] paramKeys = new string[]{"input_vdt_file=", "restart_file=", "result_file=", "max_memory="};
                    string[] paramValue = new string[] {treeParam.fileName, treeParam.restartCdFile, treeParam.ansFileName,
                                                            m_vmsObj.memory_size.ToString()};
                    for(int i = 0; i < paramKeys.Length; i++)
                    {
                        // For a found key the text up to the next CRLF is swapped:
                        // "restart_file=old.tr1\r\n" becomes "restart_file=C:/w/node1.tr1\r\n".
                        // String.Replace swaps every occurrence of that exact text.
                        sttIdx = allInfo.IndexOf(paramKeys[i]);
                        if (sttIdx >= 0)
                        {
                            endIdx = allInfo.IndexOf("\r\n", sttIdx);
                            // A key on the last line without CRLF is replaced up to the end of the
                            // text.
                            if (endIdx < 0)
                                endIdx = allInfo.Length;
                            getInfo = allInfo.Substring(sttIdx, endIdx - sttIdx);
                            allInfo = allInfo.Replace(getInfo, paramKeys[i] + paramValue[i]);
                        }
                        else
                            allInfo += paramKeys[i] + paramValue[i] + "\r\n";
                    }

                    // The file is overwritten, not appended, with the edited text.
                    using (StreamWriter sw = new StreamWriter(treeParam.parmFileName, false, System.Text.Encoding.GetEncoding("shift_jis")))
                    {
                        sw.Write(allInfo);

                        sw.Close();
                    }
                }
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }


        /// <summary>
        /// ツリー終了処理
        /// </summary>
        /// <param name="abNormalExit"></param>
        private void quitTreeProc(bool abNormalExit)
        {
            // Only an abnormal exit deletes the restart file, so a normal exit keeps it for later
            // reruns.
            if( abNormalExit && File.Exists(treeParam.restartCdFile))
                File.Delete(treeParam.restartCdFile);

            isRunning = false;

            // Both teardown steps run on every exit; the run node is null afterwards.
            releaseDllRunNode();
            removeALiveFile();
        }

        private void removeALiveFile()
        {
            //クラスファイルから、AssemblyTitle属性値を取得する
            AssemblyTitleAttribute titleAttribute = (AssemblyTitleAttribute)Attribute.GetCustomAttribute(
                    Assembly.GetExecutingAssembly(), typeof(AssemblyTitleAttribute));

            // The alive file is named after the assembly title and lives in the temp folder;
            // File.Delete does nothing when it is already gone.
            string aliveF = treeWorkPlace.systemTemp + "/" + titleAttribute.Title;
            File.Delete(aliveF);
        }
        /// <summary>
        /// Returns true without doing anything.
        /// </summary>
        private bool recvAttachFile(long rcvNo, string[] fromLocalPath, string[] toFileName)
        {
            return true;
        }


        /// <summary>
        /// Builds number_print_format from the user's sysParameters.txt: the first line is skipped,
        /// the second gives the digits, and the third gives 0 for fixed or any other value for
        /// exponent. For example, lines "x", "4" and "1" give "%.4e".
        /// </summary>
        private void number_prt_format()
        {
            int digit = 3;
            int notation = 0;
            try
            {
                using (StreamReader sr = new StreamReader(
                    treeWorkPlace.systemUserRoot + "/sysParameters.txt", System.Text.Encoding.GetEncoding("shift-jis")))   //《02062》Shift-JIS
                {

                    string str = sr.ReadLine();
                    str = sr.ReadLine();
                    // If the file is missing or a line is not a number, the digits and notation read
                    // so far (3 and fixed by default) make the format in the catch below.
                    digit = int.Parse(str);
                    number_print_format = "%." + digit;
                    str = sr.ReadLine();
                    notation = int.Parse(str);
                    if (notation == 0)
                        number_print_format = number_print_format + "f";
                    else
                        number_print_format = number_print_format + "e";
                    sr.Close();
                }
            }
            catch
            {
                // For example, a file with "2" as its second line and no third line throws on
                // parsing the missing line and gives "%.2f".
                number_print_format = "%." + digit + (notation == 0 ? "f" : "e");
            }
        }

        /// <summary>
        /// Parses the .mod file into JsonTree nodes and returns true only if the whole file was
        /// read; on failure jsonTree may hold only the nodes read so far.
        /// </summary>
        private bool makeModel2JSON()
        {
            bool result = false;
            string line;
            Dictionary<int, string> cndDict = new Dictionary<int, string>();
            Dictionary<int, JsonTree> jsonTreeDict = new Dictionary<int, JsonTree>();

            jsonTree = null;

            try
            {
                using (StreamReader sr = new StreamReader(treeParam.ansFileName, System.Text.Encoding.GetEncoding("shift-jis")))   //《02062》Shift-JIS
                {
                    // The header line holds the model type and target name; "CATEGORY" selects
                    // category rates below, anything else a single value.
                    line = sr.ReadLine();
                    String[] cols = line.Split(',');
                    string ptrn = cols[0];
                    string tgt = cols[1];

                    // Each node takes four lines: id, parent, weight and gain; the branch bounds;
                    // the name and data values; then a condition or "Leaf".
                    while (sr.Peek() >= 0)
                    {
                        line = sr.ReadLine();
                        JsonTree node = new JsonTree();


                        cols = line.Split(',');
                        node.id = int.Parse(cols[0]);
                        // Add throws on a repeated id, which ends the parse through the catch.
                        jsonTreeDict.Add(node.id, node);

                        // Parent -1 marks the root, which receives the header's type and target.
                        if (int.Parse(cols[1]) == -1)
                        {
                            jsonTree = node;
                            node.parent = null;
                            node.kind = ptrn;
                            node.target = tgt;
                        }
                        else
                        {
                            // A parent must appear earlier in the file and must not be a leaf,
                            // because only non-leaf nodes get a children list.
                            node.parent = jsonTreeDict[int.Parse(cols[1])];

                            node.parent.children.Add(node);
                        }
                        node.weight = double.Parse(cols[2]);
                        node.gain = double.Parse(cols[3]);

                        line = sr.ReadLine();
                        cols = line.Split(',');

                        // A single-field line means no branch info, as for the root. Otherwise
                        // "-inf" or "inf" leave that bound unset, and the condition comes from the
                        // parent's fourth line.
                        if(cols.Length > 1)
                        {
                            if (cols[1] != "-inf")
                                node.branchInfo.lValue = double.Parse(cols[1]);
                            if (cols[2] != "inf")
                                node.branchInfo.rValue = double.Parse(cols[2]);
                            node.branchInfo.condition = cndDict[node.parent.id];
                        }

                        line = sr.ReadLine();
                        cols = line.Split(',');
                        node.name = cols[1];

                        if (ptrn == "CATEGORY")
                        {
                            Dictionary<string, double> ctgyRate = new Dictionary<string, double>();
                            // Category data come in name and rate pairs from the third field:
                            // ",n,A,0.4,B,0.6" gives A=0.4 and B=0.6.
                            for (int i = 2; i < cols.Length; i+=2)
                            {
                                ctgyRate.Add(cols[i], double.Parse(cols[i + 1]));
                            }
                            node.dataInfo.ctgryRate = ctgyRate;
                        }
                        else
                        { 
                            node.dataInfo.regValue = double.Parse(cols[2]);
                        }

                        line = sr.ReadLine();
                        cols = line.Split(',');

                        // A non-leaf node gets its children list here and records its condition
                        // for its children's branch info.
                        if (cols[0] != "Leaf")
                        {
                            node.children = new List<JsonTree>();
                            cndDict.Add(node.id, cols[0]);
                        }
                    }
                    sr.Close();
                    result = true;
                }
            }
            catch (Exception)
            {

            }
            return result;
        }

        /// <summary>
        /// Returns false without doing anything.
        /// </summary>
        private bool GetExcel(ref Microsoft.Office.Interop.Excel.Application xlApp
                                                    , Microsoft.Office.Interop.Excel.Workbook xlBook
                                                    , Microsoft.Office.Interop.Excel.Worksheet xlSheet, ref string msg)
        {
            return false;
        }
        /// <summary>
        /// Returns 0 without doing anything.
        /// </summary>
        private long dumpToExcel(Microsoft.Office.Interop.Excel.Worksheet xlSheet, Microsoft.Office.Interop.Excel.Application xlApp
                                            , long myRow, long myCol)
        {
            return 0;
        }
        #endregion
    }
}
