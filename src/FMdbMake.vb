''' <summary>
''' Creates an empty Access file with an optional database password. The name and password go
''' to MdbFileName and MdbPwd, so ACCESSファイル設定 opens with them.
''' </summary>
Public Class FMdbMake

    Private Sub FMdbMake_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MdbFile.Text = ""
        MdbPass.Text = ""
    End Sub

    Private Sub Refer_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Refer_Button.Click
        Dim fDialog As New System.Windows.Forms.SaveFileDialog

        fDialog.Title = "作成するACCESSファイル"
        fDialog.Filter = "ACCESSファイル(*.mdb)|*.mdb"
        fDialog.DefaultExt = "mdb"
        ' An existing file is refused on 作成, so the dialog does not offer to overwrite it.
        fDialog.OverwritePrompt = False
        If fDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            MdbFile.Text = fDialog.FileName
        End If
        fDialog.Dispose()
    End Sub

    Private Sub Make_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Make_Button.Click
        Dim cat As ADOX.Catalog

        If Trim(MdbFile.Text) = "" Then
            MessageBox.Show("ファイル名を入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If System.IO.File.Exists(Trim(MdbFile.Text)) Then
            MessageBox.Show("同じ名前のファイルが既に存在します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Try
            cat = New ADOX.Catalog
            cat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Trim(MdbFile.Text) & ";Jet OLEDB:Database Password=" & MdbPass.Text & ";")
        Catch ex As Exception
            MessageBox.Show("ACCESSファイルの作成に失敗しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        MdbFileName = Trim(MdbFile.Text)
        MdbPwd = MdbPass.Text
        MessageBox.Show("ACCESSファイルを作成しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.Close()
    End Sub

End Class
