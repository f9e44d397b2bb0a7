' Shows the rows of the ConnectRule table in a four-column list and lets the user delete rules,
' flip their enabled flag, or pass a chosen setting name to the FRegist dialog. Every database
' action opens its own OleDb connection from setDefNbitConnectionString() and closes it in a
' Finally block. The delete and toggle handlers write first and then rebuild the list from a fresh
' SELECT. They use the same row-to-text mapping and gold highlighting as the load handler. FRegist
' receives its input through the shared TargetSetting and intFRegistOpenMode values, which are set
' before each ShowDialog call.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
''' <summary>
''' Keeps no fields of its own; TargetSetting and intFRegistOpenMode are declared outside this class
''' and are overwritten by several handlers here.
''' </summary>
Friend Class ConnectList
	Inherits System.Windows.Forms.Form

	Private Sub CloseButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CloseButton.Click
		Me.Close()
	End Sub

	''' <summary>
	''' Deletes every selected rule by its SettingName, then reloads the whole list. The first Try
	''' block covers only the selection check and the OK/Cancel confirmation, so the database is not
	''' opened until the user confirms.
	''' </summary>
	Private Sub DeleteRuleButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DeleteRuleButton.Click
		Dim con As System.Data.OleDb.OleDbConnection
		Dim cmd As System.Data.OleDb.OleDbCommand
		Dim dr As System.Data.OleDb.OleDbDataReader
		Dim Sql As String
		Dim iResult As Integer
		Dim iCount As Integer
		Dim vElement As String
		Dim vElements() As String
		Dim i As Integer
		Dim strSretCode As String
		Dim item As System.Windows.Forms.ListViewItem
		Dim strSubject As String
		Dim strMethod As String

		Try

			iCount = ListView1.SelectedItems.Count

			If iCount = 0 Then
				Call MessageBox.Show("削除する受信メール設定をリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				Exit Sub
			End If

			' Choosing Cancel ends the handler here with no rows deleted.
			If MessageBox.Show("選択した受信メール設定を削除しますか?", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Cancel Then
				Exit Sub
			End If

		Catch ex As Exception
			Call MessageBox.Show("削除する受信メール設定をリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End Try

		' The connection is created outside the Try so that the Finally block can close it whether
		' the deletes succeed or an error is caught.
		Dim Connection As New System.Data.OleDb.OleDbConnection
		Try
			Connection.ConnectionString = setDefNbitConnectionString()
			Connection.Open()

			cmd = New System.Data.OleDb.OleDbCommand
			cmd.Connection = Connection

			' Each selected item issues its own DELETE on the same command object. An error
			' partway through jumps to the Catch, so rows deleted before it stay deleted and the
			' list is not rebuilt.
			For Each item In ListView1.SelectedItems

                TargetSetting = item.SubItems(0).Text
                TargetSetting = Replace(TargetSetting, "'", "'")
                ' OleDb binds "?" placeholders by position, not by name. The one parameter added
                ' below fills the one placeholder whatever its "@SettingName" label says, and
                ' clearing first stops values from earlier iterations piling up.
                cmd.CommandText = "Delete FROM ConnectRule WHERE (((ConnectRule.SettingName)=?));"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@SettingName", TargetSetting)
                iResult = cmd.ExecuteNonQuery()
            Next

            cmd.Parameters.Clear()
            ' Unlike the load and toggle queries this one has no ORDER BY. The list's ascending
            ' Sorting, set during load, still orders the items by their first column text.
            cmd.CommandText = "SELECT SettingName,MailSubject,ReceiveMethod,Validity FROM ConnectRule;"
            dr = cmd.ExecuteReader()

            ListView1.Items.Clear()

            ' Uses the same mapping as the load handler. ReceiveMethod 0 shows the mail-server
            ' label and any other value shows the eml-file label. Validity True shows "有効" and
            ' anything else shows "無効".
            Do While dr.Read()
                vElement = dr.Item("SettingName").ToString()
                strSubject = dr.Item("MailSubject").ToString()
                strMethod = "メールサーバー"
                If dr.Item("ReceiveMethod") = 0 Then
                    strMethod = "メールサーバー"
                Else
                    strMethod = "emlファイル"
                End If
                strSretCode = "有効"
                If dr.Item("Validity") = True Then
                    strSretCode = "有効"
                Else
                    strSretCode = "無効"
                End If

                ' The array order fixes the column indexes used elsewhere. SubItems(0) is the
                ' setting name, and SubItems(3) is the status text that the highlight loop and the
                ' toggle handler compare against "有効".
                vElements = New String() {vElement, strSubject, strMethod, strSretCode}
                ListView1.Items.Add(New System.Windows.Forms.ListViewItem(vElements))
            Loop

            dr.Close()

            ' CShort limits the count to 32767; a longer list raises an overflow that ends up in
            ' the Catch below.
            iCount = CShort(ListView1.Items.Count)	'項目数を取得

            ' Runs after the reader is closed and paints only rows whose status text is "有効";
            ' other rows keep the default background.
            For i = 0 To (iCount - 1)

                If ListView1.Items(i).SubItems(3).Text = "有効" Then
                    ListView1.Items(i).BackColor = Color.Gold
                End If
            Next
        Catch ex As Exception
            Call MessageBox.Show("受信メール設定リスト取得時にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            If Connection IsNot Nothing Then
                Connection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Configures the list view and fills it once when the form loads; the delete and toggle
    ''' handlers repeat the same fill after their updates.
    ''' </summary>
    Private Sub ConnectList_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim vElementsS() As String
        Dim dr As System.Data.OleDb.OleDbDataReader
        Dim vElement As String
        Dim Sql As String
        Dim i As Integer
        Dim iCount As Integer
        Dim strSretCode As String
        Dim strSubject As String
        Dim strMethod As String
        Dim cmd As System.Data.OleDb.OleDbCommand
        Dim Connection As New System.Data.OleDb.OleDbConnection

        Try
            Connection.ConnectionString = setDefNbitConnectionString()
            Connection.Open()

            cmd = New System.Data.OleDb.OleDbCommand
            cmd.Connection = Connection
            cmd.CommandText = "SELECT SettingName,MailSubject,ReceiveMethod,Validity FROM ConnectRule ORDER BY ID;"
            dr = cmd.ExecuteReader()

            ListView1.FullRowSelect = True
            ListView1.GridLines = True
            ' With Sorting set to Ascending, the ListView orders items by their first column (the
            ' setting name) as they are added. The ORDER BY ID in the query therefore does not
            ' decide the displayed order.
            ListView1.Sorting = SortOrder.Ascending
            ListView1.View = View.Details
            ListView1.Items.Clear()

            Do While dr.Read()
                vElement = dr.Item("SettingName").ToString()
                strSubject = dr.Item("MailSubject").ToString()
                strMethod = "メールサーバー"
                If dr.Item("ReceiveMethod") = 0 Then
                    strMethod = "メールサーバー"
                Else
                    strMethod = "emlファイル"
                End If
                strSretCode = "有効"
                If dr.Item("Validity") = True Then
                    strSretCode = "有効"
                Else
                    strSretCode = "無効"
                End If

                vElementsS = New String() {vElement, strSubject, strMethod, strSretCode}
                ListView1.Items.Add(New System.Windows.Forms.ListViewItem(vElementsS))
            Loop

            dr.Close()

            iCount = CShort(ListView1.Items.Count)	'項目数を取得

            For i = 0 To (iCount - 1)

                If ListView1.Items(i).SubItems(3).Text = "有効" Then
                    ListView1.Items(i).BackColor = Color.Gold
                End If
            Next
        Catch ex As Exception
            Call MessageBox.Show("受信メール設定リスト取得の際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            If Connection IsNot Nothing Then
                Connection.Close()
            End If
        End Try
    End Sub

    Private Sub ConnectList_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens FRegist in mode 1 for the first selected row. With nothing selected,
    ''' SelectedItems.Item(0) throws and the empty Catch ignores the double-click without a message.
    ''' </summary>
    Private Sub ListView1_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ListView1.DoubleClick
        Try
            TargetSetting = ListView1.SelectedItems.Item(0).Text
            If TargetSetting = "" Then
                Call MessageBox.Show("変更する受信メール設定をリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' ChangeRuleButton also sets mode 1. NewRuleButton sets 0 with an empty TargetSetting,
            ' and CopyRuleButton sets 2, so the entry points differ only in this value and in the
            ' setting name passed.
            intFRegistOpenMode = 1

            FRegist.ShowDialog()


        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Flips the Validity flag of every selected rule based on the status text shown for it, then
    ''' reloads the list. Example: select one row shown as "有効" and one shown as "無効", and one click
    ''' sets the first to False and the second to True.
    ''' </summary>
    Private Sub ChangeCondition_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChangeCondition.Click
        Dim con As System.Data.OleDb.OleDbConnection
        Dim cmd As System.Data.OleDb.OleDbCommand
        Dim dr As System.Data.OleDb.OleDbDataReader
        Dim Sql As String
        Dim iResult As Integer
        Dim vElement As String
        Dim vElements() As String
        Dim strSretCode As String
        Dim i As Integer
        Dim iCount As Integer
        Dim item As System.Windows.Forms.ListViewItem
        Dim MSGT As String
        Dim strSubject As String
        Dim strMethod As String
        Dim iResultX As Integer

        Try
            iCount = ListView1.SelectedItems.Count

            If iCount = 0 Then
                Call MessageBox.Show("変更する受信メール設定をリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        Catch ex As Exception
            Call MessageBox.Show("変更する受信メール設定をリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        Dim Connection As New System.Data.OleDb.OleDbConnection
        Try
            Connection.ConnectionString = setDefNbitConnectionString()
            Connection.Open()

            cmd = New System.Data.OleDb.OleDbCommand
            cmd.Connection = Connection

            For Each item In ListView1.SelectedItems

                TargetSetting = item.SubItems(0).Text
                ' The decision uses the text currently displayed, not a fresh database read, so it
                ' is correct only while the list matches the table.
                strSretCode = item.SubItems(3).Text

                TargetSetting = Replace(TargetSetting, "'", "'")

                If strSretCode = "有効" Then
                    MSGT = "UPDATE ConnectRule SET Validity = False WHERE (((ConnectRule.SettingName)=?));"
                Else
                    MSGT = "UPDATE ConnectRule SET Validity = True WHERE (((ConnectRule.SettingName)=?));"
                End If

                cmd.CommandText = MSGT
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@SettingName", TargetSetting)
                iResultX = cmd.ExecuteNonQuery()
            Next

            cmd.Parameters.Clear()
            ' This reload orders by ID like the load query, though the list's own ascending sort
            ' still decides the display order.
            cmd.CommandText = "SELECT SettingName,MailSubject,ReceiveMethod,Validity FROM ConnectRule ORDER BY ID;"
            dr = cmd.ExecuteReader()

            ListView1.Items.Clear()

            Do While dr.Read()
                vElement = dr.Item("SettingName").ToString()
                strSubject = dr.Item("MailSubject").ToString()
                strMethod = "メールサーバー"
                If dr.Item("ReceiveMethod") = 0 Then
                    strMethod = "メールサーバー"
                Else
                    strMethod = "emlファイル"
                End If
                strSretCode = "有効"
                If dr.Item("Validity") = True Then
                    strSretCode = "有効"
                Else
                    strSretCode = "無効"
                End If

                vElements = New String() {vElement, strSubject, strMethod, strSretCode}
                ListView1.Items.Add(New System.Windows.Forms.ListViewItem(vElements))
            Loop

            dr.Close()

            iCount = CShort(ListView1.Items.Count)	'項目数を取得

            For i = 0 To (iCount - 1)

                If ListView1.Items(i).SubItems(3).Text = "有効" Then
                    ListView1.Items(i).BackColor = Color.Gold
                End If
            Next
        Catch ex As Exception
            Call MessageBox.Show("受信メール設定の状態変更の際にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            If Connection IsNot Nothing Then
                Connection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Clears TargetSetting so that FRegist, opened in mode 0, receives no existing setting name.
    ''' </summary>
    Private Sub NewRuleButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NewRuleButton.Click
        Try
            TargetSetting = ""
            intFRegistOpenMode = 0
            FRegist.ShowDialog()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub ChangeRuleButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChangeRuleButton.Click
        Try
            ' Only the first selected item is used, even when several are selected. With none
            ' selected, Item(0) throws and the Catch shows the selection message. The "" check
            ' covers a selected row whose name text is empty.
            TargetSetting = ListView1.SelectedItems.Item(0).Text
            If TargetSetting = "" Then
                Call MessageBox.Show("変更する受信メール設定をリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            intFRegistOpenMode = 1
            FRegist.ShowDialog()
        Catch ex As Exception
            Call MessageBox.Show("対象となる受信メール設定をリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the first selected setting name to FRegist in mode 2. As with the change button, an
    ''' empty selection throws at Item(0) and the Catch reports it.
    ''' </summary>
    Private Sub CopyRuleButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CopyRuleButton.Click
        Try
            TargetSetting = ListView1.SelectedItems.Item(0).Text
            If TargetSetting = "" Then
                Call MessageBox.Show("コピーする受信メール設定をリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            intFRegistOpenMode = 2
            FRegist.ShowDialog()
        Catch ex As Exception
            Call MessageBox.Show("コピー元となる送信設定が選択されていません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Sub
End Class
