Imports System.IO
Imports System.Text
Imports prjBextActiveX
Imports prjDateProcessApp
Imports Xunit

''' <summary>
''' Drives the date-processing node two ways: late-bound through CreateObject, as a host would, and
''' directly on frmDateProc to reach its controls, on per-test temp folders and the shared
''' table.csv.
''' </summary>
Public Class DateProcTests

    ''' <summary>
    ''' The node's saved settings file is Shift_JIS text, so every write and read-back here uses
    ''' this encoding.
    ''' </summary>
    Private Shared ReadOnly sjis As Encoding = Encoding.GetEncoding("shift_jis")

    ' Settings as the node saves them: every part in column mode.
    Private Shared ReadOnly columnMode() As String = {
        "対象時刻.列指定=Day", "対象時刻.列指定.形式=yyyy/MM/dd", "対象時刻.時刻指定=",
        "期間計算.基準時刻.列指定=Amount", "期間計算.列指定.形式=自動検出", "期間計算.基準時刻.時刻指定=",
        "オフセット日付.オフセット指定.列指定=Amount", "オフセット日付.オフセット指定.オフセット=",
        "基本出力項目=年,曜日", "曜日名=1,2,3,4,5,6,7,-1", "期間計算.基準時刻から=False",
        "期間計算.出力単位=日数,満年数", "オフセット.出力単位=月数", "元データ出力=True"}

    ' A host on tests' table.csv (Day text, Amount integer, Rate real) in a fresh node folder, with
    ' columnMode saved, changed by the given key=value lines; no lines at all means nothing saved.
    Private Shared Function newHost(ParamArray changes() As String) As clsVmsObj
        ' A new Guid folder per call keeps one test's saved settings from leaking into another.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "prjDateProcessApp.Tests", Guid.NewGuid().ToString())
        Directory.CreateDirectory(dir)
        ' With no changes no node.ifo is written, which is what lets loadObject fall back to its
        ' defaults in the defaults test.
        If changes.Length > 0 Then
            Dim lines As New List(Of String)(columnMode)
            For Each c As String In changes
                ' The key keeps its trailing '=', so "対象時刻.列指定=" matches only that line and not
                ' "対象時刻.列指定.形式=..."; an unknown key makes FindIndex return -1 and the indexer
                ' throw.
                Dim key As String = c.Substring(0, c.IndexOf("=") + 1)
                ' Lines are replaced in place, so the saved order stays that of columnMode;
                ' run_columnMode compares the file line by line. Passing columnMode(0) saves
                ' columnMode unchanged.
                lines(lines.FindIndex(Function(l) l.StartsWith(key))) = c
            Next
            File.WriteAllLines(Path.Combine(dir, "node.ifo"), lines, sjis)
        End If
        Return New clsVmsObj(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "table.csv"), dir)
    End Function

    ''' <summary>
    ''' Same call order as the host program: initSet first, then loadObject, which must return True.
    ''' </summary>
    Private Shared Function newNode(host As clsVmsObj) As Object
        Dim node As Object = CreateObject("prjDateProcessApp.clsStartDateProc")
        node.initSet(host)
        Assert.True(node.loadObject(host))
        Return node
    End Function

    ''' <summary>
    ''' Searches nested containers too and takes the first match; a missing name throws on the (0)
    ''' index.
    ''' </summary>
    Private Shared Function ctl(Of T As Control)(f As Form, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ' Runs body; each WinForms timer tick hands the top open form (a MsgBox too) to the next step.
    Private Shared Sub withUi(body As Action, ParamArray steps() As Action(Of Form))
        ' Counts steps already handed out; checked against steps.Length after body returns.
        Dim n As Integer = 0
        ' A WinForms timer ticks only while a message loop pumps, which is what a modal dialog or
        ' MsgBox opened by body does.
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               ' Nothing left to do once every step is used or no form is open.
                               If n >= steps.Length OrElse Application.OpenForms.Count = 0 Then Return
                               ' The last open form is the most recently opened one, such as a
                               ' message box over the main dialog.
                               Dim f As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                               ' Skips a form still being set up, so steps act only on a shown
                               ' form.
                               If Not f.Visible Then Return
                               Dim s As Action(Of Form) = steps(n)
                               ' Advanced before queuing, so a later tick can't hand the same step
                               ' out while it waits to run.
                               n += 1
                               ' BeginInvoke runs the step after the Tick handler returns, so a
                               ' step may itself open a modal form without blocking the timer.
                               f.BeginInvoke(Sub() s(f))
                           End Sub
        t.Start()
        Try
            body()
        Finally
            ' Stops the timer even when body throws, so it can't act on another test's forms.
            t.Dispose()
        End Try
        ' Fails when a step never ran, such as an expected dialog that did not appear.
        Assert.Equal(steps.Length, n)
    End Sub

    Private Shared Function click(name As String) As Action(Of Form)
        Return Sub(f) ctl(Of Button)(f, name).PerformClick()
    End Function

    ''' <summary>
    ''' Used to dismiss the message box a failing call shows, which lets body return.
    ''' </summary>
    Private Shared ReadOnly closeBox As Action(Of Form) = Sub(f) f.Close()

    Private Shared Function infoFile(host As clsVmsObj) As String()
        Return File.ReadAllLines(host.getMyInfoFile(), sjis)
    End Function

    <Fact>
    Public Sub initSet_declaresTableInputAndResultOutput()
        Dim host As clsVmsObj = newHost()
        CreateObject("prjDateProcessApp.clsStartDateProc").initSet(host)
        ' Expected: one "table" input and one "result" output, followed by the icon file name and
        ' "3202".
        Assert.Equal(New Object() {1, New String() {"table", Nothing}, False, 1, New String() {"result", Nothing}, False,
                                   "operate_date_processing.ico", "3202"}, host.ioInfo)
    End Sub

    <Fact>
    Public Sub loadObject_listsColumnsByType_andDefaultsWhenNothingSaved()
        Dim f As New frmDateProc()
        Assert.True(f.loadObject(newHost()))
        ' Day (text) and Amount (integer) are listed; Rate (real) is not.
        Assert.Equal(New Object() {"Day", "Amount"}, ctl(Of ComboBox)(f, "ComboBox4").Items.Cast(Of Object)())
        Assert.Equal(New Object() {"Day", "Amount"}, ctl(Of ComboBox)(f, "ComboBox1").Items.Cast(Of Object)())
        ' This list takes only Amount, the integer column.
        Assert.Equal(New Object() {"Amount"}, ctl(Of ComboBox)(f, "ComboBox2").Items.Cast(Of Object)())
        ' Defaults with nothing saved: RadioButton7 on, the first column chosen, no output items
        ' checked.
        Assert.True(ctl(Of RadioButton)(f, "RadioButton7").Checked)
        Assert.Equal("Day", ctl(Of ComboBox)(f, "ComboBox4").Text)
        Assert.Equal(0, ctl(Of CheckedListBox)(f, "CheckedListBox1").CheckedItems.Count)
    End Sub

    <Fact>
    Public Sub loadObject_withoutDateCandidateColumn_saysSoAndFails()
        Dim host As clsVmsObj = newHost()
        ' A table with only a real column leaves no date candidate.
        Dim csv As String = Path.Combine(host.systemTemp, "real.csv")
        File.WriteAllLines(csv, {"Rate", "0.5"})
        Dim ok As Boolean = True
        ' ok starts True so the assertion proves loadObject returned False; closeBox dismisses its
        ' message.
        withUi(Sub() ok = New frmDateProc().loadObject(New clsVmsObj(csv, host.systemRoot)), closeBox)
        Assert.False(ok)
    End Sub

    <Fact>
    Public Sub loadObject_restoresFixedTimeAndOffset_withTheirInputsEnabled()
        Dim f As New frmDateProc()
        ' Emptying the column keys and giving a time or an offset selects the fixed-time and
        ' fixed-offset modes.
        f.loadObject(newHost("期間計算.基準時刻.列指定=", "期間計算.基準時刻.時刻指定=2009年01月01日　00:00:00",
                             "オフセット日付.オフセット指定.列指定=", "オフセット日付.オフセット指定.オフセット=5"))
        Assert.True(ctl(Of RadioButton)(f, "RadioButton4").Checked)
        Assert.True(ctl(Of DateTimePicker)(f, "DateTimePicker2").Enabled)
        Assert.False(ctl(Of ComboBox)(f, "ComboBox1").Enabled)
        Assert.True(ctl(Of RadioButton)(f, "RadioButton6").Checked)
        Assert.True(ctl(Of TextBox)(f, "TextBox1").Enabled)
        Assert.Equal("5", ctl(Of TextBox)(f, "TextBox1").Text)
        Assert.False(ctl(Of ComboBox)(f, "ComboBox2").Enabled)
    End Sub

    <Fact>
    Public Sub run_columnMode_savesSettings_writesScript_andALaterLoadRestoresThem()
        ' columnMode(0) unchanged means columnMode is saved as it stands.
        Dim host As clsVmsObj = newHost(columnMode(0))
        Assert.True(newNode(host).run())
        Dim script() As String = File.ReadAllLines(host.scriptRun)
        Assert.Equal(New String() {
            "frmDate=table(""Day"");", "frmFormat=""yyyy/MM/dd"";", "baseItem={ ""年"",""曜日"" };",
            "weekName={ ""1"",""2"",""3"",""4"",""5"",""6"",""7"",""-1"" };",
            "baseAns=date_proc_info(frmDate,frmFormat,baseItem,weekName);",
            "toDate=table(""Amount"");", "toFormat=""自動検出"";", "periodItem={ ""日数"",""満年数"" };",
            "periodFormat={ toFormat,frmFormat };", "periodAns=date_proc_period(toDate,frmDate,periodFormat,periodItem);",
            "offsetNo=table(""Amount"");", "offsetItem={ ""月数"" };",
            "offsetAns=date_proc_offset(frmDate,frmFormat,offsetNo,offsetItem);",
            "result=cbind(table,baseAns,periodAns,offsetAns);"}, script)
        ' After a run the file holds the settings plus an input= line naming the columns used.
        Assert.Equal(columnMode.Concat({"input=Day,1,Amount,2,Amount,2"}), infoFile(host))
        Assert.NotNull(host.ioInfoS)

        ' A second host on the same folder loads what run saved and must write the identical
        ' script.
        Dim later As New clsVmsObj(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "table.csv"), host.systemRoot)
        Assert.True(newNode(later).run())
        Assert.Equal(script, File.ReadAllLines(later.scriptRun))
    End Sub

    <Fact>
    Public Sub run_fixedTimeMode_writesTheSavedTimes_andKeepsThem()
        Dim host As clsVmsObj = newHost("対象時刻.列指定=", "対象時刻.時刻指定=2010年03月31日　12:00:00",
                                        "期間計算.基準時刻.列指定=", "期間計算.基準時刻.時刻指定=2009年01月01日　00:00:00",
                                        "期間計算.基準時刻から=True", "オフセット日付.オフセット指定.列指定=",
                                        "オフセット日付.オフセット指定.オフセット=-2", "基本出力項目=年", "元データ出力=False")
        ' As the host runs a node without its dialog.
        Assert.True(newNode(host).run())
        ' Compared with the column test: literal times replace table(...), periodFormat and
        ' date_proc_period take frmDate first since 基準時刻から=True, no weekName goes without 曜日, and
        ' cbind drops table since 元データ出力=False.
        Assert.Equal(New String() {
            "frmDate=""2010年03月31日　12:00:00"";", "frmFormat=""自動検出"";", "baseItem={ ""年"" };",
            "baseAns=date_proc_info(frmDate,frmFormat,baseItem);",
            "toDate=""2009年01月01日　00:00:00"";", "toFormat=""自動検出"";", "periodItem={ ""日数"",""満年数"" };",
            "periodFormat={ frmFormat,toFormat };", "periodAns=date_proc_period(frmDate,toDate,periodFormat,periodItem);",
            "offsetNo=-2;", "offsetItem={ ""月数"" };",
            "offsetAns=date_proc_offset(frmDate,frmFormat,offsetNo,offsetItem);",
            "result=cbind(baseAns,periodAns,offsetAns);"}, File.ReadAllLines(host.scriptRun))
        Assert.Contains("対象時刻.時刻指定=2010年03月31日　12:00:00", infoFile(host))
        Assert.Contains("期間計算.基準時刻.時刻指定=2009年01月01日　00:00:00", infoFile(host))
    End Sub

    ' A host whose script engine answers False or throws.
    Public Class FailingHost
        Inherits clsVmsObj
        Public throws As Boolean
        Public Sub New(table As String, dir As String)
            MyBase.New(table, dir)
        End Sub
        ''' <summary>
        ''' Shadows hides rather than overrides the base member, so a call bound to a
        ''' clsVmsObj-typed reference still reaches the base version.
        ''' </summary>
        Public Shadows Function runScript(ByRef scriptFile As String) As Boolean
            If throws Then Throw New IOException("engine stopped")
            Return False
        End Function
    End Class

    <Theory>
    <InlineData(False, "日付処理: 実行に失敗しました")>
    <InlineData(True, "日付処理: 異常終了")>
    Public Sub run_reportsAFailedScriptToTheHost(throws As Boolean, message As String)
        ' This host only writes columnMode into a folder that the failing host then reuses.
        Dim saved As clsVmsObj = newHost(columnMode(0))
        Dim host As New FailingHost(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "table.csv"), saved.systemRoot) With {.throws = throws}
        Assert.False(newNode(host).run())
        ' Exactly one message per failure, with different wording for a False result and an
        ' exception.
        Assert.Equal(New String() {message}, host.messages)
    End Sub

    <Theory>
    <InlineData("")>
    <InlineData("2.5")>
    <InlineData("0")>
    <InlineData("noItem")>
    <InlineData("weekNames")>
    Public Sub run_rejectsInvalidSettings_withAMessage_andSavesNothing(invalid As String)
        Dim host As clsVmsObj = newHost()
        Dim f As New frmDateProc()
        f.loadObject(host)
        Dim items As CheckedListBox = ctl(Of CheckedListBox)(f, "CheckedListBox1")
        ' One item checked, so in most cases only the setting under test is invalid; noItem
        ' unchecks it again.
        items.SetItemChecked(0, True)
        If invalid = "noItem" Then
            items.SetItemChecked(0, False)
        ElseIf invalid = "weekNames" Then
            ' checked while already selected, as the space key does: no selection change
            items.SelectedIndex = 12
            ' SelectedIndex is set first so the check raises no selection change, as the space key
            ' does.
            items.SetItemChecked(12, True)
            ctl(Of ComboBox)(f, "ComboBox3").Text = "月,火,水"
        Else
            ' Offset mode with "", "2.5" or "0" as the offset must be rejected.
            ctl(Of RadioButton)(f, "RadioButton6").Checked = True
            ctl(Of TextBox)(f, "TextBox1").Text = invalid
        End If
        Dim ok As Boolean = True
        ' The error message box is closed by closeBox, letting run return.
        withUi(Sub() ok = f.run(), closeBox)
        Assert.False(ok)
        ' The info file reads back with no lines and no script is set, so a rejected run saves
        ' nothing.
        Assert.Empty(infoFile(host))
        Assert.Null(host.scriptRun)
    End Sub

    <Fact>
    Public Sub show_cancelSetsTheFlag()
        Dim host As clsVmsObj = newHost(columnMode(0))
        Dim node As Object = newNode(host)
        ' Button2 on the node's dialog cancels.
        withUi(Sub() node.show(), click("Button2"))
        Assert.True(node.paramFormCancelIsPushed())
        Assert.Null(host.scriptRun)
    End Sub

    <Fact>
    Public Sub show_formatDialogSetsTheFormat_andOKRunsAndCloses()
        Dim host As clsVmsObj = newHost(columnMode(0))
        Dim node As Object = newNode(host)
        Dim opened As Form = Nothing
        ' Three steps across two forms: Button4 opens Dialog1 on top, its OK sets the format, then
        ' Button1 on the main form runs and closes.
        withUi(Sub() node.show(),
               click("Button4"),
               Sub(dlg)
                   opened = dlg
                   ctl(Of ComboBox)(dlg, "ComboBox1").Text = "yyyyMMdd"
                   ctl(Of Button)(dlg, "OK_Button").PerformClick()
               End Sub,
               click("Button1"))
        Assert.IsType(Of Dialog1)(opened)
        Assert.False(node.paramFormCancelIsPushed())
        Assert.Contains("frmFormat=""yyyyMMdd"";", File.ReadAllLines(host.scriptRun))
        ' The format chosen in Dialog1 reaches both the script and the saved settings.
        Assert.Contains("対象時刻.列指定.形式=yyyyMMdd", infoFile(host))
    End Sub

    <Fact>
    Public Sub main_isTheExeStart_andShowsTheDialog()
        Dim shown As Form = Nothing
        ' Invokes the assembly's entry point with no arguments; it must show frmDateProc, which
        ' Button2 closes.
        withUi(Sub() GetType(frmDateProc).Assembly.EntryPoint.Invoke(Nothing, Nothing),
               Sub(f)
                   shown = f
                   ctl(Of Button)(f, "Button2").PerformClick()
               End Sub)
        Assert.IsType(Of frmDateProc)(shown)
    End Sub

End Class
