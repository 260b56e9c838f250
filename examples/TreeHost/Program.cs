/*
 * Drives a decision-tree node from the console. It writes a node.ifo, asking for
 * interactive-screen generation with the given target variable, and a sysParameters.txt into a
 * temp work folder. It then wraps the table and folder in clsVmsObj and calls the node from
 * initSet to exit in a fixed order, printing each result. A Windows Forms timer prints and closes
 * the forms that are open while print runs.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
using CallMakeTreeDll;
using prjBextActiveX;

namespace TreeHost
{
    /// <summary>
    /// The host's part for the decision-tree node: TreeHost.exe table.csv targetColumn
    /// </summary>
    class Program
    {
        static void Main(string[] args)
        {
            // Both arguments are optional. With none, it reads sample.csv relative to the current
            // directory and uses the target column class.
            string table = args.Length > 0 ? args[0] : "sample.csv";
            string target = args.Length > 1 ? args[1] : "class";
            string workDir = Path.Combine(Path.GetTempPath(), "TreeHost");
            Directory.CreateDirectory(workDir);
            // The .ifo and parameter files are written in Shift JIS with CRLF line ends.
            Encoding sjis = Encoding.GetEncoding("shift_jis");
            File.WriteAllText(Path.Combine(workDir, "node.ifo"), "生成方法=対話画面での生成\r\n目的変数=" + target + "\r\n", sjis);
            File.WriteAllText(Path.Combine(workDir, "sysParameters.txt"), "sysParameters\r\n3\r\n0\r\n", sjis);

            clsVmsObj vms = new clsVmsObj(table, workDir);
            clsCallMakeTreeDll node = new clsCallMakeTreeDll();
            node.initSet(vms);
            // Element 1 and element 4 of ioInfo are cast to string arrays, so initSet must have
            // filled them or string.Join throws.
            Console.WriteLine("initSet: in " + string.Join(",", (string[])vms.ioInfo[1]) + ", out " + string.Join(",", (string[])vms.ioInfo[4]) + ", " + vms.ioInfo[6]);
            Console.WriteLine("loadObject: " + node.loadObject(vms));
            Console.WriteLine("operation(1): " + string.Join(", ", node.operation(new object[] { 1 })));
            Console.WriteLine("operation(5, 0): " + string.Join(", ", node.operation(new object[] { 5, 0 })));
            Console.WriteLine("getJsonTreeModel: " + node.getJsonTreeModel());

            // The print form is modal: a timer shows what it holds, then closes it.
            Timer timer = new Timer();
            // A Windows Forms timer ticks only while a message loop runs, here the one of the form
            // that print shows. After three seconds it stops itself, prints each open form's
            // caption and any TreeView among its direct child controls, and closes the form.
            timer.Interval = 3000;
            timer.Tick += delegate
            {
                timer.Stop();
                // Copies OpenForms first, because closing a form removes it from that collection
                // during the loop.
                foreach (Form f in new System.Collections.ArrayList(Application.OpenForms))
                {
                    Console.WriteLine("print form: " + f.Text);
                    foreach (Control c in f.Controls)
                        if (c is TreeView)
                            printNodes(((TreeView)c).Nodes, "  ");
                    f.Close();
                }
            };
            timer.Start();
            node.print(new object[0]);
            Console.WriteLine("hasResult: " + string.Join(", ", node.hasResult(new object[0])));
            Console.WriteLine("run: " + node.run());
            node.exit();
            Console.WriteLine("exit");
        }

        /// <summary>
        /// Indents two more spaces per level, so a call with two spaces prints a root's children
        /// with four.
        /// </summary>
        static void printNodes(TreeNodeCollection nodes, string indent)
        {
            foreach (TreeNode n in nodes)
            {
                Console.WriteLine(indent + n.Text);
                printNodes(n.Nodes, indent + "  ");
            }
        }
    }
}
