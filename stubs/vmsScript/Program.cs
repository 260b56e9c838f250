// Stand-in for the host's script engine vmsScript.exe: runs the expanded templates of VMSToolLib/lib.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace vmsScript {
	/// <summary>
	/// 表: 列名, 型 (1 文字列, 2 整数, 3 実数), 行。CSV と stubs/VDT.md の VDT を読み書きする。
	/// </summary>
	class Table {
		public string[] Titles;
		public int[] Types;
		public List<string[]> Rows = new List<string[]>();

		public Table(string[] titles, int[] types) {
			Titles = titles;
			Types = types;
		}

		public string[] Column(int c) {
			return Rows.Select(r => c < r.Length ? r[c] : "").ToArray();
		}

		public static Table Column(string title, int type, string[] values) {
			Table t = new Table(new string[] { title }, new int[] { type });
			foreach (string v in values) t.Rows.Add(new string[] { v });
			return t;
		}

		public static Table Read(string path) {
			string[] lines = File.ReadAllLines(path, Encoding.Default).Select(l => l.TrimEnd('\r')).ToArray();
			bool vdt = lines.Length > 0 && lines[0] == "VDTSTUB";
			int first = vdt ? 1 : 0;
			string[] titles = lines[first].Split(',');
			int[] types = vdt ? lines[2].Split(',').Select(int.Parse).ToArray() : null;
			Table t = new Table(titles, types);
			for (int i = first + (vdt ? 2 : 1); i < lines.Length; i++) {
				t.Rows.Add(lines[i].Split(','));
			}
			if (types == null) t.Types = Enumerable.Range(0, titles.Length).Select(c => Infer(t.Column(c))).ToArray();
			return t;
		}

		static int Infer(string[] vals) {
			long l;
			double d;
			string[] ne = vals.Where(v => v != "").ToArray();
			if (ne.Length > 0 && ne.All(v => long.TryParse(v, out l))) return 2;
			if (ne.Length > 0 && ne.All(v => double.TryParse(v, out d))) return 3;
			return 1;
		}

		public void WriteCsv(string path) {
			List<string> lines = new List<string>();
			lines.Add(string.Join(",", Titles));
			lines.AddRange(Rows.Select(r => string.Join(",", r)));
			File.WriteAllLines(path, lines.ToArray(), Encoding.Default);
		}

		/// <summary>
		/// Writes the text form of stubs/VDT.md (a VDTSTUB line, the titles, the types, then the
		/// rows) in UTF-8, not the host's data sheet format.
		/// </summary>
		public void WriteVdt(string path) {
			List<string> lines = new List<string>();
			lines.Add("VDTSTUB");
			lines.Add(string.Join(",", Titles));
			lines.Add(string.Join(",", Types.Select(x => x.ToString()).ToArray()));
			lines.AddRange(Rows.Select(r => string.Join(",", r)));
			File.WriteAllText(path, string.Join("\n", lines.ToArray()) + "\n", new UTF8Encoding(false));
		}
	}

	class Program {
		const string OkLine = "VMStudioスクリプト実行正常終了";
		static Dictionary<string, string> P = new Dictionary<string, string>();
		static string Outdir;

		/// <summary>
		/// argv: ユーザールート, 展開済みスクリプト, 作業メモリ, 呼び出し識別子。
		/// スクリプト名 (ファイル名) で処理を選び、成功すれば完了行を出して 0 で終わる。
		/// </summary>
		static int Main(string[] args) {
			if (args.Length < 2) return 1;
			string script = args[1];
			string name = Path.GetFileNameWithoutExtension(script);
			Outdir = Directory.GetCurrentDirectory();
			string[] lines = File.ReadAllLines(script, Encoding.Default);
			foreach (string line in lines) {
				// key=value 行。展開されずに残った %Name% は値なしとみなす。
				Match m = Regex.Match(line.TrimEnd('\r'), @"^(\w+)=(.*)$");
				if (m.Success && !Regex.IsMatch(m.Groups[2].Value, @"^%\w+%$")) P[m.Groups[1].Value] = m.Groups[2].Value;
			}
			int rc;
			try {
				rc = Run(name, lines);
			} catch (Exception e) {
				Console.WriteLine(name + ": " + e.Message);
				rc = 1;
			}
			if (rc == 0) {
				byte[] b = new UTF8Encoding(false).GetBytes(OkLine + "\n");
				using (Stream o = Console.OpenStandardOutput()) o.Write(b, 0, b.Length);
			}
			return rc;
		}

		static string Get(string key) {
			string v;
			return P.TryGetValue(key, out v) ? v : "";
		}

		static string Full(string path) {
			return Path.Combine(Outdir, path);
		}

		/// <summary>
		/// Unlike the host's engine, which runs the script's statements, this stub reads only the
		/// script's key=value lines (and, for Filter1, its fname lines), and picks a built-in
		/// routine by the script's file name; any other name gives 1.
		/// </summary>
		static int Run(string name, string[] lines) {
			switch (name) {
			case "InitialCheck": {
				string f = Full(Path.Combine("InitialCheck", Get("InputCheckFile")));
				return File.Exists(f) && Table.Read(f).Titles.Length > 0 ? 0 : 1;
			}
			case "InputFile":
				return Records("InputFileInfo.csv").All(r => File.Exists(r["AbsFileName"])) ? 0 : 1;
			case "CheckVMSToolType1":
				return Records("ColumnInfo.csv").All(r => ",str,int,dbl,any,".Contains("," + r["VMSType"] + ",")) ? 0 : 1;
			case "Vdt2Csv": {
				Table t = Table.Read(Full(Get("InputVdtFile")));
				if (Get("OutputCsv") != "0") t.WriteCsv(Full(Get("OutputCsvFile")));
				if (Get("OutputCsvTypeFile") != "") {
					string[] tn = { "", "str", "int", "dbl" };
					Table ty = new Table(new string[] { "Title", "TypeName" }, new int[] { 1, 1 });
					for (int c = 0; c < t.Titles.Length; c++) ty.Rows.Add(new string[] { t.Titles[c], tn[t.Types[c]] });
					ty.WriteCsv(Full(Get("OutputCsvTypeFile")));
				}
				return 0;
			}
			case "Csv2Vdt2":
				Table.Read(Full(Get("InputCsvFile"))).WriteVdt(Full(Get("OutputVdtFile")));
				return 0;
			case "Startup":
				return Startup();
			case "Split1":
				return Split1();
			case "Pretty1":
			case "Histgram1":
				return Pretty(name);
			case "Sumup1":
			case "Cross1":
			case "Combi1":
				return Sumup(name);
			case "Group1": {
				Table t = Table.Read(Full(Get("Input1File")));
				string[] from = Table.Read(Full(Get("FromGroupFile"))).Column(0);
				string[] to = Table.Read(Full(Get("ToGroupFile"))).Column(0);
				string[] vals = t.Column(0).Select(v => {
					int k = Array.IndexOf(from, v);
					return k >= 0 && k < to.Length ? to[k] : v;
				}).ToArray();
				Table.Column(t.Titles[0], 1, vals).WriteVdt(Full(Get("OutputFile")));
				return 0;
			}
			case "CBind1": {
				Table a = Table.Read(Full(Get("Input1")));
				Table b = Table.Read(Full(Get("Input2")));
				Table t = new Table(a.Titles.Concat(b.Titles).ToArray(), a.Types.Concat(b.Types).ToArray());
				for (int r = 0; r < Math.Max(a.Rows.Count, b.Rows.Count); r++) {
					string[] ra = r < a.Rows.Count ? a.Rows[r] : new string[a.Titles.Length];
					string[] rb = r < b.Rows.Count ? b.Rows[r] : new string[b.Titles.Length];
					t.Rows.Add(ra.Concat(rb).Select(v => v ?? "").ToArray());
				}
				Directory.CreateDirectory(Full("VMSCat"));
				t.WriteVdt(Full(Path.Combine("VMSCat", Get("Output") + ".vdt")));
				return 0;
			}
			case "CFilter1":
			case "TFilter1":
			case "OFilter1":
			case "Filter1":
				return Filter(name, lines);
			}
			Console.WriteLine("unknown script " + name);
			return 1;
		}

		/// <summary>
		/// ヘッダー付き CSV (ColumnInfo.csv など) を列名→値の行にする。
		/// </summary>
		static List<Dictionary<string, string>> Records(string file) {
			Table t = Table.Read(Full(file));
			return t.Rows.Select(r => Enumerable.Range(0, t.Titles.Length)
				.ToDictionary(c => t.Titles[c], c => c < r.Length ? r[c] : "")).ToList();
		}

		static int VdtType(string vmstype) {
			return vmstype == "int" ? 2 : vmstype == "dbl" ? 3 : 1;
		}

		/// <summary>
		/// 入力 CSV を列ごとに AnalyzeDir/input-&lt;ColFileName&gt;.csv と .vdt に分割する。
		/// </summary>
		static int Startup() {
			string dir = Full(Get("AnalyzeDir"));
			string input = Get("InputFile") != "" ? Get("InputFile") : "input.csv";
			string[] attr = Get("InputAttr").Split(',');
			List<Dictionary<string, string>> cis = Records("ColumnInfo" + Get("ColumnInfoSuffix") + ".csv");
			Table t = Table.Read(Full(input));
			int n = int.Parse(attr[0]);
			for (int c = 0; c < n; c++) {
				Table col = Table.Column(cis[c]["ColName"], VdtType(attr[c + 1]), t.Column(c));
				string body = Path.Combine(dir, "input-" + cis[c]["ColFileName"]);
				col.WriteCsv(body + ".csv");
				col.WriteVdt(body + ".vdt");
			}
			return 0;
		}

		/// <summary>
		/// 入力 VDT の列 (ColumnInfo.csv の行 FirstColumn、SplitAll=1 なら全列) を列ごとの VDT にする。
		/// ColumnInfo.csv の行 0 は Index、行 i は VDT の列 i-1。
		/// </summary>
		static int Split1() {
			string dir = Full(Get("AnalyzeDir"));
			List<Dictionary<string, string>> cis = Records("ColumnInfo.csv");
			Table t = Table.Read(Full(Get("InputFile")));
			for (int c = 0; c < t.Titles.Length; c++) {
				if (Get("SplitAll") != "1" && c + 1 != int.Parse(Get("FirstColumn"))) continue;
				Table.Column(t.Titles[c], t.Types[c], t.Column(c)).WriteVdt(Path.Combine(dir, "input-" + cis[c + 1]["ColFileName"] + ".vdt"));
			}
			return 0;
		}

		static string[] SplitValues(string file) {
			string body = Full(Path.Combine("VMSSplit", "input-" + file));
			return Table.Read(File.Exists(body + ".vdt") ? body + ".vdt" : body + ".csv").Column(0);
		}

		/// <summary>
		/// PrettyInfo.csv の VMSGroupingColumn1 (列|数値|列.Grp|10|n|下限|ラベル|…) で値を階級にする。
		/// Pretty1 は階級列 input-&lt;列&gt;.hist を、Histgram1 は階級ごとの度数表を書く。
		/// </summary>
		static int Pretty(string name) {
			Dictionary<string, string> pi = Records("PrettyInfo.csv").First(r => r["SourceColName"] == Get("TargetColumn"));
			string[] g = pi["VMSGroupingColumn1"].Split('|');
			int n = int.Parse(g[4]);
			string[] labels = Enumerable.Range(0, n).Select(i => g[6 + 2 * i]).ToArray();
			string[] bins = SplitValues(pi["SourceColFileName"]).Select(v => {
				double d;
				if (!double.TryParse(v, out d)) return v;
				string label = labels[0];
				for (int i = 1; i < n; i++) if (double.Parse(g[5 + 2 * i]) <= d) label = labels[i];
				return label;
			}).ToArray();
			if (name == "Histgram1") {
				Table h = new Table(new string[] { pi["ColName"], "件数" }, new int[] { 1, 2 });
				foreach (string l in labels) h.Rows.Add(new string[] { l, bins.Count(b => b == l).ToString() });
				h.WriteCsv(Full(Path.Combine("Histgram1", pi["SourceColFileName"] + "-hist.csv")));
				return 0;
			}
			Table t = Table.Column(pi["ColName"], 1, bins);
			string body = Full(Path.Combine("VMSSplit", "input-" + pi["ColFileName"]));
			t.WriteVdt(body + ".vdt");
			if (Get("OutCSV") != "0") t.WriteCsv(body + ".csv");
			return 0;
		}

		/// <summary>
		/// 集計する列の分割ファイル名 (ColFileName+接尾辞)。CombiAttrColFileName がなければ
		/// Col1={"列"},Col1Hist={"接尾辞"} から ColumnInfo.csv で引く。
		/// </summary>
		static string[] ColumnFiles(string files, string cols, string hists) {
			if (Get(files) != "") return Get(files).Split(',');
			string[] names = Regex.Matches(Get(cols), "\"([^\"]*)\"").Cast<Match>().Select(m => m.Groups[1].Value).ToArray();
			string[] sufs = Regex.Matches(Get(hists), "\"([^\"]*)\"").Cast<Match>().Select(m => m.Groups[1].Value).ToArray();
			List<Dictionary<string, string>> cis = Records("ColumnInfo.csv");
			return names.Select((c, i) => cis.First(r => r["ColName"] == c)["ColFileName"] + (i < sufs.Length ? sufs[i] : "")).ToArray();
		}

		/// <summary>
		/// 行ごとの組み合わせキー (各列の値を - でつなぐ)。
		/// </summary>
		static string[] Keys(string[] files) {
			string[][] cols = files.Select(SplitValues).ToArray();
			return Enumerable.Range(0, cols[0].Length).Select(r => string.Join("-", cols.Select(c => r < c.Length ? c[r] : "").ToArray())).ToArray();
		}

		/// <summary>
		/// Sumup1: 値,件数 の表。Cross1: X.Key と Y の値ごとの件数の表。Combi1: 組み合わせ列の VDT。
		/// MakeInput があれば使ったデータを VDT で書く。
		/// </summary>
		static int Sumup(string name) {
			string[] xfiles = ColumnFiles("CombiAttrColFileName", "Col1", "Col1Hist");
			string fnbody = Get("FNBody") != "" ? Get("FNBody") : string.Join("-", xfiles);
			string xname = Get("XColName") != "" ? Get("XColName") : string.Join("-", xfiles);
			string[] x = Keys(xfiles);
			string[] xs = x.Distinct().OrderBy(v => v, StringComparer.Ordinal).ToArray();
			if (name == "Combi1") {
				Table.Column(xname, 1, x).WriteVdt(Full(Path.Combine("VMSSplit", "input-" + fnbody + ".vdt")));
				return 0;
			}
			Table used = Table.Column(xname, 1, x);
			Table t;
			string outfile;
			if (name == "Sumup1") {
				t = new Table(new string[] { xname, "件数" }, new int[] { 1, 2 });
				foreach (string v in xs) t.Rows.Add(new string[] { v, x.Count(k => k == v).ToString() });
				outfile = Path.Combine("Sumup1", "Sumup1-" + fnbody + ".csv");
			} else {
				string[] y = Keys(ColumnFiles("YCombiAttrColFileName", "Col2", "Col2Hist"));
				string[] ys = y.Distinct().OrderBy(v => v, StringComparer.Ordinal).ToArray();
				t = new Table(new string[] { xname + ".Key" }.Concat(ys.Select(v => Get("YColName") + "." + v)).ToArray(), null);
				foreach (string v in xs) {
					t.Rows.Add(new string[] { v }.Concat(ys.Select(w => Enumerable.Range(0, x.Length).Count(r => x[r] == v && y[r] == w).ToString())).ToArray());
				}
				used = new Table(new string[] { xname, Get("YColName") }, new int[] { 1, 1 });
				for (int r = 0; r < x.Length; r++) used.Rows.Add(new string[] { x[r], y[r] });
				outfile = Path.Combine("Cross1", "Cross1-" + Get("ResultType") + "-" + fnbody + ".csv");
			}
			Directory.CreateDirectory(Full(Path.GetDirectoryName(outfile)));
			t.WriteCsv(Full(outfile));
			if (Get("MakeInput") != "") used.WriteVdt(Full(Get("MakeInput")));
			return 0;
		}

		/// <summary>
		/// 条件に合う行を 1、合わない行を 0 とするフラグ VDT を CFilter1/ に Y と N の二つ書く。
		/// CFilter1: FCond (input1 == 値 or …)、TFilter1: 件数の多い順に TopN 個の値、
		/// OFilter1: 件数が OverN 以上の値、Filter1: fnameN の各フラグを FCond (dN != 0 and|or …) で結ぶ。
		/// </summary>
		static int Filter(string name, string[] lines) {
			bool[] yes;
			if (name == "Filter1") {
				List<bool[]> flags = new List<bool[]>();
				foreach (string line in lines) {
					Match m = Regex.Match(line, "^fname\\d+ = \"(.*)\";");
					if (m.Success) flags.Add(Table.Read(Full(Path.Combine("CFilter1", m.Groups[1].Value))).Column(0).Select(v => v != "0").ToArray());
				}
				bool and = Get("FCond").Contains(" and ");
				yes = Enumerable.Range(0, flags[0].Length).Select(r => and ? flags.All(f => f[r]) : flags.Any(f => f[r])).ToArray();
			} else {
				string[] vals = Table.Read(Full(Path.Combine("VMSSplit", "input-" + Get("ColFName") + ".vdt"))).Column(0);
				Dictionary<string, int> counts = vals.GroupBy(v => v).ToDictionary(k => k.Key, k => k.Count());
				HashSet<string> match;
				if (name == "CFilter1") {
					match = new HashSet<string>(Regex.Split(Get("FCond"), " or ").Select(c => c.Substring(c.IndexOf("==") + 2).Trim().Trim('"')));
				} else if (name == "TFilter1") {
					match = new HashSet<string>(counts.OrderByDescending(k => k.Value).Take(int.Parse(Get("TopN"))).Select(k => k.Key));
				} else {
					match = new HashSet<string>(counts.Where(k => k.Value >= int.Parse(Get("OverN"))).Select(k => k.Key));
				}
				yes = vals.Select(v => match.Contains(v) || match.Any(w => Same(v, w))).ToArray();
			}
			Directory.CreateDirectory(Full("CFilter1"));
			Table.Column(Get("FlgYName"), 2, yes.Select(b => b ? "1" : "0").ToArray()).WriteVdt(Full(Path.Combine("CFilter1", Get("FlgYFName") + ".vdt")));
			Table.Column(Get("FlgNName"), 2, yes.Select(b => b ? "0" : "1").ToArray()).WriteVdt(Full(Path.Combine("CFilter1", Get("FlgNFName") + ".vdt")));
			return 0;
		}

		static bool Same(string a, string b) {
			double x, y;
			return double.TryParse(a, out x) && double.TryParse(b, out y) && x == y;
		}
	}
}
