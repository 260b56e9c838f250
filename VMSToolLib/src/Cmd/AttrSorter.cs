/*
 * Orders attribute values and filters aggregated CSV rows. RecommendInfo looks for a rule, either
 * a value list or a numeric pattern, and SortAttr or SortInt place the actual values against it;
 * Complete then builds five completion variants in m_ranges order. The row methods treat the first
 * headn lines as headers and the first column as the key. TopN, MoreThanN, MatchN and FromToN each
 * build a keep mask that Trim applies, optionally totalling the dropped rows into a その他 row.
 */
using System;
using System.Collections;
using System.Text.RegularExpressions;

using VMSToolLib.Param;
using VMSToolLib.Util;

namespace VMSToolLib.Cmd
{
	/// <summary>
	/// AttrSorter
	/// 属性値の並べ替え規則(SortAttr.csv / SortInt.csv)の適用、補完、件数順、その他、絞り込み
	/// </summary>
	public class AttrSorter
	{
		/// <summary>
		/// 補完種別(補完ツールバーの並び)
		/// </summary>
		protected static string[] m_ranges = { "Exists", "Range", "ALL", "LeftRange", "RightRange" };

		/// <summary>
		/// 絞り込みで残らなかった行をまとめる行の名前
		/// </summary>
		protected const string Sonota = "その他";

		/// <summary>
		/// 推奨結果
		/// </summary>
		public class AttrSortResult
		{
			/// <summary>規則が見つかったか</summary>
			public bool Found = false;
			/// <summary>補完種別ごとの属性値(カンマ区切り)。Exists,Range,ALL,LeftRange,RightRange の順</summary>
			public string[] CompletedAttrs = null;
			/// <summary>規則の推奨補完種別</summary>
			public int RecommendCompleteType = 0;
			/// <summary>
			/// Set from the matched rule: SAInfo by the string RecommendInfo, SAIntInfo by SortInt.
			/// </summary>
			public SortAttrInfo SAInfo = null;
			public SortAttrIntInfo SAIntInfo = null;
			/// <summary>SortAttr または SortInt の結果</summary>
			public string[] Outs = null;
		}

		public AttrSorter()
		{
		}

		/// <summary>
		/// 文字列の規則を探す。列の SortName の規則を先に、次に全属性値を含む最初の規則を使う。
		/// </summary>
		public AttrSortResult RecommendInfo(string attrs, SortAttrInfo[] sais, string sortName)
		{
			// Starts from the no-rule result, so Outs and CompletedAttrs are usable even when
			// nothing matches.
			AttrSortResult asr = NotFound(attrs);
			if(sais == null){ return asr; }
			// Pass 0 takes the first rule named sortName even if some values are missing from it;
			// pass 1 accepts a rule only when outs[6] is "0", which means every value is in its
			// list.
			for(int pass = 0; pass < 2; pass++){
				foreach(SortAttrInfo sai in sais){
					if(pass == 0 && (sortName == "" || sai.SortName != sortName)){ continue; }
					string[] outs = SortAttr(attrs, sai.SortExpect.Replace('|', ','));
					if(pass == 1 && outs[6] != "0"){ continue; }
					asr.Found = true;
					asr.SAInfo = sai;
					asr.Outs = outs;
					asr.RecommendCompleteType = RangeIndex(sai.SortCompleteRange);
					// Completion uses outs[3], so values absent from the rule, which are appended
					// after its list, still appear in every variant.
					asr.CompletedAttrs = Complete(outs[3].Split(','), attrs.Split(','));
					return asr;
				}
			}
			return asr;
		}

		/// <summary>
		/// 数値文字列の規則を探す(順序は文字列の規則と同じ)。
		/// </summary>
		public AttrSortResult RecommendInfo(string attrs, SortAttrIntInfo[] sais, string sortName)
		{
			AttrSortResult asr = NotFound(attrs);
			if(sais == null){ return asr; }
			// SortInt sets asr.Found only on acceptance, so a rejected rule leaves the no-rule
			// result untouched; pass 1 retries every rule, including the named one.
			for(int pass = 0; pass < 2; pass++){
				foreach(SortAttrIntInfo sai in sais){
					if(pass == 0 && (sortName == "" || sai.SortName != sortName)){ continue; }
					SortInt(attrs, sai, asr, "", "", "");
					if(asr.Found){ return asr; }
				}
			}
			return asr;
		}

		/// <summary>
		/// 規則なし: どの補完種別も属性値そのまま
		/// </summary>
		protected AttrSortResult NotFound(string attrs)
		{
			AttrSortResult asr = new AttrSortResult();
			// Ordering the values by themselves gives Outs[6] "0" and five variants equal to
			// attrs; for example, "x,y" yields "x,y" five times.
			asr.Outs = SortAttr(attrs, attrs);
			asr.CompletedAttrs = Complete(attrs.Split(','), attrs.Split(','));
			return asr;
		}

		/// <summary>
		/// 補完範囲名の位置。空や不明は Range。
		/// </summary>
		protected int RangeIndex(string range)
		{
			int i = Array.IndexOf(m_ranges, range);
			// For example, "ALL" gives 2 and "RightRange" gives 4, matching the positions in
			// CompletedAttrs.
			return (i < 0) ? 1 : i;
		}

		/// <summary>
		/// 並び order と実在する属性値 attrs から補完種別ごとの並びを作る。
		/// 例: order "a,b,c,d,e", attrs "b,d" → b,d / b,c,d / a,b,c,d,e / a,b,c,d / b,c,d,e
		/// </summary>
		protected string[] Complete(string[] order, string[] attrs)
		{
			Hashtable h = new Hashtable();
			foreach(string a in attrs){ h[a] = a; }
			ArrayList ex = new ArrayList();
			int first = -1, last = -1;
			for(int i = 0; i < order.Length; i++){
				if(!h.ContainsKey(order[i])){ continue; }
				if(first < 0){ first = i; }
				last = i;
				ex.Add(order[i]);
			}
			// If no value occurs in order, Exists is empty and the range variants fall back to the
			// whole order.
			if(first < 0){ first = 0; last = order.Length - 1; }
			return new string[]{
				string.Join(",", (string[])ex.ToArray(typeof(string))),
				string.Join(",", order, first, last - first + 1),
				string.Join(",", order),
				string.Join(",", order, 0, last + 1),
				string.Join(",", order, first, order.Length - first)
			};
		}

		/// <summary>
		/// 属性値 attrs を並び order に照らす。
		/// [3]order の後に order にない attrs [6]order にない attrs の個数(他は使われないので空)
		/// </summary>
		public string[] SortAttr(string attrs, string order)
		{
			// Unlisted values are appended in attrs order, and a repeated one is appended each
			// time. For example, attrs "b,x" with order "a,b" gives [3] "a,b,x" and [6] "1".
			string[] o = order.Split(',');
			Hashtable ho = new Hashtable();
			foreach(string s in o){ ho[s] = s; }
			ArrayList all = new ArrayList(o);
			foreach(string s in attrs.Split(',')){
				if(!ho.ContainsKey(s)){ all.Add(s); }
			}
			return new string[]{ "", "", "", Join(all), "", "", (all.Count - o.Length).ToString() };
		}

		protected static string Join(ArrayList al)
		{
			return string.Join(",", (string[])al.ToArray(typeof(string)));
		}

		/// <summary>
		/// 数値を1つ含む文字列(例 第07回)を数値順に並べ、接頭語・接尾語・刻みを求め補完する。
		/// prefix,suffix,format は "" なら sai から、sai も無ければ値から求める。
		/// 認識できなければ [0] が null。[15] が "" なら採用、そうでなければ不採用の理由。
		/// [0]数値順の値 [1]～[5]補完種別ごとの並び [6]接頭語 [7]接尾語 [10]刻み [11]数値書式。
		/// asr があり採用なら asr に結果を入れる。
		/// </summary>
		public string[] SortInt(string attrs, SortAttrIntInfo sai, AttrSortResult asr, string prefix, string suffix, string format)
		{
			// Slot [0] stays null until every value is recognised; the other slots start as "".
			string[] fa = new string[16];
			for(int k = 1; k < fa.Length; k++){ fa[k] = ""; }
			string[] vals = attrs.Split(',');
			int n = vals.Length;
			if(sai != null){
				if(prefix == ""){ prefix = sai.SortPrefix; }
				if(suffix == ""){ suffix = sai.SortSuffix; }
				if(format == ""){ format = sai.SortFormat; }
			} else if(prefix == "" && suffix == ""){
				// Without a rule or explicit affixes, the prefix and suffix come from the first
				// value, which must contain exactly one run of digits.
				Match m0 = Regex.Match(vals[0], "^([^0-9]*)[0-9]+([^0-9]*)$");
				if(!m0.Success){ return fa; }
				prefix = m0.Groups[1].Value;
				suffix = m0.Groups[2].Value;
			}
			Regex re = new Regex("^" + Regex.Escape(prefix) + "([0-9]+)" + Regex.Escape(suffix) + "$");
			int[] nums = new int[n];
			Hashtable h = new Hashtable();
			// These decide the default format: equal digit lengths with a leading zero somewhere
			// (for example 03 and 11) give "00", otherwise "0".
			bool samelen = true, zero = false;
			int len = -1;
			// A value that misses the pattern, or whose digits overflow int, returns fa with [0]
			// still null.
			for(int i = 0; i < n; i++){
				Match m = re.Match(vals[i]);
				if(!m.Success){ return fa; }
				string d = m.Groups[1].Value;
				try{ nums[i] = int.Parse(d); }catch(Exception){ return fa; }
				if(len >= 0 && d.Length != len){ samelen = false; }
				len = d.Length;
				if(d.Length > 1 && d[0] == '0'){ zero = true; }
				// A duplicate only records a reason; [0], the affixes and the step are still
				// filled before the rejection return.
				if(h.ContainsKey(nums[i])){ fa[15] = "数値が重複しています"; }
				h[nums[i]] = vals[i];
			}
			Array.Sort(nums, vals);
			int step = 0;
			// The step is folded over consecutive differences with Func.StepGcd; a single value
			// leaves it at 0, which is then forced to 1.
			for(int i = 1; i < n; i++){ step = Func.StepGcd(step, nums[i] - nums[i - 1]); }
			if(step <= 0){ step = 1; }
			int min = nums[0], max = nums[n - 1];
			// A rule's limits override the data-derived ones, which Func.s2i receives as its
			// second argument; any value outside them rejects the rule.
			if(sai != null){
				min = Func.s2i(sai.SortMinValue, min);
				max = Func.s2i(sai.SortMaxValue, max);
				step = Func.s2i(sai.SortStep, step);
				if(step <= 0){ step = 1; }
				if(nums[0] < min || nums[n - 1] > max){ fa[15] = "範囲外の値があります"; }
			}
			if(format == ""){ format = (samelen && zero) ? new string('0', len) : "0"; }
			fa[0] = string.Join(",", vals);
			fa[6] = prefix;
			fa[7] = suffix;
			fa[10] = step.ToString();
			fa[11] = format;
			// The long cast keeps max - min from overflowing; min 0, max 50000 and step 2 give
			// 25000 steps, so the input is rejected.
			if(((long)max - min) / step > 10000){ fa[15] = "補完範囲が広すぎます"; }
			if(fa[15] != ""){ return fa; }
			// 刻みの値と実在の値を数値順に合わせた並び(実在の値は元の表記)
			SortedList sl = new SortedList();
			// Grid numbers are formatted, so 5 with format "00" gives prefix+"05"+suffix; the
			// actual values then replace equal numbers, keeping their own spelling, and off-grid
			// values slot in by number.
			for(int v = min; v <= max; v += step){ sl[v] = prefix + v.ToString(format) + suffix; }
			for(int i = 0; i < n; i++){ sl[nums[i]] = vals[i]; }
			string[] order = new string[sl.Count];
			sl.Values.CopyTo(order, 0);
			// Example: No01,No07,No03 with step 2 give the order No01,No03,No05,No07, so Exists is
			// No01,No03,No07 and Range is the whole list.
			string[] ca = Complete(order, vals);
			Array.Copy(ca, 0, fa, 1, 5);
			if(asr != null){
				asr.Found = true;
				asr.SAIntInfo = sai;
				asr.Outs = fa;
				asr.CompletedAttrs = ca;
				if(sai != null){ asr.RecommendCompleteType = RangeIndex(sai.SortCompleteRange); }
			}
			return fa;
		}

		/// <summary>
		/// 集計ファイル(1行目ヘッダ)の行を件数順に並べ、先頭列の値を返す。読めなければ null。
		/// </summary>
		public string[] SortByCount(string csv, bool sonota, bool muchOrder)
		{
			return SortByCount(Func.File2Line(csv), sonota, muchOrder);
		}

		/// <summary>
		/// 行(先頭はヘッダ)を件数順に並べ、先頭列の値を返す。sonota なら その他 は最後。
		/// </summary>
		public string[] SortByCount(string[] lines, bool sonota, bool muchOrder)
		{
			if(lines == null || lines.Length < 1){ return Func.PickupCSVColumn(lines, 0); }
			// Cloned so the caller's array is untouched; sorting from index 1 keeps the header
			// first.
			string[] rows = (string[])lines.Clone();
			Array.Sort(rows, 1, rows.Length - 1, new AttrComparer(muchOrder, sonota));
			return Func.PickupCSVColumn(rows, 0);
		}

		/// <summary>
		/// sonotaNames の値を最後に回す。n 列の組み合わせ(a-b)はどれかの値が該当すれば最後。
		/// </summary>
		public string[] SortSonotaN(int n, string[] attrs, string[] sonotaNames)
		{
			// Both groups keep their relative order. With n 2 and sonotaNames {"その他"}, "A-その他"
			// moves to the end while "A-B" stays in place.
			if(attrs == null || sonotaNames == null){ return attrs; }
			Hashtable h = new Hashtable();
			foreach(string s in sonotaNames){ h[s] = s; }
			ArrayList head = new ArrayList();
			ArrayList tail = new ArrayList();
			foreach(string a in attrs){
				bool so = h.ContainsKey(a);
				if(n > 1){
					foreach(string p in a.Split('-')){ so = so || h.ContainsKey(p); }
				}
				(so ? tail : head).Add(a);
			}
			head.AddRange(tail);
			return (string[])head.ToArray(typeof(string));
		}

		/// <summary>
		/// 先頭 headn 行を残し、残りの行を先頭列(orders が複数なら先頭から orders の数の列)の値で
		/// orders の順に並べる。並びにあって行の無い値は件数0の行で補完し、並びに無い行は最後に残す。
		/// 複数の並びの組み合わせ順は Func.MakeCrossLine(start0) と同じ。
		/// </summary>
		public string[] SortRowAttrSumup(string[] lines, string[] orders, int headn, bool start0)
		{
			if(lines == null){ return null; }
			int nk = orders.Length;
			ArrayList ret = new ArrayList();
			ArrayList keys = new ArrayList();
			Hashtable rows = new Hashtable();
			int width = 0;
			// Groups the data rows by their first nk fields and remembers the order in which each
			// key is first seen; width counts the header lines too.
			for(int i = 0; i < lines.Length; i++){
				string[] f = lines[i].Split(',');
				width = Math.Max(width, f.Length);
				if(i < headn){ ret.Add(lines[i]); continue; }
				string key = string.Join(",", f, 0, Math.Min(nk, f.Length));
				if(!rows.ContainsKey(key)){ keys.Add(key); rows[key] = new ArrayList(); }
				((ArrayList)rows[key]).Add(lines[i]);
			}
			// A matched group is emitted and then removed, so the final loop skips it. A missing
			// key gets a zero row; for example, key "b" with nk 1 and width 4 gives "b,0,0,0".
			foreach(string key in Func.MakeCrossLine(Func.ToArrayList(orders), null, start0)){
				if(rows.ContainsKey(key)){
					ret.AddRange((ArrayList)rows[key]);
					rows.Remove(key);
				} else if(key != ""){
					string line = key;
					for(int j = nk; j < width; j++){ line += ",0"; }
					ret.Add(line);
				}
			}
			foreach(string key in keys){
				if(rows.ContainsKey(key)){ ret.AddRange((ArrayList)rows[key]); }
			}
			return (string[])ret.ToArray(typeof(string));
		}

		/// <summary>
		/// ファイル版(ヘッダ1行、並び1つ)
		/// </summary>
		public bool SortRowAttrSumup(string incsv, string outcsv, string order, bool start0)
		{
			string[] lines = SortRowAttrSumup(Func.File2Line(incsv), new string[]{ order }, 1, start0);
			return Func.Line2File(lines, outcsv);
		}

		/// <summary>
		/// 上位 n 件(T5)。上位は otherString(件数順の並び)の先頭 n 個、無ければ表示順の先頭 n 行。
		/// </summary>
		public string[] TopN(int n, string[] lines, string otherString, int headn, bool sumonly, string[] outNames, out int matchCount)
		{
			int rn = Math.Max(lines.Length - headn, 0);
			bool[] keep = new bool[rn];
			Hashtable top = new Hashtable();
			if(otherString != null && otherString != ""){
				string[] much = otherString.Split(',');
				for(int i = 0; i < much.Length && i < n; i++){ top[much[i]] = much[i]; }
			}
			for(int j = 0; j < rn; j++){
				// An n below 0 keeps every row. Example: n 2 with otherString "c,a,b" keeps the
				// rows keyed c or a, in display order; n 0 keeps none.
				keep[j] = (n < 0) || (top.Count > 0 ? top.ContainsKey(Key(lines[headn + j])) : j < n);
			}
			return Trim(lines, headn, keep, sumonly, outNames, out matchCount);
		}

		/// <summary>
		/// 件数が n 以上の行(M3, >=3, 3件以上)
		/// </summary>
		public string[] MoreThanN(int n, string[] lines, int headn, bool sumonly, string[] outNames, out int matchCount)
		{
			int rn = Math.Max(lines.Length - headn, 0);
			bool[] keep = new bool[rn];
			// With n 3, row "a,2,1" totals 3 and is kept; non-numeric cells count as 0.
			for(int j = 0; j < rn; j++){ keep[j] = Count(lines[headn + j].Split(','), null) >= n; }
			return Trim(lines, headn, keep, sumonly, outNames, out matchCount);
		}

		/// <summary>
		/// 先頭列が正規表現 pattern に合う行(p&lt;pattern&gt;)。正規表現でなければ部分一致。
		/// </summary>
		public string[] MatchN(string pattern, string[] lines, int headn, bool sumonly, string[] outNames, out int matchCount)
		{
			int rn = Math.Max(lines.Length - headn, 0);
			bool[] keep = new bool[rn];
			Regex re = null;
			// An invalid pattern throws ArgumentException, which leaves re null and falls back to
			// a substring search.
			try{ re = new Regex(pattern); }catch(ArgumentException){ }
			for(int j = 0; j < rn; j++){
				string key = Key(lines[headn + j]);
				keep[j] = (re != null) ? re.IsMatch(key) : key.IndexOf(pattern) >= 0;
			}
			return Trim(lines, headn, keep, sumonly, outNames, out matchCount);
		}

		/// <summary>
		/// 表示順で from 番目から to 番目まで(1始まり、F2-8)
		/// </summary>
		public string[] FromToN(int from, int to, string[] lines, int headn, bool sumonly, string[] outNames, out int matchCount)
		{
			int rn = Math.Max(lines.Length - headn, 0);
			bool[] keep = new bool[rn];
			// j + 1 is the 1-based position, so from 2 and to 8 keep the 2nd through 8th data
			// rows, inclusive.
			for(int j = 0; j < rn; j++){ keep[j] = (from <= j + 1) && (j + 1 <= to); }
			return Trim(lines, headn, keep, sumonly, outNames, out matchCount);
		}

		protected static string Key(string line)
		{
			return line.Split(',')[0];
		}

		/// <summary>
		/// 先頭列を除く数値の合計。sums があれば列ごとに足し込む。
		/// </summary>
		protected static double Count(string[] f, double[] sums)
		{
			double c = 0, d = 0;
			for(int i = 1; i < f.Length; i++){
				if(!double.TryParse(f[i], out d)){ d = 0; }
				c += d;
				if(sums != null && i < sums.Length){ sums[i] += d; }
			}
			return c;
		}

		/// <summary>
		/// keep の行を残す(先頭列は outNames の名前に)。sumonly なら残らなかった行を その他 の行に合計する。
		/// matchCount は残った行数。
		/// </summary>
		protected string[] Trim(string[] lines, int headn, bool[] keep, bool sumonly, string[] outNames, out int matchCount)
		{
			ArrayList ret = new ArrayList();
			int width = 0;
			// Width covers every line, so the その他 row has a cell for each column that any line
			// has.
			for(int i = 0; i < lines.Length; i++){ width = Math.Max(width, lines[i].Split(',').Length); }
			double[] sums = new double[width];
			bool dropped = false;
			matchCount = 0;
			// keep must have one entry per line after the first headn lines.
			for(int i = 0; i < lines.Length; i++){
				string[] f = lines[i].Split(',');
				if(i < headn){ ret.Add(lines[i]); continue; }
				int j = i - headn;
				if(!keep[j]){
					Count(f, sums);
					dropped = true;
					continue;
				}
				// outNames is indexed by position among all data rows, not among the kept ones.
				if(outNames != null && j < outNames.Length){ f[0] = outNames[j]; }
				ret.Add(string.Join(",", f));
				matchCount++;
			}
			// The sums start at column 1 because sums[0] is never filled.
			if(sumonly && dropped){
				string line = Sonota;
				for(int k = 1; k < width; k++){ line += "," + sums[k].ToString(); }
				ret.Add(line);
			}
			return (string[])ret.ToArray(typeof(string));
		}
	}
}
