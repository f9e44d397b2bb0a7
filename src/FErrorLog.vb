' Shows the error-mail log table in a grid and lets the user inspect, delete and export its rows.
' Each database action opens its own OleDb connection from setLogConnectionString and closes it in
' a Finally block. Loading fills the shared data set dtSetLog and binds the grid to it. Clicking a
' row copies its hidden Body and Header columns into two text boxes and turns its ErrorCode into a
' guidance message. Single-row deletes from the grid's Delete key and from the menu both go
' through one confirm-and-delete function, which removes the database row before the grid row.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Friend Class FErrorLog
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the table the grid is bound to. The CSV export replaces it with a fresh copy, so after
    ''' an export it is no longer the grid's source.
    ''' </summary>
    Private dtSetLog As New DataSet("ErrorLog")

    Private Sub FErrorLog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim Cn As New OleDbConnection
        Dim DataAdapter As OleDbDataAdapter
        Dim OleCommand As New OleDbCommand
        Dim strSql As String

        Try
            ' Any exception in this block is swallowed with no message. If it happens before the
            ' DataSource assignment, the grid stays unbound, which ResizeEnd checks for.
            Cn.ConnectionString = setLogConnectionString()
            strSql = "SELECT * From errorLog ORDER BY DATE DESC;"
            OleCommand.Connection = Cn
            Cn.Open()

            ' Clear empties every table in the set, so a refill does not append to old rows.
            dtSetLog.Clear()
            ' The connection is already open here, so Fill leaves it open and the Finally block
            ' closes it.
            DataAdapter = New OleDbDataAdapter(strSql, Cn)
            DataAdapter.Fill(dtSetLog, "ErrorLog")

            DataGridView1.DataSource = dtSetLog.Tables("ErrorLog")
            ' Auto-sizing is turned off so that the explicit widths set next are kept.
            DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

            ColumnsWidthControl()

        Catch ex As Exception
        Finally
            If Not Cn Is Nothing Then Cn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Gives ID, ErrorCode and Date fixed widths and splits the remaining client width 40/30/30
    ''' across Subject, From and To. Header and Body are hidden because the text boxes show them
    ''' instead. Every named column must exist in the bound table, so this is only called while the
    ''' grid is bound.
    ''' </summary>
    Private Sub ColumnsWidthControl()

        Dim FormWidth As Short
        Dim SubjectW, FromW, ToW As Short

        DataGridView1.RowHeadersWidth = 25

        With DataGridView1

            ' Example: a client width of 1000 leaves 660, giving Subject 264, From 198 and To 198.
            ' The Short conversions round to the nearest integer.
            FormWidth = Me.ClientSize.Width - 340
            SubjectW = CType(FormWidth * 0.4, Short)
            FromW = CType(FormWidth * 0.3, Short)
            ToW = CType(FormWidth * 0.3, Short)

            .Columns("ID").Width = 70
            .Columns("ErrorCode").Width = 70
            .Columns("Date").Width = 150
            .Columns("Subject").Width = SubjectW
            .Columns("From").Width = FromW
            .Columns("To").Width = ToW
            .Columns("Header").Visible = False
            .Columns("Body").Visible = False

        End With

    End Sub

    ''' <summary>
    ''' Asks for confirmation and deletes every row of errorLog in one statement. It then unbinds
    ''' the grid rather than reloading it, so dtSetLog still holds the old rows until it is
    ''' refilled.
    ''' </summary>
    Public Sub mnuAllDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAllDel.Click

        If MessageBox.Show("エラーメールログを全て削除しますがよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Exit Sub

        Dim Cn As New OleDbConnection
        Dim OleCommand As New OleDbCommand
        Dim Return_value As Integer

        Try
            Cn.ConnectionString = setLogConnectionString()
            OleCommand.Connection = Cn
            Cn.Open()

            OleCommand.CommandText = "DELETE From errorLog"
            Return_value = OleCommand.ExecuteNonQuery()

            ' Once unbound, the grid has no columns, which is why ResizeEnd skips
            ' ColumnsWidthControl from then on.
            DataGridView1.DataSource = Nothing
            DataGridView1.Refresh()
            MessageBox.Show("エラーメールログを全て削除しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("エラーメールログ削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not Cn Is Nothing Then Cn.Close()

        End Try


    End Sub

    Private Sub DataGridView1_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DataGridView1.UserDeletingRow

        ' The grid removes the row itself once this handler returns, unless the delete is cancelled.
        e.Cancel = Not DataGridView1SelectedDelete()

    End Sub

    ''' <summary>
    ''' Runs the shared confirm-and-delete first and only touches the grid when that returned True.
    ''' </summary>
    Public Sub mnuDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDelete.Click

        If Not DataGridView1SelectedDelete() Then Exit Sub
        ' The index is read before CurrentCell is cleared, because with no current cell CurrentRow
        ' is Nothing.
        Dim n As Integer = DataGridView1.CurrentRow.Index
        ' The bound row is removed through the binding with no current cell: Mono's Rows.RemoveAt leaves the data row and shows another row gone.
        DataGridView1.CurrentCell = Nothing
        BindingContext(DataGridView1.DataSource).RemoveAt(n)

    End Sub

    ''' <summary>
    ''' Confirms with the user, then deletes the errorLog row whose ID matches the current grid row.
    ''' Returns False on cancel, or on any exception after showing an error box, and True otherwise.
    ''' Callers remove the grid row only on True.
    ''' </summary>
    Private Function DataGridView1SelectedDelete() As Boolean

        If MessageBox.Show("選択した行を削除してよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then Return False

        Dim Cn As New OleDbConnection
        Dim OleCommand As New OleDbCommand
        Dim Return_value As Integer

        Try
            Cn.ConnectionString = setLogConnectionString()
            OleCommand.Connection = Cn
            Cn.Open()

            ' OleDb binds parameters by position to each ?, so the name given to AddWithValue is
            ' not used to match them.
            OleCommand.CommandText = "DELETE From errorLog WHERE ID = ?"
            OleCommand.Parameters.AddWithValue("@ID", DataGridView1.CurrentRow.Cells("ID").Value)
            Return_value = OleCommand.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("エラーメールログ削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            If Not Cn Is Nothing Then Cn.Close()

        End Try
        Return True
    End Function

	Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
		Me.Close()
	End Sub

	Private Sub FErrorLog_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd

        ' With the grid unbound (after 全て削除 or a failed load) there are no columns to size.
        If DataGridView1.DataSource IsNot Nothing Then Call ColumnsWidthControl()

	End Sub

    ''' <summary>
    ''' Lays out four controls below a 26-pixel strip at the top. The grid fills the upper half of
    ''' the remaining height, MailBody takes the lower-left quarter, and MailHeader sits above
    ''' ErrorGuide in the lower-right quarter. Example with an 800 by 626 client area: grid 800x300
    ''' at y 26, MailBody 400x300 at (0, 326), MailHeader 400x240 at (400, 326), ErrorGuide 400x50
    ''' at (400, 576), ending at the bottom edge.
    ''' </summary>
    Private Sub FErrorLog_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged

        Dim FormW, FormH As Integer
        Dim Column1W, Column1H As Integer
        Dim Column2W, Column2Y, Column2H As Integer

        FormW = Me.ClientSize.Width
        FormH = Me.ClientSize.Height

        Call DataGridView1.SetBounds(0, 26, FormW, CInt((FormH - 26) / 2), BoundsSpecified.All)

        Column1H = CInt((FormH - 26) / 2)
        Column2Y = Column1H + 26
        Column1W = CInt(FormW / 2)
        ' MailHeader is 60 pixels shorter than the lower half, which leaves room for ErrorGuide,
        ' with a 10-pixel gap in the example.
        Column2H = Column1H - 60
        ' Column2W is used as a y coordinate: it places ErrorGuide 50 pixels above the bottom of
        ' the client area.
        Column2W = FormH - 50
        Call MailBody.SetBounds(0, Column2Y, Column1W, CInt((FormH - 26) / 2), BoundsSpecified.All)
        Call MailHeader.SetBounds(Column1W, Column2Y, Column1W, Column2H, BoundsSpecified.All)

        Call ErrorGuide.SetBounds(Column1W, Column2W, Column1W, 50, BoundsSpecified.All)


    End Sub

    ''' <summary>
    ''' Fills the three text boxes from the current row, which the click has already made current.
    ''' DBNull cells give empty text.
    ''' </summary>
    Private Sub DataGridView1_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick

        If IsDBNull(DataGridView1.CurrentRow.Cells("Body").Value) Then
            MailBody.Text = ""
        Else
            ' With Option Strict Off, the Object cell value is converted implicitly to String
            ' here, and to Integer for ErrorCode below.
            MailBody.Text = DataGridView1.CurrentRow.Cells("Body").Value
        End If

        If IsDBNull(DataGridView1.CurrentRow.Cells("Header").Value) Then
            MailHeader.Text = ""
        Else
            MailHeader.Text = DataGridView1.CurrentRow.Cells("Header").Value
        End If

        If IsDBNull(DataGridView1.CurrentRow.Cells("ErrorCode").Value) Then
            ErrorGuide.Text = ""
        Else
            Dim n As Integer = DataGridView1.CurrentRow.Cells("ErrorCode").Value
            ' Each listed negative ErrorCode maps to a fixed guidance message for the user.
            Select Case n
                Case -1
                    ErrorGuide.Text = "送信先アドレスに使用不可文字があります｡アドレスをご確認ください｡"
                Case -100
                    ErrorGuide.Text = "本文の取得に失敗しました。再受信してください。"
                Case -101
                    ErrorGuide.Text = "読込もうとしているメールのSubjectが受信メール設定で指定したSubjectと一致しているか確認してください。"
                Case -102
                    ErrorGuide.Text = "データベースフィールドのテキスト型・メモ型・ハイパーリンク型レコードの空文字列の許可がはいになっているか確認してください。また、インデックスがはい（重複なし）に設定されている場合で、重複するデータを読込もうとしていないかも確認して下さい。"
                Case -103
                    ErrorGuide.Text = "データベースフィールドのデータ型と一致しない項目があります。"
                Case -104
                    ErrorGuide.Text = "受信メールで設定したデータベースファイルが存在しないか、壊れている可能性があります。"
                Case -105
                    ErrorGuide.Text = "受信メールの項目名がデータベースのフィールド名と一つも一致していないません。"
                Case -106
                    ErrorGuide.Text = "受信メールの項目名がデータベースのサブテーブル(1)のフィールド名と一つも一致していません。サブテーブル(1)の設定に誤りがないかも確認してください。"
                Case -107
                    ErrorGuide.Text = "受信メールの項目名がデータベースのサブテーブル(2)フィールド名と一つも一致していません。サブテーブル(2)の設定に誤りがないかも確認してください。"
                Case -108
                    ErrorGuide.Text = "メインテーブルとサブテーブル(1)のリンク間設定に問題があります。"
                Case -109
                    ErrorGuide.Text = "サブテーブル(1)とサブテーブル(2)のリンク間設定に問題があります。"
                Case -110
                    ErrorGuide.Text = "テータベースにテーブルが見つかりません。"
                Case -111
                    ErrorGuide.Text = "定義ファイルが見つかりません。"
                Case -112
                    ErrorGuide.Text = "定義ファイルを確認してください。"
                Case -113
                    ErrorGuide.Text = "サブテーブル1またはサブテーブル2のテーブル名に予約語が使用されている可能性があります。"
                Case -115
                    ErrorGuide.Text = "本文取得モードで処理に失敗しました。データベースのカラム名に予約語やハイフンが使用されていたり、カラムのデータ型が正しくない可能性があります。"
                Case -200
                    ErrorGuide.Text = "255文字上を削除して取り込みました。"
                Case -201
                    ErrorGuide.Text = "データベースのフィールドサイズが小さいために受信した値がカットされて読込まれています。" & vbCrLf & "フィールドサイズを大きくしてください｡"
                Case -202
                    ErrorGuide.Text = "データベースのフィールドサイズが小さいために受信した値を出力できませんでした。"
                Case -203
                    ErrorGuide.Text = "MySQLメインテーブルのtext型フィールドが正しく更新されない可能性があります。メインテーブルにオートインクリメントフィールドが存在せず、サブテーブル(1)も使用していない場合に、text型フィールド更新時に発生します。"
                Case -204
                    ErrorGuide.Text = "MySQLサブテーブル(1)のtext型フィールドが正しく更新されない可能性があります。サブテーブル(1)にオートインクリメントフィールドが存在せず、サブテーブル(2)も使用していない場合に、text型フィールド更新時に発生します。"
                Case -205
                    ErrorGuide.Text = "MySQLサブテーブル(2)のtext型フィールドが正しく更新されない可能性があります。サブテーブル(2)にオートインクリメントフィールドが存在いない場合に、text型フィールド更新時に発生します。"
                Case -301
                    ErrorGuide.Text = "照合先のデータベースに対して処理を実行できませんでした。"
                Case -302
                    ErrorGuide.Text = "照合先のデータベースを開くことが出来ませんでした。テーブル（表）やフィールド（列）の名前に適切でない文字が使用されている可能性があります。"
            End Select
        End If


    End Sub

    ''' <summary>
    ''' Re-reads the whole errorLog table into a new dtSetLog, asks for a file name and passes the
    ''' table to ExportCSV. A warning about Excel's SYLK detection comes first, because the CSV's
    ''' first field is ID.
    ''' </summary>
    Private Sub mnuCsvExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCsvExport.Click

        Dim Cn As New OleDbConnection(setLogConnectionString())
        Dim DataAdapter As OleDbDataAdapter
        Dim strCsvPath As String

        Try
            MessageBox.Show("出力したファイルをEXcelで開くと「SYLK: ファイル形式が正しくありません。」というメッセージが" & vbCrLf &
                             "表示され開くことができません。" & vbCrLf & vbCrLf &
                             "この現象は、CSVファイルの1行目の先頭のデータが「ID」で始まるためにExcelがSYLK形式のファイルと" & vbCrLf &
                             "誤認識してしまうためです。" & vbCrLf &
                             "ファイルは正しく出力されていますのでテキストエディタ等で開いてご利用ください。" & vbCrLf &
                             "Excelで開く場合は、事前にテキストエディタで開き「ID」をダブルコーテーションで囲むか別名にしてください。",
                             "CSV出力に際しての注意事項", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            ' A new data set for the export: Mono's grid shows no rows once its bound table is refilled.
            Me.dtSetLog = New DataSet("ErrorLog")
            ' Cn was never opened, so Fill opens and closes it itself. This query has no ORDER BY,
            ' unlike the grid's.
            DataAdapter = New OleDbDataAdapter("SELECT * FROM errorlog", Cn)
            DataAdapter.Fill(dtSetLog, "ErrorLog")

            Dim SFD As New SaveFileDialog

            SFD.Title = "CSV出力"
            ' SysFileType 1 starts the dialog in the common application data folder; any other
            ' value starts it in the per-user one.
            If SysFileType = 1 Then
                SFD.InitialDirectory = strCommonAppDataPath & "\"
            Else
                SFD.InitialDirectory = strAppDataPath & "\"
            End If
            ' The default name is errorlog followed by today's date as eight digits: year, then
            ' month, then day.
            SFD.FileName = "errorlog" & Now.ToString("yyyyMMdd") & ".csv"
            SFD.Filter = "テキスト ファイル|*.txt;*.csv|すべてのファイル|*.*"
            ' FilterIndex is 1-based, so 2 preselects the all-files filter.
            SFD.FilterIndex = 2
            SFD.RestoreDirectory = True

            If SFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
                strCsvPath = SFD.FileName
                Call ExportCSV(dtSetLog, "ErrorLog", strCsvPath)
            Else
                strCsvPath = ""
                ' Exit Sub inside Try still runs the Finally block, so the connection is closed on
                ' cancel too.
                Exit Sub
            End If

            SFD.Dispose()

            MessageBox.Show("エラーメールログのエクスポートが終了しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception

            MessageBox.Show("エラーメールログをCSV形式でエクスポートする際ににエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            ' Close on an already closed connection has no effect, so this also covers the case
            ' where Fill has closed it.
            If Not Cn Is Nothing Then Cn.Close()
        End Try

    End Sub
End Class
