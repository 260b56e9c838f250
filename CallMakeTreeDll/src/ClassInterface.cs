/*
 * Exposes the tree and random forest node to COM as an IDispatch object with ProgId
 * CallMakeTreeDll.clsCallMakeTreeDll. initSet registers the node's one required input "table", one
 * required output "result", its icon and its help context with the host VMS object. loadObject
 * creates a NewTree, and the remaining calls pass through to it. loadObject must therefore run
 * before run, exit, print, operation, hasResult, toExcel or getJsonTreeModel.
 */
using System;
using System.Runtime.InteropServices;
using prjBextActiveX;
using VMSDLLNode;
using System.Windows.Forms;
using System.Runtime.CompilerServices;

namespace CallMakeTreeDll
{
    /// <summary>
    /// Late-bound dispatch interface, also named as the class's event source interface.
    /// </summary>
    [Guid("D58099CD-F405-4575-B02A-28209D7EDF33")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface clsCallMakeTreeDllInterface
    {
        void initSet(object vmsObj);
        bool loadObject(object vmsObj);
        bool run();
        void exit();
        object[] operation(object[] args);
        object[] print(object[] args);
        void printTitlePage();
        object[] hasResult(object[] args);
        bool paramFormCancelIsPushed();
        string getModelType(short idx);
        string getJsonTreeModel();
    }
    /// <summary>
    /// AutoDispatch exposes every public method through IDispatch, so toExcel can be called
    /// late-bound even though the interface does not list it.
    /// </summary>
    [Guid("415D70AA-9717-4cd4-A67B-08387EE9CA25")]
    [ClassInterface(ClassInterfaceType.AutoDispatch)]
    [ComVisible(true)]
    [ProgId("CallMakeTreeDll.clsCallMakeTreeDll")]
    [ComSourceInterfaces(typeof(clsCallMakeTreeDllInterface))]
    public class clsCallMakeTreeDll : clsCallMakeTreeDllInterface
    {
        private string m_helpContext;       // ヘルプ用ページ
        private string m_iconImageName;     // オブジェクトのイメージ
        private string m_helpFile;          // ヘルプファイルは未使用
        private clsVmsObj m_vmsObj;          // このオブジェクトを参照しているVMSオブジェクトへの参照
        private bool m_paramFormCancelIsPushed; // パラメータ設定画面でキャンセルが押されたか true: 押された
        private NewTree newTree;  // 決定木・ランダムフォレスト編集クラス
        [ComVisible(true)]
        public void initSet(object vmsObj)
        {
            // The cast throws InvalidCastException if the host passes anything other than a
            // clsVmsObj.
            m_vmsObj = (clsVmsObj)vmsObj;
            m_iconImageName = "search_class_randomforest.ico";
            // 先行ノードからの出力を受けられる端子の個数
            int iNumberOfInput = 1;

            // 先行ノードからの出力を受けられる端子のラベル
            Array inputLabel = new string[] { "table" };

            // 先行ノードからの出力を受けられる端子が省略可能かどうか。
            bool inputOptional = false;

            // 後続ノードに出力される端子の個数
            int iNumberOfOutput = 1;

            // 後続ノードに出力される端子のラベル
            Array outputLabel = new string[] { "result" };

            // 出力端子が省略可能かどうか。
            bool outputOptional = false;

            // ヘルプファイルのコンテキスト番号
            m_helpContext = "7046";

            // パラメータ設定フォームでキャンセルボタンが押されたことを示すフラグ
            m_paramFormCancelIsPushed = false;

            // クラスの属性を設定する
            m_vmsObj.setIOInfo(ref iNumberOfInput, ref inputLabel, ref inputOptional, ref iNumberOfOutput, ref outputLabel, ref outputOptional, ref m_iconImageName, ref m_helpContext);
        }

        [ComVisible(true)]
        public bool loadObject(object vmsObj)
        {
            // Replaces any earlier NewTree on each load. The object given here is passed on, not
            // the m_vmsObj stored by initSet.
            newTree = new NewTree();
            return newTree.loadObject((clsVmsObj)vmsObj);
        }
        [ComVisible(true)]
        public bool run()
        {
            // Any exception from the run reaches the host as false instead of being thrown across
            // COM.
            try {
                return newTree.run();
            }
            catch {
                return false;
            }
        }
        [ComVisible(true)]
        public void exit()
        {
            newTree.exit();
        }
        [ComVisible(true)]
        public string getJsonTreeModel()
        {
            return newTree.getJsonTreeModel();
        }
        [ComVisible(true)]
        public object[] print(object[] args)
        {
            // Returns the args array unchanged.
            newTree.print();
            return args;
        }
        [ComVisible(true)]
        public void printTitlePage()
        {
        }
        [ComVisible(true)]
        public void toExcel()
        {
            newTree.toExcel();
        }
        [ComVisible(true)]
        public object[] operation(object[] args)
        {
            return newTree.callOperationSwitch(args);
        }

        [ComVisible(true)]
        public object[] hasResult(object[] args )
        {
            // Ignores args and returns whatever NewTree.getAnsFiles gives.
            return newTree.getAnsFiles();
        }
        [ComVisible(true)]
        public bool paramFormCancelIsPushed()
        {
            return m_paramFormCancelIsPushed;
        }
        [ComVisible(true)]
        public string getModelType(short idx)
        {
            // Returns the same fixed model name for every idx.
            return "TreeAndRandomForest";
        }
    }
}
