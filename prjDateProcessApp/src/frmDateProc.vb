''' <summary>
''' Holds the settings for a date-processing step over a data sheet and turns them into a script
''' that the host object runs. loadObject reads column names and type codes from the host, fills the
''' column combo boxes, applies defaults through initSetProc, and then overlays saved settings
''' through loadInfo. On OK, run validates with infoGetAndErrorCheck, saves every setting through
''' makeInfo under the keys that loadInfo reads back, reports the input columns, writes the script
''' with makeScriptFile and asks the host to execute it. fmtStrA and fmtStrB carry the chosen date
''' formats between the format buttons, loadInfo, makeInfo and makeScriptFile. loadObject must run
''' before run, because m_vmsObj, colName and colType are set only there.
''' </summary>
Public Class frmDateProc
    ''' <summary>
    ''' The host object is typed As Object, so every call on it is late-bound and resolved only at
    ''' runtime; a misspelled member fails when that line runs, not when the code compiles.
    ''' </summary>
    Private m_vmsObj As Object
    ''' <summary>
    ''' nCol and nRow are filled by getDataSheetSize in loadObject, and nCol bounds every loop over
    ''' colName and colType.
    ''' </summary>
    Dim nCol As Integer
    Dim nRow As Integer
    ''' <summary>
    ''' colName and colType are parallel arrays: slot i holds the name and type code of sheet column
    ''' i.
    ''' </summary>
    Dim colName() As String
    Dim colType() As Short
    ''' <summary>
    ''' fmtStrA is the date format of the target-time column and fmtStrB that of the reference-time
    ''' column; both start as the auto-detect text that makeScriptFile also writes when a fixed time
    ''' is used instead of a column.
    ''' </summary>
    Dim fmtStrA As String = "自動検出"
    Dim fmtStrB As String = "自動検出"

    Public Sub initSetProc()
        Dim n As Integer
        ' Each source group follows the same pattern: if its combo has candidate columns, the
        ' first one is preselected and column mode is chosen; otherwise the column option is
        ' disabled and the fixed-value option is checked.
        If ComboBox4.Items.Count > 0 Then
            ComboBox4.Text = ComboBox4.Items(0)
            RadioButton7.Checked = True
            RadioButton8.Checked = False
        Else
            RadioButton7.Checked = False
            RadioButton7.Enabled = False
            RadioButton8.Checked = True
        End If

        If ComboBox1.Items.Count > 0 Then
            ComboBox1.Text = ComboBox1.Items(0)
            RadioButton3.Checked = True
            RadioButton4.Checked = False
        Else
            RadioButton3.Checked = False
            RadioButton3.Enabled = False
            RadioButton4.Checked = True
        End If
        ' With no type-2 columns, only the column option is unchecked and disabled here, and
        ' RadioButton6 keeps whatever state it had.
        If ComboBox2.Items.Count > 0 Then
            ComboBox2.Text = ComboBox2.Items(0)
            RadioButton5.Checked = True
            RadioButton6.Checked = False
        Else
            RadioButton5.Checked = False
            RadioButton5.Enabled = False
        End If
        ' The weekday-name box starts with its first entry but disabled, because it only applies
        ' while item 12 of CheckedListBox1 is checked.
        ComboBox3.Text = ComboBox3.Items(0)
        ComboBox3.Enabled = False

        ' ClearSelected only removes the highlight; check marks are cleared by the loop that
        ' follows.
        CheckedListBox1.ClearSelected()
        CheckedListBox2.ClearSelected()
        CheckedListBox3.ClearSelected()
        ' A failed loadInfo may have checked saved items already, so the defaults uncheck them all.
        For Each clb As CheckedListBox In New CheckedListBox() {CheckedListBox1, CheckedListBox2, CheckedListBox3}
            For n = 0 To clb.Items.Count - 1
                clb.SetItemChecked(n, False)
            Next
        Next
        Label2.Text = "（日付形式＝自動検出）"
        Label3.Text = "（日付形式＝自動検出）"
        TabControl1.TabIndex = 1
        ' RadioButton1 is the default period direction, under which makeScriptFile passes the
        ' target time before the reference time.
        RadioButton1.Checked = True
        CheckBox1.Checked = False
    End Sub

    Public Function loadObject(vmsObj As Object) As Boolean
        '-----------------------------------------------
        ' 機能   : データを読み込む
        ' 返り値 : True(正常）、False(異常)
        '-----------------------------------------------
        'データ元情報（データサイズ）取得
        m_vmsObj = vmsObj
        Dim i As Integer
        Try
            i = 0
            ' Only sheet index 0 is queried. nCol and nRow must come back filled from this call,
            ' because the arrays below are sized from nCol.
            If vmsObj.getDataSheetSize(i, nCol, nRow) = False Then
                MsgBox("loadObject getDataSheetSize1 error")
                Return False
            End If

            ' ReDim with nCol gives slots 0 to nCol, one more than the loops use; for example, 5
            ' columns give 6 slots, of which indexes 0 to 4 are read.
            ReDim colName(nCol)
            ReDim colType(nCol)
            If vmsObj.getDataSheetInfo(i, nRow, nCol, colName, colType) = False Then
                MsgBox("loadObject DS-Info1 error")
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

        ComboBox4.Items.Clear()
        ' Type codes 1 and 2 both qualify as candidate date columns, while only code 2 qualifies
        ' for the offset column below.
        For i = 0 To nCol - 1
            If colType(i) = 1 Or colType(i) = 2 Then
                ComboBox4.Items.Add(colName(i))
            End If
        Next
        ' Without any candidate date column, the other combos and the settings are left untouched
        ' and the function falls through with its default return value of False.
        If ComboBox4.Items.Count = 0 Then
            MsgBox("日付処理：対象日付列が存在しません")
        Else
            ComboBox1.Items.Clear()
            For i = 0 To nCol - 1
                If colType(i) = 1 Or colType(i) = 2 Then
                    ComboBox1.Items.Add(colName(i))
                End If
            Next
            ComboBox2.Items.Clear()
            For i = 0 To nCol - 1
                If colType(i) = 2 Then
                    ComboBox2.Items.Add(colName(i))
                End If
            Next

            ' Defaults are applied first so that loadInfo only has to override what was saved; if
            ' loadInfo stops at a missing key, the form is reset to the same defaults rather than
            ' left half loaded.
            initSetProc()
            If loadInfo() = False Then
                initSetProc()
            End If
            loadObject = True
        End If
    End Function

    Public Function run() As Boolean
        '-----------------------------------------------
        ' 機能   : 処理実行
        ' 返り値 : True(変更あり）、False(変更なし)
        '-----------------------------------------------

        Dim bRtn As Boolean

        Dim ans As Boolean
        bRtn = False

        ' Validation comes first, so nothing is written to the host and no script is produced
        ' while the input is invalid.
        ans = infoGetAndErrorCheck()
        If ans = False Then
            Return False
        End If

        ' The settings are stored before the script runs, so they are kept even if the run later
        ' fails.
        makeInfo()

        Dim infoMsg() As String
        ReDim infoMsg(1)

        Dim nMsg As Integer = 1
        infoMsg(0) = ""
        ' Each source group adds its column's name and type code only when column mode is chosen
        ' and its output list has a check. For example, target column A of type 1 plus offset
        ' column B of type 2 gives "input=A,1,B,2".
        If Trim(ComboBox4.Text) <> "" And RadioButton7.Checked And checkedItemNum(CheckedListBox1) > 0 Then
            ' The column's position in colName is used to look up its type code in colType.
            Dim index As Long = searchIndex(colName, ComboBox4.Text)
            If infoMsg(0) = "" Then
                infoMsg(0) = "input=" & colName(index) & "," & colType(index)
            Else
                infoMsg(0) = infoMsg(0) & "," & colName(index) & "," & colType(index)
            End If
        End If

        If Trim(ComboBox1.Text) <> "" And RadioButton3.Checked And checkedItemNum(CheckedListBox2) > 0 Then
            Dim index As Long = searchIndex(colName, ComboBox1.Text)
            If infoMsg(0) = "" Then
                infoMsg(0) = "input=" & colName(index) & "," & colType(index)
            Else
                infoMsg(0) = infoMsg(0) & "," & colName(index) & "," & colType(index)
            End If
        End If
        If Trim(ComboBox2.Text) <> "" And RadioButton5.Checked And checkedItemNum(CheckedListBox3) > 0 Then
            Dim index As Long = searchIndex(colName, ComboBox2.Text)
            If infoMsg(0) = "" Then
                infoMsg(0) = "input=" & colName(index) & "," & colType(index)
            Else
                infoMsg(0) = infoMsg(0) & "," & colName(index) & "," & colType(index)
            End If
        End If
        ' When no column is reported, the message is still sent, as the bare "input=".
        If infoMsg(0) = "" Then
            infoMsg(0) = "input="
        End If

        ' The input-column message is handed to the host before the script is produced.
        m_vmsObj.writeInfoMsgClose(nMsg, infoMsg)

        'スクリプトファイル生成
        Dim scriptFile As String
        ' The host supplies the temporary path that makeScriptFile writes and runScript then
        ' reads.
        scriptFile = m_vmsObj.getOneTempFile()
        makeScriptFile(scriptFile)

        'スクリプト実行
        Try

            ' The result of runScript becomes run's return value; an exception leaves bRtn False
            ' and prints an abnormal-end message instead.
            bRtn = m_vmsObj.runScript(scriptFile)

            If bRtn = False Then
                m_vmsObj.printMsgToVMS(m_vmsObj.myCaptionName & ": 実行に失敗しました")
            End If

        Catch ex As Exception
            m_vmsObj.printMsgToVMS(m_vmsObj.myCaptionName & ": 異常終了")
        End Try

        Return bRtn
        '-----------------------------------------------
    End Function

    ''' <summary>
    ''' Writes every setting under a fixed key that loadInfo reads back in the same order, so
    ''' renaming a key here without changing it in loadInfo makes every later load fail and fall
    ''' back to defaults. The format keys are written in both branches, so a format chosen earlier
    ''' survives a switch to fixed-time mode.
    ''' </summary>
    Public Function makeInfo() As Boolean
        Dim i As Integer

        Dim ss As String = ""
        If RadioButton7.Checked Then
            m_vmsObj.writeInfoMsg("対象時刻.列指定", ComboBox4.Text)
            m_vmsObj.writeInfoMsg("対象時刻.列指定.形式", fmtStrA)
            m_vmsObj.writeInfoMsg("対象時刻.時刻指定", "")
        Else
            m_vmsObj.writeInfoMsg("対象時刻.列指定", "")
            m_vmsObj.writeInfoMsg("対象時刻.列指定.形式", fmtStrA)
            ' The fixed time is stored as text in the picker's own CustomFormat, and loadInfo
            ' assigns it back through the picker's Text property.
            m_vmsObj.writeInfoMsg("対象時刻.時刻指定", DateTimePicker3.Value.ToString(DateTimePicker3.CustomFormat))
        End If
        If RadioButton3.Checked Then
            m_vmsObj.writeInfoMsg("期間計算.基準時刻.列指定", ComboBox1.Text)

            m_vmsObj.writeInfoMsg("期間計算.列指定.形式", fmtStrB)
            m_vmsObj.writeInfoMsg("期間計算.基準時刻.時刻指定", "")
        Else
            m_vmsObj.writeInfoMsg("期間計算.基準時刻.列指定", "")
            m_vmsObj.writeInfoMsg("期間計算.列指定.形式", fmtStrB)
            m_vmsObj.writeInfoMsg("期間計算.基準時刻.時刻指定", DateTimePicker2.Value.ToString(DateTimePicker2.CustomFormat))
        End If
        If RadioButton5.Checked Then
            m_vmsObj.writeInfoMsg("オフセット日付.オフセット指定.列指定", ComboBox2.Text)
            m_vmsObj.writeInfoMsg("オフセット日付.オフセット指定.オフセット", "")
        Else
            m_vmsObj.writeInfoMsg("オフセット日付.オフセット指定.列指定", "")
            m_vmsObj.writeInfoMsg("オフセット日付.オフセット指定.オフセット", TextBox1.Text)
        End If

        ' Checked items are joined with commas; for example, checked a and b give "a,b". loadInfo
        ' splits on commas, so an item whose text contains a comma would not match on reload.
        ss = ""
        For i = 0 To CheckedListBox1.CheckedItems.Count - 1 Step 1
            If ss = "" Then
                ss = CheckedListBox1.CheckedItems(i)
            Else
                ss = ss & "," & CheckedListBox1.CheckedItems(i)
            End If
        Next
        m_vmsObj.writeInfoMsg("基本出力項目", ss)
        m_vmsObj.writeInfoMsg("曜日名", ComboBox3.Text)


        ss = ""
        For i = 0 To CheckedListBox1.CheckedItems.Count - 1 Step 1
            If ss = "" Then
                ss = CheckedListBox1.CheckedItems(i).ToString
            Else
                ss = ss & "," & CheckedListBox1.CheckedItems(i).ToString
            End If
        Next
        ' Booleans are stored as the text "True" or "False", which loadInfo converts back with
        ' CType.
        If RadioButton1.Checked = True Then
            m_vmsObj.writeInfoMsg("期間計算.基準時刻から", "True")
        Else
            m_vmsObj.writeInfoMsg("期間計算.基準時刻から", "False")
        End If


        ss = ""
        For i = 0 To CheckedListBox2.CheckedItems.Count - 1 Step 1
            If ss = "" Then
                ss = CheckedListBox2.CheckedItems(i).ToString
            Else
                ss = ss & "," & CheckedListBox2.CheckedItems(i).ToString
            End If
        Next
        m_vmsObj.writeInfoMsg("期間計算.出力単位", ss)

        ss = ""
        For i = 0 To CheckedListBox3.CheckedItems.Count - 1 Step 1
            If ss = "" Then
                ss = CheckedListBox3.CheckedItems(i).ToString
            Else
                ss = ss & "," & CheckedListBox3.CheckedItems(i).ToString
            End If
        Next
        m_vmsObj.writeInfoMsg("オフセット.出力単位", ss)

        If CheckBox1.Checked = True Then
            m_vmsObj.writeInfoMsg("元データ出力", "True")
        Else
            m_vmsObj.writeInfoMsg("元データ出力", "False")
        End If

        ' Always returns True; a failure in a host call can only show up as an exception.
        makeInfo = True
    End Function

    ''' <summary>
    ''' Reads the keys in the order makeInfo writes them. The first key that the host cannot read
    ''' stops the load and returns False, leaving the settings applied so far in place.
    ''' </summary>
    Public Function loadInfo() As Boolean
        Dim i As Integer
        Dim n As Integer

        Dim ss As String = ""
        Dim key As String = ""
        key = "対象時刻.列指定"
        If m_vmsObj.readInfoMsg(key, ss) = False Then
            loadInfo = False
            Exit Function
        End If
        ' An empty column value means fixed-time mode was saved. Unchecking alone does not check
        ' the other option; the time key read next checks RadioButton8, because makeInfo fills
        ' exactly one of the two keys.
        If Trim(ss) = "" Then
            RadioButton7.Checked = False
        Else
            RadioButton7.Checked = True
            ComboBox4.Text = ss
        End If

        key = "対象時刻.列指定.形式"
        If m_vmsObj.readInfoMsg(key, ss) = False Then
            loadInfo = False
            Exit Function
        End If
        ' The saved format replaces the default, and the label shows it.
        fmtStrA = Trim(ss)
        Label2.Text = "（日付形式＝" & Trim(fmtStrA) & "）"

        key = "対象時刻.時刻指定"
        If m_vmsObj.readInfoMsg(key, ss) = False Then
            loadInfo = False
            Exit Function
        End If
        If Trim(ss) = "" Then
            RadioButton8.Checked = False
        Else
            RadioButton8.Checked = True
            ' The picker parses the saved text; this relies on it matching the CustomFormat used
            ' by makeInfo.
            DateTimePicker3.Text = ss
        End If

        key = "期間計算.基準時刻.列指定"
        If m_vmsObj.readInfoMsg(key, ss) = False Then
            loadInfo = False
            Exit Function
        End If
        If Trim(ss) = "" Then
            RadioButton3.Checked = False
        Else
            RadioButton3.Checked = True
            ComboBox1.Text = ss
        End If

        key = "期間計算.列指定.形式"
        If m_vmsObj.readInfoMsg(key, ss) = False Then
            loadInfo = False
            Exit Function
        End If
        fmtStrB = Trim(ss)
        Label3.Text = "（日付形式＝" & Trim(fmtStrB) & "）"

        key = "期間計算.基準時刻.時刻指定"
        If m_vmsObj.readInfoMsg(key, ss) = False Then
            loadInfo = False
            Exit Function
        End If
        If Trim(ss) = "" Then
            RadioButton4.Checked = False
        Else
            RadioButton4.Checked = True
            DateTimePicker2.Text = ss
        End If
        ' RadioButton9 is checked first; if neither offset key holds a value it stays checked, and
        ' Button1_Click then treats the offset as unspecified and clears its inputs.
        RadioButton9.Checked = True
        key = "オフセット日付.オフセット指定.列指定"
        If m_vmsObj.readInfoMsg(key, ss) = False Then
            loadInfo = False
            Exit Function
        End If
        If Trim(ss) = "" Then
            RadioButton5.Checked = False
        Else
            RadioButton5.Checked = True
            ComboBox2.Text = ss
        End If

        key = "オフセット日付.オフセット指定.オフセット"
        If m_vmsObj.readInfoMsg(key, ss) = False Then
            loadInfo = False
            Exit Function
        End If
        If Trim(ss) = "" Then
            RadioButton6.Checked = False
        Else
            RadioButton6.Checked = True
            TextBox1.Text = ss
        End If

        key = "基本出力項目"
        If m_vmsObj.readInfoMsg(key, ss) = False Then
            loadInfo = False
            Exit Function
        End If
        If Trim(ss) <> "" Then
            ' Each saved name is matched by exact text against the list items and checked; names
            ' that no longer appear in the list are ignored.
            Dim items() As String = Split(ss, ",")
            For i = 0 To UBound(items)
                CheckedListBox1.ClearSelected()
                For n = 0 To CheckedListBox1.Items.Count - 1 Step 1
                    If CheckedListBox1.Items(n) = items(i) Then
                        CheckedListBox1.SetItemChecked(n, True)
                    End If
                Next
            Next
        End If

        key = "曜日名"
        If m_vmsObj.readInfoMsg(key, ss) = False Then
            loadInfo = False
            Exit Function
        End If
        ' The weekday-name text is restored even when item 12 is unchecked, but the box is enabled
        ' only if item 12 ends up checked.
        ComboBox3.Text = ss
        ' Index 12 is the "曜日" entry in CheckedListBox1's item list. Reordering that list changes
        ' which item enables the weekday-name box here, in makeScriptFile and in the
        ' SelectedIndexChanged and ItemCheck handlers.
        If CheckedListBox1.GetItemChecked(12) Then
            ComboBox3.Enabled = True
        Else
            ComboBox3.Enabled = False
        End If

        key = "期間計算.基準時刻から"
        If m_vmsObj.readInfoMsg(key, ss) = False Then
            loadInfo = False
            Exit Function
        End If
        ' CType turns the "True" or "False" text written by makeInfo back into a Boolean.
        If CType(ss, Boolean) Then
            RadioButton1.Checked = True
            RadioButton2.Checked = False
        Else
            RadioButton2.Checked = True
            RadioButton1.Checked = False
        End If

        key = "期間計算.出力単位"
        If m_vmsObj.readInfoMsg(key, ss) = False Then
            loadInfo = False
            Exit Function
        End If
        If Trim(ss) <> "" Then
            Dim items() As String = Split(ss, ",")
            For i = 0 To UBound(items)
                CheckedListBox2.ClearSelected()
                For n = 0 To CheckedListBox2.Items.Count - 1 Step 1
                    If CheckedListBox2.Items(n) = items(i) Then
                        CheckedListBox2.SetItemChecked(n, True)
                    End If
                Next
            Next
        End If

        key = "オフセット.出力単位"
        If m_vmsObj.readInfoMsg(key, ss) = False Then
            loadInfo = False
            Exit Function
        End If
        If Trim(ss) <> "" Then
            Dim items() As String = Split(ss, ",")
            For i = 0 To UBound(items)
                CheckedListBox3.ClearSelected()
                For n = 0 To CheckedListBox3.Items.Count - 1 Step 1
                    If CheckedListBox3.Items(n) = items(i) Then
                        CheckedListBox3.SetItemChecked(n, True)
                    End If
                Next
            Next
        End If

        key = "元データ出力"
        If m_vmsObj.readInfoMsg(key, ss) = False Then
            loadInfo = False
            Exit Function
        End If
        If CType(ss, Boolean) Then
            CheckBox1.Checked = True
        Else
            CheckBox1.Checked = False
        End If
        loadInfo = True
    End Function


    ''' <summary>
    ''' Checks run in this order: the offset value, then whether any output item is chosen, then the
    ''' weekday names. The first failure shows a message and returns False, which stops run before
    ''' anything is written.
    ''' </summary>
    Public Function infoGetAndErrorCheck() As Boolean
        '-----------------------------------------------
        ' 機能   : 設定情報のデータを取得してエラー値を返す
        ' 返り値 : True(正常値）、False(異常値)
        '-----------------------------------------------
        Dim ret As Boolean
        Dim bufStr As String
        Dim retInt As Integer

        ' The offset text is checked only in fixed-offset mode; in column mode the column supplies
        ' the offset. For example, "5" or "-3" passes, while a value asInteger reads as 0 is
        ' rejected.
        If (RadioButton6.Checked) Then
            bufStr = Trim(TextBox1.Text)
            If bufStr = "" Then
                ' The second tab is selected before each offset message, so the field in question
                ' is in view.
                TabControl1.SelectTab(1)
                MsgBox("「オフセット」が指定されていません")
                Return False
            End If
            ret = asInteger(bufStr, retInt)
            If ret = False Then
                TabControl1.SelectTab(1)
                MsgBox("「オフセット」にゼロ以外の整数を指定して下さい")
                Return False
            End If
            If retInt = 0 Then
                TabControl1.SelectTab(1)
                MsgBox("「オフセット」にゼロ以外の整数を指定して下さい")
                Return False
            End If
        End If
        ' At least one of the three output lists must have a checked item; otherwise the script
        ' would compute nothing.
        If checkedItemNum(CheckedListBox1) = 0 And checkedItemNum(CheckedListBox2) = 0 And checkedItemNum(CheckedListBox3) = 0 Then
            MsgBox("処理項目「基本出力項目」、「期間計算.出力単位」、「オフセット.オフセット単位」のいずれかを選択して下さい")
            Return False
        End If
        If (ComboBox3.Enabled) Then
            Dim weekNames() As String
            weekNames = Split(ComboBox3.Text, ",")
            ' UBound of the split array is the name count minus one, so at least eight
            ' comma-separated names are required. For example, seven names give UBound 6 and fail,
            ' while eight give 7 and pass.
            If (UBound(weekNames) < 7) Then
                MsgBox("曜日名指定は正しくありません" & UBound(weekNames))
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Counts checked items by scanning every index with GetItemChecked.
    ''' </summary>
    Public Function checkedItemNum(chkList As CheckedListBox) As Integer
        Dim cnt As Integer = 0
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            If chkList.GetItemChecked(i) Then
                cnt = cnt + 1
            End If
        Next
        checkedItemNum = cnt
    End Function


    Public Sub makeScriptFile(scriptFile As String)
        '-----------------------------------------------
        ' 機能   : スクリプトファイルを生成する
        ' 返り値 : 無し
        '-----------------------------------------------
        Dim fFileNo As Short
        Dim oneLine As String
        Dim ss As String = ""

        ' FreeFile returns an unused file number, and Output mode creates the file or truncates an
        ' existing one.
        fFileNo = FreeFile()
        FileOpen(fFileNo, scriptFile, OpenMode.Output)

        ' frmDate and frmFormat are always written first, because the period and offset statements
        ' below refer to them even when no basic item is chosen. For example, column A with the
        ' default format gives frmDate=table("A"); and frmFormat="自動検出";.
        If (RadioButton7.Checked) Then
            '対象時刻列指定
            oneLine = "frmDate=table(""" & ComboBox4.Text & """);"
            PrintLine(fFileNo, oneLine)
            oneLine = "frmFormat=""" & fmtStrA & """;"
            PrintLine(fFileNo, oneLine)
        Else
            '対象時刻時刻指定
            oneLine = "frmDate=""" & DateTimePicker3.Value.ToString(DateTimePicker3.CustomFormat) & """;"
            PrintLine(fFileNo, oneLine)
            oneLine = "frmFormat=""自動検出"";"
            PrintLine(fFileNo, oneLine)
        End If
        If (checkedItemNum(CheckedListBox1) > 0) Then
            '基本出力項目の取得
            Dim i As Integer
            ss = ""
            For i = 0 To CheckedListBox1.CheckedItems.Count - 1
                If ss = "" Then
                    ' Builds a list literal from the checked items; for example, checked a and b
                    ' give baseItem={ "a","b" };.
                    ss = "{ """ & CheckedListBox1.CheckedItems(i) & """"
                Else
                    ss = ss & ",""" & CheckedListBox1.CheckedItems(i) & """"
                End If
            Next
            ss = ss & " };"
            oneLine = "baseItem=" & ss
            PrintLine(fFileNo, oneLine)
            ' The weekday-name list is passed as a fourth argument only when item 12 is checked.
            If (CheckedListBox1.GetItemChecked(12)) Then    ' 曜日指定有の場合
                Dim weekNames() As String
                weekNames = Split(ComboBox3.Text, ",")
                oneLine = "weekName={ """ & weekNames(0) & """"
                ' This writes exactly weekNames(0) to weekNames(7), and any further entries are
                ' dropped. The eight-entry minimum is enforced only while ComboBox3 is enabled,
                ' which follows the check on item 12.
                For i = 1 To 7
                    oneLine = oneLine & ",""" & weekNames(i) & """"
                Next
                oneLine = oneLine & " };"
                PrintLine(fFileNo, oneLine)
                oneLine = "baseAns=date_proc_info(frmDate,frmFormat,baseItem,weekName);"
                PrintLine(fFileNo, oneLine)
            Else
                oneLine = "baseAns=date_proc_info(frmDate,frmFormat,baseItem);"
                PrintLine(fFileNo, oneLine)
            End If
        End If
        If (checkedItemNum(CheckedListBox2) > 0) Then
            '期間の計算
            Dim i As Integer
            ' toDate and toFormat are built the same way as frmDate and frmFormat, but from the
            ' reference-time controls.
            If RadioButton3.Checked Then    ' 列指定
                '基準時刻列指定
                oneLine = "toDate=table(""" & ComboBox1.Text & """);"
                PrintLine(fFileNo, oneLine)
                oneLine = "toFormat=""" & fmtStrB & """;"
                PrintLine(fFileNo, oneLine)
            Else
                '基準時刻時刻指定
                oneLine = "toDate=""" & DateTimePicker2.Value.ToString(DateTimePicker2.CustomFormat) & """;"
                PrintLine(fFileNo, oneLine)
                oneLine = "toFormat=""自動検出"";"
                PrintLine(fFileNo, oneLine)
            End If
            ss = ""
            For i = 0 To CheckedListBox2.CheckedItems.Count - 1
                If ss = "" Then
                    ss = "{ """ & CheckedListBox2.CheckedItems(i) & """"
                Else
                    ss = ss & ",""" & CheckedListBox2.CheckedItems(i) & """"
                End If
            Next
            ss = ss & " };"
            oneLine = "periodItem=" & ss
            PrintLine(fFileNo, oneLine)
            ' The direction option decides the argument order: with RadioButton1, frmDate comes
            ' first and toDate second; otherwise both the dates and the formats in periodFormat
            ' are swapped, so each format stays paired with its date.
            If RadioButton1.Checked Then
                oneLine = "periodFormat={ frmFormat,toFormat };"
                PrintLine(fFileNo, oneLine)
                oneLine = "periodAns=date_proc_period(frmDate,toDate,periodFormat,periodItem);"
            Else
                oneLine = "periodFormat={ toFormat,frmFormat };"
                PrintLine(fFileNo, oneLine)
                oneLine = "periodAns=date_proc_period(toDate,frmDate,periodFormat,periodItem);"
            End If
            PrintLine(fFileNo, oneLine)

        End If
        If (checkedItemNum(CheckedListBox3) > 0) Then
            'オフセットの計算
            If RadioButton5.Checked Then
                'オフセット列指定
                oneLine = "offsetNo=table(""" & ComboBox2.Text & """);"
                PrintLine(fFileNo, oneLine)
            Else
                'オフセット値指定
                oneLine = "offsetNo=" & Trim(TextBox1.Text) & ";"
                PrintLine(fFileNo, oneLine)
            End If
            Dim i As Integer
            ss = ""
            For i = 0 To CheckedListBox3.CheckedItems.Count - 1
                If ss = "" Then
                    ss = "{ """ & CheckedListBox3.CheckedItems(i) & """"
                Else
                    ss = ss & ",""" & CheckedListBox3.CheckedItems(i) & """"
                End If
            Next
            ss = ss & " };"
            oneLine = "offsetItem=" & ss
            PrintLine(fFileNo, oneLine)

            ' The offset is always applied to the target time frmDate with its format frmFormat.
            oneLine = "offsetAns=date_proc_offset(frmDate,frmFormat,offsetNo,offsetItem);"
            PrintLine(fFileNo, oneLine)
        End If
        ' Columns are joined in a fixed order: the original table if CheckBox1 is checked, then
        ' baseAns, periodAns and offsetAns. For example, CheckBox1 with only period units checked
        ' gives result=cbind(table,periodAns);. Validation guarantees at least one result, so the
        ' statement is never empty.
        ss = ""
        If CheckBox1.Checked Then
            ss = "result=cbind(table"
        End If
        If (checkedItemNum(CheckedListBox1) > 0) Then
            If ss = "" Then
                ss = "result=cbind(baseAns"
            Else
                ss = ss & ",baseAns"
            End If
        End If
        If (checkedItemNum(CheckedListBox2) > 0) Then
            If ss = "" Then
                ss = "result=cbind(periodAns"
            Else
                ss = ss & ",periodAns"
            End If
        End If
        If (checkedItemNum(CheckedListBox3) > 0) Then
            If ss = "" Then
                ss = "result=cbind(offsetAns"
            Else
                ss = ss & ",offsetAns"
            End If
        End If
        ss = ss & ");"
        PrintLine(fFileNo, ss)
        ' The file is closed before run hands its path to runScript.
        FileClose(fFileNo)

        m_vmsObj.setIOInfoS(m_nInput, m_inputName, m_inputChangeable, m_nOutput, m_outputName, m_outputChangeable)

    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs)
        'フォーマット指定ダイアログを開く
        Dim dlg As New Dialog1
        dlg.loadObject(fmtStrA)
        dlg.ShowDialog()
        fmtStrA = dlg.formatStr
        dlg = Nothing
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs)
        'フォーマット指定ダイアログを開く
        Dim dlg As New Dialog1
        dlg.loadObject(fmtStrB)
        dlg.ShowDialog()
        fmtStrB = dlg.formatStr
        dlg = Nothing
    End Sub

    ''' <summary>
    ''' The shared flag in modCommon is set only by this button; Button1 closes the form without
    ''' touching it.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        modCommon.m_paramFormCancelIsPushed = True
        Me.Close()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        'フォーマット指定ダイアログを開く
        Dim dlg As New Dialog1
        ' The dialog opens preset to the current target format.
        dlg.ComboBox1.Text = fmtStrA
        dlg.ShowDialog()
        ' Only a non-blank result replaces fmtStrA and the label, so a cancelled dialog keeps the
        ' previous format.
        If Trim(dlg.formatStr) <> "" Then       ' キャンセルの時は空白文字列をセットしている。
            fmtStrA = dlg.formatStr
            Label2.Text = "（日付形式＝" & Trim(fmtStrA) & "）"
        End If
    End Sub

    Private Sub Button5_Click_1(sender As Object, e As EventArgs) Handles Button5.Click
        'フォーマット指定ダイアログを開く
        Dim dlg As New Dialog1
        ' Same as Button4, but for the reference-time format fmtStrB and Label3.
        dlg.ComboBox1.Text = fmtStrB
        dlg.ShowDialog()
        If Trim(dlg.formatStr) <> "" Then       ' キャンセルの時は空白文字列をセットしている。
            fmtStrB = dlg.formatStr
            Label3.Text = "（日付形式＝" & Trim(fmtStrB) & "）"
        End If
    End Sub

    ''' <summary>
    ''' The handlers for RadioButton7 and RadioButton8 mirror each other: column mode enables the
    ''' combo and format button, while time mode enables only the picker. The result is the same
    ''' whichever of the pair fires.
    ''' </summary>
    Private Sub RadioButton8_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton8.CheckedChanged
        If RadioButton8.Checked Then    ' 時刻指定が選択された
            ComboBox4.Enabled = False
            Button4.Enabled = False
            DateTimePicker3.Enabled = True
        Else
            ComboBox4.Enabled = True
            Button4.Enabled = True
            DateTimePicker3.Enabled = False
        End If
    End Sub

    Private Sub RadioButton7_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton7.CheckedChanged
        If RadioButton7.Checked Then    ' 列指定が選択された
            ComboBox4.Enabled = True
            Button4.Enabled = True
            DateTimePicker3.Enabled = False
        Else
            ComboBox4.Enabled = False
            Button4.Enabled = False
            DateTimePicker3.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' RadioButton3 and RadioButton4 do the same for the reference-time controls.
    ''' </summary>
    Private Sub RadioButton3_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton3.CheckedChanged
        If RadioButton3.Checked Then    ' 列指定が選択された
            ComboBox1.Enabled = True
            Button5.Enabled = True
            DateTimePicker2.Enabled = False
        Else
            ComboBox1.Enabled = False
            Button5.Enabled = False
            DateTimePicker2.Enabled = True
        End If
    End Sub

    Private Sub RadioButton4_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton4.CheckedChanged
        If RadioButton4.Checked Then    ' 時刻指定が選択された
            ComboBox1.Enabled = False
            Button5.Enabled = False
            DateTimePicker2.Enabled = True
        Else
            ComboBox1.Enabled = True
            Button5.Enabled = True
            DateTimePicker2.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' RadioButton5 and RadioButton6 switch between the offset column combo and the fixed-offset
    ''' text box.
    ''' </summary>
    Private Sub RadioButton5_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton5.CheckedChanged
        If RadioButton5.Checked Then    ' 列指定が選択された
            ComboBox2.Enabled = True
            TextBox1.Enabled = False
        Else
            ComboBox2.Enabled = False
            TextBox1.Enabled = True
        End If
    End Sub

    Private Sub RadioButton6_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton6.CheckedChanged
        If RadioButton6.Checked Then    ' オフセットが選択された
            ComboBox2.Enabled = False
            TextBox1.Enabled = True
        Else
            ComboBox2.Enabled = True
            TextBox1.Enabled = False
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Clearing the text and the checks means validation skips the offset value and the script
        ' contains no offset statements.
        If RadioButton9.Checked Then        ' オフセット指定方法が指定されないとき
            TextBox1.Text = ""                  ' オフセットTextBoxを空白てする
            Dim i As Integer
            For i = 0 To CheckedListBox3.Items.Count - 1
                CheckedListBox3.SetItemCheckState(i, CheckState.Unchecked)
            Next
        End If

        Dim ans As Boolean
        ' The form stays open when run returns False, whether validation or the script run failed,
        ' so the user can correct the input and try again.
        ans = run()
        If ans = False Then
            Exit Sub
        End If
        Me.Close()
    End Sub

    Private Sub CheckedListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CheckedListBox1.SelectedIndexChanged
        ' Selection changes after a mouse check has been applied, so GetItemChecked already shows
        ' the new state here.
        If CheckedListBox1.GetItemChecked(12) Then    ' 曜日を指定する
            ComboBox3.Enabled = True
        Else
            ComboBox3.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Checking item 12 while it is already selected (the space key) changes no selection, so the
    ''' same rule also follows the check itself; GetItemChecked still holds the old state here.
    ''' </summary>
    Private Sub CheckedListBox1_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles CheckedListBox1.ItemCheck
        ' Only item 12 affects the weekday box; checking or unchecking any other item leaves it as
        ' it is.
        If e.Index = 12 Then ComboBox3.Enabled = (e.NewValue = CheckState.Checked)
    End Sub

End Class
