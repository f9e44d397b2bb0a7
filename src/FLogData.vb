' Shows the event log table in a grid, newest first, and lets the user delete one row, delete all
' rows, or export the table to CSV. Load fills dtSetLog and binds the grid, and
' ColumnsWidthControl then sizes the columns by name, so it needs a bound grid. Both single-row
' delete paths go through DataGridView1SelectedDelete, which confirms and deletes the database row
' by ID before the grid row is removed. The export replaces dtSetLog with a new query result and
' passes it to Module8.ExportCSV.
Imports System.Data.OleDb

Friend Class FLogData
    Inherits System.Windows.Forms.Form

    Private Sub FLogData_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Close()
    End Sub
    ''' <summary>
    ''' Load fills this data set and binds the grid to its EventLog table; the CSV export fills a
    ''' new one, so the grid keeps its rows.
    ''' </summary>
    Dim dtSetLog As New DataSet("EventLog")

    ''' <summary>
    ''' Clearing the data set first keeps a repeated load from adding to the old rows. Autosizing is
    ''' switched off before ColumnsWidthControl so that the fixed widths it sets stay in place. Any
    ''' exception, including a missing column name during sizing, is caught here and the form opens
    ''' unchanged.
    ''' </summary>
    Private Sub FLogData_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load


        Dim oleDbcon As New OleDbConnection
        Dim oleDbDacom As New OleDbCommand
        Try

            oleDbcon.ConnectionString = setEVLogConnectionString()
            Dim sqlstr As String = "SELECT * From eventLog ORDER BY ID DESC;"

            oleDbDacom.Connection = oleDbcon

            oleDbcon.Open()

            dtSetLog.Clear()

            Dim dataAdapter As New OleDbDataAdapter(sqlstr, oleDbcon)
            dataAdapter.Fill(dtSetLog, "EventLog")

            Me.DataGridView1.DataSource = dtSetLog.Tables("EventLog")

            Me.DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            ColumnsWidthControl()

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' ID and DATE get fixed widths, and the client width minus 230 is split 30/40/30 over account,
    ''' Result and subject. For example, a client width of 1030 gives w4 = 800, so account = 240,
    ''' Result = 320 and subject = 240. The Double results are rounded when they are assigned to
    ''' Short.
    ''' </summary>
    Private Sub ColumnsWidthControl()
        Dim w1, w3, w4, w5 As Short
        Const s1 As Double = 0.3
        Const s3 As Double = 0.4
        Const s4 As Double = 0.3
        Me.DataGridView1.RowHeadersWidth = 25
        w4 = Me.ClientSize.Width - 230

        w1 = w4 * s1
        w3 = w4 * s3
        w5 = w4 * s4

        With DataGridView1
            .Columns("ID").Width = 50
            .Columns("DATE").Width = 130
            .Columns("account").Width = w1
            .Columns("Result").Width = w3
            .Columns("subject").Width = w5

            ' These four columns stay in the bound table but are hidden in the grid.
            .Columns("rtnOK").Visible = False
            .Columns("rtnNG").Visible = False
            .Columns("delOK").Visible = False
            .Columns("delNG").Visible = False
        End With

    End Sub
    ''' <summary>
    ''' Runs only after the user clicks OK. It deletes every table row in one statement, then
    ''' unbinds the grid instead of clearing dtSetLog, so the view empties while the data set keeps
    ''' its old rows. The connection is closed in Finally whether the delete succeeds or fails.
    ''' </summary>
    Public Sub mnuAllDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAllDel.Click
        If MessageBox.Show("イベントログを全て削除しますがよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then Exit Sub

        Dim oleDbcon As New OleDbConnection
        Dim oleDbDacom As New OleDbCommand
        Try
            oleDbcon.ConnectionString = setEVLogConnectionString()
            oleDbDacom.Connection = oleDbcon
            oleDbcon.Open()

            oleDbDacom.CommandText = "DELETE From eventLog"

            Dim rowsAffected As Integer = oleDbDacom.ExecuteNonQuery()

            Me.DataGridView1.DataSource = Nothing
            Me.DataGridView1.Refresh()

            MessageBox.Show("イベントログを全て削除しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("イベントログ削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If oleDbcon IsNot Nothing Then
                oleDbcon.Close()
            End If
        End Try
    End Sub

    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub FLogData_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' With the grid unbound (after 全て削除 or a failed load) there are no columns to size.
        If DataGridView1.DataSource IsNot Nothing Then ColumnsWidthControl()
    End Sub

    ''' <summary>
    ''' Keeps the grid filling the client area below the top 26 pixels on every size change. Column
    ''' widths are handled separately, in ResizeEnd.
    ''' </summary>
    Private Sub FLogData_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        Me.DataGridView1.SetBounds(0, 26, Me.ClientSize.Width, Me.ClientSize.Height - 26)
    End Sub

    ''' <summary>
    ''' For Delete-key removal, the grid removes the row only when the database delete was confirmed
    ''' and ran without error.
    ''' </summary>
    Private Sub DataGridView1_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DataGridView1.UserDeletingRow
        e.Cancel = Not DataGridView1SelectedDelete()
    End Sub
    ''' <summary>
    ''' Returns False on Cancel or on any exception. It returns True once the DELETE runs, even if
    ''' no row matched. The ID comes from CurrentRow, so a current row must exist.
    ''' </summary>
    Private Function DataGridView1SelectedDelete() As Boolean
        If MessageBox.Show("選択した行を削除してよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then Return False

        Dim oleDbcon As New OleDbConnection
        Dim oleDbDacom As New OleDbCommand
        Try
            oleDbcon.ConnectionString = setEVLogConnectionString()
            oleDbDacom.Connection = oleDbcon
            oleDbcon.Open()

            oleDbDacom.CommandText = "DELETE From eventLog WHERE ID = ?"
            ' OleDb parameters are positional, so the "?" name is ignored and only the order
            ' matters.
            oleDbDacom.Parameters.AddWithValue("?", Me.DataGridView1.CurrentRow.Cells("ID").Value)

            Dim rowsAffected As Integer = oleDbDacom.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("イベントログ削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            If oleDbcon IsNot Nothing Then
                oleDbcon.Close()
            End If
        End Try
        Return True
    End Function

    Private Sub mnuDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        If Not DataGridView1SelectedDelete() Then Exit Sub

        ' The index is read after a successful database delete and before CurrentCell is cleared,
        ' so it still refers to the row that was removed from the database.
        Dim nRCIndex As Integer = Me.DataGridView1.CurrentRow.Index
        ' The bound row is removed through the binding with no current cell: Mono's Rows.RemoveAt leaves the data row and shows another row gone.
        Me.DataGridView1.CurrentCell = Nothing
        Me.BindingContext(Me.DataGridView1.DataSource).RemoveAt(nRCIndex)

    End Sub

    ''' <summary>
    ''' Shows the Excel warning before each export, then fills the new data set with no ORDER BY, so
    ''' the file rows come in whatever order the database returns them.
    ''' </summary>
    Private Sub mnuCsvEXport_Click(sender As Object, e As EventArgs) Handles mnuCsvEXport.Click
        Dim con As OleDbConnection = New OleDbConnection(setLogConnectionString)
        Try
            MessageBox.Show( _
                "出力したファイルをEXcelで開くと「SYLK: ファイル形式が正しくありません。」というメッセージが" & vbCrLf &
                "表示され開くことができません。" & vbCrLf & vbCrLf &
                "この現象は、CSVファイルの1行目の先頭のデータが「ID」で始まるためにExcelがSYLK形式のファイルと" & vbCrLf &
                "誤認識してしまうためです。" & vbCrLf &
                "ファイルは正しく出力されていますのでテキストエディタ等で開いてご利用ください。" & vbCrLf &
                "Excelで開く場合は、事前にテキストエディタで開き「ID」をダブルコーテーションで囲むか別名にしてください。" _
                , "CSV出力に際しての注意事項", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            ' A new data set for the export: Mono's grid shows no rows once its bound table is refilled.
            dtSetLog = New DataSet("EventLog")
            Dim oleDbDtaAdaptr As OleDbDataAdapter = New OleDbDataAdapter("SELECT * FROM eventlog", con)

            oleDbDtaAdaptr.Fill(dtSetLog, "EventLog")

            Dim sfdOleDb As New SaveFileDialog()
            sfdOleDb.Title = "CSV出力"
            ' When SysFileType is 1, the dialog starts in the common application data folder;
            ' otherwise it starts in the per-user folder.
            If SysFileType = 1 Then
                sfdOleDb.InitialDirectory = strCommonAppDataPath & "\"
            Else
                sfdOleDb.InitialDirectory = strAppDataPath & "\"
            End If
            ' The suggested name is "eventlog" followed by today's date as yyyyMMdd.
            sfdOleDb.FileName = "eventlog" & Now.ToString("yyyyMMdd") & ".csv"
            sfdOleDb.Filter = "テキスト ファイル|*.txt;*.csv|すべてのファイル|*.*"
            ' Index 2 selects the second filter pair, *.* for all files.
            sfdOleDb.FilterIndex = 2
            sfdOleDb.RestoreDirectory = True
            Dim saveFileName As String
            If sfdOleDb.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                saveFileName = sfdOleDb.FileName
                Module8.ExportCSV(dtSetLog, "EventLog", saveFileName)
            Else
                saveFileName = ""
                ' On Cancel, the method exits before the completion message, but Finally still
                ' closes the connection.
                Exit Sub
            End If
            sfdOleDb.Dispose()

            MessageBox.Show("イベントログのエクスポートが終了しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("イベントログをCSV形式でエクスポートする際ににエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If con IsNot Nothing Then
                con.Close()
            End If
        End Try

    End Sub
End Class
