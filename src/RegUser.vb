''' <summary>
''' The registered user name, group name and code number (menu ユーザー情報). The licence serial
''' belongs to the group name when one is given, otherwise to the user name, and the code number.
''' </summary>
Public Class RegUser
    Private Sub RegUser_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        UserName.Text = RegUserName
        GroupName.Text = RegGroupName
        CodeNumber.Text = RegCodeNumber
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If Trim(UserName.Text) = "" Then
            MessageBox.Show("ユーザー名を入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            UserName.Focus()
            Exit Sub
        End If

        RegUserName = Trim(UserName.Text)
        RegGroupName = Trim(GroupName.Text)
        RegCodeNumber = Trim(CodeNumber.Text)
        ClassRegistry.setMasterValue(RegUserName, RegGroupName, RegCodeNumber)

        F_Calvibex.mnuRegKey.Enabled = True
        F_Calvibex.mnuRegServerKey.Enabled = True
        F_Calvibex.mnuRegClear.Enabled = True

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
