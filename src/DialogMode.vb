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

        ' The start copies the system files into the per-user folder only, so the shared folder
        ' gets a copy of each file it lacks from there; the start ends the program without them.
        If CommonMode.Checked Then
            Try
                System.IO.Directory.CreateDirectory(strCommonAppDataPath)
                For Each strFile As String In {"bppRule.nbs", "bpReg.nbs", "bppLog.nbs"}
                    If Not System.IO.File.Exists(strCommonAppDataPath & "\" & strFile) Then
                        System.IO.File.Copy(strAppDataPath & "\" & strFile, strCommonAppDataPath & "\" & strFile)
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show("共有フォルダにシステムファイルをコピーできませんでした。" & vbCrLf & strCommonAppDataPath, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If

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
