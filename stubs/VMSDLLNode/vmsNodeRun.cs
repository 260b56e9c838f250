// Stand-in for the host's run server (VMSDLLNode.vmsNodeRun) and the tree library makeTreeFromDS.dll it runs.
// The server runs in this process and each call finishes before startRuning returns. The tree engine is not
// rebuilt: a tree is its root, computed from the input table (the class rates of the target column named by
// the key 目的変数 of the node's info file), and node edits leave it as it is.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Text;

namespace VMSDLLNode
{
	public class vmsNodeRun
	{
		// Handle n is m_objects[n - 1]: a table (header row, then the rows) or a tree (its .mod text).
		List<object> m_objects = new List<object>();
		short m_status;
		int[] m_lngResult;
		static readonly Encoding sjis = Encoding.GetEncoding("shift_jis");

		// The server's window handle is its process id (stubs/user32 answers it back).
		public IntPtr getServerHwnd()
		{
			return (IntPtr)Process.GetCurrentProcess().Id;
		}

		public virtual int startRuning(string funName, object dllPath, ref short argIntLen, ref short argDblLen, ref short argLngLen, ref string strArg1, ref string strArg2, ref Array intArgs, ref Array dblArgs, ref Array lngArgs, ref int resultPointer, ref string statusFile, ref string answerFile, ref string stopFile)
		{
			int[] lng = (int[])lngArgs.Clone();
			m_status = 0;
			try
			{
				if (funName == "treeAutoRun1")
					lng[0] = autoRun(strArg1);
				else
					treeOperations((short)intArgs.GetValue(0), lng, strArg1, answerFile);
			}
			catch (Exception)
			{
				m_status = 1;
				lng[0] = 0;
			}
			m_lngResult = lng;
			File.WriteAllText(statusFile + ".finished", "");
			return 0;
		}

		public bool isRunning()
		{
			return false;
		}

		public int getResult()
		{
			return 0;
		}

		public void setResultValues(ref Array intArgs, ref Array dblArgs, ref Array lngArgs)
		{
			intArgs = new short[] { m_status };
			dblArgs = new double[] { 0 };
			lngArgs = m_lngResult;
		}

		public void Disconnect()
		{
			m_objects.Clear();
		}

		void treeOperations(short op, int[] lng, string s1, string answerFile)
		{
			switch (op)
			{
				case 90:
					lng[0] = add(readTable(s1));
					break;
				case 1:
					lng[0] = add(writeRoot((List<string[]>)get(lng[0]), s1));
					break;
				case 4: case 5: case 6: case 8: case 9: case 12: case 15:
					File.WriteAllText(s1, (string)get(lng[0]), sjis);
					break;
				case 7:
					// The candidate list names the table's columns; the node's rows are the whole table.
					File.WriteAllLines(s1, ((List<string[]>)get(lng[2]))[0], sjis);
					lng[1] = lng[2];
					break;
				case 10:
					File.WriteAllText(s1, (string)get(lng[0]), sjis);
					File.WriteAllText(answerFile, "10,0", sjis);
					break;
				case 11:
					lng[0] = add(File.ReadAllText(s1, sjis));
					break;
				case 16:
					string[] mod = ((string)get(lng[0])).Split(new string[] { "\r\n" }, StringSplitOptions.None);
					File.WriteAllText(s1, "target," + mod[0].Split(',')[1] + "\r\nnodes," + (mod.Length - 2) / 4 + "\r\n", sjis);
					break;
				default:
					throw new NotSupportedException("treeOperations " + op);
			}
		}

		// The whole run from the info file alone, on the table of its input_vdt_file.
		int autoRun(string infoFile)
		{
			return add(writeRoot(readTable(readInfo(infoFile, "input_vdt_file")), infoFile));
		}

		// The root is also written to the info file's result_file.
		static string writeRoot(List<string[]> table, string infoFile)
		{
			string tree = makeRoot(table, infoFile);
			File.WriteAllText(readInfo(infoFile, "result_file"), tree, sjis);
			return tree;
		}

		// The root node in .mod form; a failure leaves its reason in <info file>.ErrMsg.
		static string makeRoot(List<string[]> table, string infoFile)
		{
			string target = readInfo(infoFile, "目的変数");
			int col = Array.IndexOf(table[0], target);
			List<string> labels = new List<string>();
			Dictionary<string, int> counts = new Dictionary<string, int>();
			string reason = col < 0 ? "目的変数 " + target + " がありません" : null;
			for (int r = 1; reason == null && r < table.Count; r++)
			{
				string v = col < table[r].Length ? table[r][col] : "";
				if (v == "")
				{
					reason = "目的変数に欠損値が含まれている";
					break;
				}
				if (!counts.ContainsKey(v))
				{
					labels.Add(v);
					counts[v] = 0;
				}
				counts[v]++;
			}
			if (reason == null && labels.Count < 2)
				reason = "目的変数に１種類の値しか含まれていない";
			if (reason != null)
			{
				File.WriteAllText(infoFile + ".ErrMsg", reason, sjis);
				throw new InvalidDataException(reason);
			}
			int n = table.Count - 1;
			StringBuilder sb = new StringBuilder("CATEGORY," + target + "\r\n0,-1," + n + ",0\r\n\r\n0," + target);
			foreach (string label in labels)
				sb.Append("," + label + "," + ((double)counts[label] / n).ToString("R", CultureInfo.InvariantCulture));
			return sb.Append("\r\nLeaf\r\n").ToString();
		}

		// A CSV with a header line, or a stand-in .vdt file (stubs/VDT.md): the header row, then the rows.
		static List<string[]> readTable(string path)
		{
			List<string[]> table = new List<string[]>();
			string[] lines = File.ReadAllLines(path);
			int first = lines[0] == "VDTSTUB" ? 1 : 0;
			for (int i = first; i < lines.Length; i++)
			{
				if (lines[i].Trim() != "" && !(first == 1 && i == 2))
					table.Add(lines[i].TrimEnd('\r').Split(','));
			}
			return table;
		}

		static string readInfo(string infoFile, string key)
		{
			foreach (string line in File.ReadAllLines(infoFile, sjis))
			{
				if (line.StartsWith(key + "="))
					return line.Substring(key.Length + 1);
			}
			return "";
		}

		int add(object o)
		{
			m_objects.Add(o);
			return m_objects.Count;
		}

		object get(int handle)
		{
			return m_objects[handle - 1];
		}
	}
}
