' Handles the registration form's OK button and the controls that feed it. On OK, the code checks
' the setting name, the required fields and the collation options, prepares the database entries
' for the chosen file type, and then adds or updates the setting according to intFRegistOpenMode
' before refreshing the connection lists. The other handlers keep dependent controls consistent by
' enabling or disabling POP3, folder, charset, attachment-field and SMTP inputs as their governing
' checkbox, radio button or text changes. The test buttons copy form values into shared variables,
' call the mail routines and report the return code, where 0 is treated as success.
Imports ADODB
Imports System.IO

Partial Friend Class FRegist
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the save pipeline in a fixed order: duplicate-name check, required-field check,
    ''' collation check, database preparation, then add or change. Any failure shows a message or
    ''' jumps to Ekit, so the form stays open with the user's input intact, and only a fully
    ''' successful pass closes it and refreshes the lists.
    ''' </summary>
    Private Sub Ok_Button_Click(sender As System.Object, e As System.EventArgs) Handles Ok_Button.Click
        ' Holds the TextCheck result, where 1 means a required field is still empty.
        Dim I As Short
        ' Reused for two different checks: first the ChkSetting duplicate-name result, then the
        ' DataAddition or DataChange result.
        Dim Fldcheck As Short

        '以下のI=～の行は新しく追加したテーブル及び添付ファイル保存設定項目の登録
        'のことを考えてのコード
        dbFileTypeFlag = CShort(dbFileType.Text)

        ' dbFileTypeFlag was set just above from dbFileType.Text, so that text must already hold a
        ' number that fits in Short, or CShort throws before any check runs.
        Fldcheck = ChkSetting()

        ' ChkSetting returning 1 means the setting name is already in use; focus returns to
        ' SettingName so the user can rename it.
        If Fldcheck = 1 Then
            System.Windows.Forms.MessageBox.Show("同じ設定名がすでに使用されていますので変更してください。", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            SettingName.Focus()
            Exit Sub
        Else
            ' Resets the flag so that the later save result starts from 0.
            Fldcheck = 0
        End If

        '未登録の必須項目があるならここで回避してここで抜ける------>
        I = TextCheck()
        ' Jumping to Ekit skips the save and the Close, so the form keeps the user's input.
        If I = 1 Then GoTo Ekit
        '未登録の必須項目があるならここで回避してここで抜ける<------

        '照合MAILフィールドのチェック---マルチパートMIMEなら 2 照合データをデータベースから取得
        If CDbl(ReceiveMode.Text) = 4 Then
            ' Collation options apply only when ReceiveMode is 4, so ReceiveMode.Text must be
            ' numeric for CDbl. An empty CollateType aborts the save; 1 needs no field check; any
            ' other value goes to MarkFldCheck.
            If CollateType.Text = "" Then
                MessageBox.Show("照合方法を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                GoTo Ekit
            ElseIf CDbl(CollateType.Text) = 1 Then
                '何もしない
            Else
                MarkFldCheck() '照合MAILフィールドのチェック
            End If
        End If

        ' Both operands compare with 0, so this block runs only when dbFileTypeFlag is 0.
        If dbFileTypeFlag = 0 Or dbFileTypeFlag = 0 Then
            '新しく追加したテーブル及び添付ファイル保存設定項目でnullを使用する--->
            Dim dbName As String = defFileName.Text
            Dim tblName As String = defTableName.Text
            ' Passes the main file name first and the main table name second.
            DBNullStringPermit(dbName, tblName)

            ' The variable names are swapped in these calls, but the position of each argument
            ' stays the same: the file name always comes first and the subtable name second,
            ' matching the main-table call above.
            If subTableFlag.CheckState = CheckState.Checked Then
                tblName = defFileName.Text
                dbName = subTableName.Text
                ' Runs only when the first subtable is enabled, so an unchecked subtable is left
                ' untouched.
                Call DBNullStringPermit(tblName, dbName)
            End If

            ' Same as the first subtable, using subTableName2 as the table argument.
            If subTableFlag2.CheckState = CheckState.Checked Then
                tblName = defFileName.Text
                dbName = subTableName2.Text
                Call DBNullStringPermit(tblName, dbName)
            End If
            '新しく追加したテーブル及び添付ファイル保存設定項目でnullを使用する---<
        End If

        ' File type 40 gets its own extra step through mysqlAiCheck; other values skip it.
        If dbFileTypeFlag = 40 Then
            mysqlAiCheck()
        End If

        Fldcheck = 0
        ' Modes 0 and 2 both insert a new setting, and mode 1 updates the existing one. Any other
        ' mode leaves Fldcheck at 0, so the form closes without saving.
        Select Case intFRegistOpenMode
            Case 0, 2
                Fldcheck = DataAddition() '追加
            Case 1
                Fldcheck = DataChange() '変更
        End Select
        ' A nonzero result from DataAddition or DataChange keeps the form open and skips the list
        ' refresh.
        If Fldcheck <> 0 Then GoTo Ekit

        ' The refresh steps below run after Close, in this order: the connection list is redrawn,
        ' the account combo on F_Calvibex is emptied, and then getAccountInfo reloads the stored
        ' settings so the combo can be rebuilt.
        Me.Close()

        '接続設定一覧の再表示
        ConnectListUpdate()

        'F_Calvibexリストを再度作成のため消す
        F_Calvibex.Account.Items.Clear()

        '管理レジストリーから接続設定情報と環境設定情報を取得し変数にセット
        getAccountInfo()

' The shared exit for every failed check; nothing after the validations has run when control lands
' here.
Ekit:
    End Sub

    ''' <summary>
    ''' Switches the POP3 port to the matching default: 995 for POP3 over SSL and 110 for plain
    ''' POP3. Turning SSL on also clears APOP, so the two options are never both selected through
    ''' this handler.
    ''' </summary>
    Private Sub SSLCheck_CheckedChanged(sender As System.Object, e As System.EventArgs)

        ' Any port the user typed is overwritten whenever SSL is toggled.
        If SSLCheck.Checked = True Then
            POP3Port.Text = CStr(995)
            ApopCheck.Checked = False
        Else
            POP3Port.Text = CStr(110)
        End If

    End Sub

    ''' <summary>
    ''' The other half of the SSL/APOP exclusion. Checking APOP clears SSL and forces port 110,
    ''' while unchecking APOP changes nothing.
    ''' </summary>
    Private Sub ApopCheck_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ApopCheck.CheckedChanged

        If ApopCheck.Checked = True Then
            SSLCheck.Checked = False
            POP3Port.Text = CStr(110)
        End If

    End Sub

    '実データフィールドをテーブルから読込
    Private Sub AttachSaveField1_DropDown(sender As System.Object, e As System.EventArgs)

        ' Field names are read from the table chosen on the database tab, so an empty table name
        ' stops the lookup with an error before getAttachSaveFld runs.
        If defTableName.Text = "" Then
            MessageBox.Show("[データベース]タブのテーブル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' The argument is the slot number, 1 to 5, of the combo being filled; the four handlers
        ' below differ only in this number.
        getAttachSaveFld(1)

    End Sub

    '実データフィールドをテーブルから読込
    Private Sub AttachSaveField2_DropDown(sender As System.Object, e As System.EventArgs)

        If defTableName.Text = "" Then
            MessageBox.Show("[データベース]タブのテーブル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        getAttachSaveFld(2)

    End Sub

    '実データフィールドをテーブルから読込
    Private Sub AttachSaveField3_DropDown(sender As System.Object, e As System.EventArgs)

        If defTableName.Text = "" Then
            MessageBox.Show("[データベース]タブのテーブル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        getAttachSaveFld(3)

    End Sub

    '実データフィールドをテーブルから読込
    Private Sub AttachSaveField4_DropDown(sender As System.Object, e As System.EventArgs)

        If defTableName.Text = "" Then
            MessageBox.Show("[データベース]タブのテーブル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        getAttachSaveFld(4)

    End Sub

    '実データフィールドをテーブルから読込
    Private Sub AttachSaveField5_DropDown(sender As System.Object, e As System.EventArgs)

        If defTableName.Text = "" Then
            MessageBox.Show("[データベース]タブのテーブル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        getAttachSaveFld(5)

    End Sub

    '添付ファイル保存先のフォルダを選択
    Private Sub OpenFolderDialog_DBOpenButtonButton_Click(sender As System.Object, e As System.EventArgs)

        ' Lets the user pick the attachment folder. The dialog opens at C:\Windows within the
        ' Desktop root, and cancelling leaves AttachSaveFolder unchanged.
        With New System.Windows.Forms.FolderBrowserDialog
            .Description = "フォルダを指定してください。"
            .RootFolder = System.Environment.SpecialFolder.Desktop
            .SelectedPath = "C:\Windows"
            .ShowNewFolderButton = True

            If .ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                AttachSaveFolder.Text = .SelectedPath
            End If
        End With

    End Sub

    ''' <summary>
    ''' Acts before the checkbox's own click handling. From the unchecked state it asks for
    ''' confirmation; OK checks the box and enables Charset, while Cancel keeps it unchecked with
    ''' Charset disabled. From the checked state it clears and disables Charset without changing the
    ''' check state itself.
    ''' </summary>
    Private Sub ContentTypeCheck_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)

        If ContentTypeCheck.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            If System.Windows.Forms.MessageBox.Show("ヘッダーにContent-Typeの項目が無いメールをtext/plainのメールとして処理しますがよろしいですか？", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.OK Then
                ContentTypeCheck.CheckState = System.Windows.Forms.CheckState.Checked
                Charset.Enabled = True
                ' Enabled and disabled controls in this form are paired with these two OLE color
                ' values: &H80000005 when a control is enabled and &H8000000F when it is disabled.
                Charset.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            Else
                ContentTypeCheck.CheckState = System.Windows.Forms.CheckState.Unchecked
                Charset.Enabled = False
                Charset.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            End If
        Else
            Charset.Text = ""
            Charset.Enabled = False
            Charset.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        End If

    End Sub

    ''' <summary>
    ''' Asks for confirmation only when going from unchecked to checked. The prompt says From, To
    ''' and Return-Path will be reduced to just the mail address, and the box is checked only on OK.
    ''' </summary>
    Private Sub HeaderPickOut_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)

        If HeaderPickOut.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            If System.Windows.Forms.MessageBox.Show("ヘッダーの項目（From、To、Return-Path）についてメールアドレスだけを抽出するように特別な処理をしてよろしいですか？", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.OK Then
                HeaderPickOut.CheckState = System.Windows.Forms.CheckState.Checked
            Else
                HeaderPickOut.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If
        End If

    End Sub

    ''' <summary>
    ''' MailDelete and NewMsgOnly exclude each other, so checking one clears the other. Unchecking
    ''' either one does nothing, which keeps the two handlers from undoing each other.
    ''' </summary>
    Private Sub MailDelete_CheckedChanged(sender As Object, e As System.EventArgs)

        If MailDelete.CheckState = CheckState.Checked Then
            NewMsgOnly.CheckState = CheckState.Unchecked
        End If

    End Sub

    Private Sub NewMsgOnly_CheckedChanged(sender As Object, e As System.EventArgs)

        If NewMsgOnly.CheckState = CheckState.Checked Then
            MailDelete.CheckState = CheckState.Unchecked
        End If

    End Sub

    ''' <summary>
    ''' The five attachment-field combos are usable only while a save folder is set. An empty folder
    ''' clears their selections and disables them, and entering a folder again enables them without
    ''' restoring the old selections.
    ''' </summary>
    Private Sub AttachSaveFolder_TextChanged(sender As System.Object, e As System.EventArgs)

        If String.IsNullOrEmpty(AttachSaveFolder.Text) = True Then
            AttachSaveField1.SelectedIndex = -1
            AttachSaveField2.SelectedIndex = -1
            AttachSaveField3.SelectedIndex = -1
            AttachSaveField4.SelectedIndex = -1
            AttachSaveField5.SelectedIndex = -1
            AttachSaveField1.Enabled = False
            AttachSaveField2.Enabled = False
            AttachSaveField3.Enabled = False
            AttachSaveField4.Enabled = False
            AttachSaveField5.Enabled = False
        Else
            AttachSaveField1.Enabled = True
            AttachSaveField2.Enabled = True
            AttachSaveField3.Enabled = True
            AttachSaveField4.Enabled = True
            AttachSaveField5.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Method2 maps to RcvMethod "1", which RcvMethod_TextChanged treats as folder mode.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(sender As System.Object, e As System.EventArgs)

        If Method2.Checked = True Then
            RcvMethod.Text = "1"
        End If

    End Sub

    ''' <summary>
    ''' Method1 maps to RcvMethod "0", which RcvMethod_TextChanged treats as POP3 server mode.
    ''' </summary>
    Private Sub Method1_CheckedChanged(sender As System.Object, e As System.EventArgs)

        If Method1.Checked = True Then
            RcvMethod.Text = "0"
        End If

    End Sub

    ''' <summary>
    ''' RcvMethod.Text drives the whole receive-mode layout. "0" enables the POP3 server, account,
    ''' password, port, SSL, APOP and connection-test controls and disables the folder picker; "1"
    ''' does the reverse. Any other text leaves the controls as they are. Setting the radio buttons
    ''' here can lead back through the radio handlers, but they write the same value again, so the
    ''' cycle ends.
    ''' </summary>
    Private Sub RcvMethod_TextChanged(sender As System.Object, e As System.EventArgs)

        Try
            If RcvMethod.Text = "0" Then
                Method1.Checked = True
                Method2.Checked = False
                Label_POP3Server.Enabled = True
                POP3Server.Enabled = True
                POP3Server.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                Label_POP3Account.Enabled = True
                POP3Account.Enabled = True
                POP3Account.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                Label_POP3PassWord.Enabled = True
                POP3PassWord.Enabled = True
                POP3PassWord.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                Label_POP3Port.Enabled = True
                POP3Port.Enabled = True
                POP3Port.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                Label_Port.Enabled = True
                SSLCheck.Enabled = True
                ApopCheck.Enabled = True
                'FileFolder
                Label_FileFolder.Enabled = False
                FileFolder.Enabled = False
                FileFolder.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                Refer_Button.Enabled = False
                TestButton.Enabled = True
                ' The delete option's label follows the source, reading "delete mail from the
                ' server after receiving" in POP3 mode and "delete mail from the folder after
                ' receiving" in folder mode.
                MailDelete.Text = "受信後にメールをサーバーから削除する"
            ElseIf RcvMethod.Text = "1" Then
                Method1.Checked = False
                Method2.Checked = True
                Label_POP3Server.Enabled = False
                POP3Server.Enabled = False
                POP3Server.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                Label_POP3Account.Enabled = False
                POP3Account.Enabled = False
                POP3Account.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                Label_POP3PassWord.Enabled = False
                POP3PassWord.Enabled = False
                POP3PassWord.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                Label_POP3Port.Enabled = False
                POP3Port.Enabled = False
                POP3Port.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                Label_Port.Enabled = False
                SSLCheck.Enabled = False
                ApopCheck.Enabled = False
                'FileFolder
                Label_FileFolder.Enabled = True
                FileFolder.Enabled = True
                FileFolder.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                Refer_Button.Enabled = True
                TestButton.Enabled = False
                MailDelete.Text = "受信後にメールをフォルダから削除する"
            End If
        Catch exc As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Opens the folder picker at the current folder, or at the local application data folder when
    ''' none is set. Afterwards it counts the files directly inside the folder, without subfolders,
    ''' and warns when there are none. The count also runs after Cancel as long as a folder is
    ''' already set, and errors such as a missing folder are swallowed without a message.
    ''' </summary>
    Private Sub Refer_Button_Click(sender As System.Object, e As System.EventArgs)

        Dim FileCount As Integer

        Try
            With New System.Windows.Forms.FolderBrowserDialog
                .Description = "フォルダを指定してください。"

                If String.IsNullOrEmpty(FileFolder.Text) = True Then
                    .SelectedPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)
                Else
                    .SelectedPath = FileFolder.Text
                End If

                .ShowNewFolderButton = True

                If (.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK) Then
                    FileFolder.Text = .SelectedPath
                End If

                If FileFolder.Text <> "" Then
                    FileCount = Directory.GetFiles(FileFolder.Text).Length
                    If FileCount <= 0 Then MessageBox.Show("フォルダーにファイルが見当たりません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End With
        Catch exc As System.Exception
        End Try

    End Sub

    ''' <summary>
    ''' Keeps Charset usable only while ContentTypeCheck is checked. This matches the state that the
    ''' MouseDown handler sets after its confirmation.
    ''' </summary>
    Private Sub ContentTypeCheck_CheckedChanged(sender As System.Object, e As System.EventArgs)

        If ContentTypeCheck.Checked = True Then
            Charset.Enabled = True
            Charset.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
        Else
            Charset.Enabled = False
            Charset.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        End If

    End Sub

    ''' <summary>
    ''' Enables the error-mail inputs and the send-test button together. Within that, SMTP account
    ''' and password are enabled only if SMTPAuth is also checked, and turning error mail off
    ''' disables everything, including account and password.
    ''' </summary>
    Private Sub SendErrorMail_CheckedChanged(sender As System.Object, e As System.EventArgs)

        If SendErrorMail.Checked = True Then
            'FromAddress
            FromAddress.Enabled = True
            FromAddress.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            'ToAddress
            ToAddress.Enabled = True
            ToAddress.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            'SMTPServer
            SMTPServer.Enabled = True
            SMTPServer.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            'SMTPAuth
            SMTPAuth.Enabled = True
            'SMTPPort
            SMTPPort.Enabled = True
            SMTPPort.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            'SendTest_Button
            SendTest_Button.Enabled = True

            If SMTPAuth.Checked Then
                'SMTPAccount
                SMTPAccount.Enabled = True
                SMTPAccount.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                'SMTPPasswd
                SMTPPasswd.Enabled = True
                SMTPPasswd.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            Else
                'SMTPAccount
                SMTPAccount.Enabled = False
                SMTPAccount.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                'SMTPPasswd
                SMTPPasswd.Enabled = False
                SMTPPasswd.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            End If
        Else
            'FromAddress
            FromAddress.Enabled = False
            FromAddress.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            'ToAddress
            ToAddress.Enabled = False
            ToAddress.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            'SMTPServer
            SMTPServer.Enabled = False
            SMTPServer.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            'SMTPAuth
            SMTPAuth.Enabled = False
            'SMTPPort
            SMTPPort.Enabled = False
            SMTPPort.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            'SendTest_Button
            SendTest_Button.Enabled = False
            'SMTPAccount
            SMTPAccount.Enabled = False
            SMTPAccount.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            'SMTPPasswd
            SMTPPasswd.Enabled = False
            SMTPPasswd.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        End If

    End Sub

    ''' <summary>
    ''' Applies the same rule from the other direction: account and password are enabled only while
    ''' both SendErrorMail and SMTPAuth are checked.
    ''' </summary>
    Private Sub SMTPAuth_CheckedChanged(sender As System.Object, e As System.EventArgs)

        If SendErrorMail.Checked Then
            If SMTPAuth.Checked = True Then
                'SMTPAccount
                SMTPAccount.Enabled = True
                SMTPAccount.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                'SMTPPasswd
                SMTPPasswd.Enabled = True
                SMTPPasswd.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            Else
                'SMTPAccount
                SMTPAccount.Enabled = False
                SMTPAccount.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                'SMTPPasswd
                SMTPPasswd.Enabled = False
                SMTPPasswd.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            End If
        Else
            'SMTPAccount
            SMTPAccount.Enabled = False
            SMTPAccount.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            'SMTPPasswd
            SMTPPasswd.Enabled = False
            SMTPPasswd.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
        End If

    End Sub

    ''' <summary>
    ''' Validates in a fixed order: sender, server, recipient, port, and then account and password
    ''' only when SMTPAuth is checked. The first empty field stops the test with a message.
    ''' </summary>
    Private Sub SendTest_Button_Click(sender As System.Object, e As System.EventArgs)

        If String.IsNullOrEmpty(FromAddress.Text) = True Then
            MessageBox.Show("送信元アドレスを入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If String.IsNullOrEmpty(SMTPServer.Text) = True Then
            MessageBox.Show("SMTPサーバーを入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If String.IsNullOrEmpty(ToAddress.Text) = True Then
            MessageBox.Show("送信先アドレスを入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If String.IsNullOrEmpty(SMTPPort.Text) = True Then
            MessageBox.Show("ボート番号を入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If SMTPAuth.Checked = True Then
            If String.IsNullOrEmpty(SMTPAccount.Text) = True Then
                MessageBox.Show("アカウントを入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If String.IsNullOrEmpty(SMTPPasswd.Text) = True Then
                MessageBox.Show("パスワードを入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        ' ErrorNotification takes no arguments and works from these shared variables, so they must
        ' all be set before the call.
        strFromAdd = FromAddress.Text
        strToAdd = ToAddress.Text
        strSMTPServer = SMTPServer.Text

        ' The port text must be numeric and fit in Short, so a value above 32767 makes CShort
        ' throw here.
        SMTPPortNo = CShort(SMTPPort.Text)
        SMTPAuthFlag = SMTPAuth.Checked

        strSMTPAccount = SMTPAccount.Text
        strSMTPPasswd = SMTPPasswd.Text

        ' Gives the test message a fixed line of text in strLineData, the shared variable that
        ' ErrorNotification is called with.
        strLineData = "Error notification Test Mail"

        Dim RetVal As Short
        RetVal = ErrorNotification()

        ' Clears the shared values right after the send so that test data does not remain for
        ' later code; Nothing sets SMTPPortNo to 0.
        strFromAdd = Nothing
        strToAdd = Nothing
        strSMTPServer = Nothing
        SMTPPortNo = Nothing
        strSMTPAccount = Nothing
        strSMTPPasswd = Nothing
        strLineData = Nothing

        ' A return of 0 counts as sent, and any other value shows the failure message.
        If RetVal = 0 Then
            MessageBox.Show("テストメールを送信しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("テストメールを送信に失敗しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    ''' <summary>
    ''' Shows the wait cursor while POP3ConnectTest runs and restores it afterwards. Only a result
    ''' of 0 produces a message here; nonzero results add nothing in this handler.
    ''' </summary>
    Private Sub TestButton_Click(sender As System.Object, e As System.EventArgs)
        Dim RetVal As Short

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        RetVal = POP3ConnectTest()

        System.Windows.Forms.Cursor.Current = Cursors.Default

        If RetVal = 0 Then
            MessageBox.Show("接続成功", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

End Class
