using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

namespace VMSToolLib.Util
{
	/// <summary>
	/// スクリプトテンプレートのパラメータ展開。
	/// Placeholder syntax: %Name% (Name = word characters). It is replaced by the value that
	/// ValueFinder finds for Name in the given parameters; an unknown name is left as written.
	/// </summary>
	public class ParamExpander
	{
		/// <summary>
		/// template を展開して outfile に書き出す。失敗時 false。
		/// </summary>
		public bool ExpandFile(string template, object param, string outfile)
		{
			try {
				string text = File.ReadAllText(template, Encoding.Default);
				ValueFinder vf = new ValueFinder();
				text = Regex.Replace(text, @"%(\w+)%", delegate(Match m) {
					string val = vf.Find(m.Groups[1].Value, param);
					return val != null ? val : m.Value;
				});
				File.WriteAllText(outfile, text, Encoding.Default);
			} catch(Exception) {
				return false;
			}
			return true;
		}
	}
}
