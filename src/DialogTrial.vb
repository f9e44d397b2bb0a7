''' <summary>
''' Shown at start while the trial is in force: the end date and the days left.
''' </summary>
Public Class DialogTrial
    Private Sub DialogTrial_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim dtmLimit As Date = ClassRegistry.getTrialLimitValue()

        ' Days are counted as F_Calvibex counts them when it decides to show this dialog.
        LimitLabel.Text = "試用期限：" & dtmLimit.ToString("yyyy/MM/dd")
        DaysLabel.Text = "残り日数：" & CStr(dtmLimit.Subtract(Now).Days) & " 日"
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub OrderButton_Click(sender As Object, e As System.EventArgs) Handles OrderButton.Click
        ' The same address as DialogTrialEnd's order button and OrderURL's text.
        System.Diagnostics.Process.Start("http://www.vendor-shop.example/software/order.html")
    End Sub

    Private Sub OrderURL_Click(sender As Object, e As System.EventArgs) Handles OrderURL.Click
        System.Diagnostics.Process.Start("http://www.vendor-shop.example/software/order.html")
    End Sub
End Class
