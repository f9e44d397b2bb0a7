Imports System.IO
Imports System.Text
Imports System.Data.OleDb
Friend Class FLookDbMnu
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Holds the rows read for a CSV export in one table named EXPCSV; CsvExport_Click fills it and
    ''' ExportCSV reads that same table back by name.
    ''' </summary>
    Dim dtSetLog As New DataSet("EXPCSV")
    Dim strSQL As String

    ''' <summary>
    ''' These five fields are copied from the form controls at the start of each CsvExport click;
    ''' the other handlers read the controls directly instead.
    ''' </summary>
    Dim strdbInfo1 As String      '# 接続サーバー
    Dim strdbInfo2 As String      '# 接続データベース名
    Dim strdbTable As String      '# 接続テーブル名
    Dim strdbUserid As String     '# 使用ユーザー名
    Dim strdbPasswd As String     '# 使用パスワード

    ''' <summary>
    ''' Closes the menu form; each dialog opened from it is shown modally and disposed before its
    ''' handler returns.
    ''' </summary>
    Private Sub Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reads the whole selected table or sheet into dtSetLog, asks for a file name, then writes the
    ''' rows through ExportCSV; a setting and a table must both be chosen first.
    ''' </summary>
    Private Sub CsvExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CsvExport.Click

        strdbInfo1 = info1.Text               ' 接続サーバー
        strdbInfo2 = info2.Text               ' 接続データベース名
        strdbTable = TargetTable.Text         ' 接続テーブル名
        strdbUserid = tmpUid.Text             ' 使用ユーザー名
        strdbPasswd = tmpPass.Text            ' 使用パスワード

        Dim conLnk_CSV As New OleDbConnection
        Dim adpLnk_CSV As OleDbDataAdapter
        Dim cmdLnk_CSV As New OleDbCommand

        ' Unlike the handlers that trim first, this check and the next one compare the raw text,
        ' so a name of only spaces passes them.
        If TargetSetting.Text = "" Then
            MessageBox.Show("設定名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If TargetTable.Text = "" Then
            MessageBox.Show("テーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Try
            '# データベース接続（オプション指定あり）
            '# 全ての取り込み可能なデータ（ADO対応のOLEDB接続により）
            Dim strSQL As String

            ' The connection string is built from the values just copied from the controls; those
            ' controls are filled when a setting is picked in TargetSetting.
            conLnk_CSV.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)

            '## excelファイルのシート名を整理するロジック 2005/11/11 ↓
            Select Case dbFileTypeFlag
                ' For the Excel types the sheet name is bracketed and gets a trailing dollar sign,
                ' so a sheet named Sheet1 is queried as SELECT * From [Sheet1$]; every other type
                ' uses the table name as typed.
                Case 10, 11
                    strSQL = "SELECT * From [" & strdbTable & "$]" '# strDbTableの後に"$"を付加                                                '# Excel用
                Case Else
                    strSQL = "SELECT * From " & strdbTable                          '# Access用
            End Select
            '## excelファイルのシート名を整理するロジック 2005/11/11 ↑

            cmdLnk_CSV.Connection = conLnk_CSV

            conLnk_CSV.Open()
            ' Fill adds rows to an existing table, so without this Clear a second export would
            ' also carry the rows of the previous one.
            dtSetLog.Clear()
            ' テーブルの内容をデータセットに取得（データアダプタの内容をデータセットのデータテーブルに移す）
            '######    テーブル名として"EXPCSV"をつけるという理由により、データセットのTable識別子は使えない。
            adpLnk_CSV = New OleDbDataAdapter(strSQL, conLnk_CSV)
            ' The table name EXPCSV given here is the key that ExportCSV uses to find the rows.
            adpLnk_CSV.Fill(dtSetLog, "EXPCSV")

            Dim FileName As String
            ' The suggested file name is Tbl followed by the current date as eight digits (year,
            ' month, day) and .csv.
            Dim saveFileDialog1 As New SaveFileDialog()
            saveFileDialog1.Title = "CSV出力"
            ' デフォルトのファイル名
            saveFileDialog1.FileName = "Tbl" & Now.ToString("yyyyMMdd") & ".csv"
            saveFileDialog1.Filter = "テキスト ファイル|*.txt;*.csv|すべてのファイル|*.*"
            ' Filter indexes are 1-based, so 2 selects the all-files entry rather than the
            ' text-file entry.
            saveFileDialog1.FilterIndex = 2
            saveFileDialog1.RestoreDirectory = True
            If saveFileDialog1.ShowDialog() = DialogResult.OK Then
                FileName = saveFileDialog1.FileName
                Call ExportCSV(dtSetLog, "EXPCSV", FileName)
            Else
                ' A cancelled dialog leaves without writing a file and without showing the
                ' completion message.
                FileName = ""
                Exit Sub
            End If
            saveFileDialog1.Dispose()
            MessageBox.Show("エクスポートが終了しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch excep As Exception
            ' Any failure (connection, query or file write) ends here with one generic message;
            ' the Finally block below still closes the connection.
            Call MessageBox.Show("CSV形式でエクスポートする際ににエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            If Not conLnk_CSV Is Nothing Then
                conLnk_CSV.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Builds the whole CSV text in memory, with a header of column names and then one line per
    ''' row, each line ending in CR LF, and writes it to DataTarget in one go.
    ''' </summary>
    Private Sub ExportCSV(ByVal DataSource As DataSet, ByVal DataMember As String, ByVal DataTarget As String)
        Dim csvStringB As New System.Text.StringBuilder()
        Dim dtTables As System.Data.DataTable
        dtTables = DataSource.Tables(DataMember)
        'データテーブルのデータをCSVに転記する
        For i As Integer = 0 To dtTables.Columns.Count - 1
            ' Column names are written as they are, without the quoting that data values get.
            csvStringB.Append(dtTables.Columns(i).ColumnName)
            If i < dtTables.Columns.Count - 1 Then
                csvStringB.Append(",")
            End If
        Next
        csvStringB.Append(vbCrLf)
        For j As Integer = 0 To dtTables.Rows.Count - 1
            For k As Integer = 0 To dtTables.Columns.Count - 1
                ' A value holding a comma, a quote or a line break is quoted, its quotes doubled.
                Dim value As String = dtTables.Rows(j)(k).ToString
                ' For example, the value a"b,c is written as "a""b,c" with the quotes around it.
                If value.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then value = """" & value.Replace("""", """""") & """"
                csvStringB.Append(value)
                If k < dtTables.Columns.Count - 1 Then
                    csvStringB.Append(",")
                End If
            Next
            csvStringB.Append(vbCrLf)
        Next

        'ファイル書き込み
        Try
            ' False means an existing file is overwritten, not appended to; the text is encoded as
            ' Shift-JIS.
            Dim wr As New StreamWriter(DataTarget, False, System.Text.Encoding.GetEncoding("shift-jis"))
            wr.Write(csvStringB.ToString())
            wr.Flush()
            wr.Close()
        Catch excep As Exception
            ' The exception is passed on to CsvExport_Click, whose Catch shows the error message.
            Throw excep
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Runs one UPDATE that sets the chosen field to Trim of itself for every row of the chosen
    ''' table or sheet.
    ''' </summary>
    Private Sub DataTrim_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DataTrim.Click

        '### 空白文字を除去するExcelの関数であるTrim関数のSQLでの再現を目的とする

        Dim cnSC As New OleDbConnection
        Dim cmSC As New OleDbCommand

        ' Each input is trimmed before its length is tested, so names made only of spaces are
        ' rejected too.
        If Len(Trim(TargetSetting.Text)) = 0 Then
            MessageBox.Show("設定名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If Len(Trim(TargetTable.Text)) = 0 Then
            MessageBox.Show("テーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If Len(Trim(TargetField.Text)) = 0 Then
            MessageBox.Show("フィールド名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Try
            ' The connection details are read straight from the controls, not from the fields that
            ' CsvExport fills.
            cnSC.ConnectionString = setConnString(info1.Text, info1.Text, info2.Text, tmpUid.Text, tmpPass.Text)
            cnSC.Open()
            cmSC.Connection = cnSC

            '### 空白の除去
            '## excelファイルのシート名を整理するロジック 2005/11/11 ↓
            Select Case dbFileTypeFlag
                ' The Excel types use the same bracket-and-dollar sheet form as the export query;
                ' the table and field names are joined into the SQL text as typed.
                Case 10, 11
                    cmSC.CommandText = "UPDATE [" & TargetTable.Text & "$] SET " & TargetField.Text & " = " & _
                                            "Trim(" & TargetField.Text & ")"                                        '# excel
                Case Else
                    cmSC.CommandText = "UPDATE " & TargetTable.Text & " SET " & TargetField.Text & " = " & _
                                            "Trim(" & TargetField.Text & ")"                                          '# Access
            End Select
            '## excelファイルのシート名を整理するロジック 2005/11/11 ↑

            cmSC.ExecuteNonQuery()
            MessageBox.Show("空白を除去しデータベースを更新しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch EX As Exception
            ' A failure leaves without any message, so the user only sees that the success message
            ' did not appear.
            Exit Sub
        Finally
            If Not cnSC Is Nothing Then
                cnSC.Close()

            End If
        End Try

    End Sub

    ''' <summary>
    ''' Checks that a setting, a table and a field are chosen, then opens FDupliData modally; that
    ''' form reads its inputs from elsewhere.
    ''' </summary>
    Private Sub DupliRecord_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DupliRecord.Click

        If Len(Trim(TargetSetting.Text)) = 0 Then
            MessageBox.Show("設定名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If Len(Trim(TargetTable.Text)) = 0 Then
            MessageBox.Show("テーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If Len(Trim(TargetField.Text)) = 0 Then
            MessageBox.Show("フィールド名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Disposing the default instance after ShowDialog means the next access to FDupliData
        ' creates a fresh form.
        FDupliData.ShowDialog()
        ' The viewers are made anew each time: Mono's grid fails to bind again in a form already shown.
        FDupliData.Dispose()

    End Sub

    ''' <summary>
    ''' Fills TargetSetting with every SettingName in the ConnectRule table, sorted by name, using
    ''' the fixed connection from setDefNbitConnectionString.
    ''' </summary>
    Private Sub FLookDbMnu_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim conConnectRule As New OleDbConnection
        Dim cmdConnectRule As New OleDbCommand

        Try
            conConnectRule.ConnectionString = setDefNbitConnectionString()

            conConnectRule.Open()
            cmdConnectRule.Connection = conConnectRule

            cmdConnectRule.CommandText = "SELECT * FROM ConnectRule ORDER BY SettingName ASC;"

            Dim EXreader As OleDbDataReader = cmdConnectRule.ExecuteReader()

            While EXreader.Read()
                Dim buf As String
                buf = EXreader("SettingName").ToString

                TargetSetting.Items.Add(buf)
            End While

            ' No setting is selected after loading, so the table and connection controls stay
            ' empty until the user picks one.
            TargetSetting.SelectedIndex = -1

            ' Errors in loading are ignored, which leaves the setting list empty or partly filled.
            EXreader.Close()
        Catch EX As Exception
        Finally
            If Not conConnectRule Is Nothing Then
                conConnectRule.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Opens FLookDb modally once a setting and a table are chosen, with a wait cursor shown while
    ''' it loads.
    ''' </summary>
    Private Sub LookDb_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LookDb.Click
        If TargetSetting.Text = "" Then
            MessageBox.Show("設定名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If TargetTable.Text = "" Then
            MessageBox.Show("テーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor
        FLookDb.ShowDialog()
        FLookDb.Dispose()
    End Sub

    ''' <summary>
    ''' Fills the field list each time it drops down by running SELECT * on the chosen table and
    ''' taking the column names from the reader's schema; no rows are read.
    ''' </summary>
    Private Sub TargetField_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TargetField.DropDown

        'TargetFieldのDropDownイベントに変更
        If Len(Trim(TargetSetting.Text)) = 0 Then
            MessageBox.Show("設定名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If Len(Trim(TargetTable.Text)) = 0 Then
            MessageBox.Show("テーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim conTargetField As New OleDbConnection
        Dim cmdTargetField As OleDbCommand
        Dim drTargetField As OleDbDataReader
        Try
            conTargetField.ConnectionString = setConnString(info1.Text, info1.Text, info2.Text, tmpUid.Text, tmpPass.Text)
            conTargetField.Open()
            ' The list is cleared only after the connection opens, so when the connection fails
            ' the previous field names stay in the list.
            TargetField.Items.Clear()
            Dim i As Integer
            Select Case dbFileTypeFlag
                Case 0, 1, 20, 21, 30, 40, 50
                    cmdTargetField = New OleDbCommand("SELECT * FROM " & TargetTable.Text, conTargetField)
                    drTargetField = cmdTargetField.ExecuteReader()
                    For i = 0 To drTargetField.FieldCount - 1
                        TargetField.Items.Add(drTargetField.GetName(i))
                    Next
                Case 10, 11
                    cmdTargetField = New OleDbCommand("SELECT * FROM [" & TargetTable.Text & "$]", conTargetField)
                    drTargetField = cmdTargetField.ExecuteReader()
                    For i = 0 To drTargetField.FieldCount - 1
                        TargetField.Items.Add(drTargetField.GetName(i))
                    Next
                ' For any other type code the list stays empty after the Clear above.
                Case Else

            End Select

        Catch EX As Exception
        Finally
            If Not conTargetField Is Nothing Then
                conTargetField.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Loads the ConnectRule rows for the chosen setting and fills the table list, the credentials,
    ''' the connection labels and values, and the shared dbFileTypeFlag that the other handlers use
    ''' to choose their SQL form.
    ''' </summary>
    Private Sub TargetSetting_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TargetSetting.SelectedIndexChanged

        Dim conFlookDbMnu As New OleDbConnection
        Dim cmdFlookDbMnu As New OleDbCommand


        Try

            conFlookDbMnu.ConnectionString = setDefNbitConnectionString()

            conFlookDbMnu.Open()
            cmdFlookDbMnu.Connection = conFlookDbMnu

            cmdFlookDbMnu.CommandText = "SELECT * FROM ConnectRule WHERE SettingName=? ORDER BY ID;"
            ' OLE DB matches ? placeholders by position, so the parameter name given here is not
            ' used to bind it.
            cmdFlookDbMnu.Parameters.AddWithValue("@SettingName", TargetSetting.Text)

            Dim EXreader As OleDbDataReader = cmdFlookDbMnu.ExecuteReader()

            TargetTable.Items.Clear()

            '## 2012.06.06 項目クリア処理追加
            tmpUid.Text = ""
            tmpPass.Text = ""
            InfoLabel1.Text = ""
            info1.Text = ""
            InfoLabel2.Text = ""
            info2.Text = ""
            TableLabel.Text = ""            '## 2013.09.10

            TargetTable.Text = ""
            TargetField.Text = ""
            TargetType.Text = ""
            tmpUid.Text = ""
            tmpPass.Text = ""

            ' When a setting has several rows (ordered by ID), each row adds its table names while
            ' the connection values are overwritten, so the last row decides them.
            While EXreader.Read()
                Dim sqlbuf As String
                If IsDBNull(EXreader("TableName").ToString) = True Or EXreader("TableName").ToString = "" Then
                Else
                    TargetTable.Items.Add(EXreader("TableName").ToString)
                End If
                If IsDBNull(EXreader("subTableName").ToString) = True Or EXreader("subTableName").ToString = "" Then
                Else
                    TargetTable.Items.Add(EXreader("subTableName").ToString)
                End If
                If IsDBNull(EXreader("subTableName2").ToString) = True Or EXreader("subTableName2").ToString = "" Then
                Else
                    TargetTable.Items.Add(EXreader("subTableName2").ToString)
                End If
                tmpUid.Text = EXreader("dbUserID").ToString()

                sqlbuf = ""
                If Not IsDBNull(EXreader("dbUserID").ToString()) Then
                    ' CryptFlag is set before Cryptogram.Decrypt is called, and tmpPass is filled
                    ' from OrgPasswd only after that call.
                    CryptFlag = "Pass" '@@@2012.10.24/25
                    sqlbuf = EXreader("dbPassword").ToString
                    Cryptogram.Decrypt(sqlbuf)
                    tmpPass.Text = OrgPasswd
                End If
                TargetType.Text = EXreader("dbFileType").ToString()
                ' CShort fails on a type that is not numeric; the exception is caught silently and
                ' the rest of the rows are not read.
                dbFileTypeFlag = CShort(TargetType.Text)

                ' The labels change with the type: file types show a file name, SQL types show a
                ' server and a database, and the Oracle and DB2 types show only a database name.
                Select Case TargetType.Text
                    Case 0, 1   ' DBタイプがMDB or MDE の場合
                        InfoLabel1.Text = "ファイル名"
                        info1.Text = EXreader("fileName").ToString
                        InfoLabel2.Text = ""
                        info2.Text = ""
                        TableLabel.Text = "テーブル名"
                    Case 10, 11   ' DBタイプがXLS or XLSX の場合
                        InfoLabel1.Text = "ファイル名"
                        info1.Text = EXreader("fileName").ToString
                        InfoLabel2.Text = ""
                        info2.Text = ""
                        TableLabel.Text = "ワークシート名"
                    Case 20, 21   ' DBタイプがSQL の場合
                        InfoLabel1.Text = "サーバー名"
                        info1.Text = EXreader("ServerName").ToString
                        InfoLabel2.Text = "データベース名"
                        info2.Text = EXreader("DatabaseName").ToString
                        TableLabel.Text = "テーブル名"
                    Case 30    ' DBタイプがORACLE の場合
                        InfoLabel1.Text = "データベース名"
                        info1.Text = EXreader("ServerName").ToString
                        InfoLabel2.Text = ""
                        info2.Text = ""
                        TableLabel.Text = "テーブル名"
                    Case 40, 50    ' DBタイプがDB2 の場合
                        InfoLabel1.Text = "データベース名"
                        info1.Text = EXreader("ServerName").ToString
                        InfoLabel2.Text = ""
                        info2.Text = ""
                        TableLabel.Text = "テーブル名"
                    Case Else

                End Select

            End While

            EXreader.Close()

        Catch EX As Exception
        Finally
            If Not conFlookDbMnu Is Nothing Then
                conFlookDbMnu.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Opens FTrueData only when the chosen field is a Boolean (Yes/No) column; the check runs for
    ''' every non-Excel type, and the Excel types go on to the form unchecked.
    ''' </summary>
    Private Sub TrueRecord_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TrueRecord.Click

        Dim cn As New OleDbConnection
        Dim cm As OleDbCommand
        Dim rd As OleDbDataReader

        ' Here the setting check tests info1, which is filled only once a setting has been chosen,
        ' rather than the TargetSetting text.
        If Len(Trim(info1.Text)) = 0 Then
            MessageBox.Show("設定名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If Len(Trim(TargetTable.Text)) = 0 Then
            MessageBox.Show("テーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If Len(Trim(TargetField.Text)) = 0 Then
            MessageBox.Show("フィールド名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Try

            cn.ConnectionString = setConnString(info1.Text, info1.Text, info2.Text, tmpUid.Text, tmpPass.Text)
            cn.Open()
            Select Case dbFileTypeFlag
                Case 0, 1, 20, 21, 30, 40, 50
                    cm = New OleDbCommand("SELECT " & TargetField.Text & " FROM " & TargetTable.Text, cn)
                    rd = cm.ExecuteReader
                    ' Only the type of the first column is checked, which is the single field
                    ' named in the SELECT.
                    If rd.GetFieldType(0).ToString <> "System.Boolean" Then
                        MessageBox.Show("Yes/No型フィールドを選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' Exit Sub inside Try still runs the Finally block, so the connection is
                        ' closed before leaving.
                        Exit Sub
                    End If
                Case Else
            End Select

        Catch EX As Exception
            ' On any error FTrueData is not shown and no message appears.
            Exit Sub
        Finally
            If cn IsNot Nothing Then
                cn.Close()
            End If
        End Try
        ' Like FDupliData, the default instance is disposed so that it is made anew on the next
        ' click.
        FTrueData.ShowDialog()
        FTrueData.Dispose()

    End Sub

End Class
