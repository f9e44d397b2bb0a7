''' <summary>
''' The server licence serial (menu サーバーライセンス): kind 3, saved as Key4-6, checked as
''' F_Calvibex checks it at start. Only a matching serial is saved.
''' </summary>
Public Class RegServerLicense
    ''' <summary>
    ''' The server keys Key4-6 are shown in the same three boxes that RegLicense uses for Key1-3.
    ''' </summary>
    Private Sub RegServerLicense_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If String.IsNullOrEmpty(RegGroupName) Then
            NameLabel.Text = "登録名：" & RegUserName
        Else
            NameLabel.Text = "登録名：" & RegGroupName
        End If
        Key1.Text = RegSerialKey4
        Key2.Text = RegSerialKey5
        Key3.Text = RegSerialKey6
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim k1 As String = Trim(Key1.Text), k2 As String = Trim(Key2.Text), k3 As String = Trim(Key3.Text)

        ' A user name must exist before the serial is checked; nothing is saved otherwise.
        If String.IsNullOrEmpty(RegUserName) Then
            MessageBox.Show("先にユーザー情報を登録してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Kind 3 is checked against the joined trimmed boxes, as with the normal licence: only the
        ' concatenation must match, ordinally and with case.
        If String.CompareOrdinal(Module7.RegisteredSerial(3), k1 & k2 & k3) <> 0 Then
            MessageBox.Show("サーバー用シリアルコードが正しくありません。" & vbCrLf & "ユーザー情報とシリアルコードを確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Saved as kind 3 and into the globals Key4-6, then setLicenseMode runs with both already
        ' updated.
        ClassRegistry.setSerialValue(k1, k2, k3, 3)
        RegSerialKey4 = k1
        RegSerialKey5 = k2
        RegSerialKey6 = k3
        Module7.setLicenseMode()

        ' Any ModeFlag other than 1 after setLicenseMode adds the reminder to register the normal
        ' licence as well.
        If ModeFlag = 1 Then
            MessageBox.Show("サーバーライセンスを登録しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("サーバーライセンスを登録しました。" & vbCrLf & "通常のライセンスも登録してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
