/*
 * Shows a tree-model file as an expanded tree in a modal dialog. init builds the nodes from the
 * file and must run before myShow, which only opens the dialog.
 */
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using CallMakeTreeDll;

namespace DTreePrint
{
    /// <summary>
    /// 決定木の印刷画面：.modファイル（1行目 種類,目的変数、以降1ノード4行）の木を表示する
    /// </summary>
    class DecisionTreePrintForm : Form
    {
        private TreeView treeView = new TreeView();

        public void init(string modFile, NewTree owner)
        {
            string[] lines = File.ReadAllLines(modFile, System.Text.Encoding.GetEncoding("shift-jis"));
            Dictionary<string, TreeNode> nodes = new Dictionary<string, TreeNode>();
            Dictionary<string, string> conditions = new Dictionary<string, string>();

            Text = "決定木 " + lines[0];
            // Each node takes four lines, and a last group of fewer than four is skipped. For
            // example, data "x,A,0.3" with third id field "0.4" gives "A 0.3 (0.4)".
            for (int i = 1; i + 3 < lines.Length; i += 4)
            {
                string[] ids = lines[i].Split(',');
                string[] branch = lines[i + 1].Split(',');
                string[] data = lines[i + 2].Split(',');
                string text = string.Join(" ", data, 1, data.Length - 1) + " (" + ids[2] + ")";
                // Bounds are prefixed with the parent's stored fourth line, so a parent must come
                // before its children.
                if (branch.Length > 2)
                    text = conditions[ids[1]] + " [" + branch[1] + ", " + branch[2] + "] " + text;
                TreeNode node = new TreeNode(text);
                nodes[ids[0]] = node;
                conditions[ids[0]] = lines[i + 3];
                // A node whose parent id has not been seen yet becomes a top-level node.
                if (nodes.ContainsKey(ids[1]))
                    nodes[ids[1]].Nodes.Add(node);
                else
                    treeView.Nodes.Add(node);
            }
            treeView.Dock = DockStyle.Fill;
            treeView.ExpandAll();
            Controls.Add(treeView);
            ClientSize = new System.Drawing.Size(480, 320);
        }

        public void myShow()
        {
            ShowDialog();
        }
    }
}
