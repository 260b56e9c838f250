/*
 * Drives a clsCallMakeTreeDll node through the calls a host makes: initSet and loadObject on a
 * fresh temp folder, then run, operation codes, getJsonTreeModel, print, hasResult and exit. Each
 * test calls load first. load writes the table, the Shift_JIS info file and sysParameters.txt,
 * then builds the host, so m_host stays null until load runs. Results are checked through the
 * files the node leaves beside its info file (.mod, .tr1, .smy, .ifo) and through the host's
 * messages and runIsOK flag. AnswerHost and AnswerNode replace the run server's answer file after
 * a restart dump, which steers the node onto its error paths.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
using Newtonsoft.Json.Linq;
using prjBextActiveX;
using VMSDLLNode;
using Xunit;

namespace CallMakeTreeDll.Tests
{
    /// <summary>
    /// The node's jobs as the host drives them, on the host and run-server stand-ins.
    /// </summary>
    public class TreeNodeJobsTests : IDisposable
    {
        /// <summary>
        /// Five rows: two setosa, two versicolor and one virginica. The root class rates expected
        /// below are therefore 2/5 = 0.4, 0.4 and 1/5 = 0.2, and the printed root shows (5).
        /// </summary>
        const string Table = "length,class\n5.1,setosa\n4.9,setosa\n7.0,versicolor\n6.4,versicolor\n6.3,virginica\n";
        const string Interactive = "対話画面での生成";
        /// <summary>
        /// Used both to write node.ifo and to read node.mod and node.ifo back.
        /// </summary>
        static readonly Encoding sjis = Encoding.GetEncoding("shift_jis");
        /// <summary>
        /// xUnit builds a new instance of this class for each test, so each test gets its own
        /// folder and no files carry over; Dispose deletes it.
        /// </summary>
        readonly string m_dir = Path.Combine(Path.GetTempPath(), "CallMakeTreeDll.Tests", Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Captured at construction so Dispose can go back to it.
        /// </summary>
        readonly string m_cwd = Environment.CurrentDirectory;
        clsVmsObj m_host;
        /// <summary>
        /// One node per test; the loadObject failure test builds a second node, so this one keeps
        /// its loaded state.
        /// </summary>
        readonly clsCallMakeTreeDll m_node = new clsCallMakeTreeDll();

        // The node's folder holds the table, its info file (Shift_JIS, CRLF) and sysParameters.txt.
        void load(string method, string table = Table, string answer = "")
        {
            Directory.CreateDirectory(m_dir);
            File.WriteAllText(file("in.csv"), table);
            // Names the generation method and the target column class. The automatic run test
            // later checks that the target line survives and that the node appends its file keys.
            File.WriteAllText(file("node.ifo"), "生成方法=" + method + "\r\n目的変数=class\r\n", sjis);
            File.WriteAllText(file("sysParameters.txt"), "sysParameters\r\n3\r\n0\r\n");
            // An empty answer keeps the plain host. Any other value, null included, selects
            // AnswerHost, so a null answer means the answer file is deleted and not rewritten.
            m_host = answer == "" ? new clsVmsObj(file("in.csv"), m_dir) : new AnswerHost(file("in.csv"), m_dir, answer);
            // initSet comes before loadObject, and every job in these tests needs loadObject to
            // have returned true.
            m_node.initSet(m_host);
            Assert.True(m_node.loadObject(m_host));
        }

        string file(string name)
        {
            return Path.Combine(m_dir, name);
        }

        public void Dispose()
        {
            // Leaves m_dir before deleting it, because a folder that is the process's current
            // directory cannot be removed on Windows.
            Directory.SetCurrentDirectory(m_cwd);
            if (Directory.Exists(m_dir))
                Directory.Delete(m_dir, true);
        }

        [Fact]
        public void InitSet_DeclaresTableInputAndResultOutput()
        {
            load(Interactive);
            // Slots 1 and 4 carry the input and output names as string arrays.
            Assert.Equal(new[] { "table" }, (string[])m_host.ioInfo[1]);
            Assert.Equal(new[] { "result" }, (string[])m_host.ioInfo[4]);
            Assert.Equal("7046", m_host.ioInfo[7]);
        }

        [Fact]
        public void LoadObject_FailsWhenTheTableHeaderCannotBeRead()
        {
            load(Interactive);
            // Emptying the table after the first load leaves no header row, so a second, fresh
            // node is expected to fail loadObject.
            File.WriteAllText(file("in.csv"), "");
            Assert.False(new clsCallMakeTreeDll().loadObject(m_host));
        }

        [Fact]
        public void Run_Automatic_WritesTheTreeAndTheInfoFileKeys()
        {
            load("自動生成");
            Assert.True(m_node.run());
            Assert.True(m_host.runIsOK);
            // The mod carries the root rates from Table: 2 of 5 setosa gives 0.4, and 1 of 5
            // virginica gives 0.2.
            Assert.Contains("setosa,0.4,versicolor,0.4,virginica,0.2", File.ReadAllText(file("node.mod"), sjis));
            string info = File.ReadAllText(file("node.ifo"), sjis);
            Assert.Contains("目的変数=class\r\n", info);
            // The input, restart and result paths are appended as key=value lines ending in CRLF,
            // in this order.
            Assert.Contains("input_vdt_file=" + file("in.csv") + "\r\nrestart_file=" + file("node.tr1") + "\r\nresult_file=" + file("node.mod") + "\r\n", info);
        }

        [Fact]
        public void Run_Interactive_ReloadsTheSavedTreeEachTime()
        {
            load(Interactive);
            // Code 1 builds the interactive root and writes node.tr1, which run needs in order to
            // rebuild the tree.
            m_node.operation(new object[] { 1 });
            // Deleting the mod shows that the next run writes it again from the saved tree; the
            // second run shows the run can repeat.
            File.Delete(file("node.mod"));
            Assert.True(m_node.run());
            Assert.True(File.Exists(file("node.mod")));
            Assert.True(m_node.run());
        }

        [Fact]
        public void Run_Interactive_WithoutTr1_WarnsTheHost()
        {
            load(Interactive);
            // Without code 1 no node.tr1 exists, so run fails with a single warning and runIsOK
            // stays false.
            Assert.False(m_node.run());
            Assert.Equal("Warning: モデルファイルがないため、「対話的生成」の場合に再実行はできません。", Assert.Single(m_host.messages));
            Assert.False(m_host.runIsOK);
        }

        [Fact]
        public void Operation_InteractiveRoot_ReturnsTheTreeAndItsFiles()
        {
            load(Interactive);
            object[] ret = m_node.operation(new object[] { 1 });
            // Slot 0 is a nonzero tree handle. Slots 1 to 4 are 1, an empty error text, and the
            // mod and summary paths.
            Assert.NotEqual(0, ret[0]);
            Assert.Equal(new object[] { 1, "", file("node.mod"), file("node.smy") }, new[] { ret[1], ret[2], ret[3], ret[4] });
            Assert.True(File.Exists(file("node.tr1")));
            // The summary names the target and counts one node, the root alone.
            Assert.Equal("target,class\r\nnodes,1\r\n", File.ReadAllText(file("node.smy")));
            Assert.True(m_host.runIsOK);
        }

        [Fact]
        public void Operation_NodeEdits_RewriteTheMod()
        {
            load(Interactive);
            // Keeps the root handle: each edit code applied to node 0L must return that same
            // handle and rewrite node.mod.
            object root = m_node.operation(new object[] { 1 })[0];
            foreach (int op in new[] { 4, 5, 6, 9, 15 })
            {
                File.Delete(file("node.mod"));
                Assert.Equal(root, m_node.operation(new object[] { op, 0L })[0]);
                Assert.True(File.Exists(file("node.mod")));
            }
        }

        [Fact]
        public void Operation_CandidatesThenForcedSplit_AddTheirItem()
        {
            load(Interactive);
            m_node.operation(new object[] { 1 });
            // Code 7 lists split candidates for node 0 and returns the candidate file's path in
            // slot 5.
            object[] candi = m_node.operation(new object[] { 7, 0 });
            Assert.NotEqual(0, candi[0]);
            Assert.True(File.Exists((string)candi[5]));
            // Code 8 forces a split of node 0 on column length; slot 5 is expected to be nonzero.
            object[] split = m_node.operation(new object[] { 8, 0, 1, "length" });
            Assert.NotEqual(0, split[0]);
            Assert.NotEqual(0, split[5]);
        }

        [Fact]
        public void Operation_AutoGenerate_DumpsTheRestartFile()
        {
            load(Interactive);
            // Code 0 generates the tree automatically yet still dumps node.tr1, unlike batch code
            // -1 below.
            Assert.NotEqual(0, m_node.operation(new object[] { 0 })[0]);
            Assert.True(File.Exists(file("node.tr1")));
        }

        [Fact]
        public void Operation_DumpAndReadRestart()
        {
            load(Interactive);
            // With no tree built yet, dumping the restart (code 10) returns 0.
            Assert.Equal(0, m_node.operation(new object[] { 10 })[0]);
            m_node.operation(new object[] { 1 });
            File.Delete(file("node.tr1"));
            // Once the root exists, code 10 writes the deleted node.tr1 again and returns nonzero.
            Assert.NotEqual(0, m_node.operation(new object[] { 10 })[0]);
            File.Delete(file("node.mod"));
            // Code 11 reads the restart back and writes node.mod again.
            Assert.NotEqual(0, m_node.operation(new object[] { 11 })[0]);
            Assert.True(File.Exists(file("node.mod")));
        }

        [Fact]
        public void Operation_Batch_RunsAutomatically()
        {
            load(Interactive);
            // Code -1 returns exactly 1 and leaves only node.mod, with no restart file.
            Assert.Equal(1, m_node.operation(new object[] { -1 })[0]);
            Assert.False(File.Exists(file("node.tr1")));
            Assert.True(File.Exists(file("node.mod")));
        }

        [Fact]
        public void GetJsonTreeModel_RootCarriesTheClassRates()
        {
            load(Interactive);
            m_node.operation(new object[] { 1 });
            // The JSON root carries the target name and, under dataInfo.ctgryRate, the class
            // shares from Table.
            JObject root = JObject.Parse(m_node.getJsonTreeModel());
            Assert.Equal("class", (string)root["target"]);
            Assert.Equal(0.4, (double)root["dataInfo"]["ctgryRate"]["setosa"]);
            Assert.Equal(0.2, (double)root["dataInfo"]["ctgryRate"]["virginica"]);
        }

        [Fact]
        public void Print_ShowsTheTreeOfTheMod()
        {
            load(Interactive);
            m_node.operation(new object[] { 1 });
            string shown = null;
            // print blocks in a modal form. A WinForms timer ticking on the same message loop
            // reads the tree and closes the form, which lets print return.
            Timer timer = new Timer();
            timer.Interval = 500;
            timer.Tick += delegate
            {
                timer.Stop();
                // Copies OpenForms first, because closing a form changes that collection during
                // the loop.
                foreach (Form f in new System.Collections.ArrayList(Application.OpenForms))
                {
                    // The form's first control is read as the TreeView. Its root text lists the
                    // target, each class rate and the row count 5.
                    shown = ((TreeView)f.Controls[0]).Nodes[0].Text;
                    f.Close();
                }
            };
            timer.Start();
            object[] args = { 1 };
            // print hands back the very array it was given.
            Assert.Same(args, m_node.print(args));
            Assert.Equal("class setosa 0.4 versicolor 0.4 virginica 0.2 (5)", shown);
        }

        [Fact]
        public void HostQueriesAndExit()
        {
            load(Interactive);
            m_node.operation(new object[] { 1 });
            // hasResult gives the restart path and a stop-file path, joined to the host's
            // systemTemp with a forward slash.
            Assert.Equal(new object[] { file("node.tr1"), m_host.systemTemp + "/vdmRuNExeStopFile.txt" }, m_node.hasResult(null));
            // exit leaves an .isCanceled marker next to node.tr1 and keeps node.tr1 itself.
            m_node.exit();
            Assert.True(File.Exists(file("node.tr1.isCanceled")));
            Assert.True(File.Exists(file("node.tr1")));
        }

        [Fact]
        public void FailedRoot_ReportsTheReasonFromTheErrMsgFile()
        {
            // Both rows are setosa, so the target has one value and the root fails. The reason is
            // read from node.ifo.ErrMsg, and that file is gone afterwards.
            load(Interactive, "length,class\n5.1,setosa\n4.9,setosa\n");
            object[] ret = m_node.operation(new object[] { 1 });
            Assert.Equal(0, ret[0]);
            Assert.Equal("初期木作成失敗：目的変数に１種類の値しか含まれていない", ret[2]);
            Assert.False(File.Exists(file("node.ifo.ErrMsg")));
        }

        [Theory]
        [InlineData("10,10", "")]
        [InlineData("10,6", "分岐条件を満たすノードが見つかりませんでした")]
        [InlineData("10,3", "木モデルの生成に失敗しました")]
        [InlineData(null, "データファイルの読み込みが失敗しました。 msg = ")]
        public void InteractiveRoot_ReadsTheRestartDumpCode(string answer, string errMsg)
        {
            // The answer is the line the run server reports after the dump. "10,10" gives no
            // message, while "10,6" and "10,3" give their texts. A missing file (null) gives a
            // read-failure text with more detail after it. The handle is nonzero in every case.
            load(Interactive, Table, answer);
            object[] ret = m_node.operation(new object[] { 1 });
            Assert.NotEqual(0, ret[0]);
            Assert.StartsWith(errMsg, (string)ret[2]);
            // StartsWith passes for any text when errMsg is empty, so that case also checks
            // equality.
            if (errMsg == "")
                Assert.Equal("", ret[2]);
        }

        // A host whose run server reports the given runDllResult.txt line (none when null) after a restart dump.
        class AnswerHost : clsVmsObj
        {
            readonly string m_answer;

            public AnswerHost(string table, string workDir, string answer) : base(table, workDir)
            {
                m_answer = answer;
            }

            public override object getDllRunNode()
            {
                return new AnswerNode(m_answer);
            }
        }

        class AnswerNode : vmsNodeRun
        {
            readonly string m_answer;

            public AnswerNode(string answer)
            {
                m_answer = answer;
            }

            /// <summary>
            /// Runs the request as normal, then, only for code 10 (the restart dump), replaces the
            /// answer file so the node reads m_answer or finds no file.
            /// </summary>
            public override int startRuning(string funName, object dllPath, ref short argIntLen, ref short argDblLen, ref short argLngLen, ref string strArg1, ref string strArg2, ref Array intArgs, ref Array dblArgs, ref Array lngArgs, ref int resultPointer, ref string statusFile, ref string answerFile, ref string stopFile)
            {
                int ret = base.startRuning(funName, dllPath, ref argIntLen, ref argDblLen, ref argLngLen, ref strArg1, ref strArg2, ref intArgs, ref dblArgs, ref lngArgs, ref resultPointer, ref statusFile, ref answerFile, ref stopFile);
                // The first int argument is the operation code, boxed as a short.
                if ((short)intArgs.GetValue(0) == 10)
                {
                    File.Delete(answerFile);
                    if (m_answer != null)
                        File.WriteAllText(answerFile, m_answer);
                }
                return ret;
            }
        }
    }
}
