using System;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;

namespace VMSToolLib.Gui.Common
{
	/// <summary>
	/// 属性値の並び順と補間の設定を行うコントロールです。
	/// </summary>
	public class SortCompControl1 : UserControl
	{
		public System.Windows.Forms.ErrorProvider SortCompErrorProvider1;
		public System.Windows.Forms.Panel panel0;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.GroupBox groupBox1;
		public System.Windows.Forms.ListBox SumupListBox;
		public Infragistics.Win.UltraWinTabControl.UltraTabControl SortTabControl;
		private Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage ultraTabSharedControlsPage1;
		public System.Windows.Forms.TextBox AttrTextBox1;
		public System.Windows.Forms.Panel AttrTextBoxPanelZ;
		public System.Windows.Forms.Panel AttrTextBoxPanel0;
		private System.Windows.Forms.Label attrsorttitlelabel;
		public System.Windows.Forms.TextBox SortMaxTextBox;
		public System.Windows.Forms.TextBox SuffixTextBox;
		private System.Windows.Forms.Label suffixlabel;
		public System.Windows.Forms.TextBox SortMinTextBox;
		private System.Windows.Forms.Label FromToLabel;
		private System.Windows.Forms.Label prefixlabel;
		public System.Windows.Forms.TextBox PrefixTextBox;
		public System.Windows.Forms.TextBox MinValueTextBox;
		public System.Windows.Forms.TextBox MaxValueTextBox;
		public System.Windows.Forms.TextBox AttrCountTextBox;
		public System.Windows.Forms.TextBox TypeValueTextBox;
		private System.Windows.Forms.Label minlabel;
		private System.Windows.Forms.Label maxlabel;
		private System.Windows.Forms.Label typelabel;
		public System.Windows.Forms.Button UndoButton;
		public System.Windows.Forms.Button UpdateButton;
		private System.Windows.Forms.Label compinitlabel;
		public System.Windows.Forms.Button CloseButton;
		public System.Windows.Forms.ImageList imageList1;
		public Infragistics.Win.UltraWinTabControl.UltraTabPageControl StringTabPageControl1;
		public Infragistics.Win.UltraWinTabControl.UltraTabPageControl IntStringTabPageControl2;
		public Infragistics.Win.UltraWinTabControl.UltraTabPageControl OtherTabPageControl3;
		private System.Windows.Forms.ImageList ColumnMoveImageList1;
		public System.Windows.Forms.ToolBar CompleteToolBar;
		private System.Windows.Forms.ToolBarButton toolBarButton1;
		private System.Windows.Forms.ToolBarButton toolBarButton2;
		private System.Windows.Forms.ToolBarButton toolBarButton3;
		private System.Windows.Forms.ToolBarButton toolBarButton4;
		private System.Windows.Forms.ToolBarButton toolBarButton5;
		private System.Windows.Forms.ImageList CompleteImageList2;
		private System.Windows.Forms.ToolBarButton toolBarButton6;
		private System.Windows.Forms.ToolBarButton toolBarButton7;
		private System.Windows.Forms.ToolBarButton toolBarButton8;
		private System.Windows.Forms.ImageList AttrSortImageList1;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label attrcountlabel;
		private System.Windows.Forms.Label label2;
		public System.Windows.Forms.Label AutoSortValueLabel;
		public System.Windows.Forms.ToolBar StringSortToolBar;
		private System.Windows.Forms.Label label3;
		public System.Windows.Forms.Label AttrNameValueLabel;
		public System.Windows.Forms.CheckBox SortEnableCheckBox;
		private System.Windows.Forms.ToolBarButton toolBarButton9;
		private System.Windows.Forms.Label label4;
		public System.Windows.Forms.TextBox SortStepTextBox;
		private System.Windows.Forms.Label label5;

		public SortCompControl1()
		{
			// この呼び出しはデザイナで必要です。
			InitializeComponent();
		}

		/// <summary> 使用されているリソースに後処理を実行します。</summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// デザイナ サポートに必要なメソッドです。このメソッドの内容を
		/// コード エディタで変更しないでください。
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(SortCompControl1));
			Infragistics.Win.UltraWinTabControl.UltraTab ultraTab1 = new Infragistics.Win.UltraWinTabControl.UltraTab();
			Infragistics.Win.UltraWinTabControl.UltraTab ultraTab2 = new Infragistics.Win.UltraWinTabControl.UltraTab();
			Infragistics.Win.UltraWinTabControl.UltraTab ultraTab3 = new Infragistics.Win.UltraWinTabControl.UltraTab();
			this.OtherTabPageControl3 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
			this.StringTabPageControl1 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
			this.SortEnableCheckBox = new System.Windows.Forms.CheckBox();
			this.label1 = new System.Windows.Forms.Label();
			this.AttrTextBox1 = new System.Windows.Forms.TextBox();
			this.AttrTextBoxPanelZ = new System.Windows.Forms.Panel();
			this.AttrTextBoxPanel0 = new System.Windows.Forms.Panel();
			this.attrsorttitlelabel = new System.Windows.Forms.Label();
			this.StringSortToolBar = new System.Windows.Forms.ToolBar();
			this.toolBarButton6 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton7 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton8 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton9 = new System.Windows.Forms.ToolBarButton();
			this.AttrSortImageList1 = new System.Windows.Forms.ImageList(this.components);
			this.IntStringTabPageControl2 = new Infragistics.Win.UltraWinTabControl.UltraTabPageControl();
			this.label5 = new System.Windows.Forms.Label();
			this.SortStepTextBox = new System.Windows.Forms.TextBox();
			this.label4 = new System.Windows.Forms.Label();
			this.SortMaxTextBox = new System.Windows.Forms.TextBox();
			this.SuffixTextBox = new System.Windows.Forms.TextBox();
			this.suffixlabel = new System.Windows.Forms.Label();
			this.SortMinTextBox = new System.Windows.Forms.TextBox();
			this.FromToLabel = new System.Windows.Forms.Label();
			this.prefixlabel = new System.Windows.Forms.Label();
			this.PrefixTextBox = new System.Windows.Forms.TextBox();
			this.AutoSortValueLabel = new System.Windows.Forms.Label();
			this.AttrNameValueLabel = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.attrcountlabel = new System.Windows.Forms.Label();
			this.MinValueTextBox = new System.Windows.Forms.TextBox();
			this.MaxValueTextBox = new System.Windows.Forms.TextBox();
			this.AttrCountTextBox = new System.Windows.Forms.TextBox();
			this.TypeValueTextBox = new System.Windows.Forms.TextBox();
			this.minlabel = new System.Windows.Forms.Label();
			this.maxlabel = new System.Windows.Forms.Label();
			this.typelabel = new System.Windows.Forms.Label();
			this.SortCompErrorProvider1 = new System.Windows.Forms.ErrorProvider();
			this.panel0 = new System.Windows.Forms.Panel();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.CompleteToolBar = new System.Windows.Forms.ToolBar();
			this.toolBarButton1 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton2 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton3 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton4 = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton5 = new System.Windows.Forms.ToolBarButton();
			this.CompleteImageList2 = new System.Windows.Forms.ImageList(this.components);
			this.SumupListBox = new System.Windows.Forms.ListBox();
			this.SortTabControl = new Infragistics.Win.UltraWinTabControl.UltraTabControl();
			this.ultraTabSharedControlsPage1 = new Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage();
			this.UndoButton = new System.Windows.Forms.Button();
			this.UpdateButton = new System.Windows.Forms.Button();
			this.compinitlabel = new System.Windows.Forms.Label();
			this.CloseButton = new System.Windows.Forms.Button();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.ColumnMoveImageList1 = new System.Windows.Forms.ImageList(this.components);
			this.StringTabPageControl1.SuspendLayout();
			this.IntStringTabPageControl2.SuspendLayout();
			this.panel0.SuspendLayout();
			this.groupBox1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.SortTabControl)).BeginInit();
			this.SortTabControl.SuspendLayout();
			this.ultraTabSharedControlsPage1.SuspendLayout();
			this.SuspendLayout();
			// 
			// OtherTabPageControl3
			// 
			this.OtherTabPageControl3.Location = new System.Drawing.Point(-10000, -10000);
			this.OtherTabPageControl3.Name = "OtherTabPageControl3";
			this.OtherTabPageControl3.Size = new System.Drawing.Size(454, 216);
			// 
			// StringTabPageControl1
			// 
			this.StringTabPageControl1.AllowDrop = true;
			this.StringTabPageControl1.Controls.Add(this.SortEnableCheckBox);
			this.StringTabPageControl1.Controls.Add(this.label1);
			this.StringTabPageControl1.Controls.Add(this.AttrTextBox1);
			this.StringTabPageControl1.Controls.Add(this.AttrTextBoxPanelZ);
			this.StringTabPageControl1.Controls.Add(this.AttrTextBoxPanel0);
			this.StringTabPageControl1.Controls.Add(this.attrsorttitlelabel);
			this.StringTabPageControl1.Controls.Add(this.StringSortToolBar);
			this.StringTabPageControl1.Location = new System.Drawing.Point(-10000, -10000);
			this.StringTabPageControl1.Name = "StringTabPageControl1";
			this.StringTabPageControl1.Size = new System.Drawing.Size(454, 216);
			// 
			// SortEnableCheckBox
			// 
			this.SortEnableCheckBox.Location = new System.Drawing.Point(16, 112);
			this.SortEnableCheckBox.Name = "SortEnableCheckBox";
			this.SortEnableCheckBox.Size = new System.Drawing.Size(424, 16);
			this.SortEnableCheckBox.TabIndex = 0;
			this.SortEnableCheckBox.Text = "配置の設定を行う  (属性数が多いとグラフ作成までに時間がかかる場合があります)";
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 192);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(136, 16);
			this.label1.TabIndex = 85;
			this.label1.Text = "並び替え(範囲指定も可)";
			// 
			// AttrTextBox1
			// 
			this.AttrTextBox1.AllowDrop = true;
			this.AttrTextBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.AttrTextBox1.Location = new System.Drawing.Point(8, 160);
			this.AttrTextBox1.Name = "AttrTextBox1";
			this.AttrTextBox1.Size = new System.Drawing.Size(414, 19);
			this.AttrTextBox1.TabIndex = 1;
			this.AttrTextBox1.Text = "000,111,222,3,4,55,66,70,888,999,1000,11,12,13,14,15,16,17,18";
			this.AttrTextBox1.TextChanged += new System.EventHandler(this.AttrTextBox1_TextChanged);
			// 
			// AttrTextBoxPanelZ
			// 
			this.AttrTextBoxPanelZ.AllowDrop = true;
			this.AttrTextBoxPanelZ.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.AttrTextBoxPanelZ.Location = new System.Drawing.Point(352, 160);
			this.AttrTextBoxPanelZ.Name = "AttrTextBoxPanelZ";
			this.AttrTextBoxPanelZ.Size = new System.Drawing.Size(95, 20);
			this.AttrTextBoxPanelZ.TabIndex = 81;
			// 
			// AttrTextBoxPanel0
			// 
			this.AttrTextBoxPanel0.AllowDrop = true;
			this.AttrTextBoxPanel0.Location = new System.Drawing.Point(-8, 160);
			this.AttrTextBoxPanel0.Name = "AttrTextBoxPanel0";
			this.AttrTextBoxPanel0.Size = new System.Drawing.Size(40, 20);
			this.AttrTextBoxPanel0.TabIndex = 80;
			// 
			// attrsorttitlelabel
			// 
			this.attrsorttitlelabel.Location = new System.Drawing.Point(16, 136);
			this.attrsorttitlelabel.Name = "attrsorttitlelabel";
			this.attrsorttitlelabel.Size = new System.Drawing.Size(392, 16);
			this.attrsorttitlelabel.TabIndex = 6;
			this.attrsorttitlelabel.Text = "属性値の並び(コンマ区切り)  値(範囲指定可)を上下に引いてドラッグできます";
			this.attrsorttitlelabel.Click += new System.EventHandler(this.attrsorttitlelabel_Click);
			// 
			// StringSortToolBar
			// 
			this.StringSortToolBar.AllowDrop = true;
			this.StringSortToolBar.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																								 this.toolBarButton6,
																								 this.toolBarButton7,
																								 this.toolBarButton8,
																								 this.toolBarButton9});
			this.StringSortToolBar.ButtonSize = new System.Drawing.Size(12, 12);
			this.StringSortToolBar.Dock = System.Windows.Forms.DockStyle.None;
			this.StringSortToolBar.DropDownArrows = true;
			this.StringSortToolBar.ImageList = this.AttrSortImageList1;
			this.StringSortToolBar.Location = new System.Drawing.Point(160, 184);
			this.StringSortToolBar.Name = "StringSortToolBar";
			this.StringSortToolBar.ShowToolTips = true;
			this.StringSortToolBar.Size = new System.Drawing.Size(96, 28);
			this.StringSortToolBar.TabIndex = 2;
			this.StringSortToolBar.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.StringSortToolBar_ButtonClick);
			// 
			// toolBarButton6
			// 
			this.toolBarButton6.ImageIndex = 0;
			this.toolBarButton6.ToolTipText = "アルファベット順に並び替え";
			// 
			// toolBarButton7
			// 
			this.toolBarButton7.ImageIndex = 1;
			this.toolBarButton7.ToolTipText = "文字列の長さで並び替え";
			// 
			// toolBarButton8
			// 
			this.toolBarButton8.ImageIndex = 2;
			this.toolBarButton8.ToolTipText = "並びを逆にする";
			// 
			// toolBarButton9
			// 
			this.toolBarButton9.ImageIndex = 3;
			// 
			// AttrSortImageList1
			// 
			this.AttrSortImageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.AttrSortImageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("AttrSortImageList1.ImageStream")));
			this.AttrSortImageList1.TransparentColor = System.Drawing.Color.White;
			// 
			// IntStringTabPageControl2
			// 
			this.IntStringTabPageControl2.Controls.Add(this.label5);
			this.IntStringTabPageControl2.Controls.Add(this.SortStepTextBox);
			this.IntStringTabPageControl2.Controls.Add(this.label4);
			this.IntStringTabPageControl2.Controls.Add(this.SortMaxTextBox);
			this.IntStringTabPageControl2.Controls.Add(this.SuffixTextBox);
			this.IntStringTabPageControl2.Controls.Add(this.suffixlabel);
			this.IntStringTabPageControl2.Controls.Add(this.SortMinTextBox);
			this.IntStringTabPageControl2.Controls.Add(this.FromToLabel);
			this.IntStringTabPageControl2.Controls.Add(this.prefixlabel);
			this.IntStringTabPageControl2.Controls.Add(this.PrefixTextBox);
			this.IntStringTabPageControl2.Controls.Add(this.AutoSortValueLabel);
			this.IntStringTabPageControl2.Controls.Add(this.AttrNameValueLabel);
			this.IntStringTabPageControl2.Controls.Add(this.label3);
			this.IntStringTabPageControl2.Controls.Add(this.label2);
			this.IntStringTabPageControl2.Controls.Add(this.attrcountlabel);
			this.IntStringTabPageControl2.Controls.Add(this.MinValueTextBox);
			this.IntStringTabPageControl2.Controls.Add(this.MaxValueTextBox);
			this.IntStringTabPageControl2.Controls.Add(this.AttrCountTextBox);
			this.IntStringTabPageControl2.Controls.Add(this.TypeValueTextBox);
			this.IntStringTabPageControl2.Controls.Add(this.minlabel);
			this.IntStringTabPageControl2.Controls.Add(this.maxlabel);
			this.IntStringTabPageControl2.Controls.Add(this.typelabel);
			this.IntStringTabPageControl2.Location = new System.Drawing.Point(0, 0);
			this.IntStringTabPageControl2.Name = "IntStringTabPageControl2";
			this.IntStringTabPageControl2.Size = new System.Drawing.Size(454, 216);
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(128, 172);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(232, 16);
			this.label5.TabIndex = 91;
			this.label5.Text = "(空欄にしておくと刻み幅を自動判別します）";
			// 
			// SortStepTextBox
			// 
			this.SortStepTextBox.ImeMode = System.Windows.Forms.ImeMode.Disable;
			this.SortStepTextBox.Location = new System.Drawing.Point(72, 168);
			this.SortStepTextBox.Name = "SortStepTextBox";
			this.SortStepTextBox.Size = new System.Drawing.Size(48, 19);
			this.SortStepTextBox.TabIndex = 90;
			this.SortStepTextBox.Text = "";
			this.SortStepTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(16, 172);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(48, 16);
			this.label4.TabIndex = 89;
			this.label4.Text = "刻み幅";
			// 
			// SortMaxTextBox
			// 
			this.SortMaxTextBox.ImeMode = System.Windows.Forms.ImeMode.Disable;
			this.SortMaxTextBox.Location = new System.Drawing.Point(168, 136);
			this.SortMaxTextBox.Name = "SortMaxTextBox";
			this.SortMaxTextBox.Size = new System.Drawing.Size(48, 19);
			this.SortMaxTextBox.TabIndex = 1;
			this.SortMaxTextBox.Text = "";
			this.SortMaxTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// SuffixTextBox
			// 
			this.SuffixTextBox.BackColor = System.Drawing.SystemColors.Control;
			this.SuffixTextBox.Location = new System.Drawing.Point(224, 136);
			this.SuffixTextBox.Name = "SuffixTextBox";
			this.SuffixTextBox.ReadOnly = true;
			this.SuffixTextBox.Size = new System.Drawing.Size(48, 19);
			this.SuffixTextBox.TabIndex = 15;
			this.SuffixTextBox.Text = "textBox10";
			// 
			// suffixlabel
			// 
			this.suffixlabel.Location = new System.Drawing.Point(224, 112);
			this.suffixlabel.Name = "suffixlabel";
			this.suffixlabel.Size = new System.Drawing.Size(56, 16);
			this.suffixlabel.TabIndex = 14;
			this.suffixlabel.Text = "サフィックス";
			// 
			// SortMinTextBox
			// 
			this.SortMinTextBox.ImeMode = System.Windows.Forms.ImeMode.Disable;
			this.SortMinTextBox.Location = new System.Drawing.Point(72, 136);
			this.SortMinTextBox.Name = "SortMinTextBox";
			this.SortMinTextBox.Size = new System.Drawing.Size(48, 19);
			this.SortMinTextBox.TabIndex = 0;
			this.SortMinTextBox.Text = "";
			this.SortMinTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// FromToLabel
			// 
			this.FromToLabel.Location = new System.Drawing.Point(136, 136);
			this.FromToLabel.Name = "FromToLabel";
			this.FromToLabel.Size = new System.Drawing.Size(24, 16);
			this.FromToLabel.TabIndex = 11;
			this.FromToLabel.Text = "～";
			// 
			// prefixlabel
			// 
			this.prefixlabel.Location = new System.Drawing.Point(16, 112);
			this.prefixlabel.Name = "prefixlabel";
			this.prefixlabel.Size = new System.Drawing.Size(64, 16);
			this.prefixlabel.TabIndex = 9;
			this.prefixlabel.Text = "プレフィックス";
			// 
			// PrefixTextBox
			// 
			this.PrefixTextBox.BackColor = System.Drawing.SystemColors.Control;
			this.PrefixTextBox.Location = new System.Drawing.Point(16, 136);
			this.PrefixTextBox.Name = "PrefixTextBox";
			this.PrefixTextBox.ReadOnly = true;
			this.PrefixTextBox.Size = new System.Drawing.Size(48, 19);
			this.PrefixTextBox.TabIndex = 8;
			this.PrefixTextBox.Text = "textBox13";
			// 
			// AutoSortValueLabel
			// 
			this.AutoSortValueLabel.Location = new System.Drawing.Point(96, 88);
			this.AutoSortValueLabel.Name = "AutoSortValueLabel";
			this.AutoSortValueLabel.Size = new System.Drawing.Size(344, 19);
			this.AutoSortValueLabel.TabIndex = 85;
			this.AutoSortValueLabel.Text = "自動整列値";
			// 
			// AttrNameValueLabel
			// 
			this.AttrNameValueLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.AttrNameValueLabel.Location = new System.Drawing.Point(96, 8);
			this.AttrNameValueLabel.Name = "AttrNameValueLabel";
			this.AttrNameValueLabel.Size = new System.Drawing.Size(352, 19);
			this.AttrNameValueLabel.TabIndex = 88;
			this.AttrNameValueLabel.Text = "カラム名";
			this.AttrNameValueLabel.Click += new System.EventHandler(this.AttrNameValueLabel_Click);
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(48, 8);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(48, 16);
			this.label3.TabIndex = 87;
			this.label3.Text = "属性名:";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(16, 88);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(88, 19);
			this.label2.TabIndex = 84;
			this.label2.Text = "自動整列設定:";
			// 
			// attrcountlabel
			// 
			this.attrcountlabel.Location = new System.Drawing.Point(48, 56);
			this.attrcountlabel.Name = "attrcountlabel";
			this.attrcountlabel.Size = new System.Drawing.Size(48, 19);
			this.attrcountlabel.TabIndex = 83;
			this.attrcountlabel.Text = "属性数:";
			// 
			// MinValueTextBox
			// 
			this.MinValueTextBox.BackColor = System.Drawing.SystemColors.Control;
			this.MinValueTextBox.Location = new System.Drawing.Point(288, 56);
			this.MinValueTextBox.Name = "MinValueTextBox";
			this.MinValueTextBox.ReadOnly = true;
			this.MinValueTextBox.Size = new System.Drawing.Size(160, 19);
			this.MinValueTextBox.TabIndex = 82;
			this.MinValueTextBox.Text = "";
			// 
			// MaxValueTextBox
			// 
			this.MaxValueTextBox.BackColor = System.Drawing.SystemColors.Control;
			this.MaxValueTextBox.Location = new System.Drawing.Point(288, 32);
			this.MaxValueTextBox.Name = "MaxValueTextBox";
			this.MaxValueTextBox.ReadOnly = true;
			this.MaxValueTextBox.Size = new System.Drawing.Size(160, 19);
			this.MaxValueTextBox.TabIndex = 81;
			this.MaxValueTextBox.Text = "";
			// 
			// AttrCountTextBox
			// 
			this.AttrCountTextBox.BackColor = System.Drawing.SystemColors.Control;
			this.AttrCountTextBox.Location = new System.Drawing.Point(96, 56);
			this.AttrCountTextBox.Name = "AttrCountTextBox";
			this.AttrCountTextBox.ReadOnly = true;
			this.AttrCountTextBox.Size = new System.Drawing.Size(72, 19);
			this.AttrCountTextBox.TabIndex = 80;
			this.AttrCountTextBox.Text = "";
			this.AttrCountTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// TypeValueTextBox
			// 
			this.TypeValueTextBox.BackColor = System.Drawing.SystemColors.Control;
			this.TypeValueTextBox.Location = new System.Drawing.Point(96, 32);
			this.TypeValueTextBox.Name = "TypeValueTextBox";
			this.TypeValueTextBox.ReadOnly = true;
			this.TypeValueTextBox.Size = new System.Drawing.Size(136, 19);
			this.TypeValueTextBox.TabIndex = 79;
			this.TypeValueTextBox.Text = "";
			// 
			// minlabel
			// 
			this.minlabel.ForeColor = System.Drawing.SystemColors.ControlText;
			this.minlabel.Location = new System.Drawing.Point(240, 56);
			this.minlabel.Name = "minlabel";
			this.minlabel.Size = new System.Drawing.Size(48, 16);
			this.minlabel.TabIndex = 69;
			this.minlabel.Text = "最小値:";
			// 
			// maxlabel
			// 
			this.maxlabel.Location = new System.Drawing.Point(240, 32);
			this.maxlabel.Name = "maxlabel";
			this.maxlabel.Size = new System.Drawing.Size(48, 16);
			this.maxlabel.TabIndex = 68;
			this.maxlabel.Text = "最大値:";
			// 
			// typelabel
			// 
			this.typelabel.Location = new System.Drawing.Point(72, 32);
			this.typelabel.Name = "typelabel";
			this.typelabel.Size = new System.Drawing.Size(16, 16);
			this.typelabel.TabIndex = 66;
			this.typelabel.Text = "型: ";
			// 
			// SortCompErrorProvider1
			// 
			this.SortCompErrorProvider1.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink;
			this.SortCompErrorProvider1.ContainerControl = this;
			// 
			// panel0
			// 
			this.panel0.AllowDrop = true;
			this.panel0.Controls.Add(this.groupBox1);
			this.panel0.Controls.Add(this.CloseButton);
			this.panel0.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel0.Location = new System.Drawing.Point(0, 0);
			this.panel0.Name = "panel0";
			this.panel0.Size = new System.Drawing.Size(624, 368);
			this.panel0.TabIndex = 74;
			// 
			// groupBox1
			// 
			this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.groupBox1.Controls.Add(this.CompleteToolBar);
			this.groupBox1.Controls.Add(this.SumupListBox);
			this.groupBox1.Controls.Add(this.SortTabControl);
			this.groupBox1.Controls.Add(this.UndoButton);
			this.groupBox1.Controls.Add(this.UpdateButton);
			this.groupBox1.Controls.Add(this.compinitlabel);
			this.groupBox1.Location = new System.Drawing.Point(8, 8);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(608, 323);
			this.groupBox1.TabIndex = 72;
			this.groupBox1.TabStop = false;
			// 
			// CompleteToolBar
			// 
			this.CompleteToolBar.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																								this.toolBarButton1,
																								this.toolBarButton2,
																								this.toolBarButton3,
																								this.toolBarButton4,
																								this.toolBarButton5});
			this.CompleteToolBar.ButtonSize = new System.Drawing.Size(16, 16);
			this.CompleteToolBar.Dock = System.Windows.Forms.DockStyle.None;
			this.CompleteToolBar.DropDownArrows = true;
			this.CompleteToolBar.ImageList = this.CompleteImageList2;
			this.CompleteToolBar.Location = new System.Drawing.Point(240, 248);
			this.CompleteToolBar.Name = "CompleteToolBar";
			this.CompleteToolBar.ShowToolTips = true;
			this.CompleteToolBar.Size = new System.Drawing.Size(120, 28);
			this.CompleteToolBar.TabIndex = 1;
			// 
			// toolBarButton1
			// 
			this.toolBarButton1.ImageIndex = 0;
			this.toolBarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			// 
			// toolBarButton2
			// 
			this.toolBarButton2.ImageIndex = 1;
			this.toolBarButton2.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			// 
			// toolBarButton3
			// 
			this.toolBarButton3.ImageIndex = 2;
			this.toolBarButton3.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			// 
			// toolBarButton4
			// 
			this.toolBarButton4.ImageIndex = 3;
			this.toolBarButton4.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			// 
			// toolBarButton5
			// 
			this.toolBarButton5.ImageIndex = 4;
			this.toolBarButton5.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			// 
			// CompleteImageList2
			// 
			this.CompleteImageList2.ImageSize = new System.Drawing.Size(16, 16);
			this.CompleteImageList2.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("CompleteImageList2.ImageStream")));
			this.CompleteImageList2.TransparentColor = System.Drawing.Color.White;
			// 
			// SumupListBox
			// 
			this.SumupListBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left)));
			this.SumupListBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.SumupListBox.HorizontalScrollbar = true;
			this.SumupListBox.ItemHeight = 12;
			this.SumupListBox.Location = new System.Drawing.Point(8, 16);
			this.SumupListBox.Name = "SumupListBox";
			this.SumupListBox.Size = new System.Drawing.Size(112, 292);
			this.SumupListBox.TabIndex = 0;
			// 
			// SortTabControl
			// 
			this.SortTabControl.AllowDrop = true;
			this.SortTabControl.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.SortTabControl.Controls.Add(this.ultraTabSharedControlsPage1);
			this.SortTabControl.Controls.Add(this.StringTabPageControl1);
			this.SortTabControl.Controls.Add(this.IntStringTabPageControl2);
			this.SortTabControl.Controls.Add(this.OtherTabPageControl3);
			this.SortTabControl.Location = new System.Drawing.Point(128, 24);
			this.SortTabControl.Name = "SortTabControl";
			this.SortTabControl.SharedControls.AddRange(new System.Windows.Forms.Control[] {
																							   this.AutoSortValueLabel,
																							   this.AttrNameValueLabel,
																							   this.label3,
																							   this.label2,
																							   this.attrcountlabel,
																							   this.MinValueTextBox,
																							   this.MaxValueTextBox,
																							   this.AttrCountTextBox,
																							   this.TypeValueTextBox,
																							   this.minlabel,
																							   this.maxlabel,
																							   this.typelabel});
			this.SortTabControl.SharedControlsPage = this.ultraTabSharedControlsPage1;
			this.SortTabControl.ShowTabListButton = Infragistics.Win.DefaultableBoolean.False;
			this.SortTabControl.Size = new System.Drawing.Size(454, 216);
			this.SortTabControl.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.PropertyPage2003;
			this.SortTabControl.TabButtonStyle = Infragistics.Win.UIElementButtonStyle.Button;
			this.SortTabControl.TabIndex = 13;
			ultraTab1.Key = "OtherTab";
			ultraTab1.TabPage = this.OtherTabPageControl3;
			ultraTab1.Text = "OtherTab";
			ultraTab2.Key = "StringTab";
			ultraTab2.TabPage = this.StringTabPageControl1;
			ultraTab2.Text = "StringTab";
			ultraTab3.Key = "IntStringTab";
			ultraTab3.TabPage = this.IntStringTabPageControl2;
			ultraTab3.Text = "IntStringTab";
			this.SortTabControl.Tabs.AddRange(new Infragistics.Win.UltraWinTabControl.UltraTab[] {
																									 ultraTab1,
																									 ultraTab2,
																									 ultraTab3});
			this.SortTabControl.SelectedTabChanged += new Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventHandler(this.SortTabControl_SelectedTabChanged);
			// 
			// ultraTabSharedControlsPage1
			// 
			this.ultraTabSharedControlsPage1.Controls.Add(this.AutoSortValueLabel);
			this.ultraTabSharedControlsPage1.Controls.Add(this.AttrNameValueLabel);
			this.ultraTabSharedControlsPage1.Controls.Add(this.label3);
			this.ultraTabSharedControlsPage1.Controls.Add(this.label2);
			this.ultraTabSharedControlsPage1.Controls.Add(this.attrcountlabel);
			this.ultraTabSharedControlsPage1.Controls.Add(this.MinValueTextBox);
			this.ultraTabSharedControlsPage1.Controls.Add(this.MaxValueTextBox);
			this.ultraTabSharedControlsPage1.Controls.Add(this.AttrCountTextBox);
			this.ultraTabSharedControlsPage1.Controls.Add(this.TypeValueTextBox);
			this.ultraTabSharedControlsPage1.Controls.Add(this.minlabel);
			this.ultraTabSharedControlsPage1.Controls.Add(this.maxlabel);
			this.ultraTabSharedControlsPage1.Controls.Add(this.typelabel);
			this.ultraTabSharedControlsPage1.Location = new System.Drawing.Point(-10000, -10000);
			this.ultraTabSharedControlsPage1.Name = "ultraTabSharedControlsPage1";
			this.ultraTabSharedControlsPage1.Size = new System.Drawing.Size(454, 216);
			// 
			// UndoButton
			// 
			this.UndoButton.Enabled = false;
			this.UndoButton.Location = new System.Drawing.Point(520, 288);
			this.UndoButton.Name = "UndoButton";
			this.UndoButton.Size = new System.Drawing.Size(72, 24);
			this.UndoButton.TabIndex = 3;
			this.UndoButton.Text = "元に戻す";
			this.UndoButton.Click += new System.EventHandler(this.UndoButton_Click);
			// 
			// UpdateButton
			// 
			this.UpdateButton.Enabled = false;
			this.UpdateButton.Location = new System.Drawing.Point(440, 288);
			this.UpdateButton.Name = "UpdateButton";
			this.UpdateButton.Size = new System.Drawing.Size(72, 24);
			this.UpdateButton.TabIndex = 2;
			this.UpdateButton.Text = "更新";
			// 
			// compinitlabel
			// 
			this.compinitlabel.Location = new System.Drawing.Point(144, 256);
			this.compinitlabel.Name = "compinitlabel";
			this.compinitlabel.Size = new System.Drawing.Size(96, 16);
			this.compinitlabel.TabIndex = 6;
			this.compinitlabel.Text = "補間の初期状態";
			// 
			// CloseButton
			// 
			this.CloseButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.CloseButton.Location = new System.Drawing.Point(528, 339);
			this.CloseButton.Name = "CloseButton";
			this.CloseButton.Size = new System.Drawing.Size(72, 24);
			this.CloseButton.TabIndex = 0;
			this.CloseButton.Text = "閉じる";
			this.CloseButton.Click += new System.EventHandler(this.CloseButton_Click);
			// 
			// imageList1
			// 
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// ColumnMoveImageList1
			// 
			this.ColumnMoveImageList1.ImageSize = new System.Drawing.Size(10, 10);
			this.ColumnMoveImageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ColumnMoveImageList1.ImageStream")));
			this.ColumnMoveImageList1.TransparentColor = System.Drawing.Color.White;
			// 
			// SortCompControl1
			// 
			this.Controls.Add(this.panel0);
			this.Name = "SortCompControl1";
			this.Size = new System.Drawing.Size(624, 368);
			this.StringTabPageControl1.ResumeLayout(false);
			this.IntStringTabPageControl2.ResumeLayout(false);
			this.panel0.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.SortTabControl)).EndInit();
			this.SortTabControl.ResumeLayout(false);
			this.ultraTabSharedControlsPage1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

	
		private void attrsorttitlelabel_Click(object sender, System.EventArgs e)
		{
		
		}

	

		private void AttrTextBox1_TextChanged(object sender, System.EventArgs e)
		{
		
		}

		private void UndoButton_Click(object sender, System.EventArgs e)
		{
			
		}

		
		private void CloseButton_Click(object sender, System.EventArgs e)
		{
			
		}

		

		
		private void SortTabControl_SelectedTabChanged(object sender, Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs e)
		{
			
		}

		private void StringSortToolBar_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			
		}

	
		private void AttrNameValueLabel_Click(object sender, System.EventArgs e)
		{
		
		}
	
	}
}
