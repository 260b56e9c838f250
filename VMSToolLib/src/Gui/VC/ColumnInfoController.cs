/*
 * Provides two controllers for grids and for a comma-separated attribute text box.
 * ColumnInfoController hides grid columns and rows from class field attributes and from a
 * "Display" cell, and collects the names of the rows still shown. AttrMoveController hooks mouse
 * and drag events on the text box and its panels, so a selected run of attributes can be dragged
 * with an image-list picture and dropped at the nearest attribute boundary. At drag start CutText
 * stores the dragged attribute range in cuti; on drop DragDrop and ModifyAttr remove that range,
 * insert the dragged items and raise AttrChanged. Initialize must run before any of these events
 * fire.
 */
using System;
using System.Collections;
using System.Data;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinTabControl;
using VMSToolLib.Util;

namespace VMSToolLib.Gui.VC
{
	public class ControllerBase 
	{
		public ControllerBase()
		{
		}
		
	}
	public class ColumnInfoController : ControllerBase
	{
		/// <summary>
		/// クラスのフィールドに対して属性に応じたハンドリングをします
		/// </summary>
		public bool ActivateOn = false;

		public ColumnInfoController()
		{
		}
		/// <summary>
		/// クラスの属性に応じてデータグリッドの属性を設定します
		/// </summary>
		/// <param name="ugrid"></param>
		public void SourceDisplayAttributes(UltraGrid ugrid)
		{
			// The table name is passed to Func.FindType to get the class whose string fields
			// describe the grid's columns.
			DataTable dt = (DataTable)ugrid.DataSource;
			string typename = dt.TableName;
			Type t;
			Assembly asm;
			
			Func.FindType(typename, out asm, out t);
			ColumnsCollection col = ugrid.DisplayLayout.Bands[0].Columns;
			string[] names = Func.GetFieldNames(t, typeof(string));
			int i = 0;
			object v = null;
			int len = names.Length;
			// Column i is matched to the i-th name from GetFieldNames, so that order must follow
			// the band's column order; columns without the attribute keep their current Hidden
			// state.
			for(i = 0;i < len;i++)
			{
				v = Func.GetAttribute(t, names[i], typeof(string), "ParamHidden");
				if(v != null)
				{
					col[i].Hidden = true;
				}
			}
		}
		/// <summary>
		/// クラスの属性毎にデータグリッドの表示属性を設定します
		/// </summary>
		/// <param name="ugrid"></param>
		public void SourceDisplayValues(UltraGrid ugrid)
		{
			DataTable dt = (DataTable)ugrid.DataSource;
		}
		/// <summary>
		/// データグリッドとデータソースの値を即します
		/// </summary>
		/// <param name="ugrid"></param>
		public void SourceValues(UltraGrid ugrid)
		{
			RowsCollection rows = ugrid.DisplayLayout.Rows;
			UltraGridRow row = null;
			UltraGridCell c1 = null;
			UltraGridCell c2 = null;
			int count = rows.Count;
			int i = 0;
			string s = "";
			// Only rows whose "Display" cell holds the string "0" are hidden; other rows are not
			// made visible again.
			for(i = 0;i < count;i++)
			{
				row = rows[i];
				c1 = row.Cells["ColName"];
				c2 = row.Cells["Display"];
				s = (string)c2.Value;
				if(s == "0")
				{
					row.Hidden = true;
				}
			}
		}
		/// <summary>
		/// 表示名の配列を返す
		/// </summary>
		public string[] GetDisplayColNames(UltraGrid ugrid, string[] add)
		{
			RowsCollection rows = ugrid.DisplayLayout.Rows;
			UltraGridRow row = null;
			UltraGridCell c1 = null;
			int i = 0;
			int count = rows.Count;
			string s = "";
			ArrayList als = new ArrayList();
			int len = 0;
			// Entries from add come first and in their given order; a null add yields only the row
			// names.
			if(add != null)
			{
				len = add.Length;
			}
			for(i = 0; i < len;i++)
			{
				als.Add(add[i]);
			}
			for(i = 0; i < count;i++)
			{
				row = rows[i];
				// A negative VisibleIndex marks a row that is not shown, such as one hidden by
				// SourceValues, so its ColName is left out.
				if(row.VisibleIndex >= 0)
				{
					c1 = row.Cells["ColName"];
					s = (string)c1.Value;
					als.Add(s);
				}
			}
			return (string[])als.ToArray(typeof(string));
		}
	}
	public class AttrMoveController 
	{
		public delegate void AttrMoveEventHandler(object sender, EventArgs e);
		public event AttrMoveEventHandler AttrChanged;
		protected void OnAttrChanged()
		{
			if(AttrChanged != null)
				AttrChanged(this, new EventArgs());
		}
		
		public VMSToolLib.Gui.Common.SortCompControl1 SortCompControl;
		public VMSToolLib.Gui.Common.SortCompDlg SCDlg;
		public TextBox AttrTextBox1;
		
		/// <summary>
		/// Counts QueryContinueDrag calls made while the cursor is held at either side edge; after
		/// more than five, the caret jumps one attribute and the count restarts.
		/// </summary>
		int edgeQueryCount = 0;
		/// <summary>
		/// Point.Empty means no left-button press is pending, so MouseMove will not start a drag.
		/// </summary>
		Point mouseDownPoint = Point.Empty;
		/// <summary>
		/// Selection saved at mouse up; CutText uses it when a later click lands inside it.
		/// </summary>
		int selectionStart = -1;
		int selectionLength = -1;
		string selectedText = "";
		/// <summary>
		/// Attribute index range {begin, end} of the text being dragged, set by CutText and removed
		/// from the text by DragDrop; {-1, -1} removes nothing.
		/// </summary>
		int[] cuti = new int[]{-1, -1};
		
		public AttrMoveController()
		{
		}
		/// <summary>
		/// The panels and tab page get the same drag handlers, so the drag image keeps following
		/// the cursor over them and a drop on any of them reaches DragDrop.
		/// </summary>
		public void Initialize(VMSToolLib.Gui.Common.SortCompDlg frm, 
			VMSToolLib.Gui.Common.SortCompControl1 scc1)
		{
			this.SortCompControl = scc1;
			this.SCDlg = frm;
			AttrTextBox1 = SortCompControl.AttrTextBox1;
			AttrTextBox1.MouseDown += new MouseEventHandler(MouseDown);
			AttrTextBox1.Click += new EventHandler(AttrTextBox_Click);
			AttrTextBox1.MouseUp += new MouseEventHandler(MouseUp);
			AttrTextBox1.MouseMove += new MouseEventHandler(MouseMove);
			AttrTextBox1.GiveFeedback += new GiveFeedbackEventHandler(GiveFeedback);
			AttrTextBox1.DragEnter += new DragEventHandler(DragEnter);
			AttrTextBox1.QueryContinueDrag += new QueryContinueDragEventHandler(QueryContinueDrag);
			AttrTextBox1.DragDrop += new DragEventHandler(DragDrop);
			SortCompControl.AttrTextBoxPanel0.DragDrop += new DragEventHandler(DragDrop);
			SortCompControl.AttrTextBoxPanel0.DragEnter += new DragEventHandler(DragEnter);
			SortCompControl.AttrTextBoxPanel0.QueryContinueDrag += new QueryContinueDragEventHandler(QueryContinueDrag);
			SortCompControl.AttrTextBoxPanelZ.DragDrop += new DragEventHandler(DragDrop);
			SortCompControl.AttrTextBoxPanelZ.DragEnter += new DragEventHandler(DragEnter);
			SortCompControl.AttrTextBoxPanelZ.QueryContinueDrag += new QueryContinueDragEventHandler(QueryContinueDrag);
			SortCompControl.panel0.DragEnter += new DragEventHandler(DragEnter);
			SortCompControl.panel0.DragDrop += new DragEventHandler(DragDrop);
			SortCompControl.panel0.QueryContinueDrag += new QueryContinueDragEventHandler(QueryContinueDrag);
			SortCompControl.StringTabPageControl1.DragEnter += new DragEventHandler(DragEnter);
			SortCompControl.StringTabPageControl1.DragDrop += new DragEventHandler(DragDrop);
			SortCompControl.StringTabPageControl1.QueryContinueDrag += new QueryContinueDragEventHandler(QueryContinueDrag);
		}
		void MouseDown(object sender, MouseEventArgs e)
		{
			//表示属性値の移動起動
			//  単独のマウスクリック
			//   - 選択をリセットする
			//  選択中にマウスクリック
			//   - 選択をキープする
			//  選択中にマウスを移動
			//   - ドラッグの範囲内で移動時は通常のマウス操作
			//   - ドラッグの範囲を超えて移動するとドラッグが起動
			if(e.Button != MouseButtons.Left)
			{
				// A right or middle press keeps the current selection as the drag source.
				selectionStart = AttrTextBox1.SelectionStart;
				selectionLength = AttrTextBox1.SelectionLength;
				selectedText = AttrTextBox1.SelectedText;
			}
			else
			{
				mouseDownPoint = new Point(e.X, e.Y);
			}
			// Recomputes cuti for every press, so it always reflects the selection as of the last
			// press or drag start.
			CutText();
		}
		void AttrTextBox_Click(object sender, EventArgs e )
		{
		}
		void MouseUp(object sender, MouseEventArgs e)
		{
			// Saving the selection here lets a later click inside it, which collapses the live
			// selection, still drag the whole run.
			selectionStart = AttrTextBox1.SelectionStart;
			selectionLength = AttrTextBox1.SelectionLength;
			selectedText = AttrTextBox1.SelectedText;
			mouseDownPoint = Point.Empty;
		}
		void MouseMove(object sender, MouseEventArgs e)
		{
			//	ドラッグ操作
			//	マウスの動いた範囲が規定値を超えたら
			//	アイテムを生成して
			//	イメージドラッグを開始する
			Size ds = SystemInformation.DragSize;
			if(mouseDownPoint != Point.Empty)
			{
				Rectangle r1 = new Rectangle( 
					mouseDownPoint.X - (ds.Width / 2), 
					mouseDownPoint.Y - (ds.Height / 2),
					ds.Width,
					ds.Height
					);

				// Only vertical movement starts a drag, and only past twice DragSize: with a
				// height of 4 the cursor must move more than 8 pixels up or down; horizontal
				// movement stays a normal text selection.
				if(e.Y < mouseDownPoint.Y - ds.Height * 2
					|| mouseDownPoint.Y + ds.Height * 2 < e.Y )
				{
					//イメージリストを生成する
					string itemText = CutText();
					if(itemText == "") return;
					Graphics g = AttrTextBox1.CreateGraphics();
					// The text is measured with a 400-pixel wrap width, and the image list is
					// sized to it before the single bitmap is added, so that image is index 0 for
					// ImageList_BeginDrag.
					SizeF d = g.MeasureString(itemText, AttrTextBox1.Font, 400);
					int w = (int)Math.Ceiling(d.Width);
					int h = (int)Math.Ceiling(d.Height);
					g.Dispose();
					SortCompControl.imageList1.Images.Clear();
					Rectangle r2 = AttrTextBox1.ClientRectangle;
					SortCompControl.imageList1.ImageSize = new Size(w, h);
					Bitmap obmp = new Bitmap(w, h);
					Graphics gItem = System.Drawing.Graphics.FromImage(obmp);
					SolidBrush brush = new SolidBrush(AttrTextBox1.ForeColor);
					gItem.DrawString(itemText, 
							AttrTextBox1.Font, 
							brush, 
							0f, 0f);
					brush.Dispose();
					gItem.Dispose();

					SortCompControl.imageList1.Images.Add(obmp);
					// DoDragDrop blocks until the drop or cancel, then the image drag is ended and
					// the saved cursor restored; if BeginDrag fails no drag happens, but the press
					// is still cleared.
					if(Win32API.ImageList_BeginDrag(SortCompControl.imageList1.Handle, 0, -10, 0)) 
					{
						Cursor mc = System.Windows.Forms.Cursor.Current;
						System.Windows.Forms.Cursor.Current = Cursors.Arrow;
						AttrTextBox1.DoDragDrop(itemText, DragDropEffects.Copy);
						Win32API.ImageList_EndDrag();
						System.Windows.Forms.Cursor.Current = mc;
					}
					mouseDownPoint = Point.Empty;
				}
			}
		}
		/// <summary>
		/// Each attribute takes its length plus one comma; the result is the index of the attribute
		/// containing sstart. For "ab,cd" and sstart 3 the counts are 3, then 6, so it returns 1; a
		/// position past every count returns attra.Length.
		/// </summary>
		public int GetAttrIndex(string[] attra, int sstart)
		{
			int ia = 0;
			int c = attra.Length;
			int count = 0;
			for(ia = 0;ia < c;ia++)
			{
				count += attra[ia].Length + 1;
				if(sstart < count)
				{
					break;
				}
			}
			return ia;
		}
		public string CutText(out int[] cutindex)
		{

			cutindex = new int[]{-1,-1};
			string[] attra = AttrTextBox1.Text.Split(',');
			
			int icbegin = 0;
			int icend = 0;
			int len = 0;
			len = attra.Length;
			int n = AttrTextBox1.SelectionStart;
			// When a non-empty saved selection exists and the caret lies within it, inclusive at
			// both ends, the saved range is used instead of the live one.
			if(selectionLength != 0
				&& selectionStart <= n && n <= selectionStart + selectionLength)
			{
				icbegin = GetAttrIndex(attra, selectionStart);
				icend = GetAttrIndex(attra, selectionStart + selectionLength);
			}
			else
			{
				icbegin = GetAttrIndex(attra,AttrTextBox1.SelectionStart);
				icend = GetAttrIndex(attra,AttrTextBox1.SelectionStart + AttrTextBox1.SelectionLength);
			}
			// Start and end in one attribute return just that attribute. For "ab,cd,ef" with start
			// 1 and length 3 the indices are 0 and 1, giving "ab,cd".
			if(icbegin == icend)
			{
				cutindex = new int[]{ icbegin, icend };
				return attra[icbegin];
			}
			string s2 = "";
			int i = 0;
			if(len > 1)
			{
				i = icbegin;
				for(;i < icend;i++)
				{
					s2 += attra[i] + ",";
				}
				s2 += attra[i];
			}
			else
			{
				s2 = attra[0];
			}
			cutindex = new int[]{ icbegin, icend };
			return s2;
		}
		public string CutText()
		{
			return CutText(out cuti);
		}
		void GiveFeedback(object sender, GiveFeedbackEventArgs e )
		{
			// Turns off the default drag-effect cursors while the image-list picture marks the
			// item.
			e.UseDefaultCursors = false;
		}
		void DragEnter(object sender, DragEventArgs e)
		{
			bool ret = false;
			// Only string data is accepted, and always as Copy.
			if(e.Data.GetDataPresent(typeof(string)) ) 
			{
				ret = true;
			}
			if(!ret)
			{
				e.Effect = DragDropEffects.None;
				return;
			}

			//ドラッグイメージを開始
			e.Effect = DragDropEffects.Copy;
			SortCompControl.PointToClient(Cursor.Position);

			//カーソルの座標はスクリーンなので、
			//フォームの座標系に変換するか
			int x = Cursor.Position.X - SCDlg.Left - 10;
			int y = Cursor.Position.Y - SCDlg.Top - 10;
			Win32API.ImageList_DragEnter(SortCompControl.Handle, x, y);
		}
		void QueryContinueDrag(object sender, QueryContinueDragEventArgs e )
		{
			//カーソルの座標はスクリーンなので、
			//フォームの座標系に変換するか
			int x = Cursor.Position.X - SCDlg.Left - 10;
			int y = Cursor.Position.Y - SCDlg.Top - 10;

			//ドラッグ中のカーソルの座標は
			//ドロップ先のコントロールの座標系に変換しないと
			//誤動作する
			Point pt = AttrTextBox1.PointToClient(Cursor.Position);
			//ドラッグ中に横の位置は制限しない
			//（移動検知のマージン+カーソル移動のため）
			//縦の位置については規定値の範囲を超えないように
			//さもないと指定外のイメージをキャプチャする
			#region YANY:QueryContinueDrag
			if(-100<= pt.Y && pt.Y <= 100)
			{
				pt.Y = 0;
			}
			else
			{
				Win32API.ImageList_DragMove(x,y);
				return;
			}
			// X is clamped to [0, width - 3], so holding the cursor past either side lands on an
			// edge and drives the edge scrolling below.
			if(pt.X < 0)
			{
				pt.X = 0;
			}
			Rectangle rect = AttrTextBox1.ClientRectangle;
			if(pt.X > rect.Width - 3)
			{
				pt.X = rect.Width - 3;
			}
			
			if(pt.X == 0)
			{
				edgeQueryCount++;
				if( edgeQueryCount > 5 && AttrTextBox1.SelectionStart > 0 )
				{
					int x2 = GetPrevAttrStart(AttrTextBox1.SelectionStart, AttrTextBox1.Text);
					AttrTextBox1.SelectionStart = x2;
					edgeQueryCount = 0;
				}
			}
			if(pt.X == rect.Width - 3)
			{
				//単位文字長での加速制御
				edgeQueryCount++;
				if(edgeQueryCount > 5 && AttrTextBox1.SelectionStart < AttrTextBox1.Text.Length)
				{
					int x2 = GetNextAttrStart(AttrTextBox1.SelectionStart, AttrTextBox1.Text);
					AttrTextBox1.SelectionStart = x2;
					edgeQueryCount = 0;
				}
			}
			
			int ci = GetCharIndexFromPosition(AttrTextBox1, pt);
			if(ci < AttrTextBox1.Text.Length)
			{
				string cis = AttrTextBox1.Text.Substring(ci, 1);
			}
			// GetPutPosition selects the comma before the nearest boundary as a one-character
			// marker, or puts the caret at either end.
			int[] ia = GetPutPosition(ci, AttrTextBox1.Text);
			AttrTextBox1.SelectionStart = ia[0];
			AttrTextBox1.SelectionLength = ia[1];
			Win32API.ImageList_DragMove(x,y);//画面を動かした分だけimagelistも動かす
			#endregion
		}
		/// <summary>
		/// Steps to the end of the attribute containing sstart, then one further unless that
		/// reaches the last character. For "ab,cd,ef" and sstart 1 the first count is 3, giving 4;
		/// when sstart is at or past every count, the total length is returned.
		/// </summary>
		int GetNextAttrStart(int sstart, string text)
		{
			//sstartのカーソルの位置から文字長を加味して
			//適切なカーソルの位置を返す
			int nextap = sstart;
			string[] attrs = text.Split(',');
			bool found = false;
			int i = 0;
			int len = attrs.Length;
			int count = 0;
			for(i = 0;i < len;i++)
			{
				count += attrs[i].Length;
				if(i < len - 1) 
					count++;//導入した","の文字長
				if(sstart < count)
				{
					nextap = count;
					if(nextap < text.Length - 1)
						nextap++;
					found = true;
					break;
				}
			}
			if(!found)
			{
				nextap = count;
			}
			return nextap;
		}
		/// <summary>
		/// Returns one before the start of the attribute containing sstart, the position of the
		/// preceding comma, or 0 for the first attribute. For "ab,cd,ef" and sstart 4 the start is
		/// 3, giving 2; past the end, sstart comes back unchanged.
		/// </summary>
		int GetPrevAttrStart(int sstart, string text)
		{
			int nextap = sstart;
			string[] attrs = text.Split(',');
			int i = 0;
			int len = attrs.Length;
			int count = 0;
			int count0 = 0;
			for(i = 0;i < len;i++)
			{
				count0 = count;
				count += attrs[i].Length;
				if(i < len - 1) 
					count++;//導入した","の文字長
				if(sstart < count)
				{
					nextap = count0;
					if(nextap <= 0) 
						break;
					nextap--;
					break;
				}
			}
			return nextap;
		}
		/// <summary>
		/// Returns {selectionStart, selectionLength, insertIndex}, where insertIndex counts
		/// attributes before the drop point.
		/// </summary>
		int[] GetPutPosition(int ci, string text)
		{
			int nextap = 0;
			int wi = 0;
			string[] attrs = text.Split(',');
			int len = attrs.Length;
			// Index 0 or below, including the -1 error from GetCharIndexFromPosition, means insert
			// at the very start.
			if(ci <= 0)
				return new int[3];
			if(text.Length <= ci)
				return new int[]{ text.Length, 0, len };
			int i = 0;
			int count = 0;
			int count0 = 0;
			for(i = 0;i < len;i++)
			{
				count0 = count;
				count += attrs[i].Length + 1;//導入した","の文字長
				if(ci < count)
				{
					// The nearer boundary wins. For "ab,cd,ef" and ci 4 the bounds are 3 and 6; 4
					// is nearer 3, so the result is {2, 1, 1}, selecting the comma at 2, with
					// insert before "cd".
					if(ci - count0 < count - ci)
					{
						nextap = count0;
						wi = i;
					}
					else
					{
						nextap = count;
						wi = i + 1;
					}
					break;
				}
			}
			if(0 < nextap && nextap < text.Length)
				return new int[]{nextap - 1, 1, wi};
			// The last attribute's count includes a comma that is not there, so its right boundary
			// exceeds the text length and maps to the end.
			if(text.Length <= nextap)
				return new int[]{ text.Length, 0, len };
			return new int[3];
		}
		public int GetCharIndexFromPosition(TextBox tb, Point point)
		{
			// EM_CHARFROMPOS packs x into the low word and y into the high word of lParam, so
			// coordinates outside the signed 16-bit range give -1.
			if(point.X > 32767 || point.Y > 32767 || point.X < -32768 || point.Y < -32768)
			{
				return -1;
			}
			IntPtr lParam = new IntPtr(point.X & 0xffff | point.Y << 16);
			int ret = Win32API.SendMessage(tb.Handle, Win32API.EM_CHARFROMPOS, IntPtr.Zero, lParam);
			if( ret == -1 )
			{
				return -1;
			}
			// The low word of the reply is the character index.
			return ret & 0xffff;
		}
		void DragDrop(object sender, DragEventArgs e)
		{
			//ドラッグイメージの終了、牽引アイテムの確定がUIのすること
			//ドラッグイメージの終了を忘れるとウインドウのイベント処理が止まる
			//それにともなってキーボードも無反応になる
			Win32API.ImageList_DragLeave(SortCompControl.Handle);


			if(!e.Data.GetDataPresent(typeof(string))) return;
			string itemText = (string)e.Data.GetData(typeof(string));

			//ドロップしたところにアイテムを挿入する
			//借用するのは表示文字のみにして
			//内部で処理するときは元ネタのプロパティシート情報から
			//項目の型を調査して処理することにする
			Point pt = AttrTextBox1.PointToClient(Cursor.Position);
			// The drop band is 30 pixels, tighter than the 100 used while dragging; a drop outside
			// it leaves the text unchanged.
			if(-30 <= pt.Y && pt.Y <= 30)
			{
				pt.Y = 0;
			}
			else
			{
				return;
			}
			pt.Y = 0;
			if(pt.X < 0)
			{
				pt.X = 0;
			}
			Rectangle rect = AttrTextBox1.ClientRectangle;
			if(pt.X > rect.Width - 3)
			{
				pt.X = rect.Width - 3;
			}
			int ci = GetCharIndexFromPosition(AttrTextBox1, pt);
			int[] ia = GetPutPosition(ci, AttrTextBox1.Text);
			string attrs0 = AttrTextBox1.Text;
			int[] startsel;
			// ia[2] indexes the text before the cut range is removed; ModifyAttr removes and
			// inserts in one pass, so both positions keep referring to the original text.
			string attrs = ModifyAttr(itemText, this.cuti, attrs0, ia[2], out startsel);
			if(attrs != attrs0)
			{
				AttrTextBox1.Text = attrs;
			}
			// The inserted text is selected and saved as the current selection, so it can be
			// dragged again at once.
			if(startsel.Length == 2)
			{
				AttrTextBox1.SelectionStart = startsel[0];
				AttrTextBox1.SelectionLength = startsel[1];
				selectionStart = AttrTextBox1.SelectionStart;
				selectionLength = AttrTextBox1.SelectionLength;
				selectedText = AttrTextBox1.SelectedText;
			}
			// AttrChanged is raised for every accepted drop, even when the text came back
			// unchanged.
			OnAttrChanged();
		}
		string ModifyAttr(string itemText, int[] cuti, string attrs, int ip, out int[] startLength)
		{
			//文字列(,)抽出したitemTextをattrs文字列に挿入する
			//文字列(,)抽出した文字選択リストcutiの順番を保存し、
			//itemText追加後のstartLenghを返す
			ArrayList als = new ArrayList();
			int i = 0, j = 0;
			string[] a1 = attrs.Split(',');
			string[] a2 = itemText.Split(',');
			int len1 = a1.Length;
			int len2 = a2.Length;
			int n1 = -1;
			int n2 = -1;
			// A null or wrong-sized cuti is treated as {-1, -1}, so every original attribute is
			// kept.
			if(cuti == null)
				cuti = new int[]{ -1, -1 };
			else if(cuti.Length != 2)
				cuti = new int[]{ -1, -1 };
			n1 = cuti[0];
			n2 = cuti[1];
			int startat = 0;
			int slength = 0;
			string s0 = "";
			//iは挿入位置まではattrをそのままリストにコピー
			//そして挿入位置にitemの文字列を１つ挿入する
			//ただし、コピー元がの中にitemが存在する場合は、
			//そのitemを飛ばしてコピーを継続する
			for(i = 0;i < len1;i++)
			{
				if(i == ip)
				{
					s0 = string.Join(",", (string[])als.ToArray(typeof(string)));
					startat = s0.Length;
					if(startat > 0)
						startat++;
					slength += itemText.Length;
					for(j = 0;j < len2;j++)
					{
						als.Add(a2[j]);
					}
				}
				// Attributes with an index inside [n1, n2] are the dragged ones and are skipped.
				if(n1 > i || i > n2)
				{
					als.Add(a1[i]);
				}
			}
			// An insert index equal to the attribute count appends after the last attribute.
			if(ip == len1)
			{
				s0 = string.Join(",", (string[])als.ToArray(typeof(string)));
				startat = s0.Length;
				if(startat > 0)
					startat++;
				slength += itemText.Length;
				for(j = 0;j < len2;j++)
				{
					als.Add(a2[j]);
				}
			}
			// Example: "a,b,c,d" with cuti {0,0}, item "a" and ip 3 gives "b,c,a,d" and {4, 1},
			// selecting the moved "a".
			string ret = string.Join(",", (string[])als.ToArray(typeof(string)));
			startLength = new int[]{ startat, slength };
			return ret;
		}
	}
}
