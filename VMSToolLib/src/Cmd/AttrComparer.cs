using System;
using System.Collections;
using System.Globalization;
using System.Threading;

namespace VMSToolLib.Cmd
{
	public class AttrComparer : IComparer
	{
		public delegate int CompareDelegate(string x, string y);
		protected CompareDelegate m_compare;
		protected int m_muchOrder = -1;
		protected bool m_sonota = true;

		public AttrComparer() { }

		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="muchOrder"></param>
		/// <param name="sonota"></param>
		public AttrComparer( bool muchOrder , bool sonota )
		{
			// true gives -1, so larger totals sort first; false gives 1, ascending. The default
			// constructor keeps -1 but leaves m_compare null.
			m_muchOrder = muchOrder == true ? -1 : 1;
			m_sonota = sonota;
			m_compare = new CompareDelegate( this.CompareLine );
		}

		/// <summary>
		/// 配列データの件数を求める
		/// </summary>
		/// <param name="xa"></param>
		/// <returns></returns>
		protected  int CountLine( string[] xa )
		{
			int i = 0;
			int kosuu = 0;
			int count = 0;
			int n = 0;

			kosuu = xa.Length;
			// Index 0 is the label, so summing starts at 1; a field that fails to parse adds 0,
			// e.g. "A,3,x,4" totals 7.
			for( i = 1 ; i < kosuu ; i++ ) {
				try {
					n = int.Parse( xa[i] );
				}
				catch( System.Exception ) {
					n = 0;
				}
				count += n;
			}
			return count;
		}

		/// <summary>
		/// 文字列データの件数を比較して並び替える
		/// </summary>
		/// <param name="x"></param>
		/// <param name="y"></param>
		/// <returns></returns>
		public int CompareLine( string x , string y )
		{
			string[] xa;
			string[] ya;
			string x0, y0; // 項目
			int xn, yn;    // 件数

			// カンマで分割
			xa = x.Split( new char[1] { ',' } );
			ya = y.Split( new char[1] { ',' } );

			// 項目の取り出し
			x0 = xa[0];
			y0 = ya[0];

			xn = 0;
			yn = 0;
			if( m_sonota == true ) {
				// 最後に持っていく
				if( x0 == "その他" ) {
					// With m_sonota set, a row labelled その他 always sorts after any other row,
					// whatever the sort direction; two その他 rows are equal.
					return ( y0 == "その他" ) ? 0 : 1;
				}
				if( y0 == "その他" ) {
					return -1;
				}
			}
			// 件数の算出
			xn = CountLine( xa );
			yn = CountLine( ya );

			if( xn != yn ) {
				// 件数比較
				return ( xn - yn ) * m_muchOrder;
			}
			else {
				// 文字列比較
				return string.Compare( x0 , y0 ) * m_muchOrder;
			}
		}

		/// <summary>
		/// IComparerの実装
		/// </summary>
		/// <param name="x"></param>
		/// <param name="y"></param>
		/// <returns></returns>
		public int Compare( object x , object y )
		{
			// Without a delegate every comparison returns 1, so no order is defined.
			if( m_compare == null ) {
				return 1;
			}
			return m_compare( ( string ) x , ( string ) y );
		}

		/// <summary>
		/// テスト
		/// </summary>
		/// <returns></returns>
		public static bool DebugClass()
		{
			AttrComparer tcp = new AttrComparer( false , false );

			CultureInfo c0 = Thread.CurrentThread.CurrentCulture;
			string[] saa = new string[]{"2008/1/1", "2009/1/1", "2008/10/1" };
			double[] daa = new double[] { 3, 2, 1 };

			Array.Sort( daa , saa );

			return true;
		}

	}
}
