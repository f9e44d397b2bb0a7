''' <summary>
''' Dialog for choosing how the main form connects: manually, at a repeating interval in minutes, or
''' once a day at a fixed hour and minute. On load, the form restores the selected option and its
''' fields from the shared autoConnectMode, autoConnectInterval and autoConnectTime values. The
''' option handlers and the interval field write back to that same state as the user edits. On
''' confirm, the form checks the active mode's input, works out nextExecTime, shows it on
''' F_Calvibex, saves the settings through ClassRegistry and closes.
''' </summary>
Public Class FConn

    Private Sub CLOSE_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Close_Button.Click

        Dim btime As DateTime
        Dim sdate As DateTime

        With Me

            If autoConnectMode = 1 Then
                If Len(Trim(.intervalVal.Text)) = 0 Then
                    MessageBox.Show("自動取得間隔を設定してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' Text that is not a number, and the 0 set on rejection, both stop here.
                If Not IsNumeric(.intervalVal.Text) OrElse Val(.intervalVal.Text) < 3 Then
                    MessageBox.Show("3分以上の間隔を指定してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                btime = Date.Parse(Now)

                nextExecTime = btime.AddMinutes(.intervalVal.Text)

                F_Calvibex.lblState.Text = "次回接続時間 : " & nextExecTime.ToString("HH:mm")

            ElseIf autoConnectMode = 2 Then
                If Len(Trim(.setHour.Text)) = 0 Then
                    MessageBox.Show("時間設定してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                If Len(Trim(.setMin.Text)) = 0 Then
                    MessageBox.Show("時間設定してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' Midnight today plus the hour and the minute fields, so "7" and "30" give 07:30
                ' today.
                sdate = Date.Today
                btime = sdate.AddHours(.setHour.Text)
                autoConnectTime = btime.AddMinutes(.setMin.Text)

                ' A time that is now or already past moves to tomorrow, so choosing 07:30 at 08:00
                ' gives 07:30 the next day.
                Select Case DateTime.Compare(autoConnectTime, Now)
                    Case -1, 0
                        autoConnectTime = autoConnectTime.AddDays(1)
                End Select

                nextExecTime = autoConnectTime
                F_Calvibex.lblState.Text = "次回接続時間 : " & nextExecTime.ToString("HH:mm")

            ElseIf autoConnectMode = 0 Then
                ' Manual mode stops the timer and leaves nextExecTime as it was, and that value is
                ' still saved below.
                F_Calvibex.Timer1.Enabled = False
                F_Calvibex.lblState.Text = "手動接続モード"
            End If
        End With

        ' All three modes reach this line, so the interval and next time are written even in
        ' manual mode.
        Call ClassRegistry.setConnectValue(autoConnectMode, autoConnectInterval, nextExecTime.ToString("yyyy/MM/dd HH:mm:ss"))

        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel_Button.Click

        ' Cancel turns the timer back on whatever mode is selected, and nothing is saved.
        F_Calvibex.Timer1.Enabled = True

        Me.Close()
    End Sub


    Private Sub intervalVal_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles intervalVal.Leave
        ' Text that is not a number only raises a message and is kept. Values below 3 or at or
        ' above 1440 are set to 0, which confirm then rejects. Only an accepted value changes
        ' autoConnectInterval, rounded to whole minutes, so 7.6 becomes 8.
        If Not IsNumeric(intervalVal.Text) Then
            MessageBox.Show("半角数字で入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            If CDbl(intervalVal.Text) < 3 Then
                MessageBox.Show("3分以上の時間を設定してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                intervalVal.Text = 0
            ElseIf CDbl(intervalVal.Text) >= 1440 Then
                MessageBox.Show("1440分（24時間）以内の時間を設定してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                intervalVal.Text = 0
            Else
                autoConnectInterval = CInt(CDbl(intervalVal.Text))
            End If
        End If
    End Sub

    Private Sub Option3_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option3.CheckedChanged
        ' Only the button being checked acts, so the unchecked event of the previous button does
        ' not overwrite the mode.
        If eventSender.Checked Then

            autoConnectMode = 0

            With Me
                .intervalVal.Enabled = False
                .setHour.Enabled = False
                .setMin.Enabled = False

            End With
        End If
    End Sub

    Private Sub Option4_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option4.CheckedChanged
        If eventSender.Checked Then

            autoConnectMode = 1

            With Me
                .intervalVal.Enabled = True
                .setHour.Enabled = False
                .setMin.Enabled = False

            End With
        End If
    End Sub

    Private Sub Option5_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option5.CheckedChanged
        If eventSender.Checked Then

            autoConnectMode = 2

            With Me
                .intervalVal.Enabled = False
                .setHour.Enabled = True
                .setMin.Enabled = True
            End With
        End If
    End Sub


    Private Sub FConn_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        With Me
            ' Setting Checked raises the matching handler, which sets the mode and enables the
            ' fields. Any mode other than 1 or 2 loads as manual.
            If autoConnectMode = 1 Then
                .Option4.Checked = True
            ElseIf autoConnectMode = 2 Then
                .Option5.Checked = True
            Else
                .Option3.Checked = True
            End If

            ' Str puts a leading space before positive numbers, so 5 shows as " 5". That still
            ' passes the Trim and IsNumeric checks.
            .intervalVal.Text = Str(autoConnectInterval)
            .setHour.Text = Str(Hour(autoConnectTime))
            .setMin.Text = Str(Microsoft.VisualBasic.DateAndTime.Minute(autoConnectTime))
        End With

    End Sub
End Class
