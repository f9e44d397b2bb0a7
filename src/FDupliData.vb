Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic


Friend Class FDupliData
	Inherits System.Windows.Forms.Form

    Dim dtSetLog As New System.Data.DataSet("DupliData")
    ''' <summary>
    ''' Connection and target values copied from FLookDbMnu's text boxes at load and again before
    ''' deleting all. DataGridView1SelectedDelete reads them as they were last copied, so it depends
    ''' on one of those having run.
    ''' </summary>
    Private strdbInfo1 As String
    Private strdbInfo2 As String
    Private strdbTable As String
    Private strdbField As String
    Private strdbUserid As String
    Private strdbPasswd As String

	''' <summary>
	''' Reads the target table and field from FLookDbMnu, opens the connection, and fills the grid
	''' with every row whose field value occurs more than once. Any exception shows the message and
	''' leaves the grid unfilled by this call.
	''' </summary>
	Private Sub FDupliData_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		strdbInfo1 = FLookDbMnu.info1.Text
		strdbInfo2 = FLookDbMnu.info2.Text
		strdbTable = FLookDbMnu.TargetTable.Text
		strdbField = FLookDbMnu.TargetField.Text
		strdbUserid = FLookDbMnu.tmpUid.Text
		strdbPasswd = FLookDbMnu.tmpPass.Text
		
		Dim strDupliQuerys As String
		Dim mydAdapter As System.Data.OleDb.OleDbDataAdapter
		Dim cn As New System.Data.OleDb.OleDbConnection
		Dim cmd As New System.Data.OleDb.OleDbCommand


		Try
			'接続用の文字列と接続オブジェクトの作成
			cn.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)
			
			'使用するSQL文の作成
			Select Case dbFileTypeFlag
				' Each branch has the same shape. The inner GROUP BY with HAVING Count(*)>1 lists
				' the values seen at least twice, and the outer IN keeps all rows carrying them,
				' sorted by the field so copies sit together. With values A, B, A, C the inner
				' query yields A, and the grid shows both A rows.
				Case 0, 1 'MsSQL, MS-Access2000
					strDupliQuerys = "Select * From " & strdbTable & " WHERE (((" & _
					strdbTable & ".[" & strdbField & "]) In (SELECT [" & strdbField & "] FROM [" & _
					strdbTable & "] As Tmp GROUP BY [" & strdbField & "] HAVING Count(*)>1 ))) Order By " & _
					strdbTable & ".[" & strdbField & "]" & ";"

				' These types put the table name in brackets with a trailing $, and qualify the
				' field with that same name. Editing through mnuEdit is turned off for them.
				Case 10, 11 'MS-Access97未定
					strDupliQuerys = "Select * From [" & strdbTable & "$] WHERE (((" & _
					strdbTable & "$.[" & strdbField & "]) In (SELECT [" & strdbField & "] FROM [" & _
					strdbTable & "$] As Tmp GROUP BY [" & strdbField & "] HAVING Count(*)>1 ))) Order By " & _
					strdbTable & "$.[" & strdbField & "];"
					'ACCSS97は停止
					mnuEdit.Enabled = False
				Case 20 'dBase
					strDupliQuerys = "Select * From " & strdbTable & " WHERE (((" & _
					strdbTable & ".[" & strdbField & "]) In (SELECT [" & strdbField & "] FROM [" & _
					strdbTable & "] As Tmp GROUP BY [" & strdbField & "] HAVING Count(*)>1 ))) Order By " & _
					strdbTable & ".[" & strdbField & "];"

				Case 21 'FireBird
                    strDupliQuerys = "Select * From " & strdbTable & " WHERE (((" & _
                    strdbTable & ".[" & strdbField & "]) In (SELECT [" & strdbField & "] FROM [" & _
                    strdbTable & "] As Tmp GROUP BY [" & strdbField & "] HAVING Count(*)>1 ))) Order By " & _
                    strdbTable & ".[" & strdbField & "]" & ";"


				' Here the table and field are used bare, without brackets or a table qualifier.
				Case 30, 40 'MySQL, PostgreSQL 
					strDupliQuerys = "SELECT * FROM " & strdbTable & " WHERE (((" & strdbField & ") IN " & _
					"(SELECT " & strdbField & " FROM " & strdbTable & " GROUP BY " & _
					strdbField & " HAVING Count(*)>1 ))) Order By " & strdbField

                ' Any other flag value gets the same unbracketed query as 30 and 40.
                Case Else
                    strDupliQuerys = "SELECT * FROM " & strdbTable & " WHERE (((" & strdbField & ") IN " & _
			        "(SELECT " & strdbField & " FROM " & strdbTable & " GROUP BY " & _
			        strdbField & " HAVING Count(*)>1 ))) Order By " & strdbField

			End Select
			
			
			cmd.Connection = cn
			cn.Open()
			
			' Clear empties the DataSet so that a repeated load replaces the rows instead of
			' appending to them.
			dtSetLog.Clear()
			mydAdapter = New System.Data.OleDb.OleDbDataAdapter(strDupliQuerys, cn) 'SQLとconnectionを指定します。引数としてConnectionを渡しています。
			mydAdapter.Fill(dtSetLog, "DupliData") '実行してDataSetに適用します。
			' Binding the DataTable itself lets mnuDel_Click remove rows through BindingContext
			' using the grid's row index.
			DataGridView1.DataSource = dtSetLog.Tables("DupliData") 'データベースの内容をDataGridViewのDataSourceへ渡して表示
            DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

		Catch e As Exception
			MessageBox.Show("データの読み込みの際に何らかのエラーが発生しました。" & vbCrLf & e.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			' Closes the connection whether or not the fill worked, then restores the default
			' cursor.
			If Not cn Is Nothing Then cn.Close()
			Cursor.Current = System.Windows.Forms.Cursors.Default
		End Try

	End Sub

    ''' <summary>
    ''' Deletes every row in a duplicated group, all copies included, without keeping one. With A,
    ''' B, A, C both A rows go and B and C stay. The values are reread from FLookDbMnu first, so
    ''' edits made there after loading take effect.
    ''' </summary>
    Public Sub mnuAllDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAllDel.Click
        If MessageBox.Show("全てのデータを削除しますがよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If


        strdbInfo1 = FLookDbMnu.info1.Text
        strdbInfo2 = FLookDbMnu.info2.Text
        strdbTable = FLookDbMnu.TargetTable.Text
        strdbField = FLookDbMnu.TargetField.Text
        strdbUserid = FLookDbMnu.tmpUid.Text
        strdbPasswd = FLookDbMnu.tmpPass.Text


        Dim cn As New System.Data.OleDb.OleDbConnection
        Dim cmd As New System.Data.OleDb.OleDbCommand
        Dim affectedRows As Integer

        Try
            '接続用オブジェクトの作成
            cn.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)
            cmd.Connection = cn
            cn.Open()


            ' If dbFileTypeFlag matches none of the cases, CommandText stays empty,
            ' ExecuteNonQuery throws, and the error message is shown.
            Select Case dbFileTypeFlag
                Case 0, 1, 20, 21, 30
                    '20=dBase,21=Firebird
                    cmd.CommandText = "DELETE FROM " & strdbTable & " WHERE (((" & _
                    strdbTable & ".[" & strdbField & "]) In (SELECT [" & strdbField & "] FROM [" & _
                    strdbTable & "] As Tmp GROUP BY [" & strdbField & "] HAVING Count(*)>1 )))"
                Case 40, 50
                    ' No brackets here, and MySQL deletes only through a derived table of the same table.
                    cmd.CommandText = "DELETE FROM " & strdbTable & " WHERE " & strdbField & " IN (SELECT " & strdbField & " FROM (SELECT " & _
                    strdbField & " FROM " & strdbTable & " GROUP BY " & strdbField & " HAVING Count(*)>1) Tmp)"
                Case 10, 11
                    'MS-Access97,2000
                    cmd.CommandText = "DELETE FROM [" & strdbTable & "$] WHERE (((" & _
                    strdbTable & "$.[" & strdbField & "]) In (SELECT [" & strdbField & "] FROM [" & _
                    strdbTable & "$] As Tmp GROUP BY [" & strdbField & "] HAVING Count(*)>1 )))"

            End Select

            affectedRows = cmd.ExecuteNonQuery()

            'データの読み込み
            DataGridView1.DataSource = Nothing
            ' The grid is unbound rather than reloaded, so it shows nothing after a successful
            ' delete.
            DataGridView1.Refresh()

            MessageBox.Show("全てのデータを削除しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch e As Exception
            MessageBox.Show("削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            If Not cn Is Nothing Then cn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the current grid row from the database by its ID column, matched through the
    ''' positional ? parameter, so the loaded result must include a column named ID. Returns True
    ''' only when ExecuteNonQuery completes. Cancelling or an exception returns False, which tells
    ''' mnuDel_Click to leave the grid unchanged.
    ''' </summary>
    Private Function DataGridView1SelectedDelete() As Boolean
        If MessageBox.Show("選択した行を削除してよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Cancel Then
            Return False
        End If

        Dim cn As New System.Data.OleDb.OleDbConnection
        Dim cmd As New System.Data.OleDb.OleDbCommand
        Dim affectedRows As Integer

        Try
            '接続用オブジェクトの作成
            cn.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)
            cmd.Connection = cn
            cn.Open()

            'DELETE文の作成
            'I.e. DELETE FROM Table1 WHERE ID = ?
            Select Case dbFileTypeFlag
                ' The types listed here use the bare table name. Types 10 and 11 use the bracketed
                ' $ form.
                Case 0, 1, 20, 21, 30, 40, 50
                    '20=dBase
                    cmd.CommandText = "DELETE FROM " & strdbTable & " WHERE ID = ?"
                    cmd.Parameters.AddWithValue("ID", DataGridView1.CurrentRow.Cells.Item("ID").Value)
                Case 10, 11
                    'MS-Access97,2000
                    cmd.CommandText = "DELETE FROM [" & strdbTable & "$]" & " WHERE ID = ?"
                    cmd.Parameters.AddWithValue("ID", DataGridView1.CurrentRow.Cells.Item("ID").Value)

            End Select

            affectedRows = cmd.ExecuteNonQuery()
            Return True

        Catch e As Exception
            MessageBox.Show("削除の際に何らかのエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        Finally
            If Not cn Is Nothing Then cn.Close()
        End Try

    End Function

    Public Sub mnuDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDel.Click
        If Not DataGridView1SelectedDelete() Then
            Exit Sub
        End If

        ' The index is read before CurrentCell is cleared, because clearing it leaves CurrentRow
        ' empty.
        Dim rowindex As Integer = DataGridView1.CurrentRow.Index
        ' The bound row is removed through the binding with no current cell: Mono's Rows.RemoveAt leaves the data row and shows another row gone.
        DataGridView1.CurrentCell = Nothing
        ' RemoveAt on the binding's manager takes the row out of dtSetLog's table, so the grid
        ' matches the database without running the query again.
        BindingContext(DataGridView1.DataSource).RemoveAt(rowindex)



    End Sub

	''' <summary>
	''' Closes only this form. Its connections are already closed by each method's Finally block.
	''' </summary>
	Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
		Me.Close()
	End Sub

	''' <summary>
	''' Keeps the grid filling the client area below a 26-pixel strip at the top. An 800 by 600
	''' client area gives a grid at (0, 26) sized 800 by 574.
	''' </summary>
	Private Sub FLookDb_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
		Dim m_ClientSize As Size
		m_ClientSize = Me.ClientSize
		DataGridView1.SetBounds(0, 26, m_ClientSize.Width, m_ClientSize.Height - 26, BoundsSpecified.All)
	End Sub

End Class
