// Stand-in for the Infragistics tab control: the selected tab's page over the control's whole area, on System.Windows.Forms.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTabControl
{
	public enum UltraTabControlStyle
	{
		PropertyPage2003
	}

	public class SelectedTabChangedEventArgs : EventArgs
	{
	}

	public delegate void SelectedTabChangedEventHandler(object sender, SelectedTabChangedEventArgs e);

	/// <summary>
	/// One tab: its key, its caption and its page.
	/// </summary>
	public class UltraTab
	{
		public string Key { get; set; }
		public UltraTabPageControl TabPage { get; set; }
		public string Text { get; set; }
	}

	public class UltraTabPageControl : Panel
	{
	}

	public class UltraTabSharedControlsPage : UltraTabPageControl
	{
	}

	public class UltraTabsCollection : Collection<UltraTab>
	{
		public UltraTab this[string key]
		{
			get
			{
				foreach(UltraTab tab in this)
				{
					if(tab.Key == key)
					{
						return tab;
					}
				}
				return null;
			}
		}

		public void AddRange(UltraTab[] tabs)
		{
			foreach(UltraTab tab in tabs)
			{
				Add(tab);
			}
		}
	}

	/// <summary>
	/// Shows the selected tab's page over the whole control, as the designer sizes the pages, with the shared
	/// controls moved onto it.
	/// </summary>
	public class UltraTabControl : Control, ISupportInitialize
	{
		private UltraTab m_selected;

		public UltraTabControl()
		{
			Tabs = new UltraTabsCollection();
			SharedControls = new List<Control>();
		}

		public event SelectedTabChangedEventHandler SelectedTabChanged;

		public UltraTabsCollection Tabs { get; private set; }
		public List<Control> SharedControls { get; private set; }
		public UltraTabSharedControlsPage SharedControlsPage { get; set; }
		public DefaultableBoolean ShowTabListButton { get; set; }
		public UltraTabControlStyle Style { get; set; }
		public UIElementButtonStyle TabButtonStyle { get; set; }

		public UltraTab SelectedTab
		{
			get { return m_selected; }
			set
			{
				if(value == m_selected)
				{
					return;
				}
				m_selected = value;
				ShowSelected();
				if(SelectedTabChanged != null)
				{
					SelectedTabChanged(this, new SelectedTabChangedEventArgs());
				}
			}
		}

		public void BeginInit()
		{
		}

		// As the real control does, the first tab is selected once the designer code is done.
		public void EndInit()
		{
			if(m_selected == null && Tabs.Count > 0)
			{
				SelectedTab = Tabs[0];
			}
		}

		// The designer code ends with ResumeLayout(false), so the selected page is laid out once the control is shown.
		protected override void OnCreateControl()
		{
			base.OnCreateControl();
			PerformLayout();
		}

		private void ShowSelected()
		{
			foreach(UltraTab tab in Tabs)
			{
				if(tab.TabPage != null)
				{
					tab.TabPage.Visible = tab == m_selected;
				}
			}
			if(SharedControlsPage != null)
			{
				SharedControlsPage.Visible = false;
			}
			if(m_selected == null || m_selected.TabPage == null)
			{
				return;
			}
			UltraTabPageControl page = m_selected.TabPage;
			foreach(Control c in SharedControls)
			{
				page.Controls.Add(c);
			}
			page.Dock = DockStyle.Fill;
		}
	}
}
