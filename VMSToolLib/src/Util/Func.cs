/*
 * Static helpers, never instantiated, that the rest of the tool calls for reflection, line-based
 * file and CSV handling, axis scaling and the building of label, type and filter strings.
 * Reflection lookups go through FindType, with LoadWithPartialName as a fallback loader, and
 * attribute reads chain GetAttribute into GetStringFieldValue. CSV work reads and writes whole
 * lines with Encoding.Default and splits on bare commas, so quoted fields are not recognised.
 * Pretty must run before MakePrettyRange or MakeVMSPrettyRange, whose input is its tick array;
 * MakeTMSSumupAttribute's letters feed MakeVMSSumupAttribute, whose result MakeVMSTypeFile writes
 * out for MakeVMSAtrribute and MaybeVMSSumup to read back. No state is shared between calls.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Reflection;
using System.Diagnostics;
using System.IO;
using System.Data;
using System.Text.RegularExpressions;

using VMSToolLib.Param;

namespace VMSToolLib.Util
{
	/// <summary>
	/// 関数群
	/// </summary>
	public class Func
	{
		//   コンストラクタ  Func
		/// <summary>
		/// Funcのコンストラクタ
		/// </summary>
		private Func( )
		{
		}

		// メソッド FindType - 型(クラス型)の探索
		/// <summary>
		/// 型(クラス型)の探索
		/// </summary>
		/// <param name="classfullname">探索したいクラス名</param>
		/// <param name="a">探索されたクラスのあるアセンブリ(返り値)</param>
		/// <param name="typ">探索されたクラスを表わす型(返り値)</param>
		/// <returns>次の時探索に成功 true:すべてのロードされているアセンブリからクラスが見つかった,
		/// false:すべてのロードされているアセンブリからクラスが見つからなかった
		/// (a,typともにnullになる)
		/// </returns>
		public static bool
		FindType( string classfullname, out Assembly a, out Type typ )
		{
			// Scans the assemblies loaded in the current AppDomain in the order GetAssemblies
			// returns them and stops at the first one whose GetType finds the full name; that
			// overload returns null rather than throwing on a miss. Assemblies not yet loaded are
			// not searched, which is why CreateInstance may call LoadWithPartialName and then
			// search again.
			Assembly[]      ss   = null;
			int             i=0, ss_length=0;
			bool            found=false;

			a = null;
			typ = null;
			ss = AppDomain.CurrentDomain.GetAssemblies();
			for( ss_length=ss.Length, i=0; i<ss_length; i++ ) {
				a = ss[i];
				typ = a.GetType( classfullname );
				if( typ != null ) {
					found = true;
					break;
				}
			}
			// Without this reset a failed search would leave a pointing at the last assembly
			// scanned.
			if( found == false ) {
				typ = null;
				a = null;
			}

			return found;
		}

		// メソッド LoadWithPartialName - アセンブリの動的ロード
		/// <summary>
		/// アセンブリの動的ロード
		/// </summary>
		/// <param name="classfullname"></param>
		/// <remarks>
		/// あるアセンブリが，name 文字列によって指定された完全クラス名に対応しているかを調べ，対応していれば，そのアセンブリをロード
		/// </remarks>
		public static System.Reflection.Assembly
		LoadWithPartialName( string classfullname )
		{
			Assembly    ass=null;
			string[]    parts=null;
			int         parts_length=0;
			int         j=0;
			string      tryname="";

			// Tries candidate assembly names built from the dotted name. For
			// System.Windows.Forms.OpenFileDialog the first loop tries the full name, then
			// System.Windows.Forms, and so on; if every prefix fails, the second loop tries single
			// segments from last to first (OpenFileDialog, Forms, Windows, System). The first name
			// that loads wins, and null comes back when none does.
			parts = classfullname.Split( ".".ToCharArray() );
			parts_length = parts.Length;

			// 先頭からの名前の分
			for( j=0; j<parts_length; j++ ) {
				tryname = String.Join( ".", parts,0,parts_length-j );
				// LoadWithPartialName returns null for a name it cannot resolve, so a miss just
				// moves on to the next candidate.
				ass = Assembly.LoadWithPartialName( tryname );
				if( ass != null )
					break;
			}
			// 部分アセンブリの分 
			if( ass == null ) {
				for( j=0; j<parts_length; j++ ) {
					tryname = parts[parts_length-1-j];
					ass = Assembly.LoadWithPartialName( tryname );
					if( ass != null )
						break;
				}
			}

			return ass;
		}

		// メソッド CreateInstance - クラスのインスタンス化(クラス型からクラスへの変換)
		/// <summary>
		/// クラスのインスタンス化
		/// </summary>
		/// <param name="classfullname">インスタンス化したいクラスの完全な名前System.Windows.FormsのClass名を入力すれば,System.Windows.Formsのアセンブリから探し,かつアセンブリが未ロードならロードする.</param>
		/// <returns>目的のクラスのインスタンス</returns>
		public static Object
		CreateInstance( string classfullname )
		{
			Object          o=null;
			Assembly        ass;
			Type            typ;
			bool            found=false;

			// The search among loaded assemblies comes first; only on a miss is a load attempted.
			// The load's return value is ignored because the second FindType finds the new
			// assembly in the AppDomain's list and also confirms it really contains the type.
			found = FindType( classfullname, out ass, out typ );
			if( found == false ) {
				LoadWithPartialName( classfullname );
				found = FindType( classfullname, out ass, out typ );
			}
			if( found == true ) {
				// Assembly.CreateInstance uses the type's public parameterless constructor, so a
				// type without one fails here; a null result means the name was never found.
				o = ass.CreateInstance( classfullname );
			}

			return o;
		}

		// メソッド GetMethodName - 呼び出し関数名の取得
		/// <summary>
		/// 呼び出し関数名の取得
		/// </summary>
		public static string
		GetMethodName()
		{
			string			s="";
			// The trace is taken inside this method, so frame 0 is GetMethodName itself and frame
			// 1 is the method that called it.
			StackTrace		st=new StackTrace( false );
			StackFrame		sf;

			if( st.FrameCount>0 ) {
				sf = st.GetFrame(1);
				s = sf.GetMethod().Name;
			}

			return s;
		}

		// メソッド GetMethodName(int) - 呼び出し関数名の取得
		/// <summary>
		/// 呼び出し関数名の取得系統をたどって取得可能
		/// </summary>
		/// <param name="n">呼び出し元スタックのレベル(1が直接の呼び出し元)</param>
		/// <returns>呼び出し関数名(取得不能なら空文字)</returns>
		public static string
		GetMethodName( int n )
		{
			// n counts frames from here: 0 is GetMethodName itself, 1 the direct caller, 2 the
			// caller's caller. When the stack is not deeper than n the result stays empty.
			string			s="";
			StackTrace		st=new StackTrace( false );
			StackFrame		sf;

			if( st.FrameCount>n ) {
				sf = st.GetFrame(n);
				s = sf.GetMethod().Name;
			}

			return s;
		}

		// メソッド SubFile - ファイルの部分切り出し
		/// <summary>
		/// ファイルの部分切り出し
		/// </summary>
		/// <param name="ifile">入力ファイル</param>
		/// <param name="ofile">出力ファイル</param>
		/// <param name="from0">読み出しスタート行(ゼロオリジン)</param>
		/// <param name="to">読み出し終了行(to行の手前まで読む)</param>
		/// <returns>成功時 'true'</returns>
		public static bool
		SubFile( string ifile, string ofile, int from0, int to )
		{
			StreamReader			sr=null;
			StreamWriter			sw=null;
			string					s="";
			int						l=0;
			bool					ret=false;

			try {
				sr = new StreamReader( ifile, System.Text.Encoding.Default );
				sw = new StreamWriter( ofile, false, System.Text.Encoding.Default );
				while((s=sr.ReadLine()) != null){
					if( l>=from0 ) {
						if( (from0<=l) && (l<to) ) {
							sw.WriteLine( s );
						}
						// Reading stops as soon as line to arrives, so the rest of a large file is
						// not scanned.
						if( to<=l ) break;
					}
					l++;
				}
				ret = true;
			}
			catch( Exception ie ) {
				return ret;
			}
			finally {
				if( sr != null ) sr.Close();
				if( sw != null ) sw.Close();
			}

			return ret;
		}

		// メソッド ToVMSPath - VMSTools系のパスに変換(/でつなぐ)
		/// <summary>
		/// VMSTools系のパス追加関数
		/// </summary>
		/// <param name="path">VMSToolsのパス</param>
		/// <returns>VMSToolsでつないだパス</returns>
		public static string
		ToVMSPath( string path )
		{
			// Only separators change, each backslash becoming a forward slash; null comes back as
			// an empty string rather than null.
			if( path == null ) return "";
			string ret="";

			ret = path.Replace( "\\", "/" );

			return ret;
		}

		// メソッド ToSystemPath - システムのパスに変換(\でつなぐ)
		/// <summary>
		/// システムのパス追加関数
		/// </summary>
		/// <param name="path">システムのパス</param>
		/// <returns>システムのパス</returns>
		public static string
		ToSystemPath( string path )
		{
			// The reverse of ToVMSPath: each forward slash becomes a backslash, and null gives an
			// empty string.
			if( path == null ) return "";
			string ret="";

			ret = path.Replace( "/", "\\" );

			return ret;
		}

		// メソッド ToVMSTime - DateTimeをVMS表現形式に変換(yyyymmddhhmmss)
		/// <summary>
		/// DateTimeをVMS表現形式に変換(yyyymmddhhmmss)
		/// </summary>
		/// <param name="dt">　VMS表現形式に変換したいのDateTimeオブジェクト</param>
		/// <returns>yyyymmddhhmmss表示のstring</returns>
		public static string
		ToVMSTime( DateTime dt )
		{
			// MM is the month and mm the minute, and HH is a 24-hour hour, so 2 PM appears as 14.
			return dt.ToString( "yyyyMMddHHmmss" );
		}

		// メソッド  GetFieldNames - あるクラスの指定した型のメンバー一覧のゲット
		/// <summary>
		/// あるクラスの指定した型のメンバー一覧のゲット
		/// </summary>
		/// <param name="cls">設定対象クラスのType</param>
		/// <param name="ftype">取り出したいフィールドの型</param>
		/// <returns>指定したフィールドのメンバー名配列の返却,なければ'null'を返す</returns>
		public static string[]
		GetFieldNames( Type cls, Type ftype )
		{
			ArrayList				GetFieldNamesR=new ArrayList();
			FieldInfo[]				flds=null;
			int						i=0, n=0;
			FieldInfo				fld=null;		

			// Type.GetFields() returns only public fields, static and instance, and the type must
			// match exactly: a field typed as a subclass or as object is not counted. When nothing
			// matches the result is an empty array.
			flds = cls.GetFields();
			if( flds == null ) return null;
			n = flds.Length;
			for( i=0; i<n; i++ ) {
				fld = flds[i];
				if( fld.FieldType == ftype ) {
					GetFieldNamesR.Add( fld.Name );
				}
			}

			return (string[])GetFieldNamesR.ToArray( typeof( string ) );
		}

		// メソッド  Pretty - x軸とy軸の刻み目のつけ方のアルゴリズム
		/// <summary>
		/// x軸とy軸の刻み目のつけ方のアルゴリズム
		/// </summary>
		/// <param name="lo">グラフのデータ下限</param>
		/// <param name="up">グラフのデータ上限</param>
		/// <param name="ndiv">あらかじめデフォルト目盛り数を指定．デフォルト目盛り数は，５が一番妥当。しかし厳密に５つ欲しいと目盛りの値がいい値にならないときがある．実際の分割数で上書きされる。</param>
		/// <returns>目盛り数で分割した，数直線のベクトル。</returns>
		public static double[]
		Pretty( ref double lo, ref double up, ref int ndiv )
		{
			// Computes round tick positions covering lo..up. A unit of 1, 2, 5 or 10 times a power
			// of ten is chosen near the span divided by ndiv, lo and up are widened outward to
			// multiples of it, and ndiv is overwritten with the interval count. Example lo=0,
			// up=75, ndiv=5: the base is 15, the unit 20, the result 0,20,40,60,80, with up set to
			// 80 and ndiv to 4.
			int min_n=0, ndiv_minimal=1;
			int ndiv_is_absolute=1;
			double up_orig=0;
			double d=0, dc=0;
			int k=0;
			double ss=0;
			double i_small=0, cell=0, unit=0;
			double rx, fact;

			up_orig = up;

			d = up - lo; // defaults spread
			// An all-zero input has no span or magnitude to scale from, so it gets the scale 1 and
			// is treated as a degenerate range.
			if (d == 0 && up == 0) {
				i_small = 1;
				ss = 1;
			} else {
				// A span that is tiny compared with the size of the values, such as lo=up=50,
				// counts as degenerate (ss=1), so the step is based on the magnitude instead of on
				// d.
				i_small = Math.Max( Math.Abs(lo), Math.Abs(up) );
				// 1.4 = 'fuzz factor'
				fact = 1.4;
				if( d < i_small * fact * Math.Max(1,ndiv) * 2.220446049250313E-16*3 ) {
					ss = 1;
				} else
					ss = 0;
			}
			// -> diffs close to represenation cutoff cases are treated as bad.
			if( ss > 0 ) {
				// For a degenerate range the base is three quarters of the magnitude, with
				// magnitudes above 10 compressed first: lo=up=50 gives 9+5=14, then 10.5.
				if (i_small > 10) {
					i_small = 9 + i_small / 10;
				}
				i_small = (i_small * 0.75);
				if (ndiv_minimal > 1) {
					i_small = (i_small / ndiv_minimal);
				}
			} else {
				// Normal case: the base is the span per requested interval, e.g. 75/5=15.
				i_small = d;
				if (ndiv > 1) {
					i_small = i_small / ndiv;
				}
			}
			// so now have a value to base scaling upon

			if (i_small < 4.450148E-307) {
				i_small = 4.450148E-307;
			} else if (i_small * 10 > 1.797693E+308) {
				i_small = 1.797693E+307;
			}
			// cell is the largest power of ten not above the base: 15 gives 10, 0.37 gives 0.1.
			cell = Math.Pow( 10, Math.Floor(Math.Log10(i_small)) );
			unit = cell;
			// The unit moves from cell to 2, 5 and 10 times cell while the next candidate is still
			// close enough, weighed against how far the base is above the current unit. For base
			// 15: 20-15=5 is below 1.5*(15-10)=7.5, so 20 is taken; 50-15=35 is not below
			// 2.75*(15-20), so the unit stays 20.
			if( (rx = 2 * cell) - i_small < 1.5 * (i_small - unit) ) {
				unit = rx;
				if( (rx = 5 * cell) - i_small < 2.75 * (i_small - unit) ) {
					unit = rx;
					if( (rx = 10 * cell) - i_small < 1.5 * (i_small - unit) ) {
						unit = rx;
					}
				}
			}

			// Outer tick indexes; the 1e-5 slack stops a bound already on a multiple of unit from
			// being pushed one step out by rounding noise. For 0..75 with unit 20, n1=0 and
			// nu=ceil(3.75)=4.
			double n1 = Math.Floor( lo / unit + 1e-5);
			double nu = Math.Ceiling( up / unit - 1e-5);

			if( min_n > 0 && !( min_n<=1 && ss> 0 )) {
				if ( lo > 0 ) {
					lo = lo * (1 - 2.220446049250313E-16);
				} else
					lo = -2.225074E-308;
				if (up > 0) {
					up = up * (1 + 2.220446049250313E-16);
				} else
					up = 2.225074E-308;
			}
			// These loops make sure the tick range really encloses lo and up after the tolerance
			// above.
			while (n1 * unit > lo + 1e-5 * unit) {
				n1--;
			}
			while( nu * unit < up - 1e-5 * unit ) {
				nu++;
			}
			// Adding 0.5 before truncating rounds the floating difference to the nearest whole
			// interval count.
			k = (int)(0.5 + nu - n1);

			// When the ticks collapse to zero intervals, as for lo=up=0, the count is raised to
			// ndiv_minimal, adding the step below n1 when n1>=0 and above nu otherwise; lo=up=0
			// ends with ticks -1,0 and then the extra tick 1.
			if( k < ndiv_minimal ) {
				k = ndiv_minimal - k;
				if( n1 >= 0 ) {
					nu += k/2;
					n1 -= k/2 + k%2;
				} else {
					n1 -= k/2;
					nu += k/2 + k%2;
				}
				ndiv = ndiv_minimal;
			} else
				ndiv = k;
			// With ndiv_is_absolute set to 1 above, lo and up are only moved outward to the outer
			// ticks, so the caller's range stays inside the returned one.
			if( ndiv_is_absolute > 0 ) {
				if( n1 * unit < lo )
					lo = n1 * unit;
				if( nu * unit > up )
					up = nu * unit;
			} else {
				lo = n1;
				up = nu;
			}
			// Ticks are rebuilt from lo in steps of dc, giving ndiv+1 values.
			dc = (up - lo) / ndiv;
			ArrayList dcsa1 = new ArrayList();
			for( k=1; k<=ndiv+1; k++ ) {
				dcsa1.Add( lo + (k-1) * dc );
			}
			// Make the zero snap_mode smaller
			if( min_n <= 0 && ndiv > 0 ) {
				double abslo = Math.Abs(lo);
				double absup = Math.Abs(up);
				double usrdc = (absup - abslo) / ndiv;
				
				ArrayList dcsa3 = new ArrayList();
				for( k=0; k<dcsa1.Count; k++ ) {
					dcsa3.Add( Math.Abs( (double)dcsa1[k] ) );
				}
				for( k=0; k<dcsa3.Count; k++ ) {
					if( (double)dcsa3[k] < (1e-14*usrdc ) ) {
						dcsa1[k] = 0d;
					}
				}
			}

			// When the original upper bound sits exactly on the last tick, one more tick is
			// appended so the maximum falls inside a half-open interval: lo=1, up=300, ndiv=5
			// gives 0,50,...,300 and then 350, while ndiv stays 6.
			int count = dcsa1.Count;
			if( count>0 && up_orig >= ((double)dcsa1[count-1]) ) {
				dcsa1.Add( lo + count * dc );
			}

			return (double[])dcsa1.ToArray( typeof( double ) );
		}

		// メソッド MakePrettyRange
		/// <summary>
		/// 階級文字列配列作成
		/// </summary>
		/// <param name="da">Pretty関数の返却配列</param>
		/// <param name="typ">"int"または"2"ならDa配列を整数にして文字列化,それ以外は浮動小数点型のまま文字列化する.</param>
		/// <param name="pref">階級文字列につける接頭語。なにもなければ""をいれる。nullは""扱い。</param>
		/// <param name="suf">階級文字列につける接尾語。なにもなければ""をいれる。nullは""扱い。</param>
		/// <returns></returns>
		/// <example>
		/// double	lo=0, up=5;
		/// int		n=5;
		/// double[]	da = Func.Pretty(ref lo,ref up,ref n);
		/// string[]	se = Func.MakePrettyRange( da, "int", "", "" );
		/// </example>
		public static string[]
		MakePrettyRange( double[] da, string typ, string pref, string suf )
		{
			// Builds one label per interval, so n ticks give n-1 labels; each shows only the lower
			// bound with prefix and suffix and then ～. Ticks 0,20,40,60,80 with typ int give 0～,
			// 20～, 40～, 60～. int and 2 floor the bound first (59.9 shows as 59); any other typ
			// prints the double as it is.
			int				da_count=da.Length;
			int				i=0;
			int             i0=0, i1=0;
			string			ss="";
			double			d0=0, d1=0;
			string[]		ret=new string[0];

			// An empty tick array gives an empty label array.
			if( da_count <= 0 ) {
				return ret;
			}
			ret = new string[da_count-1];

			if( pref == null ) pref = "";
			if( suf == null ) suf = "";

			for( i=0; i<da_count-1; i++ ) {
				if( typ=="int" || typ=="2" ) {
					i0 = (int)(Math.Floor(da[i]));
					i1 = (int)(Math.Floor(da[i+1]));
					ss = pref + i0 + suf + "～";
				} else { // dbl or other
					d0 = da[i];
					d1 = da[i+1];
					ss = pref + d0 + suf + "～";
				}
				ret[i] = ss;
			}

			return ret;
		}

		// メソッド MakeVMSPrettyRange
		/// <summary>
		/// VMS用の階級区分を作成するmebers=でセットする
		/// </summary>
		/// <param name="colname">カラム名</param>
		/// <param name="da">Prettyの返却値</param>
		/// <param name="typ">int,dblで整数か浮動小数点型での表示</param>
		/// <param name="pref">階級接頭語</param>
		/// <param name="suf">階級接尾語</param>
		/// <returns>VMS用の階級区分を作成したものを返す</returns>
		public static string[]
		MakeVMSPrettyRange( string colname, double[] da, string typ,
			string pref, string suf )
		{
			// The result is five header entries followed by one bound and label pair per interval:
			// column name, the literal 数値, name.Grp, 10 and the interval count. Ticks
			// 0,20,40,60,80 with typ int give [name, 数値, name.Grp, 10, 4, -inf, 0～, 20, 20～, 40,
			// 40～, 60, 60～].
			if( pref == null ) pref = "";
			if( suf == null ) suf = "";
			string[] splits = MakePrettyRange( da, typ, pref, suf );
			int nsplit = splits.Length;
			int i=0;
			int j=0;
			string[] ret=new string[5+nsplit*2];
			ret[0] = colname;
			ret[1] = "数値";
			ret[2] = colname+".Grp";
			ret[3] = "10"; // 文字列 dblでも
			ret[4] = nsplit.ToString();
			int inum=0; double dnum=0;
			string ss="";
			for( i=0; i<nsplit; i++ ) {
				// Only int floors the bound here; 2, which MakePrettyRange also treats as integer,
				// prints the double bound.
				if( typ == "int" ) {
					inum = (int)Math.Floor(da[i]);
					ss = inum.ToString();
				} else {
					dnum = da[i];
					ss = dnum.ToString();
				}
				j = 2*i;
				ret[5+j] = ss;
				ret[5+j+1] = splits[i];
			}
			// The first pair's bound is replaced with -inf after the loop, so the lowest class has
			// no numeric lower limit.
			ret[5] = "-inf";

			return ret;
		}

		#region PickupCSVColumn関数群
		// メソッド PickupCSVColumn
		/// <summary>
		/// PickupCSVColumn
		/// </summary>
		/// <param name="csv">入力csvファイル名</param>
		/// <param name="i">取り出したい列番号(ゼロオリジン)</param>
		/// <returns>抜き取った情報のstring[]配列にして返す。
		/// 読み込みに失敗した場合はそれまでに読めた分を返す。
		/// 入力csvファイルの最初の1行はヘッダとして除外する。</returns>
		/// <example>
		/// string[] typelines = PickupCSVColumn( "input_type.csv", 1 );
		/// int typelines_length = typelines.Length;
		/// </example>
		public static string[]
		PickupCSVColumn( string csv, int i )
		{
			StreamReader	sr=null;
			int				j=0;		// 判定番号
			string			s="";		// カンマ区切りラインを一時格納
			string[]		sa;		// 列に分解されたstring[]
			ArrayList		ssa=new ArrayList();

			// Discards the first line as a header and takes field i of each later line by a plain
			// comma split, so quoted commas are not honoured. Lines with too few fields are
			// skipped, so the result can be shorter than the row count and lose alignment with
			// rows. A read error ends the loop silently and returns what was collected; a missing
			// file gives an empty array, never null.
			try {
				sr = new StreamReader( csv, System.Text.Encoding.Default );
				sr.ReadLine();
				while( (s=sr.ReadLine() ) != null) {
					sa = s.Split( ",".ToCharArray() );
					j = sa.Length;
					if( i < j ) {
						ssa.Add( sa[i] );
					}	
				}
			}
			catch( Exception ie ) {
			}
			finally {
				if( sr != null ) sr.Close();
			}

			// リストからstring []配列へ変換
			return (string[])ssa.ToArray( "".GetType() );
		}


		/// <summary>
		/// PickupCSVColumn　オーバーロード file->string[]
		/// </summary>
		public static string[]
		PickupCSVColumn( string[] csvlines, int i )
		{
			int				l=0, k=0;
			int				j=0;		// 判定番号
			string			s="";		// カンマ区切りラインを一時格納
			string[]		sa;		// 列に分解されたstring[]
			ArrayList		ssa=new ArrayList();

			// Same rules as the file version with element 0 as the header: null gives null, and a
			// one-line array gives an empty result.
			if( csvlines == null ) return null;
			k = csvlines.Length;
			if( k<1 ) return new string[0];
			for( l=1; l<k; l++) {
				s = csvlines[l];
				sa = s.Split( ",".ToCharArray() );
				j = sa.Length;
				if( i < j ) {
					ssa.Add( sa[i] );
				}	
			}

			// リストからstring []配列へ変換
			return (string[])ssa.ToArray( "".GetType() );
		}

		/// <summary>
		/// PickupCSVColumn　オーバーロード 
		/// </summary>
		public static string[]
		PickupCSVColumn( string csv, string colname )
		{
			int				i=0;
			StreamReader	sr=null;
			string			s=null;
			string[]		sa, ret;
			int				n=0;

			// Only the header line is read here, and the reader is closed before the index
			// overload reopens the file. The name must match a header field exactly, case and
			// spaces included, and the first match wins. Null means the name is absent or the file
			// is empty or unreadable, whereas failures inside the index overload give a partial or
			// empty array.
			try {
				sr = new StreamReader( csv, System.Text.Encoding.Default );
				s = sr.ReadLine();
				sr.Close();
				sr=null;

				sa = s.Split( ",".ToCharArray() );
				n = sa.Length;
				for( i=0; i<n; i++ ) {
					if( colname == sa[i] )
						break;
				}
				if( i<n ) {
					ret = PickupCSVColumn( csv, i );
					return ret;
				}

			}
			catch( Exception ie ) {
				return null;
			}
			finally {
				if( sr != null ) sr.Close();
			}
			return null;
		}

		/// <summary>
		/// ヘッダーと行配列をファイルに書き込む
		/// </summary>
		public static bool
		FileWriteLines( string head, string[] lines, string ofname )
		{
			StreamWriter	sw=null;
			bool			ret=false;
			// lines is dereferenced here, before the try, so a null array throws to the caller
			// instead of returning false. A null head writes no header line; the output file is
			// overwritten.
			int				i=0, n=lines.Length;

			try {
				sw = new StreamWriter( ofname, false, System.Text.Encoding.Default );
				if( head != null ) sw.WriteLine( head );
				for( i=0; i<n; i++ ) {
					sw.WriteLine( lines[i] );
				}
				ret = true;
			}
			catch( Exception ie ) {
			}
			finally {
				if( sw != null ) sw.Close();
			}

			return ret;
		}

		/// <summary>
		/// CSVファイルのヘッダー行を取得する
		/// </summary>
		/// <param name="csv">入力csvファイルのフルパス名</param>
		/// <returns>ヘッダー行を","で分割した配列(失敗したら空配列)</returns>
		public static string[]
		PickupCSVHeader( string csv )
		{
			StreamReader	sr=null;
			string			s=null;
			string[]		headers=null;
			// ステップ1: 入力ファイルを指定し、open for read
			try {
				// An empty file makes ReadLine return null and the Split throw, and the catch
				// falls through to the empty array, so empty and unreadable files both give an
				// empty array, not null.
				sr = new StreamReader( csv, System.Text.Encoding.Default );
				// ステップ2: 1行目を入力
				s = sr.ReadLine();
				sr.Close();
				sr = null;

				// ステップ3: ","でsplit
				headers = s.Split( ",".ToCharArray() );

				// ステップ4: うまくいったら返却
				return headers;
			}
			catch( Exception ie ) {
				// 失敗したら空配列を返す
			}
			finally {
				if( sr != null ) sr.Close();
			}

			return new string[0];
		}


		/// <summary>
		/// 入力したTMS持ち上げ先のdataframe.csvの型情報をつくる.
		/// </summary>
		/// <param name="headers">dataframe.csvのヘッダ</param>
		/// <param name="matrix">TRUEだとピポットテーブルにする</param>
		/// <param name="cross">Trueだとクロス集計する</param>
		/// <returns>型情報</returns>
		public static string
		MakeTMSSumupAttribute( string[] headers, bool matrix, bool cross )
		{
			int				i=0, n=0;

			// Produces one letter, S or I, per column, and an empty string for null or
			// single-column headers. With matrix and cross the leading run of .Key columns is S
			// and the rest I, so a.Key,b,c gives SII; with matrix alone only the first column is
			// S; otherwise every column but the last is S, so three columns give SSI.
			if( headers == null ) return "";
			n = headers.Length;
			if( n<=1 ) {
				return "";
			}
			if( matrix == true ) {
				if( cross == true ) { // Pivot Table
					// The loop stops at the first header not ending in .Key; if every header does,
					// i equals n and the result is all S.
					for( i=0; i<n; i++ ) {
						if( !headers[i].EndsWith( ".Key" ) ) break;
					}
					return new String( 'S', i ) + new String( 'I', n-i );
				} else { // Cross Table
					return "S" + new String( 'I', n-1 );
				}
			} else { // List
				return new String( 'S', n-1 ) + 'I';
			}
		}

		/// <summary>
		/// TMS属性情報でdataframe.csvを読む
		/// </summary>
		public static string
		MakeTMSSumupAttribute( string csv,
							  bool matrix, bool cross )
		{
			// A missing or empty file gives an empty header array and so an empty attribute
			// string.
			string[]			headers= PickupCSVHeader( csv );
			return MakeTMSSumupAttribute( headers, matrix, cross );
		}

		/// <summary>
		/// TMSの型情報をVMSの形式に変換する
		/// </summary>
		public static string[]
		MakeVMSSumupAttribute( string tmsattr )
		{
			int					i=0, n=0;

			n = tmsattr.Length;
			string[]			vmsattr = new string[n];
			Hashtable			h = new Hashtable();
			h['S'] = "str"; h['I'] = "int"; h['D'] = "dbl";
			char		c = 'S';
			string		s = "";
			
			for( i=0; i<n; i++ ) {
				c = tmsattr[i];
				s = (string)(h[c]);
				if( s==null ) s = "";
				if( s == "" ) s = "str";
				vmsattr[i] = s;
			}

			return vmsattr;
		}

		/// <summary>
		/// dataframeのカラム名とVMS型情報の二列構成のcsvファイルをつくる.
		/// </summary>
		public static bool
		MakeVMSTypeFile( string[] header, string[] vmsattr, string ofile )
		{
			StreamWriter		sw=null;
			string				s="";
			int					i=0, n=0;
			bool				ret=false;

			// Names and types are paired by position, so arrays of different length return false
			// before any file is created. The output starts with Title,TypeName and then has
			// name,type per line; MakeVMSAtrribute reads the TypeName column back and
			// MaybeVMSSumup reads column 1, the same data.
			n = header.Length;
			if( n != vmsattr.Length ) return false;

			try {
				sw = new StreamWriter( ofile, false,
					System.Text.Encoding.Default );
				s = "Title,TypeName";
				sw.WriteLine( s );
				for( i=0; i<n; i++ ) {
					s = header[i] + "," + vmsattr[i];
					sw.WriteLine( s );
				}
				ret = true;
			}
			catch( Exception ie ) {
			}
			finally {
				if( sw != null ) sw.Close();
			}

			return ret;
		}

		/// <summary>
		/// dataframeのカラム名, タイプ情報csvからMemberCSVAtributeを作る
		/// </summary>
		public static string
		MakeVMSAtrribute( string typefile )
		{
			// The result is the type count followed by the types: a file listing str,int,int gives
			// 3,str,int,int. An unreadable file or one without a TypeName column gives an empty
			// string.
			string[] vmsattr = PickupCSVColumn( typefile, "TypeName" );
			if( vmsattr == null ) return "";
			int		n  = vmsattr.Length;

			return n +","+ String.Join( ",", vmsattr );
		}

		/// <summary>
		/// 数値から階級じゃないラベル入力ファイルMemberLabelFileを作る。
		/// </summary>
		public static bool
		MakeVMSLabelFile( string x, string y, string ofile )
		{
			StreamWriter		sw=null;
			string				s="";
			bool				ret=false;

			// Writes exactly two lines, the fixed X,Y header and the pair, overwriting ofile;
			// false means the writer could not be created or written.
			try {
				sw = new StreamWriter( ofile, false,
					System.Text.Encoding.Default );
				s = "X,Y";
				sw.WriteLine( s );
				s = x + "," + y;
				sw.WriteLine( s );

				ret = true;
			}
			catch( Exception ie ) {
			}
			finally {
				if( sw != null ) sw.Close();
			}

			return ret;
		}
		#endregion

		#region DateTimeに関する便利機能関数
		// メソッド MinDateTime
		/// <summary>
		/// 2つのDateTimeから必ず小さいほうを返す便利関数
		/// </summary>
		/// <param name="t1">DateTime</param>
		/// <param name="t2">DateTime</param>
		/// <returns>t1とt2の最小値</returns>
		public static System.DateTime
		MinDateTime( System.DateTime t1, System.DateTime t2 )
		{
			// DateTime.Compare looks only at the tick value, not at Kind, and equal times return
			// t1.
			if( DateTime.Compare(t1,t2) > 0 )
				return t2;
			else
				return t1;
		}
		
		// メソッド MaxDateTime
		/// <summary>
		///　2つのDateTimeから必ず大きいほうを返す便利関数
		/// </summary>
		/// <param name="t1">DateTime</param>
		/// <param name="t2">DateTime</param>
		/// <returns>t1とt2の最大値</returns>
		public static System.DateTime
		MaxDateTime( System.DateTime t1, System.DateTime t2 )
		{
			// Equal times return t1 here too, as in MinDateTime.
			if( DateTime.Compare(t1,t2) < 0 )
				return t2;
			else
				return t1;
		}
		#endregion

		#region Reflection機能関数
		// メソッド GetAttribute - Reflectionの属性を調べてそのメンバーにその属性が付与されているかどうか
		/// <summary>
		/// 指定したクラスに、その属性をもつメンバをもっているかどうか検索する関数
		/// </summary>
		/// <param name="cls">設定対象クラスのType</param>
		/// <param name="field">設定するメンバーの名前</param>
		/// <param name="ftype">設定するメンバーの型</param>
		/// <param name="attrname">　取り出すメンバーの属性名</param>
		/// <returns>属性があれば(object)アトリビュートを、なければ'null'を返却する</returns>
		public static object
		GetAttribute( Type cls, string field, Type ftype, string attrname )
		{
			FieldInfo[]			flds=null;
			int					i=0, n=0;
			FieldInfo			fld=null;

			// Only public fields are searched, and both the name and the exact field type must
			// match. The attribute is matched by the last dotted part of its type name, with
			// Attribute added when missing, so ParamDisplayName matches any class named
			// ParamDisplayNameAttribute whatever its namespace. Inherited attributes are included
			// and the first match is returned; null means no such field or attribute.
			flds = cls.GetFields();
			n = flds.Length;
			for( i=0; i<n; i++ ) {
				/* リフレクションの定義で、それぞれフィールドの型、フィールドの定義名が一致したらループ抜ける */
				fld = flds[i];
				if( fld.FieldType == ftype && fld.Name == field ) break;
			}
			// i reaching n means no field matched; fld then holds the last field scanned and is
			// not used.
			if( i>= n ) return null;
			if( attrname.EndsWith("Attribute") == false ) {
				attrname += "Attribute";
			}
			object[]		attrs= fld.GetCustomAttributes(true);
			int				m = attrs.Length;
			int				j=0;
			string			at;
			string[]		as1;

			for( j=0; j<m; j++ ) {
				at = attrs[j].GetType().ToString();
				as1 = at.Split( ".".ToCharArray() );
				if( as1[as1.Length-1] == attrname ) {
					return attrs[j];
				}
			}
				
			return null;
		}

		// メソッド GetAttributeValue
		/// <summary>
		/// GetAttributeの上をいく機能　属性の値をゲット
		/// </summary>
		/// <param name="cls">設定対象クラスのType</param>
		/// <param name="field">設定するメンバーの名前</param>
		/// <param name="ftype">設定するメンバーの型</param>
		/// <param name="attrname">取り出すメンバーの属性名</param>
		/// <param name="afield">取り出すメンバーの属性名が付与されているメンバー名</param>
		/// <returns>属性があればstringでその値を、なければ'null'を返却する</returns>
		public static string
		GetAttributeValue( Type cls, string field, Type ftype,
			string attrname, string afield )
		{
			// Reads member afield of the attribute instance through GetStringFieldValue, so afield
			// may name a parameterless string method, a property or a public field.
			object				attr = GetAttribute( cls, field, ftype, attrname );
			if( attr == null ) {
				return null;
			}
			return GetStringFieldValue( afield, attr );
		}

		/// <summary>
		/// GetAttributeの上をいく機能　属性の値をゲット　ifnotdefault付き
		/// </summary>
		/// <param name="cls">設定対象クラスのType</param>
		/// <param name="field">設定するメンバーの名前</param>
		/// <param name="ftype">設定するメンバーの型</param>
		/// <param name="attrname">取り出すメンバーの属性名</param>
		/// <param name="afield">取り出すメンバーの属性名が付与されているメンバー名</param>
		/// <param name="ifnotdefault">値が取れなかった時に返す値</param>
		/// <returns>値が取れればstringでその値を、取れなければifnotdefaultで指定した値を返却する</returns>
		public static string
		GetAttributeValue( Type cls, string field, Type ftype,
			string attrname, string afield, string ifnotdefault )
		{
			// A member that exists but returns null also yields ifnotdefault, since both cases
			// arrive here as null.
			string				s = GetAttributeValue( cls, field, ftype, attrname, afield );
			if( s == null ) {
				return ifnotdefault;
			}
			return s;
		}

		// メソッド  GetStringFieldValue
		/// <summary>
		/// Methods か Properties か Fields だかをみつけて読む
		/// </summary>
		public static string
		GetStringFieldValue( string key, object o )
		{		
			try {
				// Lookup order is a public parameterless method named key with return type exactly
				// string, then a public property, then a public field; the first hit is returned.
				// A property or field whose value is not a string throws on the cast, and that,
				// like any other exception including a null o, ends in null.
				Type			typ = o.GetType();

				MethodInfo[]	minfos = typ.GetMethods();
				if( minfos != null ) {
					MethodInfo			mi=null;
					string				s=null;
					ParameterInfo[]		pi=null;
					int					i=0;
					bool				ok=false;
					for( i=0; i<minfos.Length; i++ ) {
						mi = minfos[i];
						if( mi.Name == key ) {
							pi = mi.GetParameters();
							if( pi.Length == 0 ) {
								if( mi.ReturnType == typeof( System.String ) ) {
									s = (string)mi.Invoke( o, null );
									ok = true;
									break;
								}
							}
						}
					}
					if( ok ) {
						return s;
					}
				}

				PropertyInfo		pi2 = typ.GetProperty( key );
				if( pi2 != null ) {
					return (string)pi2.GetValue( o, null );
				}

				FieldInfo			fi = typ.GetField( key );
				if( fi != null ) {
					return (string)fi.GetValue( o );
				}
			}
			catch( Exception e ) {
				return null;
			}
			return null;
		}
		#endregion

		#region 文字列操作関数群
		// メソッド FCharEncode
		/// <summary>
		/// 特殊文字を%と文字コードの16進表記にエンコードする
		/// </summary>
		/// <param name="c">　サンプル対象文字</param>
		/// <returns>エンコードした文字列</returns>
		public static string
		FCharEncode( char c )
		{
			// Characters in this set become % plus four hex digits from the two bytes BitConverter
			// gives for the UTF-16 code unit, first byte first; on a little-endian machine ':'
			// (0x3A) becomes %3A00. Every other character, including non-ASCII ones, passes
			// through unchanged.
			string		awayc="\\"+"/"+":"+"*"+"?"+"\""+"<"+">"+"|"+"%"+"["+"]"+
				"("+")"+"{"+"}"+"="+"'"+"`"+"~"+","+" "+"\t";
			int			i=0;
			i = awayc.IndexOf(c);
			Byte[]		b = null;
			string		ss = c.ToString();
			if( i >= 0 ) {
				b = BitConverter.GetBytes( c );
				ss = "%"+b[0].ToString("X2") + b[1].ToString("X2");
			}
			
			return ss;
		}

		// メソッド FStrEncode
		/// <summary>
		/// 文字列中の特殊文字をエンコードする
		/// </summary>
		/// <param name="s">　列名</param>
		/// <returns>フィルターセントリー文字エンコードした文字列</returns>
		///　<example>
		/// Func.FStrEncode("asf%:123あいs;");
		/// </example>
		public static string
		FStrEncode( string s )
		{
			// Encodes character by character, so a:b becomes a%3A00b on a little-endian machine; a
			// null string throws on Length.
			int			i=0, n=s.Length;
			string		ss="";

			for( i=0; i<n; i++ ) {
				ss += FCharEncode( s[i] );
			}

			return ss;
		}
		#endregion


		#region VMS用の関数
		/// <summary>
		/// 省メモリ分割　レコード数分割関数
		/// </summary>
		/// <param name="l">分割したいレコード数</param>
		/// <param name="index">　開始位置配列</param>
		/// <param name="lines">　レコード数配列</param>
		public static void
		CalcVMSSplitLines( int l,
			out int[] index, out int[] lines )
		{
			ArrayList		oindexes=new ArrayList();
			ArrayList		olinesizes=new ArrayList();

			index=null;
			lines=null;
			
			// Only counts up to 40000 are handled, as one chunk starting at 0 with all l records;
			// for larger counts both out arrays stay null, so callers must check for null.
			if( l <= 40000 ) {
				oindexes.Add( 0 );
				olinesizes.Add( l );
				index = (int[])oindexes.ToArray( typeof( int ) );
				lines = (int[])olinesizes.ToArray( typeof( int ) );
			}
		}
        
		// メソッド OrderCSVRow -- 指定したキー文字列順に行を並び替える。行数が多いと遅い
		/// <summary>
		/// キー文字列順に行を並び替える
		/// </summary>
		/// <param name="incsv">元のcsvファイル名</param>
		/// <param name="outcsv">出力するcsvファイル名</param>
		/// <param name="ordercol">軸とする列の番号</param>
		/// <param name="order">軸にとる列順</param>
		/// <param name="headerExists">incsvはヘッダーを持っているかどうか</param>
		/// <returns>成功なら'true'</returns>
		public static bool
		OrderCSVRow( string incsv, string outcsv, int ordercol,
			string[] order, bool headerExists )
		 {
		  //出力バッファー
		  string heading="";

		  //バッファー
		  Hashtable buf=new Hashtable();

		  //csvロード
		  StreamReader sr=null;
		  StreamWriter sw=null;
		  // Rows are stored in a Hashtable keyed by the value in column ordercol, so when two rows
		  // share a key only the last one read is kept, and output order comes entirely from
		  // order. Rows whose key is not listed in order are dropped. A line with too few fields
		  // throws and returns false before the output file is opened.
		  try {
			  sr = new StreamReader( incsv, System.Text.Encoding.Default );
			  if( headerExists ) {
				  heading = sr.ReadLine();
			  }
			  string line="";
			  string[] arr;
			  string key="";
			  while((line=sr.ReadLine()) != null){
				arr = line.Split( ",".ToCharArray() );
				key = arr[ordercol];
				buf[key] = line;
			  }
			  // The reader is closed and nulled before writing, so finally does not close it again
			  // and incsv may be the same file as outcsv.
			  sr.Close();
			  sr = null;

			  //ソートして書き出し
			  sw = new StreamWriter( outcsv, false, System.Text.Encoding.Default );
			  if( headerExists )
				sw.WriteLine(heading);
			  // A key in order that no row had gives null from the Hashtable, and
			  // WriteLine(object) writes just a line break for it, leaving an empty line in the
			  // output.
			  int c=order.Length;
			  for(int i=0; i<c; i++)
				sw.WriteLine(buf[order[i]]);
			  sw.Close();
			  sw = null;
		  } catch(Exception ie) {
			  return false;
		  } finally {
			  if( sr != null ) sr.Close();
			  if( sw != null ) sw.Close();
		  }

		  return true;
		 }

		// メソッド TransCSV -- 行と列を入れ替える
		/// <summary>
		/// 行と列を入れ替える
		/// </summary>
		/// <param name="csvline">入力csvの行string[]配列</param>
		/// <returns>トランジッションした行string[]配列</returns>
		public static string[]
		TransCSV( string[] csvline )
		 {
			int				i=0, l=csvline.Length;
			int				j=0, n=0, t=0;
			string			s="";
			string[]		arr=null;
			string			s2="";
			string[]		arr2=null;
			// The first line fixes the column count n; output line j holds field j of every input
			// line in order. Missing fields become empty and fields beyond n are dropped:
			// ["a,b","1,2","3"] becomes ["a,1,3","b,2,"].
			arr = csvline[0].Split( ",".ToCharArray() );
			n = arr.Length;
			ArrayList		acarr=null;
			ArrayList	alist = new ArrayList();
			for(j=0; j<n; j++) {
				acarr = new ArrayList();
				alist.Add( acarr );
				acarr.Add( arr[j] );
			}
			for(i=1; i<l; i++) {
				s2 = csvline[i];
				arr2 = s2.Split( ",".ToCharArray() );
				t = arr2.Length;
				for(j=0; j<n; j++){
					acarr = (ArrayList)alist[j];
					if( j < t ) {
						acarr.Add( arr2[j] );
					} else {
						acarr.Add( "" );
					}
				}
			}
			ArrayList slist = new ArrayList();
			for(j=0; j<n; j++) {
				acarr = (ArrayList)alist[j];
				s = string.Join( ",", (string[])acarr.ToArray( typeof(string) ) );
				slist.Add( s );
			}

			return (string[])slist.ToArray( typeof( string ) );
		 }

		// メソッド File2Line - ファイルの読み込み
		/// <summary>
		/// ファイルの読み込み
		/// </summary>
		/// <param name="file">string ファイル名</param>
		/// <returns>文字列配列</returns>
		public static string[]
		File2Line( string file )
		{
			StreamReader		sr=null;
			string				s="";
			ArrayList			aret=new ArrayList();
			string[]			ret=null;
			bool				success=false;

			// Null, not an empty array, signals a read failure, and lines read before the error
			// are discarded; an empty file gives an empty array.
			try {
				sr = new StreamReader( file, System.Text.Encoding.Default );
				while( (s=sr.ReadLine()) != null) {
				  aret.Add(s);
				}
				success = true;
			}
			catch( Exception ie ) {
			}
			finally {
				if( sr != null ) sr.Close();
				sr = null;
			}

			// リストからstring []配列へ変換
			if( success ) {
				ret = (string[])aret.ToArray( typeof( string ) );
			}
			return ret;
		}

		// メソッド Line2File - ファイルの書き込み
		/// <summary>
		/// ファイルの書き込み
		/// </summary>
		/// <param name="lines">string[]行を書き込みたいオブジェクト</param>
		/// <param name="file">string ファイル名</param>
		/// <returns>成功時'true'失敗時'false'</returns>
		public static bool
		Line2File( string[] lines, string file )
		{
			bool				ret=false;
			StreamWriter		sw=null;
			int					i=0, n=0;

			// A null array returns false without touching the file; otherwise the file is
			// overwritten with one line per element.
			if( lines == null ) return ret;
			try {
				sw = new StreamWriter( file, false, System.Text.Encoding.Default );
				n = lines.Length;
				for( i=0; i<n; i++ ) {
					sw.WriteLine( lines[i] );
				}
				ret = true;
			}
			catch( Exception ie ) {
			}
			finally {
				// Close the file
				if( sw != null ) sw.Close();
				sw = null;
			}

			return ret;
		}

		/// <summary>
		/// ヘッダー追加付き
		/// </summary>
		public static bool
		Line2File( string title, string[] lines, string file )
		{
			bool				ret=false;
			StreamWriter		sw=null;
			int					i=0, n=0;

			if( lines == null ) return ret;
			try {
				sw = new StreamWriter( file, false, System.Text.Encoding.Default );
				// A null title still writes an empty first line, since WriteLine with a null
				// string writes only the line break.
				sw.WriteLine( title );
				n = lines.Length;
				for( i=0; i<n; i++ ) {
					sw.WriteLine( lines[i] );
				}
				ret = true;
			}
			catch( Exception ie ) {
			}
			finally {
				// Close the file
				if( sw != null ) sw.Close();
				sw = null;
			}

			return ret;
		}

		// メソッド StringUniq - string[]配列を一意化
		/// <summary>
		/// string[]配列を一意化
		/// </summary>
		/// <param name="sa">string[]配列</param>
		/// <returns>一意化したstring[]配列</returns>
		public static string[]
		StringUniq( string[] sa )
		{
			Hashtable		hash = new Hashtable();
			ArrayList		alist = new ArrayList();
			int				i=0, n=0;

			if( sa == null ) return null;
			n = sa.Length;
			if( n == 0 ) return sa;
			// Duplicates collapse as Hashtable keys, so the result comes out in the table's
			// enumeration order, not input order, and a null element throws. An empty array is
			// returned as the same instance.
			for(  i=0; i<n; i++ ) {
				hash[sa[i]] = 0;
			}
			ICollection		ic=hash.Keys;
			string[]		retsa=new string[ic.Count];
			ic.CopyTo( retsa, 0 );
			return retsa;
		}
       
		// メソッド StringSortedUniq - 連続して一意化
		/// <summary>
		/// Sort済みでもつかえる経済的な方法で一意化
		/// </summary>
		/// <param name="sa">一列にソート後のstring[]配列</param>
		/// <returns>一意化したstring[]配列</returns>
		public static string[]
		StringSortedUniq( string[] sa )
		{
			ArrayList		alist = new ArrayList();
			int				i=0, n=0;
			string			s=null, s2=null;

			if( sa == null ) return null;
			n = sa.Length;
			if( n == 0 ) return sa;
			// Only adjacent repeats are removed, so the input must already be grouped: a,a,b,a
			// gives a,b,a. Starting i at 0 compares sa[0] with itself and adds nothing.
			s = sa[0];
			alist.Add( s );
			for( i=0; i<n; i++ ) {
				s2 = sa[i];
				if( s2 != s ) {
					s = s2;
					alist.Add( s );
				}
			}

			return (string[])(alist.ToArray( typeof( string ) ));
		}

		/// <summary>
		/// リストに変換ラッパー
		/// </summary>
		public static ArrayList
		ToArrayList( string[] sa ) {
			// Null maps to null; elements are added in their original order.
			if( sa == null ) return null;
			ArrayList		l=new ArrayList();
			int				i=0, n=0;

			n = sa.Length;
			for( i=0; i<n; i++ ) {
				l.Add( sa[i] );
			}

			return l;
		}

		// メソッド MakeCrossLine - あるカラムの軸ボーンが入った配列をもとに、別の配列をクロスさせる
		/// <summary>
		/// あるカラムの軸ボーンが入った配列をもとに、別の配列をクロスさせる
		/// </summary>
		/// <param name="commalines">軸となるcsv文字列配列</param>
		/// <param name="buflines">クロス運動を行いたい文字列配列</param>
		/// <returns>先頭＋袖付き配列を返してくれる</returns>
		public static ArrayList
		MakeCrossLine( ArrayList commalines, ArrayList buflines )
		{
			// start0 true takes the axes from the first one on, so the first axis varies fastest.
			return MakeCrossLine( commalines, buflines, true );
		}

		/// <summary>
		/// 上記に開始オプション付き
		/// </summary>
		public static ArrayList
		MakeCrossLine( ArrayList commalines, ArrayList buflines, bool start0 )
		{
			ArrayList		outlines=new ArrayList();
			int				j=0, m=0;
			int				buflines_count=0;
			int				ii=0;

			// Builds every combination of the comma-separated axes, one axis per recursive call.
			// Each call takes the first axis (start0 true) or the last, repeats the lines built so
			// far once per axis value, and attaches value z = j / previous line count to each
			// copy. Axes m,f / A,B,C / x,y give 12 lines starting m,A,x, f,A,x, m,B,x with start0
			// true, and m,A,x, m,A,y, m,B,x with start0 false.
			if( commalines == null ) return null;
			// Recursion ends when every axis is used; an empty list on the first call returns
			// buflines unchanged, which may be null.
			if( commalines.Count == 0 ) return buflines;
			if( buflines == null ) {
				buflines = new ArrayList();
			}
			buflines_count = buflines.Count;
			if( start0 == false ) {
				ii = commalines.Count - 1;
			}
			string			s1=(string)commalines[ii];
			string[]		sa1=s1.Split( ",".ToCharArray() );
			m = sa1.Length; // 軸のLength
			for( j=0; j<m; j++ ) {
				// With no lines yet, one empty placeholder per axis value is made, so each value
				// becomes a line on its own.
				if( buflines_count != 0 ) {
					outlines.AddRange( buflines );
				} else {
					outlines.Add( "" );
				}
			}

			if( buflines_count == 0 ) {
				// Dividing by 1 when there were no previous lines maps line j straight to axis
				// value j.
				buflines_count = 1;
			}
			int		outlines_count=outlines.Count, z=0;
			s1 = "";
			for( j=0; j<outlines_count; j++ ) {
				s1 = (string)outlines[j];
				z = j/buflines_count;
				if( start0 ) {
					if( s1 != "" ) {
						s1 = s1 + "," + sa1[z];
					} else {
						s1 = sa1[z];
					}
				} else {
					if( s1 != "" ) {
						s1 = sa1[z] + "," + s1;
					} else {
						s1 = sa1[z];
					}
				}
				outlines[j] = s1;
			}
			// 再帰使用
			commalines.RemoveAt( ii );

			// commalines is consumed: each level removes the axis it used before recursing, so the
			// caller's list is empty when the call returns.
			return MakeCrossLine( commalines, outlines, start0 );
		}

		// メソッド MergeCrossKey - 　Keyにヘッダの値を連結させて配列化する
		/// <summary>
		/// Keyにヘッダの値を連結させて配列化する
		/// </summary>
		/// <param name="csvline">string[]csvピポットテーブル</param>
		/// <returns>Key結合後のstring[]csvピポットテーブル</returns>
		public static string[]
		MergeCrossKey( string[] csvline )
		{
			string			s=csvline[0];
			int				i=0, n=0;
			int				j=0, m=0, l=0;
			string[]		ss;
			// j counts header fields ending in .Key, and those are taken as the leading j columns.
			// Every line, header included, has its first j fields joined with - and the rest with
			// commas: header a.Key,b.Key,n and row x,y,3 become a.Key-b.Key,n and x-y,3.
			ss = s.Split( ",".ToCharArray() );
			l = ss.Length;
			for( i=0; i<l; i++ ) {
				if( ss[i].EndsWith( ".Key" ) ) {
					j++;
					continue;
				}
			}

			ArrayList		arr = new ArrayList();
			string[]		sa;
			n = csvline.Length;
			string			s1="";
			string			s2="";
			for( i=0; i<n; i++ ) {
				s = csvline[i];
				sa = s.Split( ",".ToCharArray() );
				for( m=0; m<j; m++ ) {
					if( m==0 ) {
						s1 = sa[m];
					} else {
						s1 = s1 + "-" + sa[m];
					}
				}
				for( m=j; m<l; m++ ) {
					if( m == j ) {
						s2 = sa[m];
					} else {
						s2 = s2 + "," + sa[m];
					}
				}
				arr.Add( s1 + "," + s2 );
			}

			return (string[])arr.ToArray( typeof( string ) );
		}

		/// <summary>
		/// StringArrayJoin　sa1,sa2の各要素を結合する
		/// </summary>
		/// <param name="sa1">結合する配列</param>
		/// <param name="sa2">結合する配列</param>
		/// <param name="sep">セパレータ</param>
		/// <returns>結合したstring型配列</returns>
		public static string[]
		StringArrayJoin( string[] sa1, string[] sa2, string sep ) {
			int				i=0;
			int				ii=0, jj=0, nn=0;
			string			s="";
			string[]		ret=null;

			// Pairs elements by index and stops at the shorter array: aa,bb,cc with dd,ee,ff and -
			// give aa-dd, bb-ee, cc-ff. A null separator joins with nothing.
			if( sep == null ) sep = "";
			ii = sa1.Length;
			jj = sa2.Length;
			nn = Math.Min( ii, jj );
			ret = new string[nn];
			for( i=0; i<nn; i++ ) {
				s = sa1[i] + sep + sa2[i];
				ret[i] = s;
			}

			return ret;
		}


		/// <summary>
		/// FileSideJoin
		/// </summary>
		public static bool
		FileSideJoin( string f1, string f2, string sep, string outf3 )
		{
			// Pastes the two files together line by line, so the output has as many lines as the
			// shorter file; false when either file cannot be read or the output cannot be written.
			string[]		fl1 = File2Line( f1 );
			if( fl1 == null ) {
				return false;
			}
			string[]		fl2 = File2Line( f2 );
			if( fl2 == null ) {
				return false;
			}
			string[]		fl3 = StringArrayJoin( fl1, fl2, sep );

			return Line2File( fl3, outf3 );
		}

		/// <summary>
		/// VMS中でよく使うメソッド フォームのフィールド名からその値を取得する
		/// </summary>
		public static object
		FindControlByFieldName( Form frm, string name )
		{
			// このフィールドをゲットする
			Type		typ = frm.GetType();
			// DeclaredOnly limits the search to fields declared on the form's own runtime class,
			// public or private, so a field inherited from a base form class is not found and
			// gives null.
			FieldInfo	fo = typ.GetField( name, BindingFlags.Instance |
				BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly );

			if( fo == null ) {
				return null;
			}

			return fo.GetValue( frm );
		}
		#endregion

		/// <summary>
		/// 文字列ちょい足し関数
		/// </summary>
		/// <param name="s1">連結し始める文字列</param>
		/// <param name="s2">足す文字列</param>
		public static string
		AddCommaString( string s1, string s2 ) {
			// Adds a comma only when both parts are non-empty: a and b give a,b, an empty s1 gives
			// s2, and an empty s2 leaves s1 as it was.
			string			ret=s1;
			if( ret == "" ) {
				ret = s2;
			} else if( ret != "" && s2 == "" ) {
			} else if( ret != "" && s2 != "" ) {
				ret = ret + "," + s2;
			}
			
			return ret;
		}

		/// <summary>
		/// 先頭列以外の合計が0の行を除く
		/// </summary>
		public static string[]
		RemoveCount0( string[] csvline )
		{
			int				i=0, n=0;
			int				j=0, l2=0;
			int				ii=0, m=0;
			ArrayList		ret = new ArrayList();
			string[]		sa=null;
			string			s="";

			if( csvline == null ) return null;
			n = csvline.Length;
			if( n <= 0 ) return csvline;

			ret.Add( csvline[0] );
			for( i=1; i<n; i++ ) {
				ii=0;
				s = csvline[i];
				sa = s.Split( ",".ToCharArray() );
				l2 = sa.Length;
				for( j=1; j<l2; j++ ) {
					try {
						m = int.Parse( sa[j] );
					} catch( Exception e1 ) {
						m = 0;
					}
					ii += m;
				}
				if( ii != 0 ) ret.Add( s );
			}

			return (string[])ret.ToArray( typeof( String ) );
		}

		/// <summary>
		/// 二重引用符で囲む文字列をかえす
		/// </summary>
		public static string DOSQuote( string s ) {
			// Quotes inside s are not escaped: foo becomes "foo", and null becomes a pair of empty
			// quotes.
			return "\""+s+"\"";
		}
		/// <summary>
		/// 二重引用符で囲む文字列をかえす　文字列配列ばーじょん
		/// </summary>
		public static string[] DOSQuote( string[] sa ) {
			// Quotes each element in order; null in gives null out.
			if( sa == null ) return null;
			ArrayList		l=new ArrayList();
			int				i=0, m=sa.Length;
			for( i=0; i<m; i++ ) {
				l.Add( DOSQuote( sa[i] ) );
			}

			return (string[])l.ToArray( typeof( string ) );
		}

		/// <summary>
		/// あるファイルがピポットテーブルっぽいかどうか判定をする
		/// </summary>
		public static bool
		MaybeVMSSumup( string itypefile ) {
			// Reads the type column (index 1, after the header) and accepts it when the first type
			// is int, str or dbl and every later one is int, with at least two types: str,int,int
			// passes, while str,str,int and a lone str do not. An unreadable file gives an empty
			// column and so false.
			string[]		typearr= PickupCSVColumn( itypefile, 1 );
			string			typestr= string.Join( ",", typearr );
			Regex			r      = new Regex( @"^(int|str|dbl),(int,)*int$" );
			Match			m      = r.Match( typestr );

			return m.Success;
		}

		#region 特定のフォルダに行かなくても適用可能メソッド
		/// <summary>
		/// 　CSVファイルの行と列を取ってくる
		/// </summary>
		/// <param name="csvfile">行と列を取りたい対象のcsvファイル</param>
		/// <param name="rowc">返却される行の数</param>
		/// <param name="colc">返却される列の数</param>
		/// <returns>成功時'true'</returns>
		public static bool
		GetRowColumn( string csvfile, out long rowc, out int colc )
		{
			StreamReader	sr=null;
			string			l =null;
			string[]		la=null;
			
			rowc = 0; colc = 0;
			// colc is the field count of the first line only, and rowc counts the lines after it,
			// so the header is not a row. An empty or missing file returns false with both counts
			// 0.
			try {
				sr = new StreamReader( csvfile, System.Text.Encoding.Default );
				l = sr.ReadLine();
				la = l.Split( ",".ToCharArray() );
				colc = la.Length;
				while( (l = sr.ReadLine()) != null ) {
					rowc = rowc + 1;
				}
			} catch( Exception e ) {
				return false;
			} finally {
				if( sr != null ) sr.Close();
			}
			return true;
		}

		/// <summary>
		/// フィルタースレッド共有排他的エラーにならないFileStream
		/// </summary>
		/// <param name="fname">ファイル名</param>
		/// <param name="mode">ファイルオープンモード</param>
		/// <param name="access">アクセスモード</param>
		/// <param name="share">共有モード(複数スレッドから同時に)</param>
		/// <param name="tryn">試行回数(最低1回)</param>
		/// <returns></returns>
		public static FileStream
		GetFileStream( string fname, FileMode mode, FileAccess access,
						  FileShare share, int tryn ) {
			int				i=0;
			int				failsleepmax=100;
			bool			ok=false;
			int				sleep=0;
			Random			r=new Random( System.Diagnostics.Process.GetCurrentProcess().Id );
			FileStream		fs=null;

			// At least one attempt is made. After each failed open the thread sleeps a random 0 to
			// 99 ms; the generator is seeded with the process ID, so separate processes retrying
			// on the same file are seeded differently. If every attempt fails, null is returned
			// and the exception is not passed on.
			if( tryn <= 0 ) tryn = 1;

			while(i<tryn) {
				try {
					fs = new FileStream( fname, mode, access, share );
					ok = true;
				} catch( Exception e ) {
					sleep = r.Next( failsleepmax );
					System.Threading.Thread.Sleep( sleep );
				}
				i++;
				if( ok ) break;
			}

			return fs;
		}
		#endregion

		#region TMSのフィルタで利用するstatic メソッド群

		#region MakeXXXFilter1Column
		/// <summary>
		/// ラジオボタンCatergoryKeyが指定したとき用のフィルターを作成
		/// </summary>
		/// <param name="coln">カラム名</param>
		/// <param name="vals">::カンマ区切りの列名</param>
		/// <param name="fencode">FStrEncodeするかどうか</param>
		/// <returns>string[2] カラムyesフィルター,カラムnoフィルター</returns>
		public static string[]
		MakeCFilter1Column( string coln, string vals, bool fencode) {
			// vals is split on commas before any encoding, each value is encoded separately when
			// fencode is set, and the values are joined with ∪: column age with values a,b gives
			// age==a∪b and age!=a∪b.
			string				colex = coln;
			if( fencode ) {
				colex = FStrEncode( coln );
			}
			int					i=0;
			string[]			svals=vals.Split( ",".ToCharArray() );
			if( fencode ) {
				for( i=0; i<svals.Length; i++ ) {
					svals[i] = FStrEncode( svals[i] );
				}
			}
			string				valsflat= String.Join( "∪", svals );
			string				filteryes = colex + "==" + valsflat;
			string				filterno = colex + "!=" + valsflat;
			string[]			ret={filteryes,filterno};
			return ret;
		}

		/// <summary>
		/// ラジオボタンCatergoryKeyの上からn番目が指定したときフィルターを作成
		/// </summary>
		/// <param name="coln">カラム名</param>
		/// <param name="topn">上から何番目のカテゴリーデータかn数値文字列</param>
		/// <param name="fencode">FStrEncodeするかどうか</param>
		/// <returns>string[2] カラムyesフィルター,カラムnoフィルター</returns>
		public static string[]
		MakeTFilter1Column( string coln, string topn,bool fencode) {
			// Only the column name is encoded; topn is appended as given, so column c and 3 give
			// c==Top3 and c!=Top3.
			string				colex = coln;
			if( fencode ) {
				colex = FStrEncode( coln );
			}
			string				filteryes = colex + "==Top"+topn;
			string				filterno = colex + "!=Top"+topn;
			string[]			ret={filteryes,filterno};
			return ret;
		}

		/// <summary>
		/// ラジオボタンCatergoryKeyのn以上が指定したときフィルターを作成
		/// </summary>
		/// <param name="coln">カラム名</param>
		/// <param name="overn">n数値文字列</param>
		/// <param name="fencode">FStrEncodeするかどうか</param>
		/// <returns>string[2] カラムyesフィルター,カラムnoフィルター</returns>
		public static string[]
		MakeOFilter1Column( string coln, string overn, bool fencode) {
			// As in the Top variant only the column name is encoded: c and 3 give c==Over3 and
			// c!=Over3.
			string				colex = coln;
			if( fencode ) {
				colex = FStrEncode( coln );
			}
			string				filteryes = colex + "==Over"+overn;
			string				filterno = colex + "!=Over"+overn;
			string[]			ret={filteryes,filterno};
			return ret;
		}

		/// <summary>
		/// ラジオボタンKeyが指定したときフィルターを作成
		/// </summary>
		/// <param name="coln">カラム名</param>
		/// <param name="val">値</param>
		/// <param name="fencode">FStrEncodeするかどうか</param>
		/// <param name="ftype">「C」Key,「T」Top[n],「O」Over[n]</param>
		/// <returns>string[2] カラムyesフィルター,カラムnoフィルター</returns>
		public static string[]
		MakeCTOFilter1Column( string coln, string val,
			bool fencode, string ftype
			)
		{
			// ftype is compared exactly and case-sensitively; anything other than C, T or O gives
			// two empty strings, which MakeFilter1Column then joins in as empty terms.
			if( ftype == "C" ) {
				return MakeCFilter1Column( coln, val, fencode );
			} else if( ftype == "T" ) {
				return MakeTFilter1Column( coln, val, fencode );
			} else if( ftype == "O" ) {
				return MakeOFilter1Column( coln, val, fencode );
			} else {
				string[]			ret = {"",""};
				return ret;
			}
		}
		#endregion

		#region MakeFilter1Column
		/// <summary>
		/// FilterPane1の内容から、表示したいカラム名とタイプから集計フィルターSyntaxをつくる
		/// </summary>
		/// <param name="colns">カラム名配列</param>
		/// <param name="valss">カラムの値配列 カンマ区切り</param>
		/// <param name="yorns">各要素が yes ,no </param>
		/// <param name="fencode">FStrEncodeするかどうか</param>
		/// <param name="ftypes">各要素が「C」Key,「T」Top[n],「O」Over[n] </param>
		/// <param name="uses">返却. 実際に利用したフィルターを返却する。</param>
		public static string[]
		MakeFilter1Column( string[] colns, string[] valss,
			string[] yorns, bool fencode, string[] ftypes, string[] uses ) {
			// All arrays are read in parallel by the index of colns, so valss, yorns, ftypes and
			// uses must be at least that long, and uses must be allocated by the caller. Only the
			// exact string y selects the yes filter; any other value, null included, selects the
			// no filter. Columns a,b, types C,T, values x,y and 3, and flags y,n give
			// a==x∪y∩b!=Top3.
			int				i=0, n=colns.Length;
			string[]		rawf = new string[n];
			string[]		fss=null;
			string			filteryes="";
			string			filterno="";

			for( i=0; i<n; i++ ) {
				fss = MakeCTOFilter1Column( colns[i], valss[i], fencode, ftypes[i] );
				if( yorns[i] == "y" ) {
					rawf[i] = fss[0];
				} else {
					rawf[i] = fss[1];
				}
				uses[i] = rawf[i];
			}
			filteryes = string.Join( "∩", rawf );
			// The negation is a plain ! prefix on the whole joined string, without brackets.
			filterno  = "!"+filteryes;
			// とりあえず配列で
			string[] retsa={filteryes, filterno};
			return retsa;
		}
		#endregion

		#endregion

		#region 名前系関数
		/// <summary>
		/// s2i
		/// </summary>
		/// <param name="s">変換する文字列</param>
		/// <param name="when_err">失敗したとき返却</param>
		/// <returns>int型整数</returns>
		public static int s2i( string s, int when_err ) {
			// int.Parse follows the current culture and accepts surrounding spaces and a sign;
			// null, empty, non-numeric and out-of-range input all return when_err.
			int				i=when_err;
			try {
				i = int.Parse(s);
			} catch( Exception e ) {
			}
			return i;
		}

		/// <summary>
		/// s2i　再定義ラッパー
		/// </summary>
		/// <param name="s">変換する文字列</param>
		/// <returns>int型整数</returns>
		public static int s2i( string s ) {
			// Failures give 0 here, so a real 0 and a failure look the same.
			int				i=0;
			i = s2i(s,i);
			return i;
		}

		/// <summary>
		/// 桁合わせした連番を先頭に付ける
		/// </summary>
		/// <param name="sumnames">numbering処理したいstring[]配列</param>
		/// <returns>桁合わせした連番付きstring[]配列</returns>
		public static string[]
		MakeWithIndex( string[] sumnames ) {
			int				i = 0;
			if( sumnames == null ) return null;
			int				n = sumnames.Length;
			string[]		ret = new string[n];
			// The counter width is the digit count of the array length, at least 2: three names
			// give 01_a, 02_b, 03_c, and 120 names run from 001_ to 120_. Empty names still get a
			// number.
			int				count=n.ToString().Length;
			if( count == 1 ) count = 2;
			string			format = new String( '0', count );
			string			delim="_";
			string			nstr="";
			string			ret1="";

			bool			found=false;
			char			onec = '0';
			for( i=0; i<n; i++ ) {
				if( sumnames[i].Length == 0 ) continue;
				onec = sumnames[i][0];
				if( Char.IsDigit( onec ) ) {
					found = true;
				}
			}
			if( found ) {
				delim = "_";
			}
			for( i=0; i<n; i++ ) {
				nstr = (i+1).ToString(format);
				ret1 = nstr + delim + sumnames[i];
				ret[i] = ret1;
			}
			return ret;
		}

		/// <summary>
		/// 最大数値を桁合わせして返却
		/// </summary>
		/// <param name="sumnames">対象の名前配列</param>
		/// <param name="maxv">最大数値</param>
		/// <param name="prefix">桁合わせされた数値名はstring prefixからつづきsuffixで終わる名前にする。</param>
		/// <param name="suffix">桁合わせされた数値名はprefixからつづきsuffixで終わる名前にする。</param>
		/// <returns>桁合わせした数値prefix-suffix</returns>
		public static string[]
		MakeSameFigure( string[] sumnames, string maxv,string prefix, string suffix ) {
			if( sumnames == null ) return null;
			int				n=sumnames.Length;
			string[]		ret = new string[n];
			// Width comes from the length of the maxv string, not its value. Names made of exactly
			// prefix, digits and suffix get the digits re-padded: prefix n, empty suffix and maxv
			// 100 turn n7 into n007 and n0042 into n042, while other names pass through. Longer
			// numbers are not shortened, and numbers too big for int leave the name unchanged.
			int				count=maxv.Length;
			string			format = new string( '0', count );
			string			r1="^(?<prefix>";
			r1 += Regex.Escape( prefix );
			r1 += ")(?<num>\\d+)";
			r1 += "(?<suffix>" + Regex.Escape( suffix ) + ")$";
			Regex			r = new Regex( r1 );
			Match			m;
			string			o="";
			int				i=0, n1=0;
			string			o1="";
			bool			ok=false;
			for( i=0; i<n; i++ ) {
				o=sumnames[i];
				m = r.Match( o );
				ok = false;
				if( m.Success ) {
					// Because the pattern is anchored at both ends, replacing the whole match with
					// the num group leaves only the digits.
					o1 = r.Replace( o, "${num}" );
					try {
						n1 = int.Parse( o1 );
						ok = true;
					} catch( Exception e ) {
						n1=-1;
					}
				}
				if( ok ) {
					o = prefix + n1.ToString(format) + suffix;
				}
				ret[i] = o;
			}

			return ret;
		}
		#endregion

		#region 最大公約数
		/// <summary>
		/// ユークリッドの互除法で最大公約数を求める
		/// </summary>
		/// <param name="m">被除数</param>
		/// <param name="n">除数</param>
		/// <returns>mとnの最大公約数(両方0なら0)</returns>
		public static int StepGcd(int m, int n) {
            int		t;
			// Either argument 0 returns the other one; both 0 returns 0.
			if((m == 0) && (n == 0)) {
				return 0;
			} else if(m == 0) {
				return n;
			} else if(n == 0) {
				return m;
			}
			// After the swap m holds the larger value, and the remainder loop runs until n divides
			// m: 1000 and 100 stop at once with 100; 6 and 4 go 6%4=2, 4%2=0 and return 2. The
			// sign is not normalised, so StepGcd(10,-5) returns -5.
			if(m < n) {
				t = m;
				m = n;
				n = t;
			}
			while((m % n) != 0) {
				t = n;
				n = m % n;
				m = t;
			}
			return n;
		}
		#endregion

		#region Stringプロパティの値文字列長を得る見だしの長さ調べ
		/// <summary>
		/// マックスレングス
		/// </summary>
		/// <param name="commal">,で区切られた文字列</param>
		/// <returns>最大文字列長</returns>
		public static int GetMaxLength( string commal ) {
			int				i=0, n=0;
			if( commal == null ) return i;
			if( commal == "" ) return i;
			// Length counts UTF-16 characters, not display width: あいうえo,abcdefg,aa gives 7.
			string[]		sa= commal.Split( ",".ToCharArray() );
			if( sa == null ) return i;
			n = sa.Length;
			int				j=0, k=0;

			for( j=0; j<n; j++ ) {
				k = sa[j].Length;
				i = Math.Max( k, i );
			}
			return i;
		}

		/// <summary>
		/// 文字列配列の最大文字列長
		/// </summary>
		/// <param name="sa">文字列配列</param>
		/// <returns>最大文字列長</returns>
		public static int GetMaxLength( string[] sa ) {
			// Null gives 0; elements must not be null.
			int				i=0;
			if( sa == null ) return i;
			int				n=sa.Length;
			int				j=0, k=0;
			for( j=0; j<n; j++ ) {
				k = sa[j].Length;
				i = Math.Max( k, i );
			}

			return i;
		}
		#endregion

		#region DebugClass
		/// <summary>
		/// VMS Funcクラス Debug用
		/// </summary>
		public static bool
		DebugClass() {
			// Runs the helpers on fixed sample data and only keeps results in locals; nothing is
			// checked, so true comes back unless a call throws. File calls use paths relative to
			// the current directory under ..\..\..\testdata, and Line2File below writes l2f.csv
			// there.
			string[] x = {"a","a","b","b","c","d","d"};
			StringSortedUniq( x );
			int t = GetMaxLength( "あいうえo,abcdefg,aa" );
			int t2 = StepGcd( -10,-5 );
			int t3 = StepGcd( 10,-5 );
			int t4 = StepGcd( -10, 5 );
			int t5 = StepGcd( 0, 0);
			int t6 = StepGcd( 10, 5);
			int t7 = StepGcd( 5, 10);
			int t8 = StepGcd( 5, 5);
			int t9 = StepGcd( 1, 1);
			int t10 = StepGcd( 2, 1);
			int t11 = StepGcd( 0, 1);
			int t12 = StepGcd( 1, 0);
			int t13 = StepGcd( 10, 0);
			int t14 = StepGcd( 0, 5);
			int t15 = StepGcd( 3, 6);
			int t16 = StepGcd( 100, 1000);
			string[] fa20 = {"男性", "女性"};
			string[] w = MakeWithIndex( fa20 );
			string[] fa21 = {"０ab","bcd"};
			w = MakeWithIndex( fa21 );
			string qt = DOSQuote("foo");
			bool be = MaybeVMSSumup("..\\..\\..\\testdata\\testprj1\\node0001\\input_type.csv");
			object obj = CreateInstance("VMSToolLib.Param.VMSToolControllerInfo");
			int[]			i1=null;
			int[]			i2=null;
			string[]		sa1={
									"品目.Key,性別.女性,性別.男性",
									"アルコール,20,18",
									"飲料水,16,27",
									"果物類,29,20",
									"菓子類,24,14",
									"魚類,21,26",
									"肉類,21,19",
								"野菜,23,22"
								};
			string[]		sl=sa1;
			DOSQuote( sl );

			ArrayList		al1=ToArrayList( sl );
			
			string[]		sa = (string[])(al1.ToArray(typeof(string)));
			string[]		sa2 =PickupCSVColumn( sl, 0 );
			string[]		sa22= {"aa,bb,cc"};
			// A single axis with no previous lines gives one line per value: aa, bb, cc.
			ArrayList		asa2 = MakeCrossLine( ToArrayList(sa22), null );
			string[]		sr2 = (string[])( asa2.ToArray( typeof( string ) ) );
			string[]		sa30={"男性,女性", "A,B,C", "x,y"};
			// Axes of 2, 3 and 2 values give 12 lines with the first axis varying fastest; the
			// start0 false calls below vary the last axis fastest.
			ArrayList		asa3 = MakeCrossLine( ToArrayList(sa30),null,true );
			string[]		sr3 = (string[])( asa3.ToArray( typeof( string ) ) );
			string[]		sa4={"男性,女性", "A,B,C", "x,y"};
			ArrayList		asa4 = MakeCrossLine( ToArrayList(sa4),null,false );
			string[]		sr4 = (string[])( asa4.ToArray( typeof( string ) ) );
			string[]		sa5={  "aa,bb,cc",  "A,B,C", "x,y,z"};
			ArrayList		asa5 = MakeCrossLine( ToArrayList(sa5),null,false );
			string[]		sr5 = (string[])( asa5.ToArray( typeof( string ) ) );
			string[]		sa10={ "aa", "bb", "cc"};
			string[]		sa11={ "dd", "ee", "ff"};
			string[]		sa12 = StringArrayJoin( sa10, sa11, "-" );

			string[]		sat=TransCSV( sl );
			Line2File( sat, @"..\..\..\testdata\l2f.csv" );
			string[]		csvline = File2Line( @"..\..\..\testdata\l2f.csv" );
			csvline = File2Line( @"..\..\..\testdata\Cross1-リスト-判定-品目-甲乙丙-性別.csv" );
			
			sl = MergeCrossKey( csvline );
			string[]		sq = {	"品目.Key,性別.女性,性別.男性",
									"アルコール,20,18",
									"飲料水,16,27",
									"果物類,29,20",
									"菓子類,24,14",
									"魚類,21,26",
									"肉類,21,19",
									"野菜,23,22",
									"品目.Key,性別.女性,性別.男性",
									"アルコール,20,18",
									"飲料水,16,27",
									"果物類,29,20",
									"菓子類,24,14",
									"魚類,21,26",
									"肉類,21,19",
									"野菜,23,22" };

			string[]		sq1 = StringUniq( sq );

			string[]		sq2 = {	"品目.Key,性別.女性,性別.男性",
									"アルコール,20,18",
									"飲料水,16,27",
									"果物類,29,20",
									"菓子類,24,14",
									"魚類,21,26",
									"肉類,21,19",
									"野菜,23,22",
									"品目.Key,性別.女性,性別.男性",
									"アルコール,20,18",
									"飲料水,16,27",
									"果物類,0,0",
									"菓子類,24,14",
									"魚類,21,26",
									"肉類,21,19",
									"野菜,0,0" };
			string[]		sq3=RemoveCount0( sq2 );

			int				lines = 30000;
			CalcVMSSplitLines( lines, out i1, out i2 );
			string			MdStr="\\y";
			char			MdChar=MdStr[0];
			int				MdInt;
			Byte[]			MdByte = BitConverter.GetBytes(MdChar);
			// MdStr begins with a backslash, so MdChar is that character and its first byte is
			// 0x5C.
			MdInt = MdByte[0];
			MdByte[0].ToString("X");

			MdStr="\\xx";
			MdChar=MdStr[0];
			MdByte = BitConverter.GetBytes(MdChar);
			MdByte[0].ToString("X");
			MdByte[1].ToString("X");

			ColumnInfo		ci = new ColumnInfo();
			object			ao = GetAttribute( ci.GetType(), "ColName",
				typeof( string ), "ParamDisplayName" );
			// The cast also succeeds on null, when ColName carries no such attribute.
			ParamDisplayNameAttribute		pdna = (ParamDisplayNameAttribute)ao;

			// A Windows Forms type name goes through FindType and, if the type is not yet found,
			// through LoadWithPartialName.
			OpenFileDialog		of = ( OpenFileDialog )CreateInstance( "System.Windows.Forms.OpenFileDialog" );
			string[]		sqq= GetFieldNames( typeof(SpecialParam), typeof(string) );

			double			dx=0;
			dx = 0;
			dx = 4;
			double xx = Math.Floor( dx );
			dx = 5.1;
			xx = Math.Floor( dx );

			double[]		dr;
			double			dd1=0, dd2=75;
			int				di=5;
			// 0..75 with di 5 returns 0,20,40,60,80 and sets dd2 to 80 and di to 4.
			dr = Pretty( ref dd1, ref dd2, ref di );
			string[]		ss=MakePrettyRange( dr, "int", "", "" );
			MakeVMSPrettyRange( "数値カラム名", dr, "int", "", "" );

			dd1 = -111.11;
			dd2 = 75.2;
			di = 10;
			dr = Pretty( ref dd1, ref dd2, ref di );
			ss=MakePrettyRange( dr, "dbl", "", "" );
			MakeVMSPrettyRange( "数値カラム名", dr, "dbl", "", "" );

			dd1 = -0.00123;
			dd2 = 1.911;
			di = 5;
			dr = Pretty( ref dd1, ref dd2, ref di );
			ss=MakePrettyRange( dr, "dbl", "", "" );
			MakeVMSPrettyRange( "数値カラム名", dr, "dbl", "", "" );

			dd1 = 11;
			dd2 = 123456;
			di = 5;
			dr = Pretty( ref dd1, ref dd2, ref di );
			ss=MakePrettyRange( dr, "int", "", "" );
			MakeVMSPrettyRange( "数値カラム名", dr, "int", "", "" );

			dd1 = .0033;
			dd2 = 1;
			di = 5;
			dr = Pretty( ref dd1, ref dd2, ref di );
			ss=MakePrettyRange( dr, "dbl", "", "" );
			MakeVMSPrettyRange( "数値カラム名", dr, "dbl", "", "" );

			dd1 = 33;
			dd2 = 10000;
			di = 5;
			dr = Pretty( ref dd1, ref dd2, ref di );
			ss=MakePrettyRange( dr, "int", "", "" );
			MakeVMSPrettyRange( "数値カラム名", dr, "int", "", "" );

			dd1 = 1;
			dd2 = 300;
			di  = 5;
			// Here dd1 becomes 0 and di 6, and ss gets seven labels from 0～ to 300～, because the
			// array holds eight ticks including the appended 350.
			dr  = Pretty( ref dd1, ref dd2, ref di );
			ss  = MakePrettyRange( dr, "int", "", "" );

			string[]		pf2= PickupCSVColumn( @"..\..\..\testdata\オリジナルテキスト.wtl.atr", 2 );
			string[]		pf3= PickupCSVColumn( @"..\..\..\testdata\jk10.csv", "品目" );
			string[]		pchs= PickupCSVHeader( @"..\..\..\testdata\オリジナルテキスト.wtl.atr" );

			string		att2=MakeTMSSumupAttribute( @"..\..\..\testdata\オリジナルテキスト.wtl.atr", true, false );

			string		fp = @"..\..\..\testdata\数値0以下1-hist.csv";
			string[]	fpo = @"0～0.2|0.2～0.4|0.4～0.6|0.6～0.8|0.8～1".Split( @"|".ToCharArray() );
			string		op = @"..\..\..\testdata\数値0以下1-hist_order.csv";
			int			opc=0;
			// Rewrites the rows keyed by column 0 into the order listed in fpo, keeping the header
			// line.
			bool		sv2= OrderCSVRow( fp, op, opc, fpo, true );
			string[]	attr=MakeVMSSumupAttribute( "SSIIDD" );
			// フィルター側のテストは利用するフォームVMS上で行う

			return true;
		}
		#endregion
	}
}
