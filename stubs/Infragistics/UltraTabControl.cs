// Stand-in for the Infragistics tab control: a strip of tab buttons over the selected tab's page, on System.Windows.Forms.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTabControl
{
	public enum UltraTabControlStyle
	{
		Default,
		PropertyPage2003
	}

	public class SelectedTabChangedEventArgs : EventArgs
	{
	}

	public delegate void SelectedTabChangedEventHandler(object sender, SelectedTabChangedEventArgs e);

	/// <summary>
	/// One tab: its key, its caption (on its button in the strip) and its page.
	/// </summary>
	public class UltraTab
	{
		internal readonly Button m_button = new Button();

		public string Key { get; set; }
		public UltraTabPageControl TabPage { get; set; }
		public string Text
		{
			get { return m_button.Text; }
			set { m_button.Text = value; }
		}
	}

	public class UltraTabPageControl : Panel
	{
	}

	public class UltraTabSharedControlsPage : UltraTabPageControl
	{
	}

	public class UltraTabsCollection : Collection<UltraTab>
	{
		private readonly UltraTabControl m_owner;

		internal UltraTabsCollection(UltraTabControl owner)
		{
			m_owner = owner;
		}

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

		protected override void InsertItem(int index, UltraTab tab)
		{
			base.InsertItem(index, tab);
			m_owner.AddTabButton(tab);
		}
	}

	/// <summary>
	/// Shows the selected tab's page below the tab strip, with the shared controls moved onto it.
	/// </summary>
	public class UltraTabControl : Control, ISupportInitialize
	{
		private readonly FlowLayoutPanel m_strip = new FlowLayoutPanel();
		private UltraTab m_selected;

		public UltraTabControl()
		{
			Tabs = new UltraTabsCollection(this);
			SharedControls = new List<Control>();
			m_strip.Dock = DockStyle.Top;
			m_strip.Height = 24;
			Controls.Add(m_strip);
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

		internal void AddTabButton(UltraTab tab)
		{
			tab.m_button.AutoSize = true;
			tab.m_button.Click += delegate { SelectedTab = tab; };
			m_strip.Controls.Add(tab.m_button);
		}

		private void ShowSelected()
		{
			foreach(UltraTab tab in Tabs)
			{
				tab.m_button.BackColor = tab == m_selected ? SystemColors.Window : SystemColors.Control;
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
			// Fill is laid out after the strip only when the page is first in the z-order.
			page.BringToFront();
		}
	}
}
