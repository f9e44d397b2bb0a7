' Shows the table chosen on the FLookDbMnu form in a grid and lets the user delete every row or
' only the current row. The load handler copies the connection details and the table name from
' FLookDbMnu into private fields. Each later handler builds its own OleDb connection from those
' fields through setConnString and closes it in Finally. The global dbFileTypeFlag picks the SQL
' form: for 10 and 11 the table is written in brackets with a trailing "$", otherwise by its plain
' name. A row leaves the grid only after its database delete has succeeded.
Option Strict Off
Option Explicit On

Friend Class FLookDb
	Inherits System.Windows.Forms.Form
	
	Const acExport As Short = 1
    ''' <summary>
    ''' Set once in FLookDb_Load and reused by every handler, so a change on FLookDbMnu after this
    ''' form opens does not reach it.
    ''' </summary>
    Private strdbInfo1 As String
    Private strdbInfo2 As String
    Private strdbTable As String
    Private strdbUserid As String
    Private strdbPasswd As String
	'----------------------------------------------------------------
	'   画面ロード処理
	'----------------------------------------------------------------
	Private Sub FLookDb_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' 初期値設定
        strdbInfo1 = FLookDbMnu.info1.Text 'データベース名称
        strdbInfo2 = FLookDbMnu.info2.Text
        strdbTable = FLookDbMnu.TargetTable.Text
        strdbUserid = FLookDbMnu.tmpUid.Text
        strdbPasswd = FLookDbMnu.tmpPass.Text

        Dim cnDb As New OleDb.OleDbConnection
        Dim da As OleDb.OleDbDataAdapter
        Dim cmDb As New OleDb.OleDbCommand

        Try
            ' IPADは エクセル取得
            ' データベースオープン
            cnDb.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)

            Dim dsDataset As DataSet
            Dim sSelect As String

            ' DBの種類による操作対象の変更
            Select Case dbFileTypeFlag
                ' With a table name of Sheet1 this gives "SELECT * From [Sheet1$]". The edit menu
                ' is turned off only on this branch.
                Case 10, 11
                    sSelect = "SELECT * From [" & strdbTable & "$]"
                    mnuEdit.Enabled = False ' 編集機能は実行できません - IPADはデータ操作不可
                Case Else
                    sSelect = "SELECT * From " & strdbTable
            End Select

            With cmDb
                .Connection = cnDb
                cnDb.Open()

                ' データセットへFill
                dsDataset = New DataSet("lookdb")
                da = New OleDb.OleDbDataAdapter(sSelect, cnDb)
                ' The rows are loaded under the fixed table name "ErrorLog" whatever the source is
                ' called, and the binding on the next line looks them up by that same name.
                da.Fill(dsDataset, "ErrorLog")

                ' データグリットへバインド
                DataGridView1.DataSource = dsDataset.Tables("ErrorLog")
                DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

            End With
        Catch ex As Exception
            ' Any failure in opening, querying or binding ends here with one generic message, and
            ' the grid keeps whatever it showed before.
            MessageBox.Show("データの読み込みの際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not cnDb Is Nothing Then
                Call cnDb.Close()
            End If
            ' The cursor is reset to the default whether or not the load succeeded.
            Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub
	
	'選択データベースの一括削除

	Sub mnuAllDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAllDel.Click
        Dim lngRet As Integer

        ' Cancel returns before any connection is created.
        If MessageBox.Show("全てのデータを削除しますがよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        Dim cnDb As New OleDb.OleDbConnection
        Dim cmDb As New OleDb.OleDbCommand

        Try
            ' データベースオープン
            cnDb.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)

            With cmDb
                .Connection = cnDb
                cnDb.Open()

                ' DBの種類による操作対象の変更
                Select Case dbFileTypeFlag
                    Case 10, 11
                        ' There is no WHERE clause, so every row of the target is deleted, and the
                        ' count in lngRet is not checked.
                        .CommandText = "DELETE From [" & strdbTable & "$]"
                    Case Else
                        .CommandText = "DELETE From " & strdbTable
                End Select

                lngRet = .ExecuteNonQuery()
                ' The grid is unbound rather than refilled, so it stays empty until the form is
                ' opened again.
                DataGridView1.DataSource = Nothing
                DataGridView1.Refresh()
                MessageBox.Show("全てのデータを削除しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End With
        Catch ex As Exception
            MessageBox.Show("削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not cnDb Is Nothing Then
                Call cnDb.Close()
            End If
        End Try
    End Sub
	
    ' 選択行の削除
    Private Function DataGridView1SelectedDelete() As Boolean
        ' 確認メッセージ表示
        If MessageBox.Show("選択した行を削除してよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then
            ' A False result tells mnuDelete_Click to leave the grid row in place.
            Return False
        End If

        Dim cnDb As New OleDb.OleDbConnection
        Dim cmDb As New OleDb.OleDbCommand

        Try
            ' データベースオープン
            cnDb.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)

            With cmDb
                .Connection = cnDb
                cnDb.Open()

                ' DBの種類による操作対象の変更
                Select Case dbFileTypeFlag
                    Case 10, 11
                        ' OleDb matches "?" placeholders by position, so the name "@ID" given
                        ' below plays no part. The value comes from the ID column of the current
                        ' row. If there is no current row, the exception is caught and the
                        ' function returns False.
                        .CommandText = "DELETE From [" & strdbTable & "$] WHERE ID = ?"
                    Case Else
                        .CommandText = "DELETE From " & strdbTable & " WHERE ID = ?"
                End Select
                .Parameters.AddWithValue("@ID", DataGridView1.CurrentRow.Cells("ID").Value)

                Call .ExecuteNonQuery()
            End With
            ' True only means that no exception was raised. A statement that matched no row still
            ' returns True.
            Return True
        Catch ex As Exception
            ' エラー時
            MessageBox.Show("削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            If Not cnDb Is Nothing Then
                cnDb.Close()
            End If
        End Try
    End Function

    ' 選択行データベースの削除
    Sub mnuDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDelete.Click

        ' 選択行データベースの削除処理
        If Not DataGridView1SelectedDelete() Then
            Exit Sub
        End If

        ' The index is read before CurrentCell is cleared, because clearing it also clears
        ' CurrentRow.
        Dim _Row As Integer = DataGridView1.CurrentRow.Index

        ' データグリットビューからの削除
        ' The bound row is removed through the binding with no current cell: Mono's Rows.RemoveAt leaves the data row and shows another row gone.
        DataGridView1.CurrentCell = Nothing
        ' The CurrencyManager for the bound DataTable deletes the row at that position, so the
        ' grid and its data stay in step without a reload.
        BindingContext(DataGridView1.DataSource).RemoveAt(_Row)

    End Sub
	
	'画面を閉じる
	Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
		Me.Close()
	End Sub

    '画面サイズ変更時の処理
    Private Sub FLookDb_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        Dim rcForm As System.Drawing.Size

        rcForm = Me.ClientSize
        ' The grid starts 26 pixels down and fills the rest of the client area. For an 800×600
        ' client area it is set to 800×574 at y = 26.
        DataGridView1.SetBounds(0, 26, rcForm.Width, rcForm.Height - 26, System.Windows.Forms.BoundsSpecified.All)
    End Sub
End Class
