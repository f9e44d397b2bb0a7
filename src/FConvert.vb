' Converts mail files saved in a chosen folder into database rows, using a connection rule picked
' from the ConnectRule table. The load handler fills the rule list, choosing a rule shows its mail
' subject, and the folder button lists the folder's files. Convert_Button_Click checks the inputs
' and calls setRuleValue to copy the chosen rule into module-level settings. It then prepares the
' field and sub-table definitions, reads and filters each file, stores it according to TableMode
' and adds a row to the main form's mail list. The totals end up in rtnInfo(0), which setRuleValue
' resets, and then the event log is written.
Imports System.Text
Imports System.IO
Imports System.Data.OleDb

Public Class FConvert

    ''' <summary>
    ''' Leaves the main form's Timer1 running only when autoConnectMode is non-zero; with 0 it is
    ''' stopped. The dialog then closes.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        If autoConnectMode = 0 Then
            F_Calvibex.Timer1.Enabled = False
        Else
            F_Calvibex.Timer1.Enabled = True
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lets the user pick a folder, shows its path and lists its files. If the dialog is cancelled,
    ''' FileFolder keeps its earlier text, so a folder chosen before is checked and listed again.
    ''' </summary>
    Private Sub Refer_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Refer_Button.Click
        Dim bytLength As Integer
        Dim objShell As New FolderBrowserDialog

        objShell.Description = "フォルダを指定してください。"
        ' 初期選択のフォルダを指定する
        ' RootFolderプロパティに指定する
        objShell.RootFolder = System.Environment.SpecialFolder.Desktop

        ' 上記のSpecialFolder列挙体にないフォルダを
        ' 初期選択にする場合、SelectedPathプロパティを設定する
        objShell.SelectedPath = "E:\eml\rakuten"

        'ユーザーに新しいフォルダの作成を許可するかどうかを設定する
        ' 表示されるダイアログボックスに[新しいフォルダ]ボタンを表示するか
        ' デフォルトではTrue
        objShell.ShowNewFolderButton = True

        If objShell.ShowDialog(Me) = DialogResult.OK Then
            ' 選択されたフォルダ名(フルパス)を表示
            FileFolder.Text = objShell.SelectedPath
        End If

        If FileFolder.Text = "" Then
            Exit Sub
        End If

        ' The count covers only files directly in the folder, while setFileList also walks
        ' subfolders. A folder whose files are all in subfolders therefore gets the error message
        ' and no list.
        bytLength = Directory.GetFiles(FileFolder.Text).Length
        If bytLength > 0 Then
            setFileList(FileFolder.Text)
        Else
            MessageBox.Show("フォルダーにファイルが見当たりません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the FileList contents with every file path under FolderPath, subfolders included.
    ''' The list is cleared first, so any exception from the directory walk leaves it empty and
    ''' shows no message.
    ''' </summary>
    Private Sub setFileList(ByVal FolderPath As String)
        Try
            Dim Files As String()
            FileList.Items.Clear()
            FileList.HorizontalScrollbar = True
            Files = Directory.GetFiles(FolderPath, "*", SearchOption.AllDirectories)
            FileList.Items.AddRange(Files)

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Fills TargetSetting with the SettingName of each ConnectRule row, in ID order. These names
    ''' are the keys that TargetSetting_SelectedIndexChanged and setRuleValue look up later. The
    ''' connection is closed in Finally whether or not the read succeeds.
    ''' </summary>
    Private Sub FConvert_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objConn As New OleDb.OleDbConnection
        Try
            objConn.ConnectionString = setDefNbitConnectionString()
            objConn.Open()
            Dim oDr As OleDb.OleDbDataReader
            ' ---------- 定義ファイル読み込み用 ----------
            Dim oCommand As New OleDb.OleDbCommand
            oCommand.Connection = objConn
            oCommand.CommandText = "SELECT SettingName,MailSubject,Validity FROM ConnectRule ORDER BY ID;"
            oDr = oCommand.ExecuteReader
            TargetSetting.Items.Clear()
            While oDr.Read
                TargetSetting.Items.Add(oDr.Item("SettingName").ToString)
            End While
            oDr.Close()
        Catch ex As Exception
            MessageBox.Show("受信メール設定リスト取得の際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If objConn IsNot Nothing Then
                objConn.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Shows the MailSubject of the ConnectRule row whose SettingName matches the selected text.
    ''' OleDb parameters are positional, so the ? mark takes the single added value whatever its
    ''' name. With several rows of the same name, the last one read sets the text.
    ''' </summary>
    Private Sub TargetSetting_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TargetSetting.SelectedIndexChanged
        Dim objConn As New OleDb.OleDbConnection
        Try
            objConn.ConnectionString = setDefNbitConnectionString()
            objConn.Open()
            Dim oDr As OleDb.OleDbDataReader
            ' ---------- 定義ファイル読み込み用 ----------
            Dim oCommand As New OleDb.OleDbCommand
            oCommand.Connection = objConn
            oCommand.CommandText = "SELECT MailSubject FROM ConnectRule WHERE SettingName = ?"
            oCommand.Parameters.AddWithValue("@SettingName", TargetSetting.Text)
            oDr = oCommand.ExecuteReader
            TargetSubject.SelectedText = ""
            While oDr.Read
                TargetSubject.Text = oDr.Item("MailSubject").ToString
            End While
            oDr.Close()
        Catch ex As Exception
            MessageBox.Show("受信メール設定リスト取得の際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If objConn IsNot Nothing Then
                objConn.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Runs the whole conversion. Inputs are checked in a fixed order (folder, file type, selected
    ''' rule, rule loading), and each failure stops before any file is read. After the tables are
    ''' prepared, each file goes through the header filters and AsciiMailSplit and is stored by
    ''' TableMode. It then gets a row in the main form's list, and the counts are written to
    ''' rtnInfo(0) at the end.
    ''' </summary>
    Private Sub Convert_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Convert_Button.Click
        Dim ErrCount As Integer
        Dim okCount As Integer
        Dim chkErrCount As Integer
        Dim subChkErrCount As Integer

        If FileFolder.Text = "" Then
            MessageBox.Show("eml形式のファイルがあるフォルダを先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Sub
        End If

        Dim mailFileType As Short
        Dim errMessage As String
        Dim Files As String() = Directory.GetFiles(FileFolder.Text, "*", SearchOption.AllDirectories)
        ' Only the first path that GetFiles returns decides whether to go on: its extension must
        ' be .eml or .dbx, or the conversion stops. Other files in the folder are not checked here
        ' and are still read as text below.
        If Files.Length > 0 AndAlso Files(0).EndsWith(".eml") Then
            mailFileType = 0
        ElseIf Files.Length > 0 AndAlso Files(0).EndsWith(".dbx") Then
            mailFileType = 1
        Else
            MessageBox.Show("eml形式またはdbx形式のファイルがあるフォルダを選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Sub
        End If

        If TargetSetting.Text = "" Then
            MessageBox.Show("受信メール設定名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Sub
        End If

        Dim i As Integer
        Dim FileComboText As String
        Dim AddStatus As Short
        ' setRuleValue must run before any use of tableName, dbFileTypeFlag, TableMode or the
        ' sub-table names below, because it fills all of them. A rule that could not be read
        ' stops here. Otherwise its result only seeds TextStatus, which each file then overwrites.
        Dim TextStatus As Short = setRuleValue()
        If TextStatus < 0 Then Exit Sub
        Dim rMailAddress As String
        Dim rCnt As Integer
        Dim fileLength As Long
        Dim MailTextData As String
        Dim tmpNowTime As Date

        ' strFID is the start time as 14 digits in yyyyMMddHHmmss form plus an underscore. It is
        ' taken once, so every file in this run shares it.
        tmpNowTime = Now()
        strFID = tmpNowTime.ToString("yyyyMMddHHmmss") & "_"

        ' These are reset for each run. lngLinkNumMax comes from LinkNumMax with an empty server
        ' and the file name for flags 0, 1, 10 and 11, or with the server and database names for
        ' 20, 21, 30 and 40. Any other flag leaves it 0.
        intAutoNumFlag = 0
        lngLinkNumMax = 0
        Dim strTableName As String = RTrim(tableName)
        getFieldName(strTableName)
        Select Case dbFileTypeFlag
            Case 0, 1, 10, 11
                lngLinkNumMax = LinkNumMax("", RTrim(tableFileName), RTrim(tableName))

            Case 20, 21, 30, 40
                lngLinkNumMax = LinkNumMax(RTrim(ServerName), RTrim(DatabaseName), RTrim(tableName))
        End Select

        ' Field definitions from the Excel definition files are loaded only in TableMode 2. A
        ' negative load status only warns, using the file-not-found text for -53, and the run goes
        ' on. A negative sub-table link maximum or sub-table 2 field status stops the run.
        If TableMode = 2 Then
            AddStatus = getExcelFieldName(csvDefFileName)
            If AddStatus < 0 Then
                If AddStatus = -53 Then
                    MessageBox.Show("ファイルが見つかりません。" & Trim(csvDefFileName) & "ファイルをご確認ください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    MessageBox.Show(Trim(csvDefFileName) & "ファイルをご確認ください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
            If subTableFlag = -1 Then
                Dim lngSubLinkNumMax As Long = 0
                ' A sub-table named order only draws a warning; processing continues with that
                ' name.
                If RTrim(subTableName) = "order" Then
                    MessageBox.Show("サブテーブル1で設定しているテーブル名を変更してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                SubTable1.getSubFieldName(RTrim(subTableName))

                Select Case dbFileTypeFlag
                    Case 0, 1, 10, 11
                        lngSubLinkNumMax = SubTable1.SubLinkNumMax(RTrim(ServerName), RTrim(tableFileName), RTrim(subTableName))
                        If lngSubLinkNumMax < 0 Then
                            MessageBox.Show("処理を中止します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If

                    Case 20, 21, 30, 40
                        lngSubLinkNumMax = SubTable1.SubLinkNumMax(RTrim(ServerName), RTrim(DatabaseName), RTrim(subTableName))
                        If lngSubLinkNumMax < 0 Then
                            MessageBox.Show("処理を中止します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If
                End Select

                AddStatus = SubTable1.getSubExcelFieldName(subExcelFileName)
                If AddStatus < 0 Then
                    If AddStatus = -53 Then
                        MessageBox.Show("ファイルが見つかりません。" & Trim(subExcelFileName) & "ファイルをご確認ください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        MessageBox.Show(Trim(subExcelFileName) & "ファイルをご確認ください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If

                ' Sub table 2 is set up only inside the sub table 1 branch, so subTableFlag2 has
                ' no effect here unless subTableFlag is also -1.
                If subTableFlag2 = -1 Then
                    If RTrim(subTableName2) = "order" Then
                        MessageBox.Show("サブテーブル2で設定しているテーブル名を変更してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If

                    Select Case dbFileTypeFlag
                        Case 0, 1, 10, 11
                            If SubTable2.getSubFieldName2(RTrim(ServerName), RTrim(tableFileName), RTrim(subTableName2)) < 0 Then
                                MessageBox.Show("処理を中止します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End If
                        Case 20, 21, 30, 40
                            If SubTable2.getSubFieldName2(RTrim(ServerName), RTrim(DatabaseName), RTrim(subTableName2)) < 0 Then
                                MessageBox.Show("処理を中止します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End If
                    End Select

                    AddStatus = SubTable2.getSubExcelFieldName2(subExcelFileName2)
                    If AddStatus < 0 Then
                        If AddStatus = -53 Then
                            MessageBox.Show("ファイルが見つかりません。" & Trim(subExcelFileName2) & "ファイルをご確認ください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Else
                            MessageBox.Show("ファイルをご確認ください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                    End If
                End If

            End If
        End If

        ' i indexes Files in step with the For Each. Every path through the body, each skip
        ' included, adds 1 to i exactly once before the next pass. Files(i) and aryMessageID(i)
        ' therefore refer to the current file.
        i = 0
        For Each FileComboText In Files
            ' 読み込むテキストファイルのエンコーディングに合わせて
            ' Encodingを指定する
            Dim sr As StreamReader = New StreamReader(Files(i), Encoding.UTF8)
            ' 内容がすべて1つのString型変数に格納する 
            Dim workText As String
            Dim TmpMailFileList As String()
            Dim posMischar As Integer

            ' The whole file is read as UTF-8 text, and fileLength is the character count of that
            ' text, not the byte size of the file. For example, a file holding three 3-byte UTF-8
            ' characters gives 3.
            workText = sr.ReadToEnd
            fileLength = workText.Length
            ' ファイルを閉じる
            sr.Close()

            ' A file without a blank line (CRLF CRLF) is no mail to process and is skipped.
            posMischar = workText.IndexOf(vbCrLf & vbCrLf)
            If posMischar = -1 Then
                i += 1
                GoTo nextFileCnt
            End If
            ' tmpHeader is not a local. It is set to the header block, the text before the first
            ' blank line, before the parameterless Module8 header getters and getDate below run.
            tmpHeader = workText.Substring(0, posMischar)

            strHeaderSubject = Module8.getHeaderSubject()
            ' PerSubject 2 turns subject filtering off. With 0 or 1, a CheckSubFlag of -1 from
            ' checkSubject skips the file with no list row and no count.
            If PerSubject <> 2 Then
                CheckSubFlag = Module8.checkSubject(strHeaderSubject)
                If CheckSubFlag = -1 Then
                    i += 1
                    GoTo nextFileCnt
                End If
            End If

            strHeaderFrom = Module8.getHeaderFrom()
            strHeaderTo = Module8.getHeaderTo()
            strHeaderReplyTo = Module8.getHeaderReplyTo()
            strHeaderMessageID = Module8.getHeaderMessageID()
            strHeaderDate = getDate(tmpHeader, tmpHeader.ToLower)
            ' With MsgReceiveFlag set from the NewMsgOnly column, the Message-ID is recorded in
            ' aryMessageID at this file's index. A positive CheckMessageID result then skips the
            ' file.
            If MsgReceiveFlag <> 0 Then
                strMessageID = getMessageID(tmpHeader, tmpHeader.ToLower)
                aryMessageID(i) = strMessageID
                If CheckMessageID(strMessageID) > 0 Then
                    i += 1
                    GoTo nextFileCnt
                End If
            End If

            '-------------------------------------------------[AsciiMailSplit]
            MailTextData = AsciiMailSplit(workText, 0)
            ' An empty split result (no part to process) skips the file.
            If MailTextData = "" Then
                i += 1
                GoTo nextFileCnt
            End If
            ' The header is taken again from the split result, so the header-only store in
            ' TableMode 3 uses the part AsciiMailSplit returned, not the raw file.
            tmpHeader = MailTextData.Substring(0, MailTextData.IndexOf(vbCrLf & vbCrLf))
            TmpMessage = MailTextData
            '------------------------------------------------------------------
            If MailTextData <> "" Then
                '画面表示でのレイアウト単位ごとの取り込み
                Select Case TableMode
                    ' TableMode 1 and 2 store the whole text as a new main row, and sub-table rows
                    ' are added only when that insert returned 0. A non-zero status from either
                    ' step is logged with addMailLog and counted once as an error.
                    Case 1, 2
                        setTextData(MailTextData)
                        TextStatus = addNewData()
                        If subTableFlag = -1 And TextStatus = 0 Then
                            TextStatus = SubTable1.setSubTableData()
                        End If
                        If TextStatus = 0 Then
                            okCount += 1
                        Else
                            addMailLog(TextStatus)
                            ErrCount += 1
                        End If
                    ' TableMode 3 passes only the header block to setTextData before AddNewMsgData
                    ' stores it.
                    Case 3
                        setTextData(tmpHeader)
                        TextStatus = AddNewMsgData()
                        If TextStatus = 0 Then
                            okCount += 1
                        Else
                            addMailLog(TextStatus)
                            ErrCount += 1
                        End If
                    ' TableMode 4 collates instead of inserting: CollateType below 2 uses
                    ' CollateMailData, and 2 and above uses CollateMailData2. With a TableMode
                    ' outside 1 to 4, nothing is stored or counted, and TextStatus keeps its
                    ' previous value for the error column.
                    Case 4
                        If CollateType < 2 Then
                            TextStatus = CollateMailData()
                        Else
                            TextStatus = CollateMailData2()
                        End If
                        If TextStatus = 0 Then
                            okCount += 1
                        Else
                            addMailLog(TextStatus)
                            ErrCount += 1
                        End If
                End Select
            End If

            ' A stored file shows an empty error column; any other status shows its number as
            ' text, so a status of 3 shows as 3.
            If TextStatus = 0 Then
                strErrorCode = ""
            Else
                strErrorCode = TextStatus.ToString
            End If

            ' The last two columns repeat the mail number and length, zero-padded so that
            ' comparing them as text orders them like numbers. Mail number 42 becomes 00000042,
            ' and length 1234 becomes 0000001234.
            TmpMailFileList = {CStr(lngMailNo), strErrorCode, strHeaderFrom, strHeaderSubject, strHeaderDate, strHeaderType, CStr(fileLength), strHeaderTo _
                , lngMailNo.ToString.PadLeft(8, "0"c), fileLength.ToString.PadLeft(10, "0"c)}
            ' Each stored or failed file adds one row to the main form's ReceiveMailList and
            ' scrolls to it; skipped files add none.
            F_Calvibex.ReceiveMailList.Items.Add(New ListViewItem(TmpMailFileList))
            Dim pos3 As Integer = F_Calvibex.ReceiveMailList.Items.Count - 1
            F_Calvibex.ReceiveMailList.EnsureVisible(pos3)

            i += 1
nextFileCnt:
        Next

        ' The summary goes into rtnInfo(0), the single entry that setRuleValue created. With 3
        ' files stored and 1 failing, Result gets the text for 3 processed normally followed by
        ' the text for 1 error.
        errMessage = ""
        rCnt = 0
        rMailAddress = ""

        If chkErrCount > 0 Then
            errMessage = chkErrCount & "通Subject不一致。"
        End If
        If subChkErrCount > 0 Then
            errMessage = subChkErrCount & "通処理対象外。" & errMessage
        End If
        If okCount > 0 Then
            If ErrCount = 0 Then
                rtnInfo(rCnt).Result = CType(okCount & "通正常処理。", Char())
            Else
                rtnInfo(rCnt).Result = CType(okCount & "通正常処理。" & ErrCount & "通エラー。", Char())
            End If
        End If
        ' Result may still hold a settings message left by setRuleValue when nothing was stored.
        ' The no-mail text replaces it only when Result is blank and there is no errMessage;
        ' otherwise errMessage is appended to it.
        If RTrim(CStr(rtnInfo(rCnt).Result)) = "" And errMessage = "" Then
            If rMailAddress = "" Then
                rtnInfo(rCnt).Result = CType("選択したフォルダにメールがありません。", Char())
            Else
                rtnInfo(rCnt).Result = CType(rMailAddress, Char())
            End If
        Else
            rtnInfo(rCnt).Result = CType(RTrim(CStr(rtnInfo(rCnt).Result)) & errMessage, Char())
        End If
        rtnInfo(rCnt).rtnOK = okCount
        rtnInfo(rCnt).rtnNG = ErrCount
        rtnInfo(rCnt).delNG = 0
        ' rtnCode is set to -1 only when a file failed; otherwise it keeps whatever setRuleValue
        ' left, such as 1002.
        If ErrCount > 0 Then
            rtnInfo(rCnt).rtnCode = -1
        End If

        ' This runs only after a run that stored at least one file, with ModeFlag and TrialLevel
        ' both 0. ClassRegistry.setStateValue(1) is called, and Module7.setLicenseNote runs only
        ' when setTrialLimitValue returns 0.
        If ModeFlag = 0 Then
            If okCount > 0 Then
                If TrialLevel = 0 Then
                    'インランカウント
                    ClassRegistry.setStateValue(1)
                    If ClassRegistry.setTrialLimitValue() = 0 Then
                        Module7.setLicenseNote()
                    End If
                End If
            End If
        End If


        ' The event log is written only after rtnInfo(0) holds the final counts and message.
        addEventLog()
        MessageBox.Show("コンバート処理を終了しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Loads the ConnectRule row named in TargetSetting into module-level settings and resets
    ''' rtnInfo to one entry. Setting problems are recorded as rtnCode 1002 with a message and do
    ''' not raise. It returns 0, or -1 when the rule could not be read.
    ''' </summary>
    Public Function setRuleValue() As Short
        Dim objConn As New OleDb.OleDbConnection
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            ' This opens the Jet 4.0 provider directly on defRennonexFile, not through
            ' setDefRennonexConnectionString. Jet 4.0 only loads in a 32-bit process.
            objConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
            "Data Source=" & Trim(defNbitFile)
            objConn.Open()
            ' ---------- 定義ファイル読み込み用 ----------
            Dim oCommand As New OleDb.OleDbCommand
            Dim oDr As OleDb.OleDbDataReader
            Dim cryptPassword As String
            ' rCnt is never changed from 0, so every Result, rtnCode and Account written below
            ' lands in rtnInfo(0).
            Dim rCnt As Short
            oCommand.Connection = objConn
            oCommand.CommandText = "SELECT * FROM ConnectRule WHERE SettingName = ?"
            oCommand.Parameters.AddWithValue("@SettingName", TargetSetting.Text)
            oDr = oCommand.ExecuteReader
            ' rtnInfo is cut back to one entry before reading, so results from an earlier run do
            ' not carry over. If no row matches, the loop body never runs: the module settings
            ' keep their earlier values and the function still returns 0.
            ReDim rtnInfo(0)
            rtnCount = 1
            rtnInfo(0).execDate = Now()

            ' With several rows of the same name, each row overwrites the settings, so the last
            ' row read wins.
            Do While oDr.Read

                ' A null port falls back to 110.
                If IsDBNull(oDr.Item("POP3Port")) = True Then
                    POP3PortNum = 110
                Else
                    POP3PortNum = oDr.Item("POP3Port").ToString
                End If

                ' Each missing required value writes its own message into the same Result with
                ' rtnCode 1002, so only the last message found remains. For example, if both
                ' FileName and Pop3Server are missing, only the server message is left.
                If IsDBNull(oDr.Item("Pop3Account")) = True Then
                    rtnInfo(rCnt).Result = CType("アカウント名が設定されておりません。", Char())
                    rtnInfo(rCnt).rtnCode = 1002
                    strPop3Account = ""
                Else
                    strPop3Account = Trim(oDr.Item("Pop3Account").ToString)
                End If
                If oDr.Item("POPSSL") = True Then
                    blnSslReceive = True
                Else
                    blnSslReceive = False
                End If
                If IsDBNull(oDr.Item("SettingName")) = True Then
                    rtnInfo(rCnt).Result = CType("受信メール設定名が設定されておりません。", Char())
                    rtnInfo(rCnt).rtnCode = 1002
                    SettingName = ""
                Else
                    SettingName = Trim(oDr.Item("SettingName").ToString)
                End If
                ' Account first holds the bare account name; at the end of the pass it is replaced
                ' by account@server.
                rtnInfo(rCnt).Account = CType(Trim(oDr.Item("Pop3Account").ToString), Char())
                rtnInfo(rCnt).subject = CType(Trim(oDr.Item("MailSubject").ToString), Char())

                If IsDBNull(oDr.Item("FileName")) = True Then
                    rtnInfo(rCnt).Result = CType("データベースファイル名が設定されておりません。", Char())
                    rtnInfo(rCnt).rtnCode = 1002
                    tableFileName = ""
                Else
                    tableFileName = Trim(oDr.Item("FileName").ToString)
                End If

                '#######################################################
                '### 2011/09/15 テーブル名の設定
                '#######################################################
                If IsDBNull(oDr.Item("TableName")) = True Then
                    rtnInfo(rCnt).Result = CType("テーブル名が設定されておりません。", Char())
                    rtnInfo(rCnt).rtnCode = 1002
                    tableName = ""
                Else
                    tableName = Trim(oDr.Item("TableName").ToString)
                End If

                ' A blank ExcelFileName clears csvDefFileName, which Convert_Button_Click passes
                ' to getExcelFieldName in TableMode 2.
                If Len(Trim(oDr.Item("ExcelFileName").ToString)) > 0 Then
                    csvDefFileName = Trim(oDr.Item("ExcelFileName").ToString)
                Else
                    csvDefFileName = ""
                End If
                If IsDBNull(oDr.Item("Pop3Server")) = True Then
                    rtnInfo(rCnt).Result = CType("受信メールサーバー名が設定されておりません。", Char())
                    rtnInfo(rCnt).rtnCode = 1002
                    strPOP3ServerName = ""
                Else
                    strPOP3ServerName = Trim(oDr.Item("Pop3Server").ToString)
                End If
                ' CryptFlag must be set before Decrypt, and the plain password is read back from
                ' OrgPasswd afterwards. The database password below follows the same sequence.
                CryptFlag = "Pass"
                cryptPassword = Trim(oDr.Item("Pop3Password").ToString)
                Cryptogram.Decrypt(cryptPassword)
                strPop3Password = OrgPasswd
                If oDr.Item("Apop") = True Then
                    Apop = 1
                Else
                    Apop = 0
                End If
                ' MessageFld and HeaderFld are read only when the rule's TableMode is 3, and the
                ' collation fields only when it is 4. Otherwise those settings keep their earlier
                ' values.
                If Val(oDr.Item("TableMode").ToString) = 3 Then
                    If IsDBNull(oDr.Item("MessageFld")) = True Then
                        rtnInfo(rCnt).Result = CType("本文出力フィールド名が設定されておりません。", Char())
                        rtnInfo(rCnt).rtnCode = 1002
                        MessageFldName = ""
                    Else
                        MessageFldName = oDr.Item("MessageFld").ToString
                    End If
                    If IsDBNull(oDr.Item("HeaderFld").ToString) = True Then
                    Else
                        HeaderFldName = oDr.Item("HeaderFld").ToString
                    End If
                End If
                If Val(oDr.Item("TableMode").ToString) = 4 Then
                    If IsDBNull(oDr.Item("CollateType")) = True Then
                        rtnInfo(rCnt).Result = CType("照合方法が設定されておりません。", Char())
                        rtnInfo(rCnt).rtnCode = 1002
                    Else
                        CollateType = oDr.Item("CollateType").ToString
                    End If
                    If IsDBNull(oDr.Item("CollateFld")) = True Then
                        rtnInfo(rCnt).Result = CType("照合対象フィールド名が設定されておりません。", Char())
                        rtnInfo(rCnt).rtnCode = 1002
                        CollateFldName = ""
                    Else
                        CollateFldName = oDr.Item("CollateFld").ToString
                    End If
                    If IsDBNull(oDr.Item("MarkFld")) = True Then
                        rtnInfo(rCnt).Result = CType("照合結果反映フィールド名が設定されておりません。", Char())
                        rtnInfo(rCnt).rtnCode = 1002
                        MarkFldName = ""
                    Else
                        MarkFldName = oDr.Item("MarkFld").ToString
                    End If
                End If

                ' SubjectMode 0, 1 and 2 map directly to PerSubject; any other number leaves
                ' PerSubject unchanged.
                If CDbl(oDr.Item("SubjectMode").ToString) = 1 Then
                    PerSubject = 1
                ElseIf CDbl(oDr.Item("SubjectMode").ToString) = 0 Then
                    PerSubject = 0
                ElseIf CDbl(oDr.Item("SubjectMode").ToString) = 2 Then
                    PerSubject = 2
                End If

                ' A null dbFileType means flag 0, one of the file-based types that
                ' Convert_Button_Click handles with tableFileName.
                If IsDBNull(oDr.Item("dbFileType")) = True Then
                    dbFileTypeFlag = 0
                Else
                    dbFileTypeFlag = oDr.Item("dbFileType").ToString
                End If

                '-------------------------------------------------------------------------
                If IsDBNull(oDr.Item("ServerName").ToString) = True Then
                    ServerName = ""
                Else
                    ServerName = oDr.Item("ServerName").ToString
                End If

                If IsDBNull(oDr.Item("DatabaseName").ToString) = True Then
                    DatabaseName = ""
                Else
                    DatabaseName = oDr.Item("DatabaseName").ToString
                End If

                If IsDBNull(oDr.Item("dbUserID").ToString) = True Then
                    dbUserID = ""
                Else
                    dbUserID = oDr.Item("dbUserID").ToString
                End If
                If Len(Trim(oDr.Item("MailSubject").ToString)) > 0 Then
                    convSubject = Trim(oDr.Item("MailSubject").ToString)
                Else
                    convSubject = ""
                End If

                If oDr.Item("mailDelete") = True Then
                    delMale = 1
                Else
                    delMale = 0
                End If

                If oDr.Item("NewMsgOnly") = True Then
                    MsgReceiveFlag = 1
                Else
                    MsgReceiveFlag = 0
                End If

                If oDr.Item("ContentTypeCheck") = True Then
                    TypeCheckFlag = 1
                    If IsDBNull(oDr.Item("CharsetText")) = True Then
                        strCharset = DEFAULT_CHARASET
                    Else
                        strCharset = oDr.Item("CharsetText").ToString
                    End If
                Else
                    TypeCheckFlag = 0
                    strCharset = ""
                End If

                If oDr.Item("HeaderPickOut") = True Then
                    PickOutFlag = 1
                Else
                    PickOutFlag = 0
                End If

                ' The database password is decrypted only when its column is non-blank; otherwise
                ' dbPassword keeps its previous value.
                If Trim(oDr.Item("dbPassword").ToString) <> "" Then
                    CryptFlag = "Pass"
                    cryptPassword = Trim(oDr.Item("dbPassword").ToString)
                    Cryptogram.Decrypt(cryptPassword)
                    dbPassword = OrgPasswd
                End If

                ' A Separator of 0 is raised to 1.
                Separator = oDr.Item("Separator").ToString
                If Separator = 0 Then
                    Separator = 1
                End If

                ' A blank TableMode becomes 0, which none of the storing cases in
                ' Convert_Button_Click handle.
                If Len(Trim(oDr.Item("TableMode").ToString)) > 0 Then
                    TableMode = oDr.Item("TableMode").ToString
                Else
                    TableMode = 0
                End If
                If oDr.Item("subTableFlag") = True Then
                    subTableFlag = -1
                Else
                    subTableFlag = 0
                End If

                ' With sub table 1 on, its four names are read and sub table 2 is considered. With
                ' it off, all eight sub-table names are cleared, so neither sub table keeps names
                ' from an earlier rule.
                If subTableFlag = -1 Then

                    If IsDBNull(oDr.Item("subExcelFileName")) = True Then
                        rtnInfo(rCnt).Result = CType("定義ファイルが設定されておりません。", Char())
                        rtnInfo(rCnt).rtnCode = 1002
                        subExcelFileName = ""
                    Else
                        subExcelFileName = Trim(oDr.Item("subExcelFileName").ToString)
                    End If

                    If IsDBNull(oDr.Item("mainLinkName")) = True Then
                        rtnInfo(rCnt).Result = CType("リンクフィールド名が設定されておりません。", Char())
                        rtnInfo(rCnt).rtnCode = 1002
                        mainLinkName = ""
                    Else
                        mainLinkName = Trim(oDr.Item("mainLinkName").ToString)
                    End If

                    If IsDBNull(oDr.Item("subTableName")) = True Then
                        rtnInfo(rCnt).Result = CType("サブテーブル名が設定されておりません。", Char())
                        rtnInfo(rCnt).rtnCode = 1002
                        subTableName = ""
                    Else
                        subTableName = Trim(oDr.Item("subTableName").ToString)
                    End If

                    If IsDBNull(oDr.Item("subLinkName")) = True Then
                        rtnInfo(rCnt).Result = CType("リンクフィールド名が設定されておりません。", Char())
                        rtnInfo(rCnt).rtnCode = 1002
                        subLinkName = ""
                    Else
                        subLinkName = Trim(oDr.Item("subLinkName").ToString)
                    End If

                    If oDr.Item("subTableFlag2") = True Then
                        subTableFlag2 = -1
                    Else
                        subTableFlag2 = 0
                    End If

                    ' Sub table 2's four names are read only when both sub-table flags are set;
                    ' otherwise they are cleared.
                    If subTableFlag2 = -1 Then
                        If IsDBNull(oDr.Item("subExcelFileName2")) = True Then
                            rtnInfo(rCnt).Result = CType("定義ファイルが設定されておりません。", Char())
                            rtnInfo(rCnt).rtnCode = 1002
                            subExcelFileName2 = ""
                        Else
                            subExcelFileName2 = Trim(oDr.Item("subExcelFileName2").ToString)
                        End If

                        If IsDBNull(oDr.Item("subTableName2")) = True Then
                            rtnInfo(rCnt).Result = CType("サブテーブル名が設定されておりません。", Char())
                            rtnInfo(rCnt).rtnCode = 1002
                            subTableName2 = ""
                        Else
                            subTableName2 = Trim(oDr.Item("subTableName2").ToString)
                        End If

                        If IsDBNull(oDr.Item("subTable2LinkName")) = True Then
                            rtnInfo(rCnt).Result = CType("リンクフィールド名が設定されておりません。", Char())
                            rtnInfo(rCnt).rtnCode = 1002
                            subTable2LinkName = ""
                        Else
                            subTable2LinkName = Trim(oDr.Item("subTable2LinkName").ToString)
                        End If

                        If IsDBNull(oDr.Item("subTable1LinkName")) = True Then
                            rtnInfo(rCnt).Result = CType("リンクフィールド名が設定されておりません。", Char())
                            rtnInfo(rCnt).rtnCode = 1002
                            subTable1LinkName = ""
                        Else
                            subTable1LinkName = Trim(oDr.Item("subTable1LinkName").ToString)
                        End If

                    Else
                        subExcelFileName2 = ""
                        subTableName2 = ""
                        subTable2LinkName = ""
                        subTable1LinkName = ""
                    End If
                Else

                    subExcelFileName = ""
                    mainLinkName = ""
                    subTableName = ""
                    subLinkName = ""
                    subExcelFileName2 = ""
                    subTableName2 = ""
                    subTable2LinkName = ""
                    subTable1LinkName = ""
                End If


                '%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
                '2012/11/07 添付ファイル関連
                '%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
                If IsDBNull(oDr.Item("AttachFolder").ToString) = True Then
                    strAttachFolder = ""
                Else
                    ' The attachment folder is given a trailing backslash, so Mail\Att becomes
                    ' Mail\Att\ while Mail\Att\ stays as it is.
                    strAttachFolder = oDr.Item("AttachFolder").ToString
                    If Not strAttachFolder.EndsWith("\") Then
                        strAttachFolder = strAttachFolder & "\"
                    End If
                End If

                If IsDBNull(oDr.Item("AttachField1").ToString) = True Then
                    strAttachField1 = ""
                Else
                    strAttachField1 = oDr.Item("AttachField1").ToString
                End If

                If IsDBNull(oDr.Item("AttachField2").ToString) = True Then
                    strAttachField2 = ""
                Else
                    strAttachField2 = oDr.Item("AttachField2").ToString
                End If

                If IsDBNull(oDr.Item("AttachField3").ToString) = True Then
                    strAttachField3 = ""
                Else
                    strAttachField3 = oDr.Item("AttachField3").ToString
                End If

                If IsDBNull(oDr.Item("AttachField4").ToString) = True Then
                    strAttachField4 = ""
                Else
                    strAttachField4 = oDr.Item("AttachField4").ToString
                End If

                If IsDBNull(oDr.Item("AttachField5").ToString) = True Then
                    strAttachField5 = ""
                Else
                    strAttachField5 = oDr.Item("AttachField5").ToString
                End If

                ' These three values are cleared for every rule and filled below only for
                ' dbFileTypeFlag 40.
                mainFieldAI = ""
                sub1FieldAI = ""
                sub2FieldAI = ""

                '*************************************************************
                'AIフィールドの取得
                '*************************************************************
                If dbFileTypeFlag = 40 And tableName <> "" Then
                    ' mysqlGetAiField is asked for the main table first. It is asked for sub table
                    ' 1 only if that table is named, and for sub table 2 only if both sub tables
                    ' are named.
                    mainFieldAI = mysqlGetAiField(tableName)
                    If subTableName <> "" Then
                        sub1FieldAI = mysqlGetAiField(subTableName)
                        If subTableName2 <> "" Then
                            sub2FieldAI = mysqlGetAiField(subTableName2)
                        End If
                    End If
                End If
                '*************************************************************

                rtnInfo(rCnt).Account = CType(Trim(strPop3Account) & "@" & Trim(strPOP3ServerName), Char())
                ' execDate is stamped again after the row is processed, replacing the time set
                ' before the loop.
                rtnInfo(rCnt).execDate = Now()
            Loop
            oDr.Close()

        Catch ex As Exception
            ' Any failure while reading the rule ends here, and the conversion does not start.
            MessageBox.Show("bppRule.nbsが存在しないためプログラムを起動できません。(3)", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' The -1 return makes Convert_Button_Click stop before any file is read.
            setRuleValue = -1

        Finally
            ' The connection is closed on success and on failure alike.
            If objConn IsNot Nothing Then
                objConn.Close()
            End If
        End Try

    End Function


    ''' <summary>
    ''' Same timer rule as Cancel_Button_Click: Timer1 keeps running only when autoConnectMode is
    ''' non-zero, then the dialog closes.
    ''' </summary>
    Private Sub Ok_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ok_Button.Click
        If autoConnectMode = 0 Then
            F_Calvibex.Timer1.Enabled = False
        Else
            F_Calvibex.Timer1.Enabled = True
        End If
        Me.Close()
    End Sub

    Private Sub Convert_Button_ContextMenuStripChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Convert_Button.ContextMenuStripChanged

    End Sub
End Class
