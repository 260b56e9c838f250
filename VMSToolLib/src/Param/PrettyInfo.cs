/*
 * Holds one PrettyInfo record as seventeen string fields and turns it into CSV text. GetCSVHeader
 * joins the names from GetColumnNames with commas, and ToCSVRow joins the field values in the same
 * order, so a header and its rows line up column for column.
 */
using System;

using VMSToolLib.Util;

namespace VMSToolLib.Param
{
	/// <summary>
	/// PrettyInfo の設定値を保持するクラス。
	/// </summary>
	public class PrettyInfo : CSVParamBase
	{
		/// <summary>
		/// Every field starts as an empty string, so a newly built instance writes a row of 16
		/// commas.
		/// </summary>
		public string ColName = "";
		public string ColFileName = "";
		public string SourceColName = "";
		public string SourceColFileName = "";
		public string VMSType = "";
		public string VMSTypeNum = "";
		public string MaxValue = "";
		public string MinValue = "";
		public string NDiv = "";
		public string PrettyMax = "";
		public string PrettyMin = "";
		public string PrettyNDiv = "";
		public string PrettyRange = "";
		public string SortPrefix = "";
		public string SortSuffix = "";
		public string Version = "";
		public string VMSGroupingColumn1 = "";

		/// <summary>
		/// コンストラクタ
		/// </summary>
		public PrettyInfo()
			: base()
		{
		}

		/// <summary>
		/// CSVの列名を返す。
		/// </summary>
		/// <returns></returns>
		public override string[] GetColumnNames()
		{
			// This order is the column order. Keep it matching the value order in ToCSVRow when
			// adding or moving a field.
			return new string[]
			{
				"ColName",
				"ColFileName",
				"SourceColName",
				"SourceColFileName",
				"VMSType",
				"VMSTypeNum",
				"MaxValue",
				"MinValue",
				"NDiv",
				"PrettyMax",
				"PrettyMin",
				"PrettyNDiv",
				"PrettyRange",
				"SortPrefix",
				"SortSuffix",
				"Version",
				"VMSGroupingColumn1",
			};
		}

		/// <summary>
		/// CSVのヘッダ行を取得する。
		/// </summary>
		/// <returns></returns>
		public override string GetCSVHeader()
		{
			return String.Join(",", this.GetColumnNames());
		}

		/// <summary>
		/// CSV形式の行として出力する文字列を返す
		/// </summary>
		/// <returns>object を表す string。</returns>
		public override string ToCSVRow()
		{
			String[] strings = 
			{
				this.ColName,
				this.ColFileName,
				this.SourceColName,
				this.SourceColFileName,
				this.VMSType,
				this.VMSTypeNum,
				this.MaxValue,
				this.MinValue,
				this.NDiv,
				this.PrettyMax,
				this.PrettyMin,
				this.PrettyNDiv,
				this.PrettyRange,
				this.SortPrefix,
				this.SortSuffix,
				this.Version,
				this.VMSGroupingColumn1,
			};

			return String.Join(",", strings);
		}
	}
}
