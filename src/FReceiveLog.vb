''' <summary>
''' Shows the receiveLog table in a grid and lets the user export it to CSV, delete the current row,
''' or delete every row. Load fills the "RLog" table of dtSetR, newest MailNo first, binds the grid
''' to it and sizes the columns, and each resize sizes them again. Each database action opens its
''' own OleDb connection and closes it in Finally. Row deletion removes the record from the database
''' first and only then from the bound table, so a failed delete leaves the grid as it was. The
''' export reads the table again into a new data set, and the grid stays bound to the table that
''' Load filled.
''' </summary>
Public Class FReceiveLog
    ''' <summary>
    ''' Load binds the grid to this data set's "RLog" table; the CSV export fills a new one.
    ''' </summary>
    Dim dtSetR As New DataSet("RLog")

    Private Sub mnuExit_Click(sender As Object, e As EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub mnuCsvEXport_Click(sender As Object, e As EventArgs) Handles mnuCsvEXport.Click
        ' The export uses setLogConnectionString, while load and delete use
        ' setEVLogConnectionString. The connection is never opened here because Fill opens and
        ' closes a closed connection itself.
        Dim cnRL As New OleDb.OleDbConnection(setLogConnectionString())

        '受信履歴をCSVエクスポート
        Try
            Dim daRealAPI As OleDb.OleDbDataAdapter
            Dim destString As String
            '履歴データを引き抜き
            ' A new data set for the export: Mono's grid shows no rows once its bound table is refilled.
            dtSetR = New DataSet("RLog")
            ' There is no ORDER BY, so the CSV need not follow the grid's MailNo-descending order.
            daRealAPI = New OleDb.OleDbDataAdapter("SELECT * FROM receiveLog", cnRL)
            daRealAPI.Fill(dtSetR, "RLog")

            Dim sfdl As New SaveFileDialog()
            sfdl.Title = "CSV出力"


            ' A SysFileType of 1 starts the dialog in the common app data folder, and any other
            ' value starts it in the per-user folder.
            If SysFileType = 1 Then
                sfdl.InitialDirectory = strCommonAppDataPath & "\"
            Else
                sfdl.InitialDirectory = strAppDataPath & "\"
            End If
            sfdl.FileName = "receiveLog" & Now.ToString("yyyyMMdd") & ".csv"
            sfdl.Filter = _
                 "テキスト ファイル|*.txt;*.csv|すべてのファイル|*.*"
            ' FilterIndex counts from 1, so 2 preselects the all-files filter.
            sfdl.FilterIndex = 2
            sfdl.RestoreDirectory = True

            ' Cancel leaves through Exit Sub, which skips Dispose and the completion message, but
            ' Finally still closes the connection.
            If sfdl.ShowDialog() = DialogResult.OK Then
                destString = sfdl.FileName
                ExportCSV(dtSetR, "RLog", destString)
            Else
                destString = ""
                Exit Sub
            End If

            sfdl.Dispose()
            MessageBox.Show("受信メールログのエクスポートが終了しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("受信メールログをCSV形式でエクスポートする際ににエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not cnRL Is Nothing Then cnRL.Close()
        End Try

    End Sub

    Private Sub mnuDelete_Click(sender As Object, e As EventArgs) Handles mnuDelete.Click
        '選択レコード削除メニュー動作
        If Not DataGridView1SelectedDelete() Then Exit Sub
        ' The index is read only after the database delete has succeeded. The grid is bound
        ' straight to the table, so the grid row index matches the binding position.
        Dim RowIndex As Integer = DataGridView1.CurrentRow.Index
        ' The bound row is removed through the binding with no current cell: Mono's Rows.RemoveAt leaves the data row and shows another row gone.
        DataGridView1.CurrentCell = Nothing
        ' Removing through the currency manager deletes the DataRow from the bound table. Nothing
        ' is saved back here, because the database row is already gone.
        BindingContext(DataGridView1.DataSource).RemoveAt(RowIndex)
    End Sub

    Private Function DataGridView1SelectedDelete() As Boolean
        '選択レコードを削除するかどうかを確認するダイアログ
        If MessageBox.Show("選択した行を削除してよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Cancel Then
            Return False
        End If

        'メールログレコードを削除する処理
        Dim cnRL As New OleDb.OleDbConnection
        Dim cmRL As New OleDb.OleDbCommand
        Try
            cnRL.ConnectionString = setEVLogConnectionString()
            cmRL.Connection = cnRL
            cnRL.Open()
            cmRL.CommandText = "DELETE From receiveLog WHERE MailNo = ?"
            ' OleDb matches parameters by position, so only the order fills the "?" placeholder
            ' and the "@MailNo" name plays no part.
            cmRL.Parameters.AddWithValue("@MailNo", Me.DataGridView1.CurrentRow.Cells.Item("MailNo").Value)
            Dim count As Integer = cmRL.ExecuteNonQuery
        Catch ex As Exception
            MessageBox.Show("受信メールログ削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Returning False makes the caller leave the grid untouched.
            Return False
        Finally
            If Not cnRL Is Nothing Then cnRL.Close()
        End Try
        Return True
    End Function

    Private Sub mnuAllDel_Click(sender As Object, e As EventArgs) Handles mnuAllDel.Click
        '全レコード削除
        If MessageBox.Show("受信メールログを全て削除しますがよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        Dim cnRL As New OleDb.OleDbConnection
        Dim cmRL As New OleDb.OleDbCommand
        Try
            cnRL.ConnectionString = setEVLogConnectionString()
            cmRL.Connection = cnRL
            cnRL.Open()
            cmRL.CommandText = "DELETE From receiveLog"
            Dim count As Integer = cmRL.ExecuteNonQuery
            ' Unbinding empties the grid, but dtSetR keeps its old rows until the next Load.
            DataGridView1.DataSource = Nothing
            DataGridView1.Refresh()
            MessageBox.Show("受信メールログを全て削除しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("受信メールログ削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not cnRL Is Nothing Then cnRL.Close()
        End Try

    End Sub

    Private Sub FReceiveLog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'ADO.Netでデータをひっぱってくる
        Dim cnRL As New OleDb.OleDbConnection
        Dim cmRL As New OleDb.OleDbCommand
        Try
            cnRL.ConnectionString = setEVLogConnectionString()

            Dim strGetSQL As String = "SELECT * From receiveLog ORDER BY MailNo DESC;"

            cmRL.Connection = cnRL
            cnRL.Open()
            ' Clearing empties the rows of every table, so a later Fill does not add onto rows
            ' already held.
            dtSetR.Clear()
            Dim daRealAPI As New OleDb.OleDbDataAdapter(strGetSQL, cnRL)
            daRealAPI.Fill(dtSetR, "RLog")

            ' No auto-size while the columns are bound: Resize has already set AllCells, and Mono's grid
            ' then fails to bind.
            DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            DataGridView1.DataSource = dtSetR.Tables("RLog")

            ' Called after binding, this turns AllCells auto-size back on.
            ColumnsWidthControl()
        Catch ex As Exception
            ' Unlike the other handlers, this shows the full exception text.
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    Private Sub ColumnsWidthControl()
        DataGridView1.RowHeadersWidth = 25
        Dim inTotalWidth, inHeight As Int16
        inTotalWidth = Me.ClientSize.Width
        inHeight = Me.ClientSize.Height
        'データ幅をフォームサイズにあわせる
        DataGridView1.Width = inTotalWidth
        ' The grid fills the client width and the client height less 26 pixels, so a
        ' 600-pixel-high client gives a 574-pixel grid.
        DataGridView1.Height = inHeight - 26
        ' 自動的に幅があわせられるモード
        DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
    End Sub

    Private Sub FReceiveLog_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Every resize fits the grid to the form again and reapplies AllCells.
        ColumnsWidthControl()
    End Sub
End Class
