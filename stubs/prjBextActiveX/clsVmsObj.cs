// Stand-in for the host program's node object (prjBextActiveX.clsVmsObj); the host itself is not here.
// Every parameter is ref, as a type-library import of the host's ActiveX class gives them.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace prjBextActiveX
{
	public class clsVmsObj
	{
		public string myCaptionName = "日付処理";
		public bool runIsOK;
		public string systemRoot, systemCmd, systemIcon, systemTemp, systemUserRoot;
		public int memory_size = 1024;

		// What the node handed to the host, kept for the caller to read.
		public object[] ioInfo, ioInfoS;
		public List<string> messages = new List<string>();
		public string scriptRun;

		string m_table, m_infoFile;
		int m_tempNo;
		Dictionary<string, string> m_info = new Dictionary<string, string>();
		static readonly Encoding sjis = Encoding.GetEncoding("shift_jis");

		// table: the node's input (a CSV with a header line, or a stand-in .vdt file, see stubs/VDT.md).
		// workDir: the node's folder; it holds the info file node.ifo (key=value, Shift_JIS, CRLF) and temp/.
		public clsVmsObj(string table, string workDir)
		{
			m_table = Path.GetFullPath(table);
			workDir = Path.GetFullPath(workDir);
			systemRoot = systemCmd = systemIcon = systemUserRoot = workDir;
			systemTemp = Path.Combine(workDir, "temp");
			Directory.CreateDirectory(systemTemp);
			m_infoFile = Path.Combine(workDir, "node.ifo");
			if (!File.Exists(m_infoFile))
				File.WriteAllText(m_infoFile, "", sjis);
			foreach (string line in File.ReadAllLines(m_infoFile, sjis))
				putInfo(line);
		}

		public void setIOInfo(ref int nInput, ref Array inputName, ref bool inputChangeable, ref int nOutput, ref Array outputName, ref bool outputChangeable, ref string iconName, ref string helpContext)
		{
			ioInfo = new object[] { nInput, inputName, inputChangeable, nOutput, outputName, outputChangeable, iconName, helpContext };
		}

		public void setIOInfoS(ref int nInput, ref Array inputName, ref bool inputChangeable, ref int nOutput, ref Array outputName, ref bool outputChangeable)
		{
			ioInfoS = new object[] { nInput, inputName, inputChangeable, nOutput, outputName, outputChangeable };
		}

		public void printMsgToVMS(ref string msg)
		{
			messages.Add(msg);
			Console.WriteLine(msg);
		}

		public bool getDataSheetSize(ref int i, ref int nCol, ref int nRow)
		{
			string[] names;
			short[] types;
			readTable(m_table, out names, out types, out nRow);
			nCol = names.Length;
			return true;
		}

		public bool getDataSheetInfo(ref int i, ref int nRow, ref int nCol, ref Array colName, ref Array colType)
		{
			string[] names;
			short[] types;
			readTable(m_table, out names, out types, out nRow);
			for (int c = 0; c < names.Length; c++)
			{
				colName.SetValue(names[c], c);
				colType.SetValue(types[c], c);
			}
			return true;
		}

		public bool getDataSheetInfoByFileName(ref string file, ref int nRows, ref int nCols, ref Array colNames, ref Array colTypes)
		{
			string[] names;
			short[] types;
			readTable(file, out names, out types, out nRows);
			nCols = names.Length;
			colNames = names;
			colTypes = types;
			return true;
		}

		public bool readInfoMsg(ref string key, ref string value)
		{
			string v;
			if (!m_info.TryGetValue(key, out v))
				return false;
			value = v;
			return true;
		}

		public void writeInfoMsg(ref string key, ref string value)
		{
			m_info[key] = value;
		}

		// Adds the n key=value messages and saves the whole store to the info file.
		public void writeInfoMsgClose(ref int n, ref Array msgs)
		{
			for (int k = 0; k < n; k++)
				putInfo((string)msgs.GetValue(k));
			StringBuilder sb = new StringBuilder();
			foreach (KeyValuePair<string, string> kv in m_info)
				sb.Append(kv.Key + "=" + kv.Value + "\r\n");
			File.WriteAllText(m_infoFile, sb.ToString(), sjis);
		}

		public string getOneTempFile()
		{
			return Path.Combine(systemTemp, "script" + (++m_tempNo) + ".txt");
		}

		// The host's script engine is not rebuilt: the script is only checked to exist and its path kept.
		public bool runScript(ref string scriptFile)
		{
			if (!File.Exists(scriptFile))
				return false;
			scriptRun = scriptFile;
			return true;
		}

		public virtual object getDllRunNode()
		{
			// The host creates a new run node by its class name, as it would by ProgID.
			return Activator.CreateInstance(Type.GetType("VMSDLLNode.vmsNodeRun, VMSDLLNode", true));
		}

		public string getMyInfoFile()
		{
			return m_infoFile;
		}

		public string getInputVdtFile(ref int md)
		{
			return m_table;
		}

		// Beside the info file with the same base name, so the node's .tr1 is found again.
		public string getOutputVdtFile(ref int md)
		{
			return Path.ChangeExtension(m_infoFile, ".vdt");
		}

		public string getRealVdtPath(ref string path)
		{
			return Path.GetFullPath(path);
		}

		void putInfo(string line)
		{
			int k = line.IndexOf('=');
			if (k > 0)
				m_info[line.Substring(0, k)] = line.Substring(k + 1);
		}

		// Column types: 1 text, 2 integer, 3 real; a CSV column is judged from its values.
		static void readTable(string path, out string[] names, out short[] types, out int nRows)
		{
			List<string> lines = new List<string>(File.ReadAllLines(path));
			lines.RemoveAll(l => l.Trim() == "");
			if (lines[0] == "VDTSTUB")
			{
				names = lines[1].Split(',');
				types = Array.ConvertAll(lines[2].Split(','), short.Parse);
				nRows = lines.Count - 3;
				return;
			}
			names = lines[0].Split(',');
			types = new short[names.Length];
			nRows = lines.Count - 1;
			for (int c = 0; c < names.Length; c++)
			{
				types[c] = 2;
				for (int r = 1; r < lines.Count && types[c] != 1; r++)
				{
					string[] v = lines[r].Split(',');
					long l;
					double d;
					if (c >= v.Length || v[c] == "" || long.TryParse(v[c], out l))
						continue;
					types[c] = (short)(double.TryParse(v[c], NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? 3 : 1);
				}
			}
		}
	}
}
