Public Class Dialog1

    ''' <summary>
    ''' Set only by the OK click: the automatic-detection entry or a pattern such as yyyy/MM/dd.
    ''' </summary>
    Public formatStr As String

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
    End Sub
    Public Sub loadObject(ByVal fStr As String)
        ComboBox1.Text = fStr
    End Sub


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        formatStr = ComboBox1.Text
        Me.Close()
    End Sub
End Class
