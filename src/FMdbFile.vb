Imports System.Data.OleDb

''' <summary>
''' Chooses the Access file, its password and a table for ACCESSフィールド自動作成. On OK the
''' choice goes to MdbFileName, MdbPwd and tableName; tableFileName and dbFileTypeFlag are set
''' for checkDefTableName (a receive sets them again from its rule).
''' </summary>
Public Class FMdbFile

    Private Sub FMdbFile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MdbFile.Text = Trim(MdbFileName)
        MdbPass.Text = MdbPwd
        MdbTable.Items.Clear()
    End Sub

    Private Sub Refer_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Refer_Button.Click
        Dim fDialog As New System.Windows.Forms.OpenFileDialog

        fDialog.Title = "ACCESSファイル選択"
        fDialog.Filter = "ACCESSファイル(*.mdb)|*.mdb|すべてのファイル (*.*)|*.*"
        If fDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            MdbFile.Text = fDialog.FileName
            MdbTable.Items.Clear()
        End If
        fDialog.Dispose()
    End Sub

    ''' <summary>
    ''' Fills MdbTable with the file's tables. False when the file is missing or does not open
    ''' with the password given.
    ''' </summary>
    Private Function getMdbTables() As Boolean
        Dim cn As New OleDbConnection
        Dim row As DataRow

        If Not System.IO.File.Exists(Trim(MdbFile.Text)) Then Return False
        Try
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Trim(MdbFile.Text) & ";Jet OLEDB:Database Password=" & MdbPass.Text & ";"
            cn.Open()
            MdbTable.Items.Clear()
            For Each row In cn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"}).Rows
                MdbTable.Items.Add(row(2).ToString)
            Next
            Return True
        Catch ex As Exception
            Return False
        Finally
            cn.Close()
        End Try
    End Function

    Private Sub MdbTable_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MdbTable.DropDown
        If Not getMdbTables() Then
            MessageBox.Show("ACCESSファイルを開けませんでした。ファイル名とパスワードをご確認ください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim tblName As String = MdbTable.Text

        If Trim(MdbFile.Text) = "" Then
            MessageBox.Show("ファイル名を入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If tblName = "" Then
            MessageBox.Show("テーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' The file is opened here first, so a wrong password gets this message rather than
        ' checkDefTableName's; refilling the list clears the selection, so it is put back.
        If Not getMdbTables() Then
            MessageBox.Show("ACCESSファイルを開けませんでした。ファイル名とパスワードをご確認ください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        MdbTable.Text = tblName

        tableFileName = Trim(MdbFile.Text)
        dbFileTypeFlag = 0
        Select Case checkDefTableName(tblName, MdbPass.Text)
            Case -1
                MessageBox.Show("ファイルが見つかりません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            Case -2
                MessageBox.Show("テーブルが見つかりません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
        End Select

        MdbFileName = tableFileName
        MdbPwd = MdbPass.Text
        tableName = tblName
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.Close()
    End Sub

End Class
