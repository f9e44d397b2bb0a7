' Lets the user pick a stored POP3 receive setting, list the mail headers on that server, read a
' message body, delete selected messages and save a body as a text file. Choosing a name in
' SelectRule loads that setting's row from the ConnectRule table into hidden controls and shared
' flags. getHeaderList then reads those controls, decrypts the password and asks getMailHeader to
' fill MailHeaderList. Body display, export and deletion all work from the ID in the first list
' column. A 30-second timer counts idle ticks and raises StopFlag when the count reaches
' ConnectKeepTime, and fetching, reading a body or deleting restarts the count.
Imports System.Data.OleDb

''' <summary>
''' The form keeps its own idle state in TimeCnt (ticks since the last action) and ConnectKeepTime
''' (the tick count at which the session is cut), while the values it hands to the mail routines
''' travel through shared variables such as StopFlag, ModeFlag and lngMailNo.
''' </summary>
Friend Class FMailDel
    Inherits System.Windows.Forms.Form

#Region "変数定義"
    '[SQL文]
    Private strSQL As String

    '[タイマーカウンター]
    Private TimeCnt As Short
    '[コネクション保持時間]
    Private ConnectKeepTime As Short

#End Region

#Region "メソッド(Private)"
    ''' <summary>
    ''' Only raises StopFlag; unlike mnuStop_Click it leaves Timer1 running and TimeCnt unchanged.
    ''' It is called by Timer1_Tick when the idle count reaches ConnectKeepTime and by
    ''' ToolStripButton3.
    ''' </summary>
    Private Sub ConnectCancel()

        '[コネクション中断]メニュー選択
        StopFlag = 1

    End Sub

    ''' <summary>
    ''' Deletes each selected message on the server and drops its row from the list; reached from
    ''' ToolStripButton4 and the Delete key. IDs are collected first and deleted afterwards, because
    ''' each removal shifts the indexes of the rows below it.
    ''' </summary>
    Private Sub DeleteMail()
        Dim ListCount As Integer
        Dim SlctId() As Integer
        Dim j As Integer, i As Integer
        Dim result As Short

        '一覧表の最大値を取得
        '件数チェック
        ListCount = MailHeaderList.Items.Count
        j = 0
        ' ReDim gives ListCount + 1 slots, enough for every row to be selected, and j counts the
        ' filled slots. With five rows where rows 1 and 3 hold IDs 2 and 4, the loop ends with
        ' SlctId(0)=2, SlctId(1)=4 and j=2.
        ReDim SlctId(ListCount)

        For i = 0 To ListCount - 1
            If MailHeaderList.Items(i).Selected = True Then 'チェックボタンがオン
                SlctId(j) = CInt(MailHeaderList.Items(i).Text)
                j = j + 1
            End If
            ' When ModeFlag is 0 the scan stops after index 9, so only the first ten rows can be
            ' picked up; selections further down are ignored and, if nothing else was selected,
            ' lead to the message below.
            If ModeFlag = 0 And i = 9 Then
                Exit For
            End If
        Next

        ' With no ID collected nothing is sent to the server; the error wording depends on
        ' ModeFlag, and any other ModeFlag value returns silently.
        If j = 0 Then
            If ModeFlag = 1 Then
                MessageBox.Show("削除するメールを選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf ModeFlag = 0 Then
                MessageBox.Show("削除するメールが選択されていないか、11件目以降のメールが選択されています。" & vbNewLine & "試用モードの制限で11件名以降のメールは削除できません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Exit Sub
        End If

        '選択されてあったリスト数分、メール削除
        For i = 0 To j - 1
            ' SendDelete is given the message ID taken from the first column of the row.
            result = SendDelete(SlctId(i))

            '一覧表の最大値を取得
            '件数チェック
            ListCount = MailHeaderList.Items.Count
            '一覧表から削除したデータを削除
            For JJ As Integer = 0 To ListCount - 1
                ' The For bound was fixed when the inner loop started, so after a row is removed
                ' JJ can run past the end of the shortened list; the exception that raises is
                ' caught and ends the scan for this ID. The row Text is compared with the Integer
                ' ID through implicit conversion.
                Try
                    If MailHeaderList.Items(JJ).Text = SlctId(i) Then
                        MailHeaderList.Items.RemoveAt(JJ)
                        ListCount = ListCount - 1
                    End If
                Catch ex As Exception
                    Exit For
                End Try
            Next JJ
        Next i

        ' Resetting the idle count keeps the session open for another full ConnectKeepTime after a
        ' delete.
        TimeCnt = 0

    End Sub

    ''' <summary>
    ''' Shows the body of the first selected message in txtHonbun. The row ID is stored in the
    ''' shared lngMailNo before SendRetrieve, which takes no argument, returns the body text;
    ''' mnuExportText_Click relies on txtHonbun being filled here.
    ''' </summary>
    Private Sub GetMailBodyText()

        Dim JJ As Integer
        Dim MaxCnt As Integer

        '件数チェック(選択情報取得)
        If MailHeaderList.SelectedItems.Count = 0 Then
            MessageBox.Show("本文を表示するメールを選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        '一覧表の最大値を取得
        '件数チェック
        MaxCnt = MailHeaderList.Items.Count

        'ListView一覧の最大値の次の行へ移動して、行選択時のIDを取得
        For JJ = 0 To MaxCnt - 1
            ' Only the first selected row counts, even when several are selected.
            If MailHeaderList.Items(JJ).Selected = True Then
                lngMailNo = CInt(MailHeaderList.Items(JJ).Text)
                Exit For
            End If
        Next
        '選択行が無ければエラーメッセージ表示
        If lngMailNo = 0 Then
            ' Reached when the selected row's ID text converts to 0.
            MessageBox.Show("表示するメールのIDをリストから選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        '本文取得
        txtHonbun.Text = SendRetrieve()

        ' Reading a body counts as activity and restarts the idle count.
        TimeCnt = 0

    End Sub

    ''' <summary>
    ''' Starts a fresh header fetch: calls SendQuit, locks the setting selector, clears the list and
    ''' body, fetches through setMailHeaderList, then enables the body, delete and export commands
    ''' and restarts the idle timer.
    ''' </summary>
    Private Sub getHeaderList()
        SendQuit()

        ' SelectRule stays disabled for the whole fetch so the hidden setting controls cannot
        ' change while setMailHeaderList reads them; it is enabled again at the end.
        SelectRule.Enabled = False
        mnuStop.Enabled = True
        ' With the timer stopped, no tick can raise StopFlag while the headers are being read.
        Timer1.Enabled = False
        TimeCnt = 0

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        MailHeaderList.Items.Clear()
        txtHonbun.Text = ""
        ' StopFlag is cleared before the fetch, so a 1 left by an earlier cancel or timeout is
        ' gone when setMailHeaderList runs.
        StopFlag = 0

        setMailHeaderList()

        '<-- 2011/03/16 --環境依存文字対応-- ADD -->
        '*****環境依存文字対応***************************
        ToolStripButton4.Enabled = True
        ' These commands are enabled even when setMailHeaderList returned early after a validation
        ' message.
        ToolStripButton2.Enabled = True
        mnuExportText.Enabled = True
        '*********************************************
        '<-- HERE 2011/03/16 --------------------------->

        With Timer1
            ' With Interval 30000 each tick is 30 seconds. TimeCnt becomes 1 here, so with
            ' ConnectKeepTime at 2 the first tick moves it to 2 and the second tick, about 60
            ' seconds after the fetch, calls ConnectCancel.
            .Enabled = True
            .Interval = 30000
            TimeCnt = TimeCnt + 1
        End With


        ToolStripButton3.Enabled = True

        SelectRule.Enabled = True

        ' cancelFlag is a different shared flag from StopFlag and is cleared only after the fetch
        ' has finished.
        cancelFlag = 0
        Me.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Copies the chosen setting from the hidden controls into the shared POP3 variables, checks
    ''' that server, account and password are present, and then calls getMailHeader with the
    ''' setting's ID. It depends on SelectRule_SelectedIndexChanged having filled those controls
    ''' first.
    ''' </summary>
    Private Sub setMailHeaderList()
        Dim strPassword As String
        Dim ErrorMsg As String

        ErrorMsg = ""

        '件数チェック(選択情報取得)
        If SelectRule.Text = "" Then
            MessageBox.Show("受信メール設定名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        strPOP3ServerName = Me.c.Text
        strPop3Account = SelectAccount.Text
        ' CBool accepts text such as "True" or "False"; the value comes from the POPSSL field
        ' loaded by SelectRule_SelectedIndexChanged.
        blnSslReceive = CBool(SelectPOPSSL.Text)

        'パスワード文字列取得
        CryptFlag = "Pass"
        ' CryptFlag is set to "Pass" before Cryptogram.Decrypt is called, and the plain password
        ' is then read from the shared OrgPasswd rather than returned, so these steps must stay in
        ' this order.
        strPassword = SelectPassword.Text
        Cryptogram.Decrypt(strPassword)
        strPop3Password = OrgPasswd

        ' A blank or all-space port falls back to 110, the standard POP3 port; any other text must
        ' convert to Short or CShort throws.
        If Len(Trim(SelectPOP3Port.Text)) = 0 Then
            POP3PortNum = 110
        Else
            POP3PortNum = CShort(SelectPOP3Port.Text)
        End If

        ' Only the exact text "True" turns APOP on; any other value, including blank, gives 0.
        If SelectAPOP.Text = "True" Then
            Apop = 1
        Else
            Apop = 0
        End If

        '入力されていない場合のチェック
        If Trim(strPOP3ServerName) = "" Then
            ' Only the first missing item, checked in the order server, account, password, is
            ' named in the message.
            ErrorMsg = "受信メールサーバー（POP3）"
        ElseIf Trim(strPop3Account) = "" Then
            ErrorMsg = "アカウント"
        ElseIf Trim(strPop3Password) = "" Then
            ErrorMsg = "パスワード"
        End If

        ' getMailHeader is reached only when all three values are present; the status label below
        ' is updated either way.
        If ErrorMsg = "" Then
            ToolStripButton3.Enabled = True
            With SelectID
                getMailHeader(.Text)
            End With
        Else
            MsgBox(ErrorMsg & "が正しく登録されていません。" & vbCr & "受信メール設定を確認して下さい。", MsgBoxStyle.Information)
        End If

        lblInfo.Text = "メールヘッダー情報取得済（待機中）"

    End Sub
#End Region

#Region "フォームイベント"
    ''' <summary>
    ''' Clears the setting controls, fills SelectRule with the names of ConnectRule rows whose
    ''' ReceiveMethod is 0 in ascending order, disables the commands that need a fetched list and
    ''' sets up the list columns.
    ''' </summary>
    Private Sub FMailDel_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load

        'フォームクリア
        SelectRule.Text = ""
        SelectRule.SelectedIndex = -1
        txtHonbun.Text = ""
        c.Text = ""
        SelectAccount.Text = ""
        SelectPassword.Text = ""
        SelectPOP3Port.Text = ""
        SelectAPOP.Text = ""
        SelectPOPSSL.Text = ""
        SelectID.Text = ""

        'セレクトモード
        Dim LocalConnection As New OleDb.OleDbConnection
        Dim LocalCommand As OleDb.OleDbCommand
        Dim LocalReader As OleDb.OleDbDataReader
        Dim rowValue As String

        Try
            LocalConnection.ConnectionString = setDefNbitConnectionString()
            LocalConnection.Open()

            LocalCommand = New OleDb.OleDbCommand()
            LocalCommand.Connection = LocalConnection
            LocalCommand.CommandText = "SELECT SettingName FROM ConnectRule WHERE ReceiveMethod=0 ORDER BY SettingName ASC;"
            LocalReader = LocalCommand.ExecuteReader

            SelectRule.Items.Clear()
            Do While LocalReader.Read()
                rowValue = LocalReader.Item("SettingName").ToString
                SelectRule.Items.Add(rowValue)
            Loop
            LocalReader.Close()

            '起動時ボタン不活性化
            ToolStripButton3.Enabled = False
            ' Delete, body, export and stop stay disabled until a setting is chosen and headers
            ' are fetched.
            ToolStripButton4.Enabled = False
            '<-- 2012/03/16 --環境依存文字対応-- ADD -->
            '****環境依存文字対応************************
            ToolStripButton2.Enabled = False
            mnuExportText.Enabled = False
            '********************************************
            '<-- HERE 2012/03/16 -------------------------->

            mnuConnect.Enabled = False
            mnuConnectStart.Enabled = False
            mnuStop.Enabled = False

            '一覧表の初期設定
            setMailHeaderListCol()

        Catch ex As Exception
            ' If the query fails, the column setup is skipped as well, since it sits inside the
            ' same Try.
            MessageBox.Show("受信メール設定リスト取得時にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not LocalConnection Is Nothing Then
                LocalConnection.Close()
            End If
        End Try

    End Sub
#End Region

#Region "MailHeaderList一覧表"
    ''' <summary>
    ''' Sizes MailHeaderList to the client width and names its columns; it expects the list to hold
    ''' at least ten columns already.
    ''' </summary>
    Private Sub setMailHeaderListCol()

        Dim sx As Integer
        With ClientSize
            sx = .Width
        End With
        MailHeaderList.Width = sx

        With MailHeaderList.Columns
            .Item(0).Text = "ID"
            .Item(0).Width = 40
            .Item(1).Text = "From"
            ' From and Subject split whatever width is left after 580 is subtracted. For a
            ' 1000-pixel client area each gets (1000 - 580) / 2 = 210.
            .Item(1).Width = (sx - 580) / 2
            .Item(2).Text = "Subject"
            .Item(2).Width = (sx - 580) / 2
            .Item(3).Text = "Date"
            .Item(3).Width = 145
            .Item(4).Text = "Type"
            .Item(4).Width = 120
            .Item(5).Text = "Size"
            .Item(5).Width = 50
            .Item(6).Text = "Character Code"
            .Item(6).Width = 110
            ' SortID and SortSize have width 0 so they stay hidden; MailHeaderList_ColumnClick
            ' sorts by them when the ID or Size header is clicked.
            .Item(7).Text = "SortID"
            .Item(7).Width = 0
            .Item(8).Text = "SortSize"
            .Item(8).Width = 0
            .Item(9).Text = "Encoding"
            .Item(9).Width = 75

        End With

    End Sub
#End Region

    ''' <summary>
    ''' SendQuit runs whenever the form closes. Cancel is read and written back unchanged, so
    ''' closing is never stopped here.
    ''' </summary>
    Private Sub FMailDel_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        Dim result As Short

        result = SendQuit()

        eventArgs.Cancel = Cancel
    End Sub

    Private Sub FMailDel_Resize(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Resize

        setFDelMailSize()

    End Sub

    Public Sub mnuConnectStart_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuConnectStart.Click

        'ヘッダー一覧取得
        getHeaderList()

    End Sub

    Public Sub mnuExit_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lays out the form: a 56-pixel strip at the top, the list in the upper half of the rest, the
    ''' body box in the lower half and a 300-pixel strip on its right for the setting labels and
    ''' fields.
    ''' </summary>
    Private Sub setFDelMailSize()

        Dim sx As Integer
        Dim sy As Integer
        With ClientSize
            Try
                sx = .Width
                sy = .Height

                MailHeaderList.Width = sx
                ' Example: a 1000 × 656 client area gives a list 1000 wide and 300 high at y 56,
                ' and a body box 700 × 300 at y 356. The "/" yields a Double that is rounded half
                ' to even on assignment, so a height of 657 gives 601 / 2 = 300.5, stored as 300.
                MailHeaderList.Height = (sy - 56) / 2
                MailHeaderList.Location = New System.Drawing.Point(0, 56)

                txtHonbun.Width = sx - 300
                txtHonbun.Height = (sy - 56) / 2

                Dim Y As Integer = 56 + ((sy - 56) / 2)
                txtHonbun.Location = New System.Drawing.Point(0, Y)

                '2012/10/21 名称・番号 ADD & CHANGE START
                Dim XC1 As Integer = sx - 300 + 115
                Dim XC2 As Integer = sx - 300 + 15

                ' Each label sits at XC2 and its field 100 pixels further right at XC1, with rows
                ' 30 pixels apart starting 50 pixels below the top of the body box. For a width of
                ' 1000 that puts labels at x 715 and fields at x 815.
                lblInfo.Location = New System.Drawing.Point((XC2), (Y + 20))
                c.Location = New System.Drawing.Point((XC1), (Y + 50))
                POP3Server_Label.Location = New System.Drawing.Point((XC2), (Y + 50))
                SelectAccount.Location = New System.Drawing.Point((XC1), (Y + 80))
                AccountLabel.Location = New System.Drawing.Point((XC2), (Y + 80))
                SelectPassword.Location = New System.Drawing.Point((XC1), (Y + 110))
                Password_Label.Location = New System.Drawing.Point((XC2), (Y + 110))
                SelectPOP3Port.Location = New System.Drawing.Point((XC1), (Y + 140))
                POP3Port_Label.Location = New System.Drawing.Point((XC2), (Y + 140))
                SelectAPOP.Location = New System.Drawing.Point((XC1), (Y + 170))
                APOP_Label.Location = New System.Drawing.Point((XC2), (Y + 170))
                SelectPOPSSL.Location = New System.Drawing.Point((XC1), (Y + 200))
                POPSSL_Label.Location = New System.Drawing.Point((XC2), (Y + 200))
                SelectID.Location = New System.Drawing.Point((XC1), (Y + 230))
                ID_Label.Location = New System.Drawing.Point((XC2), (Y + 230))
                '2012/10/21 名称・番号 ADD & CHANGE END

            Catch ex As Exception
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Each click flips the sort direction, whatever column was clicked. The new direction is
    ''' stored in ListViewSort as 1 for ascending or -1 for descending before a new
    ''' ListViewItemComparer is assigned.
    ''' </summary>
    Private Sub MailHeaderList_ColumnClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles MailHeaderList.ColumnClick
        Dim objListView As System.Windows.Forms.ListView
        Dim objColumnHeader As System.Windows.Forms.ColumnHeader
        '指定されたListView項目を取得します。
        objColumnHeader = MailHeaderList.Columns(eventArgs.Column)

        objListView = MailHeaderList
        '同じ列が指定された場合、並べ替えを逆順にします。
        '他の列が指定された場合、昇順に並べ替えます。
        With objListView
            If .Sorting = System.Windows.Forms.SortOrder.Descending Then
                .Sorting = System.Windows.Forms.SortOrder.Ascending
                ListViewSort = 1
            Else
                .Sorting = System.Windows.Forms.SortOrder.Descending
                ListViewSort = -1
            End If

            ' The ID column (0) passes the hidden SortID column 7 and Size (5) passes the hidden
            ' SortSize column 8 to the comparer; every other column passes its own index.
            Select Case eventArgs.Column
                Case 0
                    '<-- 2011/12/01 --文字ソート修正-- ADD -->
                    ' *****文字ソート修正***************************
                    .ListViewItemSorter = New ListViewItemComparer(7)
                    '***********************************************
                    '<-- HERE 2011/12/01 --------------------------->

                Case 5
                    .ListViewItemSorter = New ListViewItemComparer(8)
                Case Else
                    .ListViewItemSorter = New ListViewItemComparer(eventArgs.Column)
            End Select
        End With
    End Sub

    Private Sub MailHeaderList_KeyUp(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MailHeaderList.KeyUp
        Dim iKeyCode As Short = eventArgs.KeyCode
        Dim iShift As Short = eventArgs.KeyData \ &H10000

        ' Key code 46 is Keys.Delete, so releasing Delete in the list runs the same deletion as
        ' ToolStripButton4.
        If iKeyCode = 46 Then   'Deleteキー
            DeleteMail()
        End If

    End Sub


    ''' <summary>
    ''' Saves the body of the first selected message as a text file. The subject of that row becomes
    ''' the default file name, GetMailBodyText fetches the body into txtHonbun, and an empty
    ''' txtHonbun after that call stops the export.
    ''' </summary>
    Public Sub mnuExportText_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuExportText.Click

        '件数チェック(選択情報取得)
        If MailHeaderList.SelectedItems.Count = 0 Then
            MessageBox.Show("本文を出力するメールを選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        'ファイル名にメールの件名を入れる

        Dim _DefaultFile As String

        '<-- 2011/11/11 --テキスト出力-- Mod -->
        '*****テキスト出力***************
        _DefaultFile = MailHeaderList.SelectedItems.Item(0).SubItems(2).Text
        '*********************************
        '<-- HERE 2011/11/11 ------------------->

        Call GetMailBodyText()
        If txtHonbun.Text = "" Then
            MessageBox.Show("本文が取得できないため処理を中止します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim dlg As New SaveFileDialog()
        dlg.Title = "テキスト形式出力"
        dlg.FileName = _DefaultFile

        dlg.Filter = "テキスト ファイル|*.txt|すべてのファイル|*.*"
        dlg.FilterIndex = 1

        ' With AddExtension on and FilterIndex 1, .txt is appended when the chosen name has no
        ' extension.
        dlg.AddExtension = True
        dlg.RestoreDirectory = True

        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            If Len(dlg.FileName) > 0 Then

                Dim MailData As String

                ' The body is trimmed at both ends before writing, and PrintLine adds one line
                ' ending; OpenMode.Output replaces any existing file.
                MailData = RTrim(txtHonbun.Text)
                Try
                    ' File number 1 is fixed here; FileClose(1) in Finally closes it even when
                    ' writing fails.
                    FileOpen(1, dlg.FileName, OpenMode.Output)
                    PrintLine(1, Trim(MailData))
                Catch ex As Exception
                    MessageBox.Show("テキスト出力時にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    FileClose(1)
                End Try

            End If

        End If

        dlg.Dispose()

    End Sub
    ''' <summary>
    ''' Unlike ConnectCancel, this also stops Timer1 and zeroes TimeCnt, so no idle ticks occur
    ''' until the next fetch restarts the timer.
    ''' </summary>
    Public Sub mnuStop_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuStop.Click
        'キャンセルフラグセット
        StopFlag = 1

        Timer1.Enabled = False
        TimeCnt = 0

    End Sub

    Private Sub SelectRule_DropDown(ByVal eventSender As Object, ByVal eventArgs As EventArgs)

    End Sub

    ''' <summary>
    ''' Runs every 30 seconds once getHeaderList has started the timer. ConnectCancel fires only on
    ''' the tick where TimeCnt equals ConnectKeepTime, and the count then keeps rising past it, so
    ''' the session is cut once per reset.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Timer1.Tick

        ' After DeleteMail or GetMailBodyText sets the count to 0, the third tick, about 90
        ' seconds later, is the one that matches a ConnectKeepTime of 2.
        If TimeCnt = ConnectKeepTime Then
            Call ConnectCancel()
        End If
        TimeCnt = TimeCnt + 1

    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click

        getHeaderList()

    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click

        ConnectCancel()

    End Sub

    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click

        DeleteMail()

    End Sub

    ''' <summary>
    ''' The wait cursor covers the body fetch, which runs on the form's own thread until
    ''' SendRetrieve returns.
    ''' </summary>
    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        GetMailBodyText()
        Me.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Loads the chosen setting. The row whose SettingName matches is read through a query
    ''' parameter; its POP3 fields go into the hidden controls that setMailHeaderList reads later,
    ''' and its options go into shared flags. If several rows share the name, the last one read
    ''' wins.
    ''' </summary>
    Private Sub SelectRule_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectRule.SelectedIndexChanged
        Dim LocalConnection As New OleDb.OleDbConnection
        Dim LocalCommand As OleDb.OleDbCommand
        Dim LocalReader As OleDb.OleDbDataReader

        Try
            LocalConnection.ConnectionString = setDefNbitConnectionString()
            LocalConnection.Open()

            LocalCommand = New OleDb.OleDbCommand()
            LocalCommand.Connection = LocalConnection
            LocalCommand.CommandText = "SELECT * FROM ConnectRule WHERE SettingName=?"
            LocalCommand.Parameters.AddWithValue("@SettingName", SelectRule.Text)
            LocalReader = LocalCommand.ExecuteReader

            Do While LocalReader.Read()
                Me.SelectID.Text = LocalReader.Item("ID").ToString
                Me.c.Text = LocalReader.Item("Pop3Server").ToString
                Me.SelectAccount.Text = LocalReader.Item("Pop3Account").ToString
                Me.SelectPassword.Text = LocalReader.Item("Pop3Password").ToString
                Me.SelectAPOP.Text = LocalReader.Item("Apop").ToString
                Me.SelectPOPSSL.Text = LocalReader.Item("POPSSL").ToString

                '2012/10/21 名称・番号 ADD START
                If LocalReader.Item("POP3Port").ToString = "" Then
                    ' An empty POP3Port shows as 110, converted to text on assignment.
                    Me.SelectPOP3Port.Text = 110
                Else
                    Me.SelectPOP3Port.Text = LocalReader.Item("POP3Port").ToString
                End If
                '2012/10/21 名称・番号 ADD END

                '<-- 2011/06/15 --未読フラグ処理-- ADD -->
                '***未読フラグ処理******************************************************
                If LocalReader.Item("NewMsgOnly") = True Then
                    MsgReceiveFlag = 1
                Else
                    MsgReceiveFlag = 0
                End If
                '****************************************************************************************
                '<-- HERE 2011/06/15 ----------------------------------------->
                '<-- 2016/4/3 --ヘッダー文字コード対応-- ADD -->
                '***コンテントタイプ処理**********************************************
                If LocalReader.Item("ContentTypeCheck") = True Then
                    ' TypeCheckFlag and strCharset are set together: off gives 0 and an empty
                    ' strCharset, on gives 1 and the row's charset.
                    TypeCheckFlag = 1
                    If IsDBNull(LocalReader.Item("CharsetText")) = True Then
                        'Null(デフォルト)の場合iso-2022-jp
                        strCharset = "iso-2022-jp"
                    Else
                        strCharset = LocalReader.Item("CharsetText").ToString
                    End If
                Else
                    TypeCheckFlag = 0
                    strCharset = ""
                End If
                '****************************************************************************************
                '<-- HERE 2016/4/3 -------------------------------------------->

                If LocalReader.Item("HeaderPickOut") = True Then
                    PickOutFlag = 1
                Else
                    PickOutFlag = 0

                End If
                TargetMailSubject = LocalReader.Item("MailSubject").ToString.Trim
                ' SubjectMode values 0, 1 and 2 map to the same PerSubject value; any other value
                ' leaves PerSubject as an earlier setting left it.
                If LocalReader.Item("SubjectMode").ToString = 1 Then
                    PerSubject = 1
                ElseIf LocalReader.Item("SubjectMode").ToString = 0 Then
                    PerSubject = 0
                ElseIf LocalReader.Item("SubjectMode").ToString = 2 Then
                    PerSubject = 2
                End If

            Loop
            ' ConnectKeepTime is set to 2 only in this handler, so it stays 0 until a setting has
            ' been chosen; with the 30-second timer a session is cut two ticks after the last
            ' reset.
            LocalReader.Close()

            'コネクション保持時間設定
            ConnectKeepTime = 2

            '画面項目クリア（件名・本文・ラジオボタン・チェックボタン）
            MailHeaderList.Items.Clear()
            txtHonbun.Text = ""

            ' Because the list was just cleared, fetching is enabled while body, delete and export
            ' stay disabled until the next fetch.
            ToolStripButton1.Enabled = True
            ToolStripButton4.Enabled = False
            '<-- 2012/03/16 --環境依存文字対応-- ADD -->
            '********************************************
            ToolStripButton2.Enabled = False
            '********************************************
            '<-- HERE 2012/03/16 -------------------------->
            mnuConnect.Enabled = True
            mnuConnectStart.Enabled = True
            mnuExportText.Enabled = False


        Catch ex As Exception
            MessageBox.Show("受信メール設定リスト取得の際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not LocalConnection Is Nothing Then
                LocalConnection.Close()
            End If
        End Try

    End Sub

    Private Sub SelectRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectRule.Click

    End Sub
End Class
