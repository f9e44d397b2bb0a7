''' <summary>
''' Retention in days of the event, receive and error logs (menu ログ削除ルール設定). An unchecked
''' log is stored as -1 and kept; F_Calvibex.LogDelete applies the rules at start.
''' </summary>
Public Class RegLogDelete
    Private Sub RegLogDelete_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ShowLogSave(ClassRegistry.getLogSave1(), LogCheck1, LogDays1)
        ShowLogSave(ClassRegistry.getLogSave2(), LogCheck2, LogDays2)
        ShowLogSave(ClassRegistry.getLogSave3(), LogCheck3, LogDays3)
    End Sub

    ''' <summary>
    ''' A negative stored value means unchecked and leaves the box's own value; a value above
    ''' num.Maximum is shown as num.Maximum, and OK then saves that lower number.
    ''' </summary>
    Private Sub ShowLogSave(ByVal days As Short, ByVal chk As CheckBox, ByVal num As NumericUpDown)
        chk.Checked = (days >= 0)
        If days >= 0 Then
            num.Value = Math.Min(days, num.Maximum)
        End If
        num.Enabled = chk.Checked
    End Sub

    ''' <summary>
    ''' Unchecked always gives "-1" whatever the box shows; checked gives the box's value as
    ''' whole-number text.
    ''' </summary>
    Private Function LogSaveText(ByVal chk As CheckBox, ByVal num As NumericUpDown) As String
        If chk.Checked Then
            Return CStr(CInt(num.Value))
        End If
        Return "-1"
    End Function

    ''' <summary>
    ''' One handler serves all three boxes and resets every NumericUpDown, so it does not need to
    ''' know which box changed.
    ''' </summary>
    Private Sub LogCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LogCheck1.CheckedChanged, LogCheck2.CheckedChanged, LogCheck3.CheckedChanged
        LogDays1.Enabled = LogCheck1.Checked
        LogDays2.Enabled = LogCheck2.Checked
        LogDays3.Enabled = LogCheck3.Checked
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' All three rules are written in one call; Cancel writes nothing.
        ClassRegistry.setLogSave(LogSaveText(LogCheck1, LogDays1), LogSaveText(LogCheck2, LogDays2), LogSaveText(LogCheck3, LogDays3))
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
