/*
 * Holds graph-creation settings as public fields that callers set directly after the empty
 * constructor; several integer fields start at -1.
 */
using System;

namespace VMSToolLib.Cui
{
	/// <summary>
	/// グラフ作成用の引数を保持します。
	/// </summary>
	public class GraphArgs
	{
		public int gi =-1;
		public int fromx;
		public int fromy;
		public bool otherx;
		public bool othery;
		public bool xhist =true;
		public bool bar_yoko;
		public int xaxis;
		public string sonota="";
		public int recommend =-1;
		public int sort =-1;

		public int topx =-1;
		public int topy =-1;
		public int mtx =-1;
		public int mty =-1;
		
		public string matchx="";
		public string matchy="";
		/// <summary>
		/// tox and toy start at Int32.MaxValue, the largest int, while ctypex and ctypey start as
		/// "Top".
		/// </summary>
		public int tox = Int32.MaxValue;
		public int toy = Int32.MaxValue;
		public string ctypex ="Top";
		public string ctypey ="Top";

		public bool xkukuri=true;
		public bool blabel = true;
		public bool sekisou = true;

		public bool input_changed=true;

		// サムネイル一括作成に利用するパラメータ
		public bool make_with_index=false;
		public bool make_same_figure=false;
		public bool make_numeric = false;
		public string make_input="";
		public string caller="";
		public string dsuffix="";

		public GraphArgs()
		{
		}

	}
}
