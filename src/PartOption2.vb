Imports System.Data.OleDb

''' <summary>
''' Adds to the table chosen in ACCESSファイル設定 each DB field that a definition file names and
''' the table lacks, as TEXT(255).
''' </summary>
Public Class PartOption2

    Private Sub PartOption2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' FMdbFile sets tableFileName with MdbFileName; after a receive tableFileName and tableName
        ' hold the rule's, so a different tableFileName means the choice has to be made again.
        If Trim(MdbFileName) <> "" AndAlso Trim(tableFileName) = Trim(MdbFileName) Then
            ' Both boxes are filled from the globals only when the chosen file matches, so file
            ' and table always come as a pair.
            MdbFile.Text = Trim(MdbFileName)
            MdbTable.Text = Trim(tableName)
        Else
            ' Blank boxes make Make_Button_Click stop at its first check, so no column is added to
            ' a file or table that is not the current choice.
            MdbFile.Text = ""
            MdbTable.Text = ""
        End If
    End Sub

    Private Sub Refer_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Refer_Button.Click
        Dim fDialog As New System.Windows.Forms.OpenFileDialog

        fDialog.Title = "定義ファイル選択"
        fDialog.Filter = "csvファイル(*.csv)|*.csv|すべてのファイル (*.*)|*.*"
        If fDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            DefFile.Text = fDialog.FileName
        End If
        ' The dialog is disposed whether the user chose a file or cancelled; DefFile keeps its old
        ' text on cancel.
        fDialog.Dispose()
    End Sub

    Private Sub Make_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Make_Button.Click
        Dim cn As New OleDbConnection
        Dim cmd As OleDbCommand
        Dim i As Integer
        Dim strFile As String = MdbFile.Text
        Dim strTable As String = MdbTable.Text
        Dim strField As String
        Dim added As String = ""

        If strFile = "" Or strTable = "" Then
            MessageBox.Show("先に「ACCESSファイル設定」でファイルとテーブルを選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If Trim(DefFile.Text) = "" Then
            MessageBox.Show("定義ファイル名を入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' The loop below reads ExcelField(1 to ExcelFieldNum) only after this call; a negative
        ' result stops here before any connection is opened.
        If getExcelFieldName(Trim(DefFile.Text)) < 0 Then
            MessageBox.Show(Trim(DefFile.Text) & "ファイルをご確認ください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Try
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFile & ";Jet OLEDB:Database Password=" & MdbPwd & ";"
            cn.Open()
            ' Entries are numbered from 1; with ExcelFieldNum 0 the loop does nothing, added stays
            ' empty and the no-fields message is shown.
            For i = 1 To ExcelFieldNum
                strField = Trim(ExcelField(i).DBName)
                If strField <> "" Then
                    ' checkFieldName is given the file path, not cn; only -2 adds a column, -1
                    ' ends the loop with an error, and any other result leaves the field as it is.
                    Select Case checkFieldName(strFile, strTable, strField)
                        Case -1
                            MessageBox.Show("テーブル " & strTable & " を開けませんでした。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit For
                        Case -2
                            ' DDL takes no parameters, so the names are bracketed.
                            cmd = New OleDbCommand("ALTER TABLE [" & strTable & "] ADD COLUMN [" & strField & "] TEXT(255)", cn)
                            cmd.ExecuteNonQuery()
                            ' Each name is prefixed with a line break, so adding A then B shows
                            ' the heading, then A and B on lines of their own.
                            added = added & vbCrLf & strField
                    End Select
                End If
            Next
        Catch ex As Exception
            ' A failure ends the loop; columns added before it stay in the table and are still
            ' listed by the message below.
            MessageBox.Show("フィールド作成の際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cn.Close()
        End Try

        If added = "" Then
            MessageBox.Show("追加したフィールドはありません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("次のフィールドを追加しました。" & added, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.Close()
    End Sub

End Class
