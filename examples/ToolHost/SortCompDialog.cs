using System;
using System.Collections;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using VMSToolLib;
using VMSToolLib.Gui.Common;

namespace ToolHost
{
	/// <summary>
	/// The chart toolbar's sort and fill-in button: the dialog opened on column x (it needs the VDT run).
	/// Nobody sits at the Xvfb screen, so the user's part is played here: the order is reversed, made
	/// the column's own and saved with Update, then the dialog is closed.
	/// </summary>
	static class SortCompDialog
	{
		public static int Open(VMSToolTinyController vtc, string x)
		{
			vtc.SCDlg = new SortCompDlg();
			vtc.SCDlg.Shown += delegate {
				vtc.SCDlg.BeginInvoke((MethodInvoker)delegate { Play(vtc.SortCompControl); });
			};
			Hashtable cmdinfo = new Hashtable();
			Hashtable resulth = new Hashtable();
			cmdinfo["SumupX"] = x;
			cmdinfo["GraphType"] = "bar";
			int rc = vtc.SortCompToolBar_ButtonClick(cmdinfo, resulth);
			Console.WriteLine("MakeGraph=" + resulth["MakeGraph"]);
			return rc;
		}

		static void Play(SortCompControl1 c)
		{
			Console.WriteLine(c.AttrNameValueLabel.Text + " (" + c.SortTabControl.SelectedTab.Text + "): " + c.AttrTextBox1.Text);
			c.SortEnableCheckBox.Checked = true;
			// The order toolbar's reverse button.
			typeof(ToolBar).GetMethod("OnButtonClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(
				c.StringSortToolBar, new object[] { new ToolBarButtonClickEventArgs(c.StringSortToolBar.Buttons[3]) });
			// Update asks before it saves: OK.
			Timer answer = new Timer();
			answer.Interval = 100;
			answer.Tick += delegate {
				Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal && !(f is SortCompDlg));
				if (box != null) {
					answer.Stop();
					box.DialogResult = DialogResult.OK;
				}
			};
			answer.Start();
			c.UpdateButton.PerformClick();
			Console.WriteLine("updated: " + c.AttrTextBox1.Text);
			c.CloseButton.PerformClick();
		}
	}
}
