/*
 * Drives a modal dialog that edits, for each summary column, the order of its attribute values and
 * the completion mode, and then commits them through the owning controller. Initialize must run
 * first: it fills the column list and hooks every control event. Setup then resets the session
 * state and selects a column, which runs SCSumupListBox_SelectedIndexChanged to load that column's
 * data into the controls. Pending edits live in SortCompInfo entries in scih, keyed by list index,
 * and each entry holds original and current values; UpdateCheck compares the two to enable Update
 * and Undo, and the draw handler paints changed items red. The index_changing flag mutes the edit
 * handlers while controls are filled from code, so those fills are not recorded as user edits.
 */
namespace VMSToolLib.Gui.VC
{
    using System;
    using System.Collections;
    using System.Drawing;
    using System.Text.RegularExpressions;
    using System.Windows.Forms;
    // 2019/09/09 upd (VMSTool v3.02からの移植)
    using VMSToolLib.Gui.VC;
    using VMSToolLib.Gui.Common;
    using VMSToolLib.Cui;
    using VMSToolLib.Sys;
    using VMSToolLib.Param;
    //導入ダイアログコントローラ
    /// <summary>
    /// 導入ダイアログでの操作のハンドル
    /// </summary>
    public class SortCompController2 : IComparer
    {
        /// <summary>
        /// システム情報
        /// </summary>
        public VMSToolSystem sys = null;
        /// <summary>
        /// 抽出派生パネルの制御に使用するコントローラ
        /// </summary>
        public VMSToolTinyController m_vtc =
            null;
        /// <summary>モーダルで開いた, 配置・補完の更新ダイアログ.</summary>
        public SortCompDlg SCDlg = null;
        /// <summary>表示制御用コントロール</summary>
        public SortCompControl1 SortCompControl = null;
        /// <summary>属性値のドラッグ＆ドロップ, マウス・キーボードからの入力を支援するクラス</summary>
        public AttrMoveController AMController =
            new AttrMoveController();
        /// <summary>タイトル.</summary>
        public string dlgtitle = "配置と補間の更新";
        /// <summary>配置ツールバーのツールチップ.</summary>
        string[] sort_tooltip = new string[] {
            "ソート", "ソート(長さ順)", "ソート(多い順)", "反転" };
        /// <summary>補間ツールバーのツールチップ.</summary>
        string[] complete_tooltip = new string[] {
            "なし", "出現項目内", "設定範囲", "左埋め", "右埋め" };
        /// <summary>ツールチップ.</summary>
        string[][] tb_tooltips = null;
        /// <summary>SortCompInfoの集合</summary>
        public Hashtable scih = new Hashtable();
        /// <summary>現在操作している集計列情報</summary>
        private VMSToolLib.Cui.ColumnArgs currentColumn = null;
        /// <summary>変更-再描画フラグ</summary>
        public bool make_graph = false;
        /// <summary>現在の属性の内容を, 列インデックス単位で保存.</summary>
        public Hashtable existh = new Hashtable();
        /// <summary>初期振り分けなし.</summary>
        public SortCompController2()
        {
            // Rows are paired with toolbars by position: row 0 serves the sort toolbar and row 1
            // the completion toolbar, in the same order InitializeToolBars builds its array. The
            // constructor touches no controls, so Initialize must still be called before the
            // dialog is used.
            tb_tooltips = new string[][] { sort_tooltip, complete_tooltip };
        }//SortCompController2()
        // 2019/09/09 upd
        /// <summary>ツールチップ.</summary>
        private void InitializeToolBars()
        {
            // Toolbar i takes its tooltips from row i of tb_tooltips, so each toolbar may not have
            // more buttons than its row has strings (four for sorting, five for completion), or
            // the inner lookup runs past the row.
            ToolBar[] tbs = new ToolBar[] {SortCompControl.StringSortToolBar,  SortCompControl.CompleteToolBar };
            int n = 0;
            int i = 0, j = 0;
            i = 0;
            for (; i < tbs.Length; i++)
            {
                // The count is read per toolbar, so the two toolbars may have different button
                // counts.
                n = tbs[i].Buttons.Count;
                j = 0;
                for (; j < n; j++)
                {
                    ToolBarButton tb = tbs[i].Buttons[j];
                    tb.ToolTipText = tb_tooltips[i][j];
                }
            }
        }
        /// <summary>
        /// ダイアログコントローラの初期化
        /// </summary>
        /// <param name="vtc">コントローラの参照</param>
        /// <param name="dlg">モーダルダイアログの参照</param>
        /// <param name="scc1">コントロールの参照</param>
        public void Initialize(
            VMSToolTinyController vtc, SortCompDlg dlg, SortCompControl1 scc1)
        {
            // The rest of the class reads these four references, so Initialize must run before
            // Setup or any event fires; sys is taken from the owning controller rather than passed
            // in.
            m_vtc = vtc;
            sys = m_vtc.sys;
            SCDlg = dlg;
            SortCompControl = scc1;
            // The tooltips are assigned here, after SortCompControl is stored, because
            // InitializeToolBars reads the toolbars through that field.
            InitializeToolBars();
            // ListBoxへの文字列の詰め込み
            SortCompControl.SumupListBox.Items.Clear();
            // The list is filled in AnaDataColumns order, so a list index is also a column index;
            // scih, existh and every AnaDataColumns[sumi] lookup rely on this.
            string[] lst = VMSToolLib.Cui.VCUtil.MakeColNameList(m_vtc.AnaDataColumns);
            SortCompControl.SumupListBox.Items.AddRange(lst);
            // The widest item's pixel width becomes HorizontalExtent, so horizontal scrolling
            // reaches the end of the longest name. For example, measured widths of 80.6 and 120.9
            // truncate to 80 and 120, so the extent is 121.
            Graphics g = SortCompControl.SumupListBox.CreateGraphics();
            int i = 0;
            int n = SortCompControl.SumupListBox.Items.Count;
            int max = 0;
            int w = 0;
            for (i = 0; i < n; i++)
            {
                w = (int)g.MeasureString(
                    SortCompControl.SumupListBox.Items[i].ToString(),
                    SortCompControl.SumupListBox.Font).Width;
                max = Math.Max(max, w);
            }
            // CreateGraphics returns a new Graphics object for each call, so it is released as
            // soon as measuring is done.
            g.Dispose();
            SortCompControl.SumupListBox.HorizontalExtent = max + 1;

            // WinForms raises DrawItem only when the list box uses an owner-draw mode;
            // lst_DrawItem then does all of the item painting.
            SortCompControl.SumupListBox.DrawItem +=
                new DrawItemEventHandler(this.lst_DrawItem);
            SortCompControl.SumupListBox.SelectedIndexChanged +=
                new EventHandler(this.SCSumupListBox_SelectedIndexChanged);

            SortCompControl.CompleteToolBar.ButtonClick +=
                new ToolBarButtonClickEventHandler(this.CompleteToolBar_ButtonClick);
            SortCompControl.StringSortToolBar.ButtonClick +=
                new ToolBarButtonClickEventHandler(this.StringSortToolBar_ButtonClick);

            // The helper gets the dialog and control so it can rewrite AttrTextBox1 for
            // drag-and-drop and key edits; after a rewrite it raises AttrChanged, which copies the
            // text into the current entry.
            AMController.Initialize(SCDlg, SortCompControl);
            AMController.AttrChanged +=
                new AttrMoveController.AttrMoveEventHandler(this.AttrChanged);

            // The plain TextChanged handler also copies typed text into the current entry, so
            // edits are captured whether they come from the helper or from direct typing.
            SortCompControl.AttrTextBox1.TextChanged +=
                new EventHandler(this.AttrTextBox1_TextChanged);

            // The three numeric boxes share one filter that lets only digits and backspace
            // through, and one TextChanged handler that tells the boxes apart by sender.
            SortCompControl.SortMinTextBox.KeyPress +=
                new KeyPressEventHandler(KeyPressInt);
            SortCompControl.SortMaxTextBox.KeyPress +=
                new KeyPressEventHandler(KeyPressInt);
            SortCompControl.SortStepTextBox.KeyPress +=
                new KeyPressEventHandler(KeyPressInt);
            SortCompControl.SortMinTextBox.TextChanged +=
                new EventHandler(SortTextBox_TextChanged);
            SortCompControl.SortMaxTextBox.TextChanged +=
                new EventHandler(SortTextBox_TextChanged);
            SortCompControl.SortStepTextBox.TextChanged +=
                new EventHandler(SortTextBox_TextChanged);

            // Undo restores the original values, Update validates and commits the current column,
            // and Close asks for confirmation when any entry still has uncommitted changes.
            SortCompControl.UndoButton.Click += new EventHandler(UndoButton_Click);
            SortCompControl.UpdateButton.Click += new EventHandler(UpdateButton_Click);
            SortCompControl.CloseButton.Click += new EventHandler(CloseButton_Click);

            // Toggling the checkbox enables or disables the attribute text box and both toolbars,
            // through SortEnableMode.
            SortCompControl.SortEnableCheckBox.CheckedChanged +=
                new EventHandler(this.SortEnable_CheckedChanged);
        }//Initialize(VMSToolTinyController vtc, SortCompDlg dlg, SortCompControl1 scc1)

        /// <summary>
        /// 表示データの設定, 初期化.
        /// </summary>
        /// <param name="currentColumn0"></param>
        public void Setup(VMSToolLib.Cui.ColumnArgs currentColumn0)
        {
            // New tables are created for each session, so edits and recorded values from an
            // earlier Setup call never carry over to this one.
            this.currentColumn = currentColumn0;
            int si = this.currentColumn.ModifiedSumupSelectedIndex;
            this.scih = new Hashtable();
            this.existh = new Hashtable();
            this.make_graph = false;
            // Assigning the index it already has does not raise SelectedIndexChanged, so in that
            // case the handler is called directly; otherwise the assignment raises the event and
            // loads the column.
            if (SortCompControl.SumupListBox.SelectedIndex == si)
            {
                this.SCSumupListBox_SelectedIndexChanged(
                    SortCompControl.SumupListBox, new EventArgs());
            } else {
                SortCompControl.SumupListBox.SelectedIndex = si;
            }
        }//Setup()
        
        /// <summary>
        /// 集計列情報更新/非更新状態の判定, ボタン表示の変更.
        /// </summary>
        void UpdateCheck()
        {
            // While a column is loading, the entry is only half filled, so button states are left
            // alone until the load's finally block calls this again.
            if (this.index_changing) { return; }
            int sumi = SortCompControl.SumupListBox.SelectedIndex;
            SortCompInfo sci = (SortCompInfo)scih[sumi];
            if (sci == null) { return; }
            // An entry with an empty ColName has not been loaded yet; its buttons are left as they
            // are.
            if (sci.ColName == "") { return; }
            if (sci.IsChanged())
            {
                SortCompControl.UpdateButton.Enabled = true;
                SortCompControl.UndoButton.Enabled = true;
            } else {
                SortCompControl.UpdateButton.Enabled = false;
                SortCompControl.UndoButton.Enabled = false;
            }
            // Refreshing the whole control also redraws the list, so an item's red text appears or
            // disappears as soon as its changed state flips.
            SortCompControl.Refresh();
        }//UpdateCheck()

        /// <summary>
        /// 項目の色変更ペインティングイベント。
        /// 出現列の項目、出現列を持つ項目は、別の色で表示し、視覚的に見分けられるようにする。
        /// </summary>
        private void lst_DrawItem(object sender, DrawItemEventArgs e)
        {
            // e.Index is -1 when there are no items; then only the background and the focus
            // rectangle are drawn.
            e.DrawBackground();
            ListBox lb = (ListBox)sender;
            //文字色, 背景色の初期値.
            Color bc = e.BackColor;
            Color fc = e.ForeColor;
            Brush br = null;    //背景色
            Brush tbr = null;   //文字色
            if (e.Index > -1)
            {
                // Unselected items get colours from the column's membership; selected items keep
                // the system selection colours and change only to red text.
                if ((e.State & DrawItemState.Selected) != DrawItemState.Selected)
                {
                    string txt = (string)lb.Items[e.Index];
                    bool listed = false;
                    bool inSumup = true;
                    // An item in ModifiedSumupIndices gets blue text on Azure; failing that, an
                    // item in ModifiedCrossIndices gets blue on LavenderBlush; otherwise it gets
                    // black text. For example, with summary indices {2,5} and cross indices {7},
                    // item 5 is Azure, item 7 is LavenderBlush and item 3 is plain black.
                    listed = (System.Array.IndexOf(
                        this.currentColumn.ModifiedSumupIndices, e.Index)
                        >= 0);
                    if (listed == false)
                    {   //ここが0の場合は自分自身の列.
                        inSumup = false;
                        listed = (System.Array.IndexOf(
                            this.currentColumn.ModifiedCrossIndices, e.Index)
                            >= 0);
                    }
                    if (listed)
                    {
                        if (inSumup)
                        {   //自分自身も含む.
                            fc = Color.Blue;
                            bc = Color.Azure;
                        } else {    //含まない.
                            fc = Color.Blue;
                            bc = Color.LavenderBlush;
                        }
                    } else {
                        fc = Color.Black;
                    }
                    // Pending edits override the membership colour with red text, so unsaved
                    // columns stand out in the list.
                    SortCompInfo sci = (SortCompInfo)scih[e.Index];
                    if ((sci != null) && (sci.ColName != ""))
                    {
                        if (sci.IsChanged()) { fc = Color.Red; }
                    }
                    // @20071002 originが０の場合は「ベース属性からのユーザー属性は
                    if (m_vtc.AnaDataColumns[e.Index].Origin == "0")
                    {
                        bc = Color.FromArgb(255, 240, 255);
                    }
                } else {    // 選択表示.
                    // While selected, the text uses the system colour unless the entry has pending
                    // changes, and the background stays e.BackColor.
                    fc = e.ForeColor;
                    SortCompInfo sci = (SortCompInfo)scih[e.Index];
                    if ((sci != null) && (sci.ColName != ""))
                    {
                        if (sci.IsChanged()) { fc = Color.Red; }
                    }
                }
                // New brushes are made for each item and disposed right after drawing, so nothing
                // is held between paints.
                tbr = new SolidBrush(fc);
                br = new SolidBrush(bc);
                e.Graphics.FillRectangle(br, e.Bounds);
                string s = lb.Items[e.Index].ToString();
                e.Graphics.DrawString(s, e.Font, tbr, e.Bounds);
                if (tbr != null) { tbr.Dispose(); }
                if (br != null) { br.Dispose(); }
            }
            e.DrawFocusRectangle();
        }//lst_DrawItem()


        /// <summary>
        /// 集計列情報表示部の表示の反映, fillindex後に実行されることが前提.
        /// 実際は、Constructor内で初期値設定
        /// </summary>
        /// <param name="sumi">表示を完了している集計列</param>
        private void SetBasicInfo(int sumi)
        {
            // typeh turns the column's VMSUtilType into a display name. A missing name leaves the
            // type box empty, and Asc is added in parentheses only when both parts are non-empty:
            // name "T" with Asc "A" gives "T(A)", while name "T" with an empty Asc gives "T".
            ColumnInfo ci = m_vtc.AnaDataColumns[sumi];
            string dt = ci.VMSUtilType;
            string typeName = (string)m_vtc.typeh[dt];
            string asc = "";
            string typeText = "";
            if (typeName == null) {
                typeName = "";
            }
            if (typeName != "")
            {
                asc = ci.Asc;
                if (asc != "")
                {
                    typeText = typeName + "(" + asc + ")";
                } else {
                    typeText = typeName;
                }
            }

            SortCompControl.TypeValueTextBox.Text = typeText;

            SortCompControl.AttrNameValueLabel.Text = ci.ColName;

            // Null count, max and min values show as empty text instead of failing.
            string cis = ci.Count;
            if (cis == null) { cis = ""; }
            SortCompControl.AttrCountTextBox.Text = cis;

            string ma = ci.MaxValue;
            string mi = ci.MinValue;
            if (ma == null) { ma = ""; }
            if (mi == null) { mi = ""; }

            //integer型のソート属性値設定.
            string vt = ci.VMSUtilType;
            // Date values are aligned left and every other type is aligned right, as numbers are.
            if (vt == "Date")
            {
                SortCompControl.MaxValueTextBox.TextAlign = HorizontalAlignment.Left;
                SortCompControl.MinValueTextBox.TextAlign = HorizontalAlignment.Left;
            } else {
                SortCompControl.MaxValueTextBox.TextAlign = HorizontalAlignment.Right;
                SortCompControl.MinValueTextBox.TextAlign = HorizontalAlignment.Right;
            }
            // These two boxes are filled before the integer-string branch of the selection handler
            // runs, because that branch falls back to their text when no sort range is defined.
            SortCompControl.MaxValueTextBox.Text = ma;
            SortCompControl.MinValueTextBox.Text = mi;
        }//SetBasicInfo(int sumi)

        /// <summary>
        /// 属性値表示の切り替え
        /// </summary>
        /// <param name="csi"></param>
        /// <returns></returns>
        public string GetExistStringValue(VMSToolLib.Cui.ControllerSortInfo csi)
        {
            // A null csi gives null. Otherwise the first completed attribute string, when present,
            // replaces the plain recommendation. The result is stored in existh and later split on
            // commas by IsStringUpdatable.
            string ret = null;
            if (csi == null) { return ret; }
            ret = csi.Recommends;
            if (csi.Asr != null)
            {   if (csi.Asr.CompletedAttrs != null)
                {   ret = csi.Asr.CompletedAttrs[0];
                }
            }
            return ret;
        }

        /// <summary>
        /// The flag is true while a column is being loaded; the text, checkbox and toolbar handlers
        /// test it so that values set from code are not recorded as user edits.
        /// </summary>
        private bool index_changing = false;
        /// <summary>
        /// The sort info of the column loaded last, kept for the frequency-order sort, which reads
        /// its MuchOrderRecommends.
        /// </summary>
        private ControllerSortInfo currentcsi = null;
        /// <summary>
        /// 集計列リストボックス選択変更の反映
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SCSumupListBox_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Loading sets controls whose handlers could lead back here, so a nested call returns
            // at once.
            if (this.index_changing) { return; }
            int sumi = SortCompControl.SumupListBox.SelectedIndex;
            SortCompInfo sci = null;
            string colname = "";

            // first is true only when no entry exists for the index. Then original and current
            // values are both taken from the data. Otherwise the entry's current values, which may
            // hold earlier edits, are shown again.
            bool first = true;
            if (
                (scih.ContainsKey(sumi) == false)
                || (scih[sumi] == null)
                )
            {
                sci = new SortCompInfo();
                scih[sumi] = sci;
                first = true;
            } else {
                sci = (SortCompInfo)scih[sumi];
                if (sci == null) {
                    sci = new SortCompInfo();
                    scih[sumi] = sci;
                    first = true;
                } else {
                    first = false;
                }
            }

            VMSToolLib.Param.ColumnInfo ci  = null;
            string dt = "";
            ControllerSortInfo csi = null;
            string csistr = "";
            string seikidesc = "";
            string sortcode = "";
            string sortname = "";
            int recommendctype = 0;
            bool eflag = true;
            string attrs = "";

            // The wait cursor and the loading flag are both undone in the finally block, so an
            // exception during loading does not leave them set.
            Cursor csr = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor;

            // The flag is set before any control is changed, so the TextChanged and CheckedChanged
            // handlers ignore everything done below.
            index_changing = true;

            // 最後は再表示なので、別々で問題ない
            try
            {
                //無条件にその他タブ
                SortCompControl.SortTabControl.SelectedTab =
                    SortCompControl.SortTabControl.Tabs["OtherTab"];

                //入力VDTを作り直す(他の集計列の) ... @2005-10-28
                m_vtc.LoadInputVDT(new int[] { sumi });

                ci = m_vtc.AnaDataColumns[sumi];
                colname = ci.ColName;
                // Setting ColName marks the entry as loaded; UpdateCheck, Undo and the edit
                // handlers skip entries whose name is empty.
                if (first) { sci.ColName = colname; }
                dt = ci.VMSUtilType;

                // The result is kept in currentcsi so that a later frequency-order sort uses the
                // column now on screen.
                csi = m_vtc.GetSortedColumns(sumi, true, -1, -1);
                currentcsi = csi;

                // Basic info is written first because the IntStrNA branch may copy the min and max
                // boxes it fills.
                this.SetBasicInfo(sumi);

                if (dt == "String")
                {
                    //属性値の集計列の時
                    string attrext;
                    SortCompControl.SortTabControl.SelectedTab =
                        SortCompControl.SortTabControl.Tabs["StringTab"];

                    attrext = csi.Recommends;
                    // When sort info exists, the fourth output string (the rule's order followed by
                    // the values it lacks) takes the place of the plain recommendation as the
                    // attribute text shown to the user.
                    if (csi.Asr != null) { attrext = csi.Asr.Outs[3]; }
                    // On the first visit the original and current text are the same and the
                    // sort-enabled state comes from UserSortEnable, where "1" means enabled; later
                    // visits show the saved text and saved flag instead.
                    if (first)
                    {
                        sci.OriginalAttrText = attrext;
                        sci.AttrText = attrext;
                        sci.OriginalSortEnable = m_vtc.AnaDataColumns[sumi].UserSortEnable;
                        sci.SortEnable = m_vtc.AnaDataColumns[sumi].UserSortEnable;
                        // Setting the mode ticks the checkbox and raises CheckedChanged, but
                        // index_changing keeps that handler from writing to the entry.
                        this.SortEnableMode = (m_vtc.AnaDataColumns[sumi].UserSortEnable == "1");
                    } else {
                        attrext = sci.AttrText;
                        this.SortEnableMode = (sci.SortEnable == "1");
                    }
                    
                    // The recorded values for this column are kept for IsStringUpdatable, which
                    // sorts them and compares them with the user's list.
                    existh[sumi] = this.GetExistStringValue(csi);

                    // The TextChanged event this raises is ignored because the loading flag is
                    // set.
                    this.SortCompControl.AttrTextBox1.Text = attrext;
                    if (csi.Asr != null)
                    {
                        if (csi.Asr.SAInfo != null)
                        {
                            // A system-standard definition shows its sort name in parentheses; any
                            // other type shows it after a set-time label, since user updates store
                            // the time and machine name as the sort name.
                            seikidesc = csi.Asr.SAInfo.DefType;
                            sortcode = csi.Asr.SAInfo.SortName;
                            if (seikidesc == "システム標準")
                            {
                                csistr = seikidesc + " (" + sortcode + ")";
                            } else {
                                csistr = seikidesc + " (設定時刻： " + sortcode + ")";
                            }
                        }
                    }
                } else if (dt == "IntStrNA") {
                    //整数文字列の集計列
                    this.SortEnableMode = true;
                    // Integer-string columns always turn on the enabled mode, so their toolbars
                    // and checkbox are active.
                    SortCompControl.SortTabControl.SelectedTab =
                        SortCompControl.SortTabControl.Tabs["IntStringTab"];
                    // Prefix and suffix go straight from the column to the boxes and are not
                    // stored in the entry, so IsChanged never counts them as an edit.
                    string pre = ci.SortPrefix;
                    string suf = ci.SortSuffix;

                    SortCompControl.PrefixTextBox.Text = pre;
                    SortCompControl.SuffixTextBox.Text = suf;

                    string mins = "";
                    string maxs = "";
                    string steps = "";

                    // A stored integer rule supplies min, max and step; without one, the measured
                    // min and max shown by SetBasicInfo are used and the step stays empty.
                    if (csi.Asr != null)
                    {
                        if (csi.Asr.SAIntInfo != null)
                        {
                            mins = csi.Asr.SAIntInfo.SortMinValue;
                            maxs = csi.Asr.SAIntInfo.SortMaxValue;
                            steps = csi.Asr.SAIntInfo.SortStep;
                            seikidesc = csi.Asr.SAIntInfo.DefType;
                            sortcode = csi.Asr.SAIntInfo.SortName;
                            if (seikidesc == "システム標準")
                            {
                                csistr = seikidesc + " (" + sortcode + ")";
                            } else {
                                csistr = seikidesc + " (設定時刻： " + sortcode + ")";
                            }
                        } else {
                            mins = SortCompControl.MinValueTextBox.Text;
                            maxs = SortCompControl.MaxValueTextBox.Text;
                        }
                    } else {
                        mins = SortCompControl.MinValueTextBox.Text;
                        maxs = SortCompControl.MaxValueTextBox.Text;
                    }
                    // Only the first visit sets both original and current; later visits show the
                    // user's edited range.
                    if (first)
                    {
                        sci.OriginalSortMin = mins;
                        sci.SortMin = mins;
                        sci.OriginalSortMax = maxs;
                        sci.SortMax = maxs;
                        sci.OriginalSortStep = steps;
                        sci.SortStep = steps;
                    } else {
                        mins = sci.SortMin;
                        maxs = sci.SortMax;
                        steps = sci.SortStep;
                    }

                    SortCompControl.SortMinTextBox.Text = mins;
                    SortCompControl.SortMaxTextBox.Text = maxs;
                    SortCompControl.SortStepTextBox.Text = steps;
                } else {
                    SortCompControl.SortTabControl.SelectedTab =
                        SortCompControl.SortTabControl.Tabs["OtherTab"];
                    // Columns that are neither String nor IntStrNA have nothing to edit here;
                    // eflag false disables the completion buttons below.
                    eflag = false;
                }

                // userlt設定を表示する
                if (csistr == "") { csistr = "なし"; }
                // The label shows the definition text built above, or a fixed "none" text when no
                // rule was found.
                SortCompControl.AutoSortValueLabel.Text = csistr;

                // Without sort info the completion index stays 0, so the first completion button
                // is shown as chosen.
                if (csi.Asr != null)
                {   recommendctype = csi.Asr.RecommendCompleteType;    }
                if (first)
                {
                    sci.OriginalCompleteIndex = recommendctype;
                    sci.CompleteIndex = recommendctype;
                } else {
                    recommendctype = sci.CompleteIndex;
                }
                // "[n]" is a regex character class matched against each button's index, and toggle
                // is on, so only button n is pushed and the rest are released. For example, a
                // recommended type of 2 gives "[2]", which pushes button 2 alone.
                SetToolBarButtonBoolProp(
                    SortCompControl.CompleteToolBar, "[" + recommendctype.ToString() + "]",
                    "Pushed");

                // 2014/12/10 add
                // @20050214 - Stringで有効状態の場合は、変更しない
                if ((dt != "String") || (this.SortEnableMode))
                {
                    // "\d" matches every index, so all completion buttons get Enabled set to
                    // eflag. The step is skipped for String columns in disabled mode, so that the
                    // disabling done by SortEnableMode is not undone.
                    this.SetToolBarButtonBoolProp(
                        SortCompControl.CompleteToolBar, @"\d",
                        "Enabled", eflag, false);
                }
            } finally {
                //ユーザー配置情報
                index_changing = false;
                // The flag is cleared before UpdateCheck, because UpdateCheck returns at once
                // while the flag is set.
                Cursor.Current = csr;
                this.UpdateCheck(); 
            }
        }//SCSumupListBox_SelectedIndexChanged(object sender, System.EventArgs e)

        /// <summary>
        /// 埋め合わせツールバーのクリックイベント
        /// </summary>
        private void CompleteToolBar_ButtonClick(
            object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
        {
            // The clicked button is pushed and the others released, like radio buttons, even
            // during loading. Its index becomes CompleteIndex, which UpdateButton_Click later uses
            // to index completeRanges.
            int i = SortCompControl.CompleteToolBar.Buttons.IndexOf(e.Button);
            SetToolBarButtonBoolProp(
                SortCompControl.CompleteToolBar, "[" + i.ToString() + "]",
                "Pushed");
            // Only user clicks are written to the entry; clicks during loading change just the
            // pushed state.
            if (this.index_changing) { return; }
            int sumi = SortCompControl.SumupListBox.SelectedIndex;
            SortCompInfo sci = (SortCompInfo)scih[sumi];
            if ((sci != null) && (sci.ColName != ""))
            {
                sci.CompleteIndex = i;
            }
            this.UpdateCheck();
        }//CompleteToolBar_ButtonClick(
        // 2019/09/09 upd
        /// <summary>
        /// 文字列で使えるボタンの動作.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void StringSortToolBar_ButtonClick(
            object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
        {
            // The button position picks the action: 0 sorts as text, 1 by length, 2 by recommended
            // frequency and 3 reverses. Any other index changes nothing but still refreshes the
            // buttons.
            int i = SortCompControl.StringSortToolBar.Buttons.IndexOf(e.Button);
            if (i == 0)
            {
                this.SortByString();
            } else if (i == 1)
            {
                this.SortByLength();
            } else if (i == 2)
            {
                this.SortByMuchOrder();
            } else if (i == 3)
            {
                this.ReverseAttr();
            }
            UpdateCheck();
        }//StringSortToolBar_ButtonClick(object sender, System.EventArgs e)

        /// <summary>
        /// 属性文字列のアルファベット順配置
        /// </summary>
        /// <param name="sa">文字列配列.</param>
        private void SortArray(string[] sa)
        {
            // Sorts in place with the default string comparer, which is culture-sensitive.
            System.Array.Sort(sa);
        }//SortArray(string[] sa)

        /// <summary>
        /// 属性文字列の逆順
        /// </summary>
        /// <param name="sa">文字列配列.</param>
        private void ReverseArray(string[] sa)
        {
            System.Array.Reverse(sa);
        }//ReverseArray(string[] sa)




        /// <summary>
        /// 属性文字列の長さ順比較(同じ長さなら文字列順)
        /// </summary>
        /// <param name="x">文字列.</param>
        /// <param name="y">文字列.</param>
        public int Compare(object x, object y)
        {
            // Shorter strings come first, and strings of equal length fall back to string.Compare.
            // For example, "ab", "c" and "aa" sort to "c", "aa", "ab". Both arguments must be
            // strings, or the casts throw.
            string xs = (string)x;
            string ys = (string)y;
            if (xs.Length == ys.Length)
            {
                return string.Compare(xs, ys);
            }
            // The sign of the length difference gives the order; the size of the difference does
            // not matter to Array.Sort.
            return xs.Length - ys.Length;
        }


        /// <summary>
        /// 属性文字列の長さ順配置
        /// </summary>
        /// <param name="sa">文字列配列.</param>
        private void SortLengthArray(string[] sa)
        {
            System.Array.Sort(sa, this);
        }//SortLengthArray(string[] sa)
        /// <summary>
        /// 属性文字列の多い順配置
        /// </summary>
        /// <param name="sa">文字列配列.</param>
        private void SortMuchOrderArray(string[] sa)
        {
            // Without loaded sort info the array is left unchanged.
            if (this.currentcsi == null) { return; }
            // 推奨m回おりものを分割し, マッチすると前グラスに持ってくる.
            // 該当しないものは全体の後ろに持ってくる.
            string rec = currentcsi.MuchOrderRecommends;
            // The recommended order is one comma-separated string, split the same way as the
            // attribute text.
            string[] recs = rec.Split(',');

            int reci = 0;
            int saj = 0;
            int reclength = 0;
            int saLength = 0;
            reclength = recs.Length;
            saLength = sa.Length;

            string recToken = "";
            string saToken = "";
            
            ArrayList recStored = new ArrayList();
            Hashtable recstoredh = new Hashtable();
            
            // The outer loop walks the recommendation in order and appends every matching element,
            // so recommended values come first in recommendation order. Elements missing from the
            // recommendation are then appended in their current order. For example, a
            // recommendation of "b,c,x" and values [a,b,c] give [b,c,a].
            for (reci = 0; reci < reclength; reci++)
            {
                recToken = recs[reci];
                for (saj = 0; saj < saLength; saj++)
                {
                    saToken = sa[saj];
                    if (recToken == saToken)
                    {
                        recStored.Add(recToken);
                        recstoredh[recToken] = recToken;
                    }
                }
            }
            for (saj = 0; saj < saLength; saj++)
            {
                saToken = sa[saj];
                if (recstoredh.ContainsKey(saToken) == false)
                {
                    recStored.Add(saToken);
                }
            }
            // When the rebuilt list is not the same length as the input, the array is left
            // unchanged. For example, a recommendation of "b,b" with values [b,a] collects b, b
            // and a, which is three items for two slots.
            if (recStored.Count != saLength) { return; }
            for (saj = 0; saj < saLength; saj++)
            {
                sa[saj] = (string)recStored[saj];
            }
        }//SortMuchOrderArray(string[] sa)




        /// <summary>
        /// Each operation reorders the array it is given in place; ModifyAttr supplies the slice to
        /// reorder and writes the result back.
        /// </summary>
        private delegate void ModifyArrayDelegate(string[] sa);
        /// <summary>
        /// 文字列ソート操作を, 文字列形式で行う.
        /// </summary>
        /// <returns></returns>
        private bool SortByString()
        {
            return
                this.ModifyAttr(new ModifyArrayDelegate(this.SortArray));
        }//SortByString()
        /// <summary>
        /// 文字列ソート操作を, 長さ形式で行う.
        /// </summary>
        /// <returns></returns>
        private bool SortByLength()
        {
            return
                this.ModifyAttr(new ModifyArrayDelegate(this.SortLengthArray));
        }//SortByLength()
        /// <summary>
        /// 文字列反転操作を行う.
        /// </summary>
        /// <returns></returns>
        private bool ReverseAttr()
        {
            return
                this.ModifyAttr(new ModifyArrayDelegate(this.ReverseArray));
        }//ReverseAttr()
        /// <summary>
        /// 文字列の有効属性値操作を行う
        /// </summary>
        /// <returns></returns>
        private bool SortByMuchOrder()
        {
            return this.ModifyAttr(new ModifyArrayDelegate(this.SortMuchOrderArray));
        }//SortByMuchOrder()
        /// <summary>
        /// 属性文字列の修正
        /// </summary>
        /// <param name="mad">修正のデリゲート.</param>
        /// <returns>修正に関しての状態.</returns>
        private bool ModifyAttr(ModifyArrayDelegate mad)
        {
            int[] seli = null;
            //現在の属性値配列の取得
            string attrs = this.SortCompControl.AttrTextBox1.Text;
            // With fewer than two comma-separated values there is nothing to reorder, so false is
            // returned and the text is left alone.
            string[] sa = attrs.Split(',');
            if (sa.Length <= 1)
            {
                //ソートする必要なし
                return false;
            }
            //再配置する属性値変数の取得.
            string asort = this.SortCompControl.AttrTextBox1.Text;
            // When text is selected, the helper returns just the selected values and sets seli;
            // the copy loop below treats seli as the first and last positions, inclusive, of that
            // slice in the full list.
            if (this.SortCompControl.AttrTextBox1.SelectionLength > 0)
            {
                asort = this.AMController.CutText(out seli);
            }
            string[] sasort = asort.Split(',');
            if (sasort.Length <= 1)
            {
                //ソートする必要なし
                return false;
            }
            // Without a selection the slice is the whole list, from position 0 to the last.
            if (seli == null)
            {   seli = new int[] { 0, sa.Length - 1 };
            }
            // The delegate reorders only the slice; values outside it keep their positions.
            mad(sasort);
            //再配置した属性値をコピー
            int si = 0;
            int sl = sa.Length;
            // Slice positions are mapped back by offset. For example, with "d,c,b,a" and a
            // selection giving seli {1,2} and slice [c,b], an alphabetical sort makes the slice
            // [b,c], and the result is "d,b,c,a".
            for (si = 0; si < sl; si++)
            {
                if (seli[0] <= si && si <= seli[1])
                {
                    sa[si] = sasort[si - seli[0]];
                }
            }
            asort = string.Join(",", sa);
            // When the order does not change, false is returned and the text box is not rewritten,
            // so no change event fires.
            if (asort == attrs)
            {
                //全く値の並びが変化せず， ソートするまでもない
                return false;
            }
            // 値の並びを修正し， 表示を修正.
            this.SortCompControl.AttrTextBox1.Text = asort;
            int sumi = SortCompControl.SumupListBox.SelectedIndex;
            SortCompInfo sci = (SortCompInfo)scih[sumi];
            // The entry is updated directly as well, so the new order is recorded whatever the
            // text-change handlers did.
            sci.AttrText = SortCompControl.AttrTextBox1.Text;
            this.UpdateCheck();
            return true;
        }//ModifyAttr(ModifyArrayDelegate mad)
        /// <summary>
        /// 属性値表示textboxが変更されたときのハンドラ.
        /// </summary>
        /// <param name="sender">Objectパラメータ.</param>
        /// <param name="e">EventArgsパラメータ.</param>
        private void AttrChanged(object sender, System.EventArgs e)
        {
            // The entry is updated even during loading, but the buttons are refreshed only for
            // user edits.
            int sumi = SortCompControl.SumupListBox.SelectedIndex;
            SortCompInfo sci = (SortCompInfo)scih[sumi];
            if (sci != null)
            {
                sci.AttrText = SortCompControl.AttrTextBox1.Text;
            }
            if (this.index_changing == false)
            {
                this.UpdateCheck();
            }
        }//AttrChanged(object sender, System.EventArgs e)


        //↓措置
        private void AttrTextBox1_TextChanged(object sender, System.EventArgs e)
        {
            // Typed edits are copied into the current entry; values set during loading are
            // ignored.
            if (this.index_changing) { return; }
            int sumi = SortCompControl.SumupListBox.SelectedIndex;
            SortCompInfo sci = (SortCompInfo)scih[sumi];
            if (sci != null)
            {
                sci.AttrText = SortCompControl.AttrTextBox1.Text;
            }
            this.UpdateCheck();
        }
        //↓措置
        private void SortTextBox_TextChanged(object sender, System.EventArgs e)
        {
            if (this.index_changing) { return; }
            // The sender shows which field changed, and the matching field in the entry is
            // updated.
            TextBox tb = (TextBox)sender;
            int sumi = SortCompControl.SumupListBox.SelectedIndex;
            SortCompInfo sci = (SortCompInfo)scih[sumi];
            if (sci == null) { return; }
            if (tb == SortCompControl.SortMinTextBox)
            {
                if (this.index_changing) { return; }
                sci.SortMin = SortCompControl.SortMinTextBox.Text;
            } else if (tb == SortCompControl.SortMaxTextBox)
            {
                if (this.index_changing) { return; }
                sci.SortMax = SortCompControl.SortMaxTextBox.Text;
            } else if (tb == SortCompControl.SortStepTextBox)
            {
                if (this.index_changing) { return; }
                sci.SortStep = SortCompControl.SortStepTextBox.Text;
            }
            this.UpdateCheck();
        }
        private void KeyPressInt(object sender, KeyPressEventArgs e)
        {
            // Only '0' to '9' and backspace get through; any other key is marked Handled, so the
            // text box does not insert it.
            TextBox tb = (TextBox)sender;
            // 0～9以外の文字は入力できないようにする
            if (e.KeyChar < '0' || '9' < e.KeyChar)
            {
                // BackSpace以外は、Handledをtrueにして、キー入力された文字を無視する
                if (e.KeyChar != '\b')
                {
                    e.Handled = true;
                }
            }
        }
        /// <summary>
        ///  属性値のUndo
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void UndoButton_Click(object sender, System.EventArgs e)
        {
            // Undo applies only to a loaded entry; with no pending change it only refreshes the
            // buttons.
            int sumi = SortCompControl.SumupListBox.SelectedIndex;
            SortCompInfo sci = (SortCompInfo)scih[sumi];
            if ((sci != null) && (sci.ColName != ""))
            {
                if (sci.IsChanged())
                {
                    // The current values are reset to the originals, and the selection handler
                    // runs again. The entry already exists, so the handler shows these restored
                    // values in the controls.
                    sci.CompleteIndex = sci.OriginalCompleteIndex;
                    sci.AttrText = sci.OriginalAttrText;
                    sci.SortMin = sci.OriginalSortMin;
                    sci.SortMax = sci.OriginalSortMax;
                    sci.SortMin = sci.OriginalSortMin;
                    sci.SortMax = sci.OriginalSortMax;
                    sci.SortEnable = sci.OriginalSortEnable;
                    sci.SortStep = sci.OriginalSortStep;
                    SCSumupListBox_SelectedIndexChanged(
                                SortCompControl.SumupListBox, new EventArgs());
                } else {
                    UpdateCheck();
                }
            }
        }//UndoButton_Click(object sender, System.EventArgs e)
        /// <summary>
        /// 更新できる属性値かの判定
        /// </summary>
        /// <param name="sumi"></param>
        /// <param name="attrs"></param>
        /// <param name="errmsg"></param>
        /// <param name="warnmsg"></param>
        /// <returns></returns>
        private bool IsStringUpdatable(
            int sumi, string attrs, out string errmsg, out string warnmsg)
        {
            errmsg = "";
            warnmsg = "";

            // The list must have at least two values, none empty and none repeated. For example,
            // "a,,b" fails on the empty value, and "a,b,a" fails on the repeated "a".
            string[] sas = attrs.Split(',');
            int i = 0;
            int n = sas.Length;
            Hashtable h = new Hashtable();
            string a = "";

            if (n <= 1)
            {
                errmsg = "属性値は2つ以上設定してください。";
                return false;
            }
            for (i = 0; i < n; i++)
            {   a = sas[i];
                if (a == "")
                {   errmsg = "属性値に空文字があります。";
                    return false;
                }
                if (h.ContainsKey(a))
                {   errmsg = "属性値: " + a + " は複数個あります。";
                    return false;
                }
                h[a] = a;
            }
            // The recorded values for the column are sorted, joined and handed to the sorter
            // together with the user's list; index 6 of its result is read as a count. A parse
            // failure keeps the count at 0, and the method returns true once the three checks
            // above pass.
            a = (string)this.existh[sumi];
            string[] sar = a.Split(',');
            Array.Sort(sar);
            a = string.Join(",", sar);
            string[] ret = null;
            int missingCount = 0;
            string missingCountText = "";
            if (a != null)
            {   VMSToolLib.Cmd.AttrSorter sorter = new VMSToolLib.Cmd.AttrSorter();
                ret = sorter.SortAttr(a, attrs);
                // 2007-03-14:ミスを直す=====================
                if (ret != null)
                {   missingCountText = ret[6];
                    try
                    {   missingCount = int.Parse(missingCountText);
                    } catch (Exception ex_dummy1)
                    {}
                }
            }
            return true;
        }
        /// <summary>
        /// 最大値最小値が正常か判定
        /// </summary>
        /// <param name="maxs"></param>
        /// <param name="mins"></param>
        /// <param name="errmsg"></param>
        /// <returns></returns>
        private bool IsIntStringUpdatable(
            string maxs, string mins, string emaxs, string emins, out string errmsg)
        {
            // Max and min must be non-empty integers with max at least min, and the range must
            // still cover the measured range. Arguments come max first, then min.
            errmsg = "";

            int max = 0;
            int min = 0;
            int emax = 0;
            int emin = 0;

            if (maxs == "")
            {
                errmsg = "最大値を設定してください。";
                return false;
            }
            if (mins == "")
            {
                errmsg = "最小値を設定してください。";
                return false;
            }
            try
            {
                max = int.Parse(maxs);
            } catch (Exception e)
            {
                errmsg = "最大値に数値を設定してください。";
                return false;
            }
            try
            {
                min = int.Parse(mins);
            } catch (Exception e)
            {
                errmsg = "最小値に数値を設定してください。";
                return false;
            }
            if (max < min)
            {
                errmsg = "最大値が最小値より小さくなっています。";
                return false;
            }
            // When a measured value does not parse, the user's own value takes its place, so that
            // side of the coverage check always passes.
            try
            {
                emax = int.Parse(emaxs);
            } catch (Exception e)
            {
                emax = max;
            }
            try
            {
                emin = int.Parse(emins);
            } catch (Exception e)
            {
                emin = min;
            }
            // For example, with measured values 3 to 40, a user range of 5 to 50 fails because 5
            // is above 3, while 0 to 50 passes.
            if (min > emin || emax > max)
            {
                errmsg = "実測値の範囲よりも狭くなっています。";
                return false;
            }
            return true;
        }
        /// <summary>
        /// 属性値の更新
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void UpdateButton_Click(object sender, System.EventArgs e)
        {
            int sumi = SortCompControl.SumupListBox.SelectedIndex;
            SortCompInfo sci = (SortCompInfo)scih[sumi];
            // A loaded entry with no pending change only reports that there is nothing to update.
            if ((sci != null) && (sci.ColName != "") && (sci.IsChanged() == false))
            {
                UpdateCheck();
                MessageBox.Show(
                    "更新箇所はありません。", this.dlgtitle,
                    MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }
            VMSToolLib.Param.ColumnInfo ci = m_vtc.AnaDataColumns[sumi];
            string dt = ci.VMSUtilType;
            VMSToolLib.Param.SortAttrInfo sai = null;
            VMSToolLib.Param.SortAttrIntInfo sainti = null;

            // CompleteIndex picks from these by position, in the same order as the five completion
            // buttons and their tooltips: 0 Exists, 1 Range, 2 ALL, 3 LeftRange, 4 RightRange.
            string[] completeRanges = new string[] { "Exists", "Range", "ALL", "LeftRange", "RightRange" };

            string msg = "";
            string warnmsg = "";
            bool update = false;
            DialogResult ret = DialogResult.Cancel;

            if (dt == "String")
            {
                if (this.IsStringUpdatable(sumi, sci.AttrText, out msg, out warnmsg) == false)
                {
                    MessageBox.Show(msg, this.dlgtitle,
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                } else {
                    if (warnmsg == "")
                    {   ret = MessageBox.Show("更新しますか？", this.dlgtitle,
                        MessageBoxButtons.OKCancel, MessageBoxIcon.Information);
                    } else {
                        ret = MessageBox.Show(warnmsg, this.dlgtitle,
                        MessageBoxButtons.OKCancel, MessageBoxIcon.Information);
                    }
                    // Either OK or Yes counts as agreement; any other result stops the update.
                    if ((ret == DialogResult.OK) || (ret == DialogResult.Yes))
                    {   update = true;   }
                }
                if (update == false)
                {   return;   }
                sai = new SortAttrInfo();
                sai.DefType = "ユーザー設定";
                // The current time and machine name, joined with "@", become the sort name; the
                // selection handler shows it later after a set-time label.
                sai.SortName = DateTime.Now.ToString() + "@" + System.Environment.MachineName;
                // The comma-separated list is stored as pipe-separated. For example, "c,a,b"
                // becomes "c|a|b".
                sai.SortExpect =
                    string.Join("|", sci.AttrText.Split(','));
                sai.SortCompleteRange = completeRanges[sci.CompleteIndex];
                // make_graph is set only when the updated column is among the current column's
                // pickup indices, which tells the caller to redraw.
                if (
                    System.Array.IndexOf(
                    this.currentColumn.PickupIndices, sumi) >= 0)
                {
                    this.make_graph = true;
                }
                bool enableflag = this.SortCompControl.SortEnableCheckBox.Checked;
                // The checkbox state is passed as "1" or "0", the same encoding UserSortEnable
                // uses when a column is loaded.
                m_vtc.UpdateSortComp(sumi, sai, ((enableflag == true) ? "1" : "0"));
                // Removing the entry makes the reload below treat the column as a first visit, so
                // the committed values become the new originals and the item is no longer drawn as
                // changed.
                this.scih.Remove(sumi);
                this.SCSumupListBox_SelectedIndexChanged(
                    SortCompControl.SumupListBox, new EventArgs());
            } else if (dt == "IntStrNA") {
                if (this.IsIntStringUpdatable(sci.SortMax, sci.SortMin,
                    ci.MaxValue, ci.MinValue,
                    out msg) == false)
                { 
                    MessageBox.Show(msg, this.dlgtitle,
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                } else {
                    ret = MessageBox.Show("更新しますか？", this.dlgtitle,
                        MessageBoxButtons.OKCancel, MessageBoxIcon.Information);
                    if ((ret == DialogResult.OK) || (ret == DialogResult.Yes))
                    {   update = true;   }
                }
                if (update == false)
                {   return;   }
                // The integer rule takes prefix and suffix from the text boxes, takes the range
                // and step from the entry, and always uses format "0".
                sainti = new SortAttrIntInfo();
                sainti.DefType = "ユーザー設定";
                sainti.SortName = DateTime.Now.ToString() + "@" + System.Environment.MachineName;
                sainti.SortPrefix = SortCompControl.PrefixTextBox.Text;
                sainti.SortSuffix = SortCompControl.SuffixTextBox.Text;
                sainti.SortMinValue = sci.SortMin;
                sainti.SortMaxValue = sci.SortMax;
                sainti.SortStep = sci.SortStep;
                sainti.SortFormat = "0";
                sainti.SortCompleteRange = completeRanges[sci.CompleteIndex];
                if (
                    System.Array.IndexOf(
                    this.currentColumn.PickupIndices, sumi) >= 0)
                {
                    this.make_graph = true;
                }
                m_vtc.UpdateSortComp(sumi, sainti);
                this.scih.Remove(sumi);
                this.SCSumupListBox_SelectedIndexChanged(
                    SortCompControl.SumupListBox, new EventArgs());
            } else {
                // Other column types have no editable settings, so an informational message is all
                // that happens.
                MessageBox.Show(
                    "更新箇所はありません。", dlgtitle,
                    MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }//UpdateButton_Click(object sender, System.EventArgs e)
        /// <summary>
        /// クローズボタン
        /// </summary>
        private void CloseButton_Click(object sender, System.EventArgs e)
        {
            DialogResult result;
            // Every entry, including ones only viewed, is checked, and j counts those whose
            // current values differ from the originals.
            System.Collections.ICollection lc = scih.Values;
            SortCompInfo[] scis = new SortCompInfo[lc.Count];
            lc.CopyTo(scis, 0);
            int i = 0;
            int n = lc.Count;
            int j = 0;
            SortCompInfo sci;
            for (i = 0; i < n; i++)
            {
                sci = scis[i];
                if (sci.IsChanged()) { j++; }
            }
            result = DialogResult.Cancel;
            bool closeit = false;
            // With pending changes the dialog closes only after an OK or Yes confirmation; with
            // none it closes at once.
            if (j > 0)
            {
                result = MessageBox.Show(
                    "更新を反映していないものがあります。\n" +
                    "このままダイアログを閉じますか？",
                    this.dlgtitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Information);
                if ((result == DialogResult.OK) || (result == DialogResult.Yes))
                {
                    closeit = true;
                }
            } else {
                closeit = true;
            }
            if (closeit)
            {
                SCDlg.Close();
            }
        }//CloseButton_Click(object sender, System.EventArgs e)

        /// <summary>
        /// 有効属性リストチェックボックスクリックイベントハンドラ
        /// </summary>
        private void SortEnable_CheckedChanged(object sender, System.EventArgs e)
        {
            // The mode is applied for every change, but the entry records "1" or "0" only when the
            // user changes it, not during loading.
            CheckBox cb = (CheckBox)sender;
            this.SortEnableMode = cb.Checked;
            int sumi = SortCompControl.SumupListBox.SelectedIndex;
            SortCompInfo sci = (SortCompInfo)scih[sumi];
            if ((sci != null) && (sci.ColName != "") && (this.index_changing == false))
            {
                sci.SortEnable = cb.Checked ? "1" : "0";
            }
            this.UpdateCheck();
        }
        /// <summary>
        /// 有効属性リストチェックモードのゲッタ、セッタ
        /// </summary>
        public bool SortEnableMode
        {
            get
            {
                // The checkbox itself holds the mode; no separate field is kept.
                return this.SortCompControl.SortEnableCheckBox.Checked;
            }
            set
            {
                // The attribute box, the checkbox and all buttons of both toolbars are enabled or
                // disabled together. Setting Checked to the value it already has does not raise
                // CheckedChanged again, so the call from the checkbox handler does not loop.
                SortCompControl.AttrTextBox1.Enabled = value;
                SortCompControl.SortEnableCheckBox.Checked = value;
                this.SetToolBarButtonBoolProp(
                    SortCompControl.StringSortToolBar, @"\d", "Enabled", value, false);
                this.SetToolBarButtonBoolProp(
                    SortCompControl.CompleteToolBar, @"\d", "Enabled", value, false);
            }
        }//SortEnableMode
        /// <summary>
        /// マッチした文字列だけ（以外だけ）操作(Enabled, Checked, Pushed, etc)
        /// </summary>
        /// <param name="tb"></param>
        /// <param name="matchstr"></param>
        /// <param name="prop"></param>
        /// <returns></returns>
        public bool SetToolBarButtonBoolProp(
            System.Windows.Forms.ToolBar tb, string matchstr, string prop)
        {
            // With b true and toggle true, matching buttons get the property set to true and all
            // others false, which gives radio-button behaviour for "Pushed".
            return this.SetToolBarButtonBoolProp(tb, matchstr, prop, true, true);
        }//SetToolBarButtonBoolProp(
        /// <summary>
        /// ボタンを部分的にPushした状態にする.
        /// </summary>
        /// <param name="id"></param>
        /// <param name="b"></param>
        public void SetToolBarButtonPartial(
            System.Windows.Forms.ToolBar tb, int id, bool b)
        {
            // The button is always pushed; b false shows it as partly pushed.
            System.Windows.Forms.ToolBarButton bt = tb.Buttons[id];
            bt.Pushed = true;
            bt.PartialPush = (! b);
        }//SetToolBarButtonPartial(int id, bool b)
        /// <summary>
        /// マッチした文字列だけ（以外だけ）操作(Enabled, Checked, Pushed, etc)
        /// </summary>
        /// <param name="tb"></param>
        /// <param name="matchstr"></param>
        /// <param name="prop"></param>
        /// <param name="b"></param>
        /// <param name="toggle"></param>
        /// <returns></returns>
        public bool SetToolBarButtonBoolProp(
            System.Windows.Forms.ToolBar tb, string matchstr, string prop,
            bool b, bool toggle)
        {
            bool result = true;
            // matchstr is a regex tested with Match against each button's decimal index, so it
            // only needs to match somewhere in the string. For example, "[2]" would match both
            // index 2 and index 12.
            Regex reg = new Regex(matchstr);
            Match ma = null;
            int i = 0;
            int n = 0;
            System.Windows.Forms.ToolBarButton bt = null;
            System.Reflection.PropertyInfo pi = null;
            Type t = null;
            try
            {
                n = tb.Buttons.Count;
                for (i = 0; i < n; i++)
                {
                    bt = tb.Buttons[i];
                    // The property is looked up once, on the first button's type; when no property
                    // has that name, false is returned before any button changes.
                    if (pi == null)
                    {
                        bt = tb.Buttons[i];
                        t = bt.GetType();
                        pi = t.GetProperty(prop);
                        if (pi == null)
                        {
                            return result = false;
                        }
                    }
                    ma = reg.Match(i.ToString());
                    if (ma.Success)
                    {
                        pi.SetValue(bt, b, null);
                    } else {
                        // Buttons that do not match get the opposite value only when toggle is
                        // set; otherwise they keep their state.
                        if (toggle) { pi.SetValue(bt, !b, null); }
                    }
                }
            }
            catch (Exception e)
            {
                // Any exception during the loop, such as a property that does not take a bool,
                // gives false, and buttons already changed keep their new values.
                result = false;
            }
            return result;
        }//SetToolBarButtonBoolProp(
        //--------------------------------------------------
        /// <summary>
        /// 集計列の再配置情報のクラス
        /// </summary>
        public class SortCompInfo
        {
            /// <summary>
            /// 更新フラグ
            /// </summary>
            /// <returns></returns>
            public bool IsChanged()
            {
                // Any difference in one of the six original and current pairs counts as a change;
                // strings are compared by value. Both indices start at -1 and both strings at
                // empty, so a new, unloaded entry is unchanged.
                if (this.OriginalCompleteIndex != this.CompleteIndex) { return true; }
                if (this.OriginalAttrText != this.AttrText) { return true; }
                if (this.OriginalSortMin != this.SortMin) { return true; }
                if (this.OriginalSortMax != this.SortMax) { return true; }
                if (this.OriginalSortEnable != this.SortEnable) { return true; }
                if (this.OriginalSortStep != this.SortStep) { return true; }
                return false;
            }
            /// <summary>
            /// 現在操作している集計列の名称
            /// </summary>
            public string ColName = "";
            /// <summary>
            /// 一つ目属性値並びの該当インデックス.
            /// </summary>
            public int OriginalCompleteIndex = -1;
            /// <summary>
            /// 二つ目属性値並びの該当インデックス.
            /// </summary>
            public int CompleteIndex = -1;
            /// <summary>
            /// 一つ目属性値並びの属性値文字列
            /// </summary>
            public string OriginalAttrText = "";
            /// <summary>
            /// 二つ目属性値並びの属性値文字列
            /// </summary>
            public string AttrText = "";
            /// <summary>
            /// 一つ目属性値MIN
            /// </summary>
            public string OriginalSortMin = "";
            /// <summary>
            /// 二つ目属性値MIN
            /// </summary>
            public string SortMin = "";
            /// <summary>
            /// 一つ目属性値MAX
            /// </summary>
            public string OriginalSortMax = "";
            /// <summary>
            /// 二つ目属性値MAX
            /// </summary>
            public string SortMax = "";
            /// <summary>
            /// 一つ目有効無効
            /// </summary>
            public string OriginalSortEnable = "";
            /// <summary>
            /// 二つ目有効無効
            /// </summary>
            public string SortEnable = "";
            /// <summary>
            /// 一つ目属性値STEP
            /// </summary>
            public string OriginalSortStep = "";
            /// <summary>
            /// 二つ目属性値STEP
            /// </summary>
            public string SortStep = "";
            /// <summary>
            /// プレーンコンストラクタ
            /// </summary>
            public SortCompInfo()
            {
            }
        }
    }//public class SortCompController2
}
