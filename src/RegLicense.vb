''' <summary>
''' The licence serial (menu ライセンス): three key parts, checked as F_Calvibex checks them at
''' start. Only a matching serial is saved.
''' </summary>
Public Class RegLicense
    ''' <summary>
    ''' The name shown is the group name when one is set, otherwise the user name.
    ''' </summary>
    Private Sub RegLicense_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If String.IsNullOrEmpty(RegGroupName) Then
            NameLabel.Text = "登録名：" & RegUserName
        Else
            NameLabel.Text = "登録名：" & RegGroupName
        End If
        Key1.Text = RegSerialKey1
        Key2.Text = RegSerialKey2
        Key3.Text = RegSerialKey3
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim k1 As String = Trim(Key1.Text), k2 As String = Trim(Key2.Text), k3 As String = Trim(Key3.Text)

        If String.IsNullOrEmpty(RegUserName) Then
            MessageBox.Show("先にユーザー情報を登録してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' The three trimmed boxes are joined before the ordinal, case-sensitive comparison, so
        ' only the joined text counts: "AB", "CD", "EF" and "ABC", "D", "EF" both match "ABCDEF".
        If String.CompareOrdinal(Module7.RegisteredSerial(1), k1 & k2 & k3) <> 0 Then
            MessageBox.Show("シリアルコードが正しくありません。" & vbCrLf & "ユーザー情報とシリアルコードを確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Kind 1 is written to the registry first, then the same keys to the globals;
        ' setLicenseMode runs only after both hold the new serial.
        ClassRegistry.setSerialValue(k1, k2, k3, 1)
        RegSerialKey1 = k1
        RegSerialKey2 = k2
        RegSerialKey3 = k3
        ' Serial\Key1-3 records the serial accepted here; DishonestCheck compares with it.
        ClassRegistry.setSerialCode()
        Module7.setLicenseMode()

        ' ModeFlag is read after setLicenseMode has run; any value other than 1 adds the note that
        ' server use needs a separate server licence.
        If ModeFlag = 1 Then
            MessageBox.Show("ライセンスを登録しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("ライセンスを登録しました。" & vbCrLf & "サーバーでご利用いただくには、通常のライセンスとは別にサーバー用のライセンスが必要です。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
