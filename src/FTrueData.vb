Option Strict Off
Option Explicit On
Imports System.IO ' 読込用にクラスを利用

Imports System.Data.OleDb
Imports ADODB

Friend Class FTrueData
    Inherits System.Windows.Forms.Form


	''' <summary>
	''' Holds the single "TrueData" table that the load handler fills and binds to DataGridView1;
	''' mnuDel_Click later removes rows from that table through the grid's binding.
	''' </summary>
	Private dtSetLog As New DataSet("TrueData")
	
	''' <summary>
	''' These six values are copied from the FLookDbMnu text boxes in the load handler, and again in
	''' mnuAllDel_Click. DataGridView1SelectedDelete reads them without copying them again, so it
	''' depends on one of those two having run first.
	''' </summary>
	Dim strdbInfo1 As String
	Dim strdbInfo2 As String
	Dim strdbTable As String
	Dim strdbField As String
	Dim strdbUserid As String
	Dim strdbPasswd As String
	
	
    ''' <summary>
    ''' Copies the parent form's connection settings, builds a query for the rows whose flag field
    ''' is set, and binds the result to the grid. The query text depends on the database type held
    ''' in dbFileTypeFlag.
    ''' </summary>
    Private Sub FTrueData_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        '-----------------------------------------------------
        '   親FormのDB情報取得
        '-----------------------------------------------------
        strdbInfo1 = FLookDbMnu.info1.Text
        strdbInfo2 = FLookDbMnu.info2.Text
        strdbTable = FLookDbMnu.TargetTable.Text
        strdbField = FLookDbMnu.TargetField.Text
        strdbUserid = FLookDbMnu.tmpUid.Text
        strdbPasswd = FLookDbMnu.tmpPass.Text

        '-----------------------------------------------------
        'field name を項目表示
        '-----------------------------------------------------
        Dim cn As New OleDbConnection
        Dim da As OleDbDataAdapter
        Dim cm As New OleDbCommand
        Dim strSQL As String

        ' An exception anywhere in the block is caught with no message, so a failed load shows an
        ' unbound or empty grid while the Finally part still runs.
        Try


            ' The connection string comes from setConnString, which is given the values copied
            ' above; strdbInfo1 fills its first two arguments.
            cn.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)

            ' Access, Excel and any unlisted flag compare the field with True, while the SQL
            ' Server, Oracle, Postgres and MySQL branches test for a nonzero value. For example,
            ' with table Orders, field Done and flag 20, the text is "Select * From Orders WHERE
            ' Done <> 0;".
            Select Case dbFileTypeFlag

                Case 0, 1
                    '------------------------------------
                    '   Access True 検索型
                    '------------------------------------
                    strSQL = "Select * From " _
                                     & strdbTable _
                                     & " WHERE " _
                                     & strdbField _
                                     & " = True;"

                ' Flags 10 and 11 read an Excel sheet, which OLE DB names as [SheetName$]. For
                ' example, Sheet1 becomes "SELECT * From [Sheet1$] WHERE Done=True".
                Case 10, 11

                    strSQL = "SELECT * From [" _
                                       & strdbTable _
                                       & "$] WHERE " _
                                       & strdbField _
                                       & "=True"
                    ' The Edit menu is turned off only for the Excel source, and nothing in this
                    ' form turns it back on.
                    mnuEdit.Enabled = False

                Case 20

                    '------------------------------------
                    '   SQL Server True 検索型
                    '------------------------------------
                    strSQL = "Select * From " _
                                      & strdbTable _
                                      & " WHERE " _
                                      & strdbField _
                                      & " <> 0;"
                Case 21

                    '------------------------------------
                    '   Oracle True 検索型
                    '------------------------------------
                    strSQL = "Select * From " _
                                      & strdbTable _
                                      & " WHERE " _
                                      & strdbField _
                                      & " <> 0;"

                Case 30

                    '------------------------------------
                    '   Postgres True 検索型
                    '------------------------------------
                    strSQL = "Select * From " _
                                                    & strdbTable _
                                                    & " WHERE " _
                                                    & strdbField _
                                                    & " <> 0"
                Case 40

                    '------------------------------------
                    '   MySQL True 検索型
                    '------------------------------------
                    strSQL = "Select * From " _
                                                    & strdbTable _
                                                    & " WHERE " _
                                                    & strdbField _
                                                    & " <> 0"

                Case Else

                    strSQL = "SELECT * From " _
                                       & strdbTable _
                                       & " WHERE " _
                                       & strdbField _
                                       & "=True"

            End Select
            cm.Connection = cn

            ' The connection is opened before Fill, so the adapter leaves it open, and the Finally
            ' part closes it.
            cn.Open()

            '-----------------------------------------
            'まず、データセットをクリアする 
            '-----------------------------------------
            dtSetLog.Clear()

            da = New OleDbDataAdapter(strSQL, cn)

            '-----------------------------------------
            'データテーブルにデータを格納する 
            '-----------------------------------------
            da.Fill(dtSetLog, "TrueData")
            ' The grid is bound straight to the table, so the row index in the grid matches a
            ' position in the binding list that mnuDel_Click later uses.
            DataGridView1.DataSource = dtSetLog.Tables("TrueData")

            DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

        Catch ex As Exception
        Finally

            If cn IsNot Nothing Then
                cn.Close()
            End If

            ' The cursor is reset to the default here so that it comes back whether the query
            ' worked or not.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        End Try
    End Sub

    ''' <summary>
    ''' Deletes every row whose flag field is set, not the whole table, once the user confirms. The
    ''' connection settings are copied again from the parent form, so this delete uses the parent's
    ''' current values and not the ones read at load time.
    ''' </summary>
    Sub mnuAllDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAllDel.Click

        '-----------------------------------------------------
        'データ削除（全て削除）
        '-----------------------------------------------------

        '*********************************************************
        '***         当該レコード削除 
        '*********************************************************

        '----------------------------
        '削除確認ダイアログ表示
        '----------------------------
        If MessageBox.Show( _
                            "全てのデータを削除しますがよろしいですか？", _
                             _AssemblyName, _
                             MessageBoxButtons.OKCancel, _
                                MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Cancel Then
            ' Cancel leaves both the database and the grid unchanged.
            Exit Sub

        End If

        '-----------------------------------------------------
        '   親FormのDB情報取得
        '-----------------------------------------------------

        strdbInfo1 = FLookDbMnu.info1.Text
        strdbInfo2 = FLookDbMnu.info2.Text
        strdbTable = FLookDbMnu.TargetTable.Text
        strdbField = FLookDbMnu.TargetField.Text
        strdbUserid = FLookDbMnu.tmpUid.Text
        strdbPasswd = FLookDbMnu.tmpPass.Text


        Dim cn As New OleDbConnection
        Dim cm As New OleDbCommand

        Dim ReturnCode As Integer

        Try

            '----------------------------
            '接続文字列の設定
            '----------------------------
            cn.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)

            cm.Connection = cn
            cn.Open()

            '--------------
            'SQL文設定
            '--------------
            Select Case dbFileTypeFlag

                ' The dialects differ as they do in the load query: Access, Excel and unlisted
                ' flags match = True, and the server databases match = 1. In the load query the
                ' server databases use <> 0, so a stored value such as 2 is shown but is not
                ' deleted here.
                Case 0, 1

                    '------------------------------------
                    '   Access 完全一致検索型
                    '------------------------------------


                    cm.CommandText = "DELETE FROM " _
                              & strdbTable _
                              & " WHERE " _
                              & strdbField _
                              & " = True;"


                Case 10, 11

                    '------------------------------------
                    '   Exel 完全一致検索型
                    '------------------------------------
                    cm.CommandText = "DELETE FROM [" _
                              & strdbTable _
                              & "$] WHERE " _
                              & strdbField _
                              & " = True;"

                Case 20

                    '------------------------------------
                    '   SQL Server 完全一致検索型
                    '------------------------------------
                    cm.CommandText = "DELETE FROM " _
                              & strdbTable _
                              & " WHERE " _
                              & strdbField _
                              & " = 1;"
                Case 21

                    '------------------------------------
                    '   Oracle 完全一致検索型
                    '------------------------------------
                    cm.CommandText = "DELETE FROM " _
                              & strdbTable _
                              & " WHERE " _
                              & strdbField _
                              & " = 1;"
                Case 30

                    '------------------------------------
                    '   Postgres 完全一致検索型
                    '------------------------------------
                    cm.CommandText = "DELETE FROM " _
                              & strdbTable _
                              & " WHERE " _
                              & strdbField _
                              & " = 1"
                Case 40

                    '------------------------------------
                    '   MySQL 完全一致検索型
                    '------------------------------------
                    cm.CommandText = "DELETE FROM " _
                              & strdbTable _
                              & " WHERE " _
                              & strdbField _
                              & " = 1"
                Case Else
                    cm.CommandText = "DELETE FROM " & strdbTable & " WHERE " & strdbField & "=True"
            End Select


            ' ExecuteNonQuery returns the number of rows affected, which can be zero when no rows
            ' are flagged; the success message is shown in that case too.
            ReturnCode = cm.ExecuteNonQuery

            ' The grid is unbound rather than cleared, so dtSetLog still holds the deleted rows
            ' until the next load.
            DataGridView1.DataSource = Nothing
            DataGridView1.Refresh()

            MessageBox.Show("全てのデータを削除しました。", _
                            _AssemblyName, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Information)
        Catch ex As Exception

            ' Any failure, whether in the connection, the SQL or the delete, gets this one generic
            ' message, and the grid keeps its rows.
            MessageBox.Show("削除の際に何らかのエラーが発生しました。", _
                            _AssemblyName, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Hand)


        Finally
            ' Closing in Finally releases the connection after both a successful and a failed
            ' delete.
            If cn IsNot Nothing Then
                cn.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Deletes the database row that matches the ID cell of the grid's current row. It returns True
    ''' only when the DELETE ran without an exception, and False when the user cancels or an error
    ''' occurs. mnuDel_Click uses this result to decide whether to remove the row from the grid.
    ''' </summary>
    Private Function DataGridView1SelectedDelete() As Boolean

        '-----------------------------------------------------
        'データ削除(選択列削除)
        '-----------------------------------------------------


        '----------------------------
        '削除確認ダイアログ表示
        '----------------------------
        If MessageBox.Show( _
                              "選択した行を削除してよろしいですか？", _
                            _AssemblyName, _
                            MessageBoxButtons.OKCancel, _
                                   MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Cancel Then
            Return False
        End If

        Dim cngrid As New OleDbConnection
        Dim cmgrid As New OleDbCommand

        Try
            '------------------------------
            '   DB接続
            '------------------------------
            '----------------------------
            '接続文字列の設定
            '----------------------------
            cngrid.ConnectionString = setConnString(strdbInfo1, strdbInfo1, strdbInfo2, strdbUserid, strdbPasswd)


            cmgrid.Connection = cngrid
            cngrid.Open()


            ' Each branch deletes by an ID column with a positional ? placeholder. OLE DB binds
            ' these placeholders by order, so the "ID" name given to AddWithValue is not what
            ' connects the value to the SQL.
            Select Case dbFileTypeFlag
                Case 0, 1


                    cmgrid.CommandText = "DELETE FROM " & strdbTable _
                        & " WHERE ID = ?"

                Case 10, 11

                    cmgrid.CommandText = "DELETE FROM [" & strdbTable _
                        & "$]" & " WHER ID = ?"

                Case 20

                    cmgrid.CommandText = "DELETE FROM " & strdbTable _
                        & " WHERE ID = ?"
                Case 21

                    cmgrid.CommandText = "DELETE FROM " & strdbTable _
                        & " WHERE ID = ?"
                Case 30
                    cmgrid.CommandText = "DELETE FROM " & strdbTable _
                        & " WHERE ID = ?"
                Case 40, 50
                    cmgrid.CommandText = "DELETE FROM " & strdbTable _
                        & " WHERE ID = ?"

            End Select
            ' If there is no current row, CurrentRow is Nothing and this line throws. The Catch
            ' block then shows the error and returns False, so nothing is removed from the grid.
            cmgrid.Parameters.AddWithValue("ID", DataGridView1.CurrentRow.Cells("ID").Value)

            Dim ReturnCode As Integer
            ' A success with zero affected rows still reaches Return True, so the grid row is
            ' removed even when no database row matched the ID.
            ReturnCode = cmgrid.ExecuteNonQuery

        Catch ex As Exception

            MessageBox.Show("削除の際に何らかのエラーが発生しました。", _
                            _AssemblyName, _
                            MessageBoxButtons.OK, _
                             MessageBoxIcon.Hand)
            ' Returning from inside Catch still runs the Finally part, so the connection is closed
            ' before False reaches the caller.
            Return False

        Finally
            If cngrid IsNot Nothing Then
                cngrid.Close()
            End If

        End Try
        Return True
    End Function

    ''' <summary>
    ''' The database row is deleted first, and the grid row is removed only after that succeeds, so
    ''' a failed delete leaves the grid unchanged.
    ''' </summary>
    Sub mnuDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDel.Click
        '-----------------------------------------------------
        '選択データ削除
        '-----------------------------------------------------
        Dim selectedRowIndex As Integer

        If Not DataGridView1SelectedDelete() Then
            Exit Sub
        End If
        ' The index is read after the dialog and the delete, and the current row has not changed
        ' by then. For example, if the third grid row was current, the index is 2.
        selectedRowIndex = DataGridView1.CurrentRow.Index
        ' The bound row is removed through the binding with no current cell: Mono's Rows.RemoveAt leaves the data row and shows another row gone.
        DataGridView1.CurrentCell = Nothing
        ' The currency manager for the grid's DataSource removes the item at that position from
        ' the bound table view. With index 2, the third row of the view is marked deleted in
        ' dtSetLog.
        BindingContext(DataGridView1.DataSource).RemoveAt(selectedRowIndex)


    End Sub

    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        ' Closing the form ends its use of dtSetLog; each connection was already closed by its own
        ' Finally part.
        Me.Close()
    End Sub
	
	''' <summary>
	''' Keeps the grid filling the client area below a 26-pixel strip at the top, which leaves room
	''' for the menu.
	''' </summary>
	Private Sub FLookDb_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
		'------------------------
		'一覧サイズを変更
		'------------------------
		Dim bound As System.Drawing.Size = Me.ClientSize
		
		' The height is reduced by the same 26 pixels as the top offset. For example, a client
		' area of 800x600 gives a grid at (0,26) that is 800 by 574.
		DataGridView1.SetBounds(0, 26, bound.Width, bound.Height - 26, BoundsSpecified.All)
		
		
	End Sub
End Class
