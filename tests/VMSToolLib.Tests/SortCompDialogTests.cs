/*
 * Drives the sort and fill-in dialog end to end on a five-row VDT session. Controller analyses and
 * sets up the input, then Open presses the toolbar handler and runs each test's action on the UI
 * thread once the dialog becomes visible, closing it afterwards. The helpers call protected event
 * raisers by reflection to imitate toolbar clicks, mouse presses and drops, and Update answers the
 * confirmation box from a timer. Results are checked both on the controls and in the rule and
 * ColumnInfo CSV files that Update writes to the work, project and node directories.
 */
using System;
using System.Collections;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using VMSToolLib.Gui.Common;
using VMSToolLib.Gui.VC;
using VMSToolLib.Param;
using VMSToolLib.Sys;
using VMSToolLib.Util;
using Xunit;

namespace VMSToolLib.Tests
{
	// The sort and fill-in dialog (SortCompDlg, SortCompControl1, SortCompController2) as the toolbar button opens it, under Xvfb.
	public class SortCompDialogTests
	{
		// 店舗 and 地区: strings; 回: number in text.
		const string Input = "VDTSTUB\n店舗,地区,回\n1,1,1\nb新宿,東,第1回\na渋谷,西,第2回\nb新宿,東,第10回\nc池袋,西,第3回\na渋谷,東,第1回\n";

		/// <summary>
		/// Analysis has to run before SetupVDTAll, the same order the VDT tests use. The local
		/// controller only receives status lines from those two calls, and the controller returned
		/// is a different one, built by EngineJobsTests.Controller on the prepared session.
		/// </summary>
		static VMSToolTinyController Controller()
		{
			VMSToolSystem sys = VdtJobsTests.Session(Input);
			VMSToolTinyController vtc = new VMSToolTinyController();
			int fcol;
			Assert.Equal(0, VMSToolAPIX.VMSInputAnalyzeVDT1(sys, vtc, out fcol));
			Assert.Equal(0, VMSToolAPIX.SetupVDTAll(sys, vtc));
			return EngineJobsTests.Controller(sys);
		}

		// Opens the dialog on column x; act runs while it is shown, then the dialog is closed.
		static Hashtable Open(VMSToolTinyController vtc, string x, Action<SortCompControl1> act)
		{
			// The dialog is kept on vtc.SCDlg, so a later Open in the same test subscribes to that
			// same instance again.
			SortCompDlg dlg = vtc.SCDlg = vtc.SCDlg ?? new SortCompDlg();
			EventHandler shown = delegate {
				// VisibleChanged also fires when the dialog hides on close, and this check stops
				// act from running a second time then.
				if(dlg.Visible)
				{
					// BeginInvoke runs act only after the show has finished its own handlers. The
					// finally closes the dialog even when an assertion inside act throws.
					dlg.BeginInvoke((MethodInvoker)delegate { try { act(vtc.SortCompControl); } finally { dlg.Close(); } });
				}
			};
			dlg.VisibleChanged += shown;
			Hashtable cmdinfo = new Hashtable();
			cmdinfo["SumupX"] = x;
			cmdinfo["GraphType"] = "bar";
			Hashtable resulth = new Hashtable();
			try
			{
				// This call returns only after the dialog has closed, so the values that act
				// captured are already set when Open returns.
				Assert.Equal(0, vtc.SortCompToolBar_ButtonClick(cmdinfo, resulth));
			}
			finally
			{
				// Without this removal, a later Open on the kept dialog would also run this test's
				// earlier act.
				dlg.VisibleChanged -= shown;
			}
			return resulth;
		}

		/// <summary>
		/// Looks up a non-public instance method declared on owner, such as OnButtonClick, and
		/// invokes it with e as its only argument, so the event is raised as the control itself
		/// would raise it.
		/// </summary>
		static void Raise(object target, Type owner, string method, EventArgs e)
		{
			owner.GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(target, new object[] { e });
		}

		static void Click(ToolBar tb, int button)
		{
			// button is an index into tb.Buttons. The tests use 3 on the sort bar and 2 on the
			// complete bar.
			Raise(tb, typeof(ToolBar), "OnButtonClick", new ToolBarButtonClickEventArgs(tb.Buttons[button]));
		}

		// Drops the item with the cursor at the text box's point p.
		static void Drop(TextBox tb, string item, Point p)
		{
			// DragEventArgs takes screen coordinates, so p is converted from text box coordinates
			// and the real cursor is moved to the same spot.
			Cursor.Position = tb.PointToScreen(p);
			Raise(tb, typeof(Control), "OnDragDrop", new DragEventArgs(new DataObject(item), 0, Cursor.Position.X, Cursor.Position.Y, DragDropEffects.Copy, DragDropEffects.Copy));
		}

		// Presses Update and answers its question with OK.
		static void Update(SortCompControl1 c)
		{
			// The button opens a modal question that blocks PerformClick. A Windows Forms timer
			// still ticks inside that modal loop, and it sets OK on the first modal form that is
			// not the dialog, which closes the form.
			Timer t = new Timer();
			t.Interval = 100;
			t.Tick += delegate {
				Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal && !(f is SortCompDlg));
				if(box != null)
				{
					t.Stop();
					box.DialogResult = DialogResult.OK;
				}
			};
			t.Start();
			c.UpdateButton.PerformClick();
			// Stops the timer in case no box appeared.
			t.Stop();
		}

		static ColumnInfo Column(VMSToolTinyController vtc, string name)
		{
			// Reads ColumnInfo.csv from the node directory on each call, so values saved by Update
			// are seen. Single requires the name to appear exactly once.
			ColumnInfo[] cis = (ColumnInfo[])new ParamLoader().LoadCSVParams(Path.Combine(vtc.nodedir, "ColumnInfo.csv"), "VMSToolLib.Param.ColumnInfo");
			return cis.Single(ci => ci.ColName == name);
		}

		static T[] Rules<T>(string file)
		{
			return (T[])new ParamLoader().LoadCSVParams(file, typeof(T).FullName);
		}

		[Fact]
		public void DialogOpensOnTheColumnAndItsButtonsReorderTheValues()
		{
			VMSToolTinyController vtc = Controller();
			string tab = null, name = null, text = null, reversed = null, dropped = null, droppedLast = null;
			bool shown = false;
			// The values open sorted ascending, and button 3 reverses them. Dropping a渋谷 on the
			// first comma of "c池袋,b新宿,a渋谷" gives "c池袋,a渋谷,b新宿". Dropping c池袋 over the last
			// character then moves it to the end.
			Hashtable r = Open(vtc, "店舗", c => {
				tab = c.SortTabControl.SelectedTab.Key;
				shown = c.StringTabPageControl1.Visible && !c.OtherTabPageControl3.Visible;
				name = c.AttrNameValueLabel.Text;
				text = c.AttrTextBox1.Text;
				Click(c.StringSortToolBar, 3);
				reversed = c.AttrTextBox1.Text;
				// Select a渋谷, press on it and drop it on the comma between c池袋 and b新宿.
				TextBox tb = c.AttrTextBox1;
				// Each value is three characters plus a comma, so a渋谷 starts at index 8.
				int start = tb.Text.IndexOf("a渋谷");
				tb.Select(start, 3);
				Point end = tb.GetPositionFromCharIndex(start + 2);
				// A mouse-up at the selection's last character, then a mouse-down inside it,
				// presses on the selected value. The +2 keeps each point inside the character
				// cell.
				Raise(tb, typeof(Control), "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, end.X + 2, end.Y + 2, 0));
				Point p = tb.GetPositionFromCharIndex(start + 1);
				Raise(tb, typeof(Control), "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, p.X + 2, p.Y + 2, 0));
				// The first comma is at index 3, and Size(2, 5) moves the point onto its glyph.
				Drop(tb, "a渋谷", tb.GetPositionFromCharIndex(tb.Text.IndexOf(',')) + new Size(2, 5));
				dropped = tb.Text;
				// Then c池袋 (first) dropped on the right part of the last value b新宿, over its last character.
				tb.Select(0, 3);
				Raise(tb, typeof(Control), "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0));
				Drop(tb, "c池袋", tb.GetPositionFromCharIndex(tb.Text.Length - 1) + new Size(2, 5));
				droppedLast = tb.Text;
			});
			Assert.Equal("StringTab", tab);
			Assert.True(shown);
			Assert.Equal("店舗", name);
			Assert.Equal("a渋谷,b新宿,c池袋", text);
			Assert.Equal("c池袋,b新宿,a渋谷", reversed);
			Assert.Equal("c池袋,a渋谷,b新宿", dropped);
			Assert.Equal("a渋谷,b新宿,c池袋", droppedLast);
			// No Update was pressed, so no graph is asked for; after Update the second test
			// expects "1".
			Assert.Equal("0", r["MakeGraph"]);
		}

		[Fact]
		public void UpdateSavesTheNewOrderAsAUserRuleOfTheColumn()
		{
			VMSToolTinyController vtc = Controller();
			string after = null;
			Hashtable r = Open(vtc, "店舗", c => {
				c.SortEnableCheckBox.Checked = true;
				Click(c.StringSortToolBar, 3);
				Click(c.CompleteToolBar, 2);
				Update(c);
				after = c.AttrTextBox1.Text;
			});
			Assert.Equal("1", r["MakeGraph"]);
			Assert.Equal("c池袋,b新宿,a渋谷", after);
			// The new rule is row 0 of UserSortAttr1.csv in the work directory and of
			// UserSortAttr2.csv in the project directory. Its values are joined with "|", and
			// ColumnInfo records its name.
			SortAttrInfo rule = Rules<SortAttrInfo>(Path.Combine(vtc.sys.VMSToolWorkDirectory, "UserSortAttr1.csv"))[0];
			Assert.Equal("ユーザー設定", rule.DefType);
			Assert.Equal("c池袋|b新宿|a渋谷", rule.SortExpect);
			Assert.Equal("ALL", rule.SortCompleteRange);
			Assert.Equal(rule.SortName, Rules<SortAttrInfo>(Path.Combine(vtc.prjdir, "UserSortAttr2.csv"))[0].SortName);
			ColumnInfo ci = Column(vtc, "店舗");
			Assert.Equal(new[] { rule.SortName, "0", "2", "1" }, new[] { ci.SortName, ci.UsedSort, ci.UsedComplete, ci.UserSortEnable });
			// A second column's rule goes first; opening the first column again moves its rule back to the front.
			System.Threading.Thread.Sleep(1100); // a rule is named after the second it was made
			// Reversing 地区 saves a second rule, which becomes row 0 of the project file.
			Open(vtc, "地区", c => {
				c.SortEnableCheckBox.Checked = true;
				Click(c.StringSortToolBar, 3);
				Update(c);
			});
			Assert.Equal(Column(vtc, "地区").SortName, Rules<SortAttrInfo>(Path.Combine(vtc.prjdir, "UserSortAttr2.csv"))[0].SortName);
			// An empty act is enough, because only opening the dialog on 店舗 brings its rule back
			// to row 0 in both files.
			Open(vtc, "店舗", c => { });
			Assert.Equal(rule.SortName, Rules<SortAttrInfo>(Path.Combine(vtc.prjdir, "UserSortAttr2.csv"))[0].SortName);
			Assert.Equal(rule.SortName, Rules<SortAttrInfo>(Path.Combine(vtc.sys.VMSToolWorkDirectory, "UserSortAttr1.csv"))[0].SortName);
		}

		[Fact]
		public void NumberInTextColumnShowsItsRangeAndSavesAnIntegerRule()
		{
			VMSToolTinyController vtc = Controller();
			string tab = null, range = null, rule0 = null;
			// Values such as 第10回 give a prefix of 第 and a suffix of 回, with min 1, step 1 and an
			// empty max. Setting max to 20 saves an integer rule with those bounds.
			Open(vtc, "回", c => {
				tab = c.SortTabControl.SelectedTab.Key;
				rule0 = c.AutoSortValueLabel.Text;
				range = string.Join("|", c.PrefixTextBox.Text, c.SuffixTextBox.Text, c.SortMinTextBox.Text, c.SortMaxTextBox.Text, c.SortStepTextBox.Text);
				c.SortMaxTextBox.Text = "20";
				Update(c);
			});
			Assert.Equal("IntStringTab", tab);
			Assert.Equal("システム標準 (回)", rule0);
			Assert.Equal("第|回|1||1", range);
			SortAttrIntInfo rule = Rules<SortAttrIntInfo>(Path.Combine(vtc.sys.VMSToolWorkDirectory, "UserSortAttrInt1.csv"))[0];
			Assert.Equal(new[] { "ユーザー設定", "第", "回", "1", "20" }, new[] { rule.DefType, rule.SortPrefix, rule.SortSuffix, rule.SortMinValue, rule.SortMaxValue });
			Assert.Equal(rule.SortName, Column(vtc, "回").SortName);
		}

		[Fact]
		public void GridHelpersFollowTheColumnRows()
		{
			VMSToolTinyController vtc = Controller();
			// The table is named after ColumnInfo's full type name, with one string column per
			// ColumnInfo field and one row per analysed column. Setting Display to "0" on row 2
			// (地区) leaves it out of the display names, which come after the given "(none)".
			DataTable dt = new DataTable(typeof(ColumnInfo).FullName);
			string[] names = new ColumnInfo().GetColumnNames();
			foreach(string n in names)
			{
				dt.Columns.Add(n);
			}
			vtc.AnaDataColumns[2].Display = "0";
			foreach(ColumnInfo ci in vtc.AnaDataColumns)
			{
				dt.Rows.Add(names.Select(n => (object)Func.GetStringFieldValue(n, ci)).ToArray());
			}
			UltraGrid grid = new UltraGrid();
			grid.DataSource = dt;
			ColumnInfoController cic = new ColumnInfoController();
			cic.SourceDisplayAttributes(grid);
			cic.SourceValues(grid);
			Assert.Equal(new[] { "(none)", "Index", "店舗", "回" }, cic.GetDisplayColNames(grid, new[] { "(none)" }));
			Assert.DoesNotContain(grid.DisplayLayout.Bands[0].Columns, col => col.Hidden);
		}
	}
}
