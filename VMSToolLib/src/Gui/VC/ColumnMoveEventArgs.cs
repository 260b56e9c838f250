/*
 * Carries the sumup and cross column selections of a column move, as held before the move and as
 * modified. PickupIndices lists added columns, and ColumnOK records the column check. Selected
 * indices use -1 for none, and every array starts empty rather than null.
 */
using System;

namespace VMSToolLib.Gui.VC
{
	//vmsToolLib.cs内VectorsComponentモジュールより。
	//変更する場合、同ファイルも併せて変更しておくこと。
	public class ColumnMoveEventArgs : EventArgs
	{
		/// <summary>
		/// Copy does not transfer sender0 and event0, so a copy has both null.
		/// </summary>
		public object sender0;
		public object event0;

		//内部処理が保持していたindex
		public int SumupSelectedIndex=-1;
		public int CrossSelectedIndex=-1;
		public int SumupFixSelectedIndex=-1;
		public int CrossFixSelectedIndex=-1;
		public int [] SumupFixIndices = new int[0];
		public int [] CrossFixIndices = new int[0];
		public int [] SumupIndices = new int[0];
		public int [] CrossIndices = new int[0];

		//変更値
		public int ModifiedSumupSelectedIndex=-1;
		public int ModifiedCrossSelectedIndex=-1;
		public int ModifiedSumupFixSelectedIndex=-1;
		public int ModifiedCrossFixSelectedIndex=-1;
		public int [] ModifiedSumupFixIndices = new int[0];
		public int [] ModifiedCrossFixIndices = new int[0];
		public int [] ModifiedSumupIndices = new int[0];
		public int [] ModifiedCrossIndices = new int[0];

		//追加したcolumn
		/// <summary>
		/// add_column文を呼び出さなければならない。
		/// </summary>
		public int [] PickupIndices= new int[0];

		//列のチェック
		public bool ColumnOK = true;

		public ColumnMoveEventArgs()
		{
		}

		//配列も値渡しで複製して返す。
		public ColumnMoveEventArgs Copy()
		{
			// Every array must be non-null here, since Clone is called on each. Because the
			// elements are ints, each cloned array is fully independent of the original.
			ColumnMoveEventArgs cma = new ColumnMoveEventArgs();

			cma.SumupSelectedIndex = this.SumupSelectedIndex;
			cma.CrossSelectedIndex = this.CrossSelectedIndex;	
			cma.SumupFixSelectedIndex = this.SumupFixSelectedIndex;
			cma.CrossFixSelectedIndex = this.CrossFixSelectedIndex;	
			cma.SumupFixIndices = (int[])this.SumupFixIndices.Clone();
			cma.CrossFixIndices = (int[])this.CrossFixIndices.Clone();
			cma.SumupIndices = (int[])this.SumupIndices.Clone();
			cma.CrossIndices = (int[])this.CrossIndices.Clone();

			cma.ModifiedSumupSelectedIndex = this.ModifiedSumupSelectedIndex;
			cma.ModifiedCrossSelectedIndex = this.ModifiedCrossSelectedIndex;
			cma.ModifiedSumupFixSelectedIndex = this.ModifiedSumupFixSelectedIndex;
			cma.ModifiedCrossFixSelectedIndex = this.ModifiedCrossFixSelectedIndex;
			cma.ModifiedSumupFixIndices = (int[])this.ModifiedSumupFixIndices.Clone();
			cma.ModifiedCrossFixIndices = (int[])this.ModifiedCrossFixIndices.Clone();
			cma.ModifiedSumupIndices = (int[])this.ModifiedSumupIndices.Clone();
			cma.ModifiedCrossIndices = (int[])this.ModifiedCrossIndices.Clone();

			cma.PickupIndices = (int[])this.PickupIndices.Clone();

			cma.ColumnOK = this.ColumnOK;

			return cma;
		}
	}
}
