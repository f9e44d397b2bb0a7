' Loads one stored receive-mail rule into the registration form, then brings the dependent
' controls into a consistent state. FRegist_Load opens a connection and clears the fields. When
' TargetSetting names a rule, it reads the matching ConnectRule row and copies each column into a
' control, decrypting the three stored passwords through Cryptogram; with no name it sets new-rule
' defaults instead. After closing the connection it fills the database-type and charset lists,
' sets the attachment fields and calls FRegist_Activation last. FRegist_Activation reads the codes
' that Load left in subMode, dbFileType and the radio buttons, and turns them into option choices,
' enabled states and the DatabaseType label.
Imports System.Text

Partial Friend Class FRegist
	Inherits System.Windows.Forms.Form

    '------------------------------------------------------------------------------------------
    '　機能：アクティブイベント　オブジェクト操作対応
    '　引数：なし
    '　戻値：なし
    '------------------------------------------------------------------------------------------
    Private Sub FRegist_Activation()

        ' Called at the end of FRegist_Load, after every field and both combo lists are filled.
        ' The values it reads here are therefore those copied from the row, or the new-rule
        ' defaults.
        Try

            ' Each branch calls the matching CheckedChanged handler directly, so that handler's
            ' control setup is reapplied even though Checked did not change. The first checked
            ' button wins. When none is checked, the RcvMode1 handler runs without RcvMode1 itself
            ' being checked.
            If RcvMode1.Checked Then
                RcvMode1_CheckedChanged(RcvMode1, New System.EventArgs())
            ElseIf RcvMode2.Checked Then
                RcvMode2_CheckedChanged(RcvMode2, New System.EventArgs())
            ElseIf RcvMode3.Checked Then
                RcvMode3_CheckedChanged(RcvMode3, New System.EventArgs())
            ElseIf RcvMode4.Checked Then
                RcvMode4_CheckedChanged(RcvMode4, New System.EventArgs())
            Else
                RcvMode1_CheckedChanged(RcvMode1, New System.EventArgs())
            End If

            ' Runs after the handler above, so this enabled state for ExcelFileName replaces
            ' whatever the handler may have set. The box is editable only in RcvMode2; otherwise
            ' it is disabled.
            If RcvMode2.Checked Then
                ExcelFileName.Enabled = True
                ' The two FromOle values are used in pairs throughout the file: the first goes
                ' with Enabled = True and the second with Enabled = False.
                ExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
            Else
                ExcelFileName.Enabled = False
                ExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
            End If

            ' The empty check must come first because Val("") returns 0, which would select
            ' Option4. Empty (a new rule) is set to 1, as an Option3 already checked raises no
            ' CheckedChanged to set it; 1 selects Option3. Any other value leaves all three options
            ' as they were.
            If subMode.Text = "" Then
                ' Writing "1" back makes subMode agree with the Option3 choice, so later reads of
                ' subMode see 1 rather than an empty string.
                subMode.Text = "1" : Option3.Checked = True : Option4.Checked = False : Option5.Checked = False
            ElseIf Val(subMode.Text) = 1 Then
                Option3.Checked = True : Option4.Checked = False : Option5.Checked = False
            ElseIf Val(subMode.Text) = 0 Then
                ' Val reads leading digits and yields 0 for text that has none. A non-numeric
                ' subMode such as "abc" therefore also lands here and selects Option4, while "1x"
                ' reads as 1.
                Option3.Checked = False : Option4.Checked = True : Option5.Checked = False
            ElseIf Val(subMode.Text) = 2 Then
                Option3.Checked = False : Option4.Checked = False : Option5.Checked = True
            End If

            ' Same reason as above: Val("") is 0, which would show the Access 2000-2003 entry.
            ' Stored codes are 0/1 Access, 10/11 Excel, 20/21 SQL Server, 30 Oracle, 40 MySQL, 50
            ' PostgreSQL. An unknown code leaves the text unchanged.
            If String.IsNullOrEmpty(dbFileType.Text) Then
                ' With no stored type, the label is blanked rather than left at a value from an
                ' earlier rule.
                DatabaseType.Text = ""
            Else
                ' Load filled DatabaseType's list before this call. Code 50's label is not among
                ' the entries Load adds, and with ReceiveMode "3" the list has no entries for
                ' codes 10 and 11, so the text set here may not match an entry.
                Select Case Val(dbFileType.Text)
                    Case 0
                        DatabaseType.Text = "Access2000-2003(*.md*)"
                    Case 1
                        DatabaseType.Text = "Access2007-2013(*.accd*)"
                    Case 10
                        DatabaseType.Text = "Excel2000-2003(*.xl*)"
                    Case 11
                        DatabaseType.Text = "Excel2007-2013(*.xls*)"
                    Case 20
                        DatabaseType.Text = "SQL Server(NT認証)"
                    Case 21
                        DatabaseType.Text = "SQL Server(SQL Server認証)"
                    Case 30
                        DatabaseType.Text = "Oracle"
                    Case 40
                        DatabaseType.Text = "MySQL(ODBCデータソース)"
                    Case 50
                        DatabaseType.Text = "PostgreSQL(ODBCデータソース)"
                End Select
            End If

            ' Runs after the radio, option and database-type fields are settled, so setRegistForm
            ' sees their final values.
            setRegistForm()
            ' Selecting index 0 opens the form on its first tab each time activation runs.
            SSTab1.SelectedIndex = 0

        Catch ex As Exception

        End Try

    End Sub

	''' <summary>
	''' Handles the form's Load event. TargetSetting decides which ConnectRule row is read, and
	''' intFRegistOpenMode decides how that row's name is shown. The connection string comes from
	''' setDefNbitConnectionString.
	''' </summary>
	Private Sub FRegist_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        '------------------------------------------------------------------------------------------
        '初期設定
        '------------------------------------------------------------------------------------------

        Dim dsSetting As New DataSet("T_Setting")
        ' Created before the Try so the Finally block can reach it and close it whether or not
        ' anything inside fails.
        Dim adoConnection As New OleDb.OleDbConnection

        Dim cmdCheck As New OleDb.OleDbCommand
        Dim encInfo As EncodingInfo
        Dim enc As Encoding
        Dim wPassword As String
        Dim wSQL As String

        ' Everything from opening the connection to copying the last row sits in this Try. An
        ' exception shows its message and skips the remaining columns of the row, but the list and
        ' attachment setup after End Try, and the activation call, still run.
        Try

            'DB接続
            adoConnection.ConnectionString = setDefNbitConnectionString()
            cmdCheck.Connection = adoConnection
            ' Opened before FormDataClear, so a connection failure reaches the Catch before any
            ' field has been cleared.
            adoConnection.Open()

            '各設定欄を初期化
            FormDataClear()

            '名前付きの場合
            If TargetSetting <> "" Then

                '文字列変換：JIS規格の関係にて
                TargetSetting = Replace(TargetSetting, "'", "'", Compare:=CompareMethod.Binary)

                '条件を満たす設定情報を取得
                wSQL = "SELECT * FROM ConnectRule WHERE (((ConnectRule.SettingName)=?));"
                ' OleDb binds parameters by position, so "SettingName" is only a label and the
                ' value fills the single ? placeholder. The setting name is passed as a value, not
                ' joined into the SQL text.
                Dim ta_setting As New OleDb.OleDbDataAdapter(wSQL, adoConnection)
                ta_setting.SelectCommand.Parameters.AddWithValue("SettingName", TargetSetting)
                ' The connection is already open, so Fill uses it and leaves it open for the
                ' Finally block to close. The rows go into the T_Setting table of dsSetting.
                ta_setting.Fill(dsSetting, "T_Setting")

                Dim drow As DataRow
                ' Each matching row overwrites the same controls. With duplicate setting names,
                ' the last row returned is the one shown. With no match, the loop does nothing and
                ' the fields keep what FormDataClear gave them.
                For Each drow In dsSetting.Tables("T_Setting").Rows

                    '各設定欄にデータをセット
                    '受信メール設定情報
                    ID.Text = drow.Item("ID")                           'レコードID

                    ' Open mode 2 copies a rule, so the name gets a suffix that sets it apart from
                    ' the source. ID.Text above is still filled from the source row in every mode.
                    If intFRegistOpenMode = 2 Then   '設定コピー
                        SettingName.Text = drow.Item("SettingName") & "のコピー"     'フォーム設定名
                    Else
                        SettingName.Text = drow.Item("SettingName")     'フォーム設定名
                    End If

                    ' A null receive method is shown as 0, the same value a new rule gets below.
                    If IsDBNull(drow.Item("ReceiveMethod")) = False Then
                        RcvMethod.Text = drow.Item("ReceiveMethod")     '受信方式
                    Else
                        RcvMethod.Text = 0                              '受信方式
                    End If
                    If IsDBNull(drow.Item("Pop3Server")) = False Then
                        POP3Server.Text = drow.Item("Pop3Server")   'Pop3受信サーバ
                    Else
                        POP3Server.Text = ""                        'Pop3受信サーバ
                    End If
                    If IsDBNull(drow.Item("Pop3Account")) = False Then
                        POP3Account.Text = drow.Item("Pop3Account")     'Pop3アカウント
                    Else
                        POP3Account.Text = ""                           'Pop3アカウント
                    End If
                    If IsDBNull(drow.Item("Pop3Password")) = False Then
                        ' CryptFlag is set to "Pass" before each Decrypt call. The plain text is
                        ' then read from the shared OrgPasswd right after the call, before the
                        ' next Decrypt replaces it.
                        CryptFlag = "Pass" : wPassword = drow.Item("Pop3Password") : Call Cryptogram.Decrypt(wPassword)
                        POP3PassWord.Text = OrgPasswd    'Pop3パスワード（復号・暗号化されるため）
                    Else
                        POP3PassWord.Text = ""  'Pop3パスワード（復号・暗号化されるため）
                    End If
                    If IsDBNull(drow.Item("ConvertFolder")) = False Then
                        FileFolder.Text = drow.Item("ConvertFolder")    '監視フォルダー
                    Else
                        FileFolder.Text = ""    '監視フォルダー
                    End If
                    ' Flag columns such as Validity are compared with True without a null test, so
                    ' the code expects them to hold a value. A null there is raised as an
                    ' exception and ends the copy through the Catch.
                    If drow.Item("Validity") = True Then '通信稼働状態
                        Validity.CheckState = System.Windows.Forms.CheckState.Checked 'チェックON
                    Else
                        Validity.CheckState = System.Windows.Forms.CheckState.Unchecked 'チェックOFF
                    End If
                    If IsDBNull(drow.Item("MailSubject")) = False Then
                        subject.Text = drow.Item("MailSubject")     '件名制御
                    Else
                        subject.Text = ""                           '件名制御
                    End If
                    If drow.Item("mailDelete") = True Then 'メール削除
                        MailDelete.CheckState = System.Windows.Forms.CheckState.Checked 'チェックON
                    Else
                        MailDelete.CheckState = System.Windows.Forms.CheckState.Unchecked 'チェックOFF
                    End If
                    If drow.Item("NewMsgOnly") = True Then '新着メールのみ
                        NewMsgOnly.CheckState = System.Windows.Forms.CheckState.Checked 'チェックON
                    Else
                        NewMsgOnly.CheckState = System.Windows.Forms.CheckState.Unchecked 'チェックOFF
                    End If
                    If drow.Item("ContentTypeCheck") = True Then 'コンテントタイプチェック
                        ContentTypeCheck.CheckState = System.Windows.Forms.CheckState.Checked 'チェックON
                        ' With the check on, a null charset falls back to "iso-2022-jp" and the
                        ' box is enabled. With it off, the box is blanked and disabled whatever
                        ' the column holds.
                        If IsDBNull(drow.Item("CharsetText")) = True Then
                            Charset.Text = "iso-2022-jp"
                        Else
                            Charset.Text = drow.Item("CharsetText")         'コンテントタイプチェック
                        End If
                        Charset.Enabled = True
                        Charset.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
                    Else
                        ContentTypeCheck.CheckState = System.Windows.Forms.CheckState.Unchecked 'チェックOFF
                        Charset.Text = ""                               'コンテントタイプチェック
                        Charset.Enabled = False
                        Charset.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                    End If
                    If drow.Item("HeaderPickOut") = True Then 'ヘッダ抽出
                        HeaderPickOut.CheckState = System.Windows.Forms.CheckState.Checked 'チェックON
                    Else
                        HeaderPickOut.CheckState = System.Windows.Forms.CheckState.Unchecked 'チェックOFF
                    End If
                    ' AndAlso keeps the = 4 test from running on a null. Here TableMode 4 only
                    ' changes the Validity caption; the same column is copied into ReceiveMode
                    ' further down.
                    If IsDBNull(drow.Item("TableMode")) = False AndAlso drow.Item("TableMode") = 4 Then
                        Validity.Text = "この受信メール設定を有効にする（照合モード）"
                    Else
                        Validity.Text = "この受信メール設定を有効にする"
                    End If
                    If IsDBNull(drow.Item("Separator")) = False Then
                        MarkType.Text = drow.Item("Separator") '抽出区切文字ラベル
                        ' Separator is a numeric code: 1 to 5 are half-width marks, 11 to 15 their
                        ' full-width forms, and 21 a bracket. For example, a stored 12 puts the
                        ' full-width semicolon label into MarkList. Any other number leaves
                        ' MarkList as FormDataClear set it, and text that is not an integer makes
                        ' Integer.Parse throw.
                        If Integer.Parse(MarkType.Text) = 1 Then
                            MarkList.Text = ": (半角ｺﾛﾝ)"
                        ElseIf Integer.Parse(MarkType.Text) = 2 Then
                            MarkList.Text = "; (半角ｾﾐｺﾛﾝ)"
                        ElseIf Integer.Parse(MarkType.Text) = 3 Then
                            MarkList.Text = "= (半角ｲｺｰﾙ)"
                        ElseIf Integer.Parse(MarkType.Text) = 4 Then
                            MarkList.Text = "- (半角ﾊｲﾌﾝ)"
                        ElseIf Integer.Parse(MarkType.Text) = 5 Then
                            MarkList.Text = "] (半角ｽｸｴｱﾌﾞﾗｹｯﾄ)"
                        ElseIf Integer.Parse(MarkType.Text) = 11 Then
                            MarkList.Text = "： (全角ｺﾛﾝ)"
                        ElseIf Integer.Parse(MarkType.Text) = 12 Then
                            MarkList.Text = "； (全角ｾﾐｺﾛﾝ)"
                        ElseIf Integer.Parse(MarkType.Text) = 13 Then
                            MarkList.Text = "＝ (全角ｲｺｰﾙ)"
                        ElseIf Integer.Parse(MarkType.Text) = 14 Then
                            MarkList.Text = "－ (全角ﾊｲﾌﾝ)"
                        ElseIf Integer.Parse(MarkType.Text) = 15 Then
                            MarkList.Text = "］ (全角ｽｸｴｱﾌﾞﾗｹｯﾄ)"
                        ElseIf Integer.Parse(MarkType.Text) = 21 Then
                            MarkList.Text = "】 (ｽﾐﾂｷｶｯｺ)"
                        End If
                    Else
                        MarkType.Text = ""
                        MarkList.Text = ""
                    End If

                    If IsDBNull(drow.Item("CollateType")) = False Then
                        CollateType.Text = drow.Item("CollateType") '照合方式ラベル
                    Else
                        CollateType.Text = "" '照合方式ラベル
                    End If
                    ' dbFileType keeps the numeric type code; FRegist_Activation later turns it
                    ' into the DatabaseType label.
                    If IsDBNull(drow.Item("dbFileType")) = False Then
                        dbFileType.Text = drow.Item("dbFileType") '出力先データソース　データベース種別 
                    Else
                        dbFileType.Text = "" '出力先データソース　データベース種別 
                    End If
                    If IsDBNull(drow.Item("FileName")) = False Then
                        defFileName.Text = drow.Item("FileName") 'ファイル名
                    Else
                        defFileName.Text = "" 'ファイル名
                    End If
                    If IsDBNull(drow.Item("TableName")) = False Then
                        defTableName.Text = drow.Item("TableName")
                    Else
                        defTableName.Text = ""
                    End If
                    If IsDBNull(drow.Item("ExcelFileName")) = False Then
                        ExcelFileName.Text = drow.Item("ExcelFileName")     'Excelファイル名
                    Else
                        ExcelFileName.Text = ""                             'Excelファイル名
                    End If
                    If IsDBNull(drow.Item("TableMode")) = False Then
                        ' ReceiveMode holds TableMode as text; after the Try, the value "3"
                        ' selects the shorter database list.
                        ReceiveMode.Text = drow.Item("TableMode") '動作モード
                    Else
                        ReceiveMode.Text = "" '動作モード
                    End If
                    If drow.Item("TeigiOption") = True Then 'Excelファイル定義オプション
                        RM2Option.CheckState = System.Windows.Forms.CheckState.Checked 'チェックON
                    Else
                        RM2Option.CheckState = System.Windows.Forms.CheckState.Unchecked 'チェックOFF
                    End If
                    ' Tested after ExcelFileName is filled, so an empty name disables the first
                    ' sub-table open button. A non-empty name leaves that button as it was.
                    If ExcelFileName.Text = "" Then
                        OpenFileDialog_SubCsv1OpenButtonButton1.Enabled = False
                    End If

                    ' When the flag is set, the four sub-table fields are copied without null
                    ' tests. When it is clear, they are disabled, and subTableFlag2 is also
                    ' unchecked and disabled.
                    If drow.Item("subTableFlag") = True Then 'テーブル２使用フラグ
                        subLinkName.Text = drow.Item("subLinkName")
                        subExcelFileName.Text = drow.Item("subExcelFileName")
                        subTableName.Text = drow.Item("subTableName")
                        mainLinkName.Text = drow.Item("mainLinkName")
                        subTableFlag.CheckState = System.Windows.Forms.CheckState.Checked 'チェックON
                        subTableFlag.Enabled = True
                    Else
                        subTableFlag.CheckState = System.Windows.Forms.CheckState.Unchecked 'チェックOFF
                        subTableFlag.Enabled = False
                        '-----------------------------------------------------
                        subExcelFileName.Enabled = False
                        subExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                        subTableName.Enabled = False
                        subTableName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                        subLinkName.Enabled = False
                        subLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                        mainLinkName.Enabled = False
                        mainLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                        subCsv1Edit.Enabled = False
                        subTableFlag2.CheckState = System.Windows.Forms.CheckState.Unchecked 'チェックOFF
                        subTableFlag2.Enabled = False
                    End If

                    ' This block reads its own column whatever the block above did. A row with
                    ' subTableFlag2 True therefore re-checks and re-enables subTableFlag2 even
                    ' after the previous block cleared it.
                    If drow.Item("subTableFlag2") = True Then 'テーブル３使用フラグ
                        subTable2LinkName.Text = drow.Item("subTable2LinkName")
                        subExcelFileName2.Text = drow.Item("subExcelFileName2")
                        subTableName2.Text = drow.Item("subTableName2")
                        subTable1LinkName.Text = drow.Item("subTable1LinkName")
                        subTableFlag2.CheckState = System.Windows.Forms.CheckState.Checked 'チェックON
                        subTableFlag2.Enabled = True
                    Else
                        subExcelFileName2.Enabled = False
                        subExcelFileName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                        subTableName2.Enabled = False
                        subTableName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                        subTable2LinkName.Enabled = False
                        subTable2LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                        subTable1LinkName.Enabled = False
                        subTable1LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
                        OpenFileDialog_SubCsv2OpenButtonButton2.Enabled = False
                        subCsv2Edit.Enabled = False
                    End If
                    ' Pop3Port is copied with no null test; the 110 default applies only to a new
                    ' rule.
                    POP3Port.Text = drow.Item("Pop3Port")
                    If drow.Item("POPSSL") = True Then 'SSL通信
                        SSLCheck.CheckState = System.Windows.Forms.CheckState.Checked 'チェックON
                    Else
                        SSLCheck.CheckState = System.Windows.Forms.CheckState.Unchecked 'チェックOFF
                    End If
                    If drow.Item("Apop") = True Then 'APOP認証
                        ApopCheck.CheckState = System.Windows.Forms.CheckState.Checked 'チェックON
                    Else
                        ApopCheck.CheckState = System.Windows.Forms.CheckState.Unchecked 'チェックOFF
                    End If
                    ' CollateFld first: choosing a collate field clears the mark field.
                    CollateFld.Text = drow.Item("CollateFld")
                    ' MarkFld through ServerName are copied with no null test, so a null in any of
                    ' them fails the conversion to text and ends the copy through the Catch.
                    MarkFld.Text = drow.Item("MarkFld")
                    MessageFld.Text = drow.Item("MessageFld")
                    ' SubjectMode lands in subMode, which FRegist_Activation turns into the
                    ' Option3, Option4 or Option5 choice.
                    subMode.Text = drow.Item("SubjectMode")
                    defServerName.Text = drow.Item("ServerName")
                    If IsDBNull(drow.Item("DatabaseName")) = False Then
                        defDatabaseName.Text = drow.Item("DatabaseName")
                    Else
                        defDatabaseName.Text = ""
                    End If
                    ' Unlike the other passwords, this one is also tested against "" after the
                    ' IsDBNull test.
                    If IsDBNull(drow.Item("dbPassword")) = False AndAlso drow.Item("dbPassword") <> "" Then
                        ' Unlike the other two passwords, an empty stored value skips Decrypt here
                        ' and simply blanks the box.
                        CryptFlag = "Pass" : wPassword = drow.Item("dbPassword") : Call Cryptogram.Decrypt(wPassword)
                        dbPasswd.Text = OrgPasswd
                    Else
                        dbPasswd.Text = ""
                    End If
                    If IsDBNull(drow.Item("dbUserID")) = False Then
                        dbUserID.Text = drow.Item("dbUserID")
                    Else
                        dbUserID.Text = ""
                    End If
                    If IsDBNull(drow.Item("AttachFolder")) = False Then
                        AttachSaveFolder.Text = drow.Item("AttachFolder")
                    Else
                        AttachSaveFolder.Text = ""
                    End If
                    If IsDBNull(drow.Item("AttachField1")) = False Then
                        AttachSaveField1.Text = drow.Item("AttachField1")
                    Else
                        AttachSaveField1.Text = ""
                    End If
                    If IsDBNull(drow.Item("AttachField2")) = False Then
                        AttachSaveField2.Text = drow.Item("AttachField2")
                    Else
                        AttachSaveField2.Text = ""
                    End If
                    If IsDBNull(drow.Item("AttachField3")) = False Then
                        AttachSaveField3.Text = drow.Item("AttachField3")
                    Else
                        AttachSaveField3.Text = ""
                    End If
                    If IsDBNull(drow.Item("AttachField4")) = False Then
                        AttachSaveField4.Text = drow.Item("AttachField4")
                    Else
                        AttachSaveField4.Text = ""
                    End If
                    If IsDBNull(drow.Item("AttachField5")) = False Then
                        AttachSaveField5.Text = drow.Item("AttachField5")
                    Else
                        AttachSaveField5.Text = ""
                    End If

                    'エラーメール送信
                    If drow.Item("SendErrorMail") = True Then 'エラーメール送信
                        SendErrorMail.CheckState = System.Windows.Forms.CheckState.Checked
                    Else
                        SendErrorMail.CheckState = System.Windows.Forms.CheckState.Unchecked
                    End If
                    If IsDBNull(drow.Item("FromAddress")) = False Then
                        FromAddress.Text = drow.Item("FromAddress")
                    Else
                        FromAddress.Text = ""
                    End If
                    If IsDBNull(drow.Item("ToAddress")) = False Then
                        ToAddress.Text = drow.Item("ToAddress")
                    Else
                        ToAddress.Text = ""
                    End If
                    If IsDBNull(drow.Item("SMTPServer")) = False Then
                        SMTPServer.Text = drow.Item("SMTPServer")
                    Else
                        SMTPServer.Text = ""
                    End If
                    If drow.Item("SMTPAuth") = True Then 'エラーメール：SMTP認証
                        SMTPAuth.CheckState = System.Windows.Forms.CheckState.Checked
                    Else
                        SMTPAuth.CheckState = System.Windows.Forms.CheckState.Unchecked
                    End If
                    If IsDBNull(drow.Item("SMTPAccount")) = False Then
                        SMTPAccount.Text = drow.Item("SMTPAccount")
                    Else
                        SMTPAccount.Text = ""
                    End If
                    If IsDBNull(drow.Item("SMTPPasswd")) = False Then
                        CryptFlag = "Pass" : wPassword = drow.Item("SMTPPasswd") : Call Cryptogram.Decrypt(wPassword)
                        SMTPPasswd.Text = OrgPasswd
                    Else
                        SMTPPasswd.Text = ""
                    End If
                    If IsDBNull(drow.Item("SMTPPort")) = False Then
                        SMTPPort.Text = drow.Item("SMTPPort")
                    Else
                        ' A null SMTP port is shown as 25 rather than left blank.
                        SMTPPort.Text = 25
                    End If
                Next

            Else        '新規の場合

                'ラジオボタン（新規作成）にチェックを入れる
                RcvMode1.Checked = True

                'デフォルト　ポート番号/受信方式
                POP3Port.Text = "110"
                ' A new rule gets only port 110 and receive method 0 here; every other field keeps
                ' what FormDataClear set.
                RcvMethod.Text = "0"

            End If

        Catch ex As Exception
            ' The message box caption is the assembly name. Once the box closes, Finally closes
            ' the connection and the setup below still runs.
            MessageBox.Show(ex.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            ' Close runs on both the success and the failure path, so the connection opened above
            ' is closed either way.
            If (adoConnection IsNot Nothing) Then adoConnection.Close()    'DB接続終了

        End Try

        'データベースプルダウン選択値制御
        If ReceiveMode.Text = "3" Then
            ' The lists are rebuilt after the Try, so they are filled whatever happened during
            ' loading. ReceiveMode "3" gets six entries without the two spreadsheet types; any
            ' other value, including empty, gets all eight.
            DatabaseType.Items.Clear()
            DatabaseType.Items.Add("Access2007-2013(*.accd*)")
            DatabaseType.Items.Add("Access2000-2003(*.md*)")
            DatabaseType.Items.Add("SQL Server(NT認証)")
            DatabaseType.Items.Add("SQL Server(SQL Server認証)")
            DatabaseType.Items.Add("Oracle")
            DatabaseType.Items.Add("MySQL(ODBCデータソース)")

        Else
            DatabaseType.Items.Clear()
            DatabaseType.Items.Add("Access2007-2013(*.accd*)")
            DatabaseType.Items.Add("Access2000-2003(*.md*)")
            DatabaseType.Items.Add("Excel2007-2013(*.xls*)")
            DatabaseType.Items.Add("Excel2000-2003(*.xl*)")
            DatabaseType.Items.Add("SQL Server(NT認証)")
            DatabaseType.Items.Add("SQL Server(SQL Server認証)")
            DatabaseType.Items.Add("Oracle")
            DatabaseType.Items.Add("MySQL(ODBCデータソース)")

        End If

        'Charsetコンボボックス表示制御
        Charset.Items.Clear()
        ' BeginUpdate and EndUpdate stop the combo from repainting after each of the many
        ' encodings added between them.
        Charset.BeginUpdate()
        ' Encoding.GetEncodings lists the encodings the runtime knows. Each name is added to
        ' Charset in the order returned.
        For Each encInfo In Encoding.GetEncodings
            enc = encInfo.GetEncoding()
            Charset.Items.Add(encInfo.Name)
        Next
        Charset.EndUpdate()

        '添付ファイル保存先
        If String.IsNullOrEmpty(AttachSaveFolder.Text) Then
            ' With no attachment folder, the five field boxes are cleared and disabled, so no
            ' field name is shown without a folder. With a folder, they are enabled and keep the
            ' values copied from the row.
            AttachSaveField1.Text = "" : AttachSaveField2.Text = "" : AttachSaveField3.Text = ""
            AttachSaveField4.Text = "" : AttachSaveField5.Text = ""
            AttachSaveField1.Enabled = False : AttachSaveField2.Enabled = False : AttachSaveField3.Enabled = False
            AttachSaveField4.Enabled = False : AttachSaveField5.Enabled = False
        Else
            AttachSaveField1.Enabled = True : AttachSaveField2.Enabled = True : AttachSaveField3.Enabled = True
            AttachSaveField4.Enabled = True : AttachSaveField5.Enabled = True
        End If

        '2重起動によるメール送信時の初期化制御
        Module_Main.strReadMail = ""

        'アクティブ対応
        Call FRegist_Activation()

    End Sub

End Class
