''' <summary>
''' Per-user (SysFileType 0) or shared (1) system files (menu システムファイル選択). The choice is
''' saved for the next start; the running session keeps its files.
''' </summary>
Public Class DialogMode
    Private Sub DialogMode_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If ClassRegistry.getSysFileType() = 1 Then
            CommonMode.Checked = True
        Else
            UserMode.Checked = True
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' setSysFileType saves the global SysFileType, which the running session also reads, so
        ' the global is set only for the save and then put back.
        Dim keep As Short = SysFileType

        If CommonMode.Checked Then
            SysFileType = 1
        Else
            SysFileType = 0
        End If
        ClassRegistry.setSysFileType()
        SysFileType = keep

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
