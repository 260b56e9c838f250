/*
 * Holds the tool's settings as string fields of one shared instance, which GetVMSToolSystem
 * creates on first use. LoadVMSParam and LoadTMSParam both fill the same fields through
 * ParamLoader, but only LoadVMSParam records its path. SaveVMSParam writes the string fields that
 * Func.GetFieldNames reports back to that path as name=value lines.
 */
using System.IO;
using VMSToolLib.Util;

namespace VMSToolLib.Sys
{
	/// <summary>
	/// VMSTool のシステム設定(key=value ファイル)。GetVMSToolSystem で共有インスタンスを得る。
	/// </summary>
	public class VMSToolSystem
	{
		public string VMSToolProjectDirectory = "";
		public string VMSToolStartNode = "";
		public string VMSToolLib = "";
		public string VMSToolWorkDirectory = "";
		public string VMSToolInfoDirectory = "";
		public string VMSToolIfoFile = "";
		public string VMSToolVisualDataFile = "";
		public string VMSToolHolidayFile = "";
		public string VMSToolInputVdtFile = "";
		public string VMSToolInputCSVFile = "";
		public string VMSToolInputCSVTypeFile = "";
		public string VMSSystemRoot = "";
		public string VMSSystemCmd = "";
		public string VMSSystemUserRoot = "";
		public string VMSMaxWorkMemory = "";
		public string TMSSystemRoot = "";
		public string SetupDefault = "";

		/// <summary>
		/// Every caller of GetVMSToolSystem gets this one object, so a value set anywhere is seen
		/// everywhere.
		/// </summary>
		private static VMSToolSystem m_system = null;
		private string m_vmsParamFile = "";

		public static VMSToolSystem GetVMSToolSystem()
		{
			if (m_system == null) m_system = new VMSToolSystem();
			return m_system;
		}

		/// <summary>
		/// VMS 設定ファイルを読む(SaveVMSParam の書き先になる)
		/// </summary>
		public bool LoadVMSParam(string path)
		{
			if (!File.Exists(path)) return false;
			// A TMS file loaded later overwrites matching fields, and SaveVMSParam then writes
			// those values into this file.
			m_vmsParamFile = path;
			new ParamLoader().LoadParam(path, this);
			return true;
		}

		public bool LoadTMSParam(string path)
		{
			if (!File.Exists(path)) return false;
			new ParamLoader().LoadParam(path, this);
			return true;
		}

		/// <summary>
		/// 設定を LoadVMSParam で読んだファイルへ書き戻す(読んでいなければ保持のみ)
		/// </summary>
		public bool SaveVMSParam()
		{
			if (m_vmsParamFile == "") return true;
			string[] names = Func.GetFieldNames(GetType(), typeof(string));
			string[] lines = new string[names.Length];
			for (int i = 0; i < names.Length; i++)
			{
				lines[i] = names[i] + "=" + Func.GetStringFieldValue(names[i], this);
			}
			return Func.Line2File(lines, m_vmsParamFile);
		}
	}
}
