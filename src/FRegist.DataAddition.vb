' Saves mail-receive connection rules from this registration form into the ConnectRule table, and
' resets the form to blank defaults. FormDataClear empties every input and fills only the POP3
' port, with 110. SetRegistData sends each open mode to DataAddition. DataAddition opens an OleDb
' connection from setDefNbitConnectionString and loads ConnectRule to get its columns. It fills
' one new row from the controls, with a fallback for each empty input, passes the three passwords
' through the shared CryptFlag, Encrypt and CryptPasswd sequence, and inserts the row through a
' command builder.
Imports System.Data.OleDb
Imports GarteRen.Cryptogram

Partial Class FRegist
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Error-mail, SMTP and several receive-option controls, declared WithEvents so handlers can
    ''' attach with Handles clauses; DataAddition reads each of them into a ConnectRule column and
    ''' FormDataClear resets each of them.
    ''' </summary>
    Public WithEvents ContentTypeCheck As System.Windows.Forms.CheckBox
    Public WithEvents HeaderPickOut As System.Windows.Forms.CheckBox
    Public WithEvents Charset As System.Windows.Forms.ComboBox
    Public WithEvents MailDelete As System.Windows.Forms.CheckBox
    Public WithEvents SMTPAuth As System.Windows.Forms.CheckBox
    Public WithEvents SendErrorMail As System.Windows.Forms.CheckBox
    Public WithEvents ToAddress As System.Windows.Forms.TextBox
    Public WithEvents SMTPServer As System.Windows.Forms.TextBox
    Public WithEvents FromAddress As System.Windows.Forms.TextBox
    Public WithEvents SMTPPort As System.Windows.Forms.TextBox
    Public WithEvents SMTPAccount As System.Windows.Forms.TextBox
    Public WithEvents SMTPPasswd As System.Windows.Forms.TextBox

#Region "画面クリア"
    ''' <summary>
    ''' Puts every rule input back to its empty state before a new entry: text boxes to "", check
    ''' boxes to Unchecked and lists to no selection. The whole body sits in one Try with an empty
    ''' Catch, so if any control throws, the controls after it keep their old values and no message
    ''' appears.
    ''' </summary>
    Private Sub FormDataClear()

        Try
            Validity.CheckState = CheckState.Unchecked              '有効期限
            SettingName.Text = ""                                   '設定名
            subject.Text = ""                                       '件名文字列
            POP3Server.Text = ""                                    'PO3サーバー
            POP3Account.Text = ""                                   'POP3認証アカウント
            POP3PassWord.Text = ""                                  'POP3認証パスワード
            ' This is the only non-empty default; 110 is the standard POP3 port and matches the
            ' value DataAddition writes when this box is left empty.
            POP3Port.Text = "110"                                     'POP3ポート
            SSLCheck.CheckState = CheckState.Unchecked              'SSL
            ApopCheck.CheckState = CheckState.Unchecked             'Apop
            FileFolder.Text = ""                                    '保存先フォルダ
            subMode.Text = ""                                       '件名抽出モード
            MailDelete.CheckState = CheckState.Unchecked            'メール削除チェック
            NewMsgOnly.CheckState = CheckState.Unchecked            '新着メッセージのみチェックフラグ
            ContentTypeCheck.CheckState = CheckState.Unchecked      '本文エンコードチェックモードフラグ
            Charset.Text = ""                                       '受信メール文字コード
            HeaderPickOut.CheckState = CheckState.Unchecked         'ヘッダまるごと添付チェックボックス
            CollateTypeList.SelectedIndex = -1                      '集計区分選択リスト
            MarkList.SelectedIndex = -1                             '件名マーク選択リスト
            RM2Option.CheckState = CheckState.Unchecked             '定義ファイル逐次取込みオプション
            DatabaseType.Text = ""                                  'データベースのタイプ
            DatabaseType.SelectedIndex = -1                         'データベースのタイプのインデックス
            defFileName.Text = ""                                   '定義ファイル名
            defServerName.Text = ""                                 'サーバ名
            defDatabaseName.Text = ""                               'データベース名
            dbUserID.Text = ""                                      'ユーザー名
            dbPasswd.Text = ""                                      'パスワード
            defTableName.Text = ""                                  'テーブル名
            defTableName.SelectedIndex = -1                         'テーブルのインデックス
            ExcelFileName.Text = ""                                 'エクセルファイル名
            MessageFld.SelectedIndex = -1                           'メッセージボディー
            CollateFld.SelectedIndex = -1                           '集計区分のフィールド
            MarkFld.SelectedIndex = -1                              '件名マークのフィールド
            MessageFld.Text = "" : CollateFld.Text = "" : MarkFld.Text = ""   'no items: SelectedIndex -1 keeps the text
            subTableFlag.CheckState = CheckState.Unchecked          '子テーブルの登録の有無
            subTableName.Text = ""                                  '子テーブル１のテーブル名
            subTableName.SelectedIndex = -1                         '子テーブル１のテーブルインデックス
            subExcelFileName.Text = ""                              '子テーブル１のエクセルファイル名
            subLinkName.Text = ""                                   '子テーブル１のリンク名
            subLinkName.SelectedIndex = -1                          '子テーブル１のリンクインデックス
            mainLinkName.Text = ""                                  '親テーブル１のリンク名
            mainLinkName.SelectedIndex = -1                         '親テーブル１のリンクインデックス
            subTableFlag2.CheckState = CheckState.Unchecked         '子テーブル2の登録の有無
            subTableName2.Text = ""                                 '子テーブル2のテーブル名
            subTableName2.SelectedIndex = -1                        '子テーブル2のテーブルインデックス
            subExcelFileName2.Text = ""                             '子テーブル2のエクセルファイル名
            subTable2LinkName.Text = ""                             '子テーブル2のリンク名
            subTable2LinkName.SelectedIndex = -1                    '子テーブル2のリンクインデックス
            subTable1LinkName.Text = ""                             '子テーブル1のリンク名
            subTable1LinkName.SelectedIndex = -1                    '子テーブル1のリンクインデックス
            Charset.SelectedIndex = -1                              'ディフォルト文字コードインデックス
            AttachSaveFolder.Text = ""                              '添付ファイル保存フォルダ
            ' The five attachment-field lists get only SelectedIndex -1 and no Text assignment;
            ' DataAddition saves their Text, so any text that survives this reset is stored as
            ' AttachField1 to AttachField5.
            AttachSaveField1.SelectedIndex = -1                     '添付ファイル保存フィールド１
            AttachSaveField2.SelectedIndex = -1                     '添付ファイル保存フィールド２
            AttachSaveField3.SelectedIndex = -1                     '添付ファイル保存フィールド３
            AttachSaveField4.SelectedIndex = -1                     '添付ファイル保存フィールド４
            AttachSaveField5.SelectedIndex = -1                     '添付ファイル保存フィールド5
            SendErrorMail.CheckState = CheckState.Unchecked          'エラーメール送信
            ' SMTPPort is cleared to empty rather than to a port number, so a rule saved from a
            ' cleared form gets DataAddition's fallback for an empty SMTP port.
            FromAddress.Text = "" : ToAddress.Text = "" : SMTPServer.Text = "" : SMTPPort.Text = ""
            SMTPAuth.CheckState = CheckState.Unchecked : SMTPAccount.Text = "" : SMTPPasswd.Text = ""
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "保存処理"
    ''' <summary>
    ''' Saves the form's current contents according to how the form was opened. Each listed mode
    ''' (new rule, edit, copy) calls DataAddition, so each of them adds a new ConnectRule row rather
    ''' than changing an existing one. Any other intFRegistOpenMode value saves nothing, and the
    ''' empty Catch hides any exception that DataAddition lets out.
    ''' </summary>
    Private Sub SetRegistData()

        Try
            ' Example: intFRegistOpenMode = 1 (edit) reaches Case 1 and still goes through
            ' DataAddition's insert path, the same as mode 0.
            Select Case intFRegistOpenMode
                Case 0 'ルール新規設定
                    Dim intAddRecordResult As Short
                    intAddRecordResult = DataAddition()
                Case 1 '接続ルールの編集
                    Dim intEditRecordResult As Short
                    intEditRecordResult = DataAddition()
                Case 2 'ルール複写
                    Dim intEditRecordResult As Short
                    intEditRecordResult = DataAddition()
            End Select
        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region "登録開始"
#Region "レコード追加"
    ''' <summary>
    ''' Builds one new ConnectRule row from the form and inserts it. It returns -1 when anything
    ''' inside the Try fails; on success nothing is assigned to the function name, so the caller
    ''' gets the Short default 0. Each column named below gets either the control value or a
    ''' fallback ("" for text, a fixed number for numeric ones), and columns never named stay at the
    ''' DataTable default.
    ''' </summary>
    Public Function DataAddition() As Short

        Dim adoConn As OleDbConnection
        Dim dsNbitDataSet As New DataSet("RuleSet")
        Dim daNbitDataAdapter As OleDbDataAdapter
        Dim drNbitNewRow As DataRow

        ' The connection is created before the Try, so an exception from the constructor, such as
        ' one for a malformed connection string, reaches the caller instead of the Catch below,
        ' and the Finally does not run.
        adoConn = New OleDbConnection(setDefNbitConnectionString)

        Try
            '接続ルールデータアダプタ生成
            daNbitDataAdapter = New OleDbDataAdapter("SELECT * FROM ConnectRule", adoConn)
            '接続ルールデータセット生成
            daNbitDataAdapter.Fill(dsNbitDataSet, "TRegist")

            ' Fill loads ConnectRule into TRegist, and NewRow takes that table's columns, so every
            ' Item name below must match a ConnectRule column or the assignment throws and the
            ' Catch reports failure.
            drNbitNewRow = dsNbitDataSet.Tables("TRegist").NewRow

            ' Pattern for the text fields: String.IsNullOrEmpty chooses between the control text
            ' and a fallback. Only an empty string counts as empty, so a value made of spaces is
            ' stored as it is.
            If Not String.IsNullOrEmpty(SettingName.Text) Then
                drNbitNewRow.Item("SettingName") = SettingName.Text
            Else
                drNbitNewRow.Item("SettingName") = ""
            End If
            If Not String.IsNullOrEmpty(subject.Text) Then
                drNbitNewRow.Item("MailSubject") = subject.Text
            Else
                drNbitNewRow.Item("MailSubject") = ""
            End If
            ' RcvMethod text goes into ReceiveMethod as is, with 0 when empty; if that column is
            ' numeric and the text does not convert, the assignment throws and DataAddition
            ' returns -1.
            If Not String.IsNullOrEmpty(RcvMethod.Text) Then
                drNbitNewRow.Item("ReceiveMethod") = RcvMethod.Text
            Else
                drNbitNewRow.Item("ReceiveMethod") = 0
            End If
            If Not String.IsNullOrEmpty(POP3Server.Text) Then
                drNbitNewRow.Item("Pop3Server") = POP3Server.Text           'PO3サーバー
            Else
                drNbitNewRow.Item("Pop3Server") = ""           'PO3サーバー
            End If
            If Not String.IsNullOrEmpty(POP3Account.Text) Then
                drNbitNewRow.Item("Pop3Account") = POP3Account.Text            'POP3認証アカウント
            Else
                drNbitNewRow.Item("Pop3Account") = ""            'POP3認証アカウント
            End If
            ' Passwords are not stored as typed. CryptFlag is set to "Pass" before the call, and
            ' the value saved is whatever CryptPasswd holds after Encrypt returns, so the result
            ' travels through shared state. The three steps must stay in this order, and anything
            ' that changes CryptFlag or CryptPasswd between them changes what is saved. An empty
            ' password is stored as "" without calling Encrypt.
            If Not String.IsNullOrEmpty(POP3PassWord.Text) Then
                Dim cryptoPassword As String
                CryptFlag = "Pass"
                cryptoPassword = POP3PassWord.Text
                Call Encrypt(cryptoPassword)
                drNbitNewRow.Item("Pop3Password") = CryptPasswd
            Else
                drNbitNewRow.Item("Pop3Password") = ""
            End If
            If Not String.IsNullOrEmpty(FileFolder.Text) Then
                drNbitNewRow.Item("ConvertFolder") = FileFolder.Text            '保存先フォルダ
            Else
                drNbitNewRow.Item("ConvertFolder") = ""            '保存先フォルダ
            End If
            ' Check boxes are stored as their CheckState value: Unchecked 0, Checked 1,
            ' Indeterminate 2.
            drNbitNewRow.Item("Validity") = Validity.CheckState 'チェックボックス->有効期限
            drNbitNewRow.Item("MailDelete") = MailDelete.CheckState            'メール削除チェック
            ' Unlike the other numeric fallbacks here, an empty TableMode falls back to 1 rather
            ' than 0.
            If Not String.IsNullOrEmpty(ReceiveMode.Text) Then
                drNbitNewRow.Item("TableMode") = ReceiveMode.Text          'テーブル書込モード
            Else
                drNbitNewRow.Item("TableMode") = 1          'テーブル書込モード
            End If
            drNbitNewRow.Item("TeigiOption") = RM2Option.CheckState             '定義ファイル逐次取込みオプション
            If Not String.IsNullOrEmpty(MarkType.Text) Then
                drNbitNewRow.Item("Separator") = MarkType.Text          '件名マーク記号
            Else
                drNbitNewRow.Item("Separator") = 0          '件名マーク記号
            End If
            If Not String.IsNullOrEmpty(defFileName.Text) Then
                drNbitNewRow.Item("FileName") = defFileName.Text   '定義ファイル名
            Else
                drNbitNewRow.Item("FileName") = ""   '定義ファイル名
            End If
            If Not String.IsNullOrEmpty(defTableName.Text) Then
                drNbitNewRow.Item("TableName") = defTableName.Text '1->テーブル名
            Else
                drNbitNewRow.Item("TableName") = "" '1->テーブル名
            End If
            If Not String.IsNullOrEmpty(ExcelFileName.Text) Then
                drNbitNewRow.Item("ExcelFileName") = ExcelFileName.Text '取り込み先エクセルファイル名
            Else
                drNbitNewRow.Item("ExcelFileName") = "" '取り込み先エクセルファイル名
            End If
            ' subTableFlag and subTableFlag2 are stored from their check boxes, but the
            ' child-table names, links and Excel files below are saved whether or not those boxes
            ' are checked.
            drNbitNewRow.Item("subTableFlag") = subTableFlag.CheckState '1->子テーブルの登録状況

            If Not String.IsNullOrEmpty(subLinkName.Text) Then
                drNbitNewRow.Item("subLinkName") = subLinkName.Text
            Else
                drNbitNewRow.Item("subLinkName") = ""
            End If
            If Not String.IsNullOrEmpty(subExcelFileName.Text) Then
                drNbitNewRow.Item("subExcelFileName") = subExcelFileName.Text
            Else
                drNbitNewRow.Item("subExcelFileName") = ""
            End If
            If Not String.IsNullOrEmpty(subTableName.Text) Then
                drNbitNewRow.Item("subTableName") = subTableName.Text            '1->子テーブル１のテーブル名称
            Else
                drNbitNewRow.Item("subTableName") = ""            '1->子テーブル１のテーブル名称
            End If
            If Not String.IsNullOrEmpty(mainLinkName.Text) Then
                drNbitNewRow.Item("mainLinkName") = mainLinkName.Text
            Else
                drNbitNewRow.Item("mainLinkName") = ""
            End If

            drNbitNewRow.Item("subTableFlag2") = subTableFlag2.CheckState '1->子テーブル2の登録状況
            If Not String.IsNullOrEmpty(subTable2LinkName.Text) Then
                drNbitNewRow.Item("subTable2LinkName") = subTable2LinkName.Text '1->子テーブル2のリンク名称
            Else
                drNbitNewRow.Item("subTable2LinkName") = "" '1->子テーブル2のリンク名称
            End If
            If Not String.IsNullOrEmpty(subExcelFileName2.Text) Then
                drNbitNewRow.Item("subExcelFileName2") = subExcelFileName2.Text
            Else
                drNbitNewRow.Item("subExcelFileName2") = ""
            End If
            If Not String.IsNullOrEmpty(subTableName2.Text) Then
                drNbitNewRow.Item("subTableName2") = subTableName2.Text '1->子テーブル2のテーブル名称
            Else
                drNbitNewRow.Item("subTableName2") = "" '1->子テーブル2のテーブル名称
            End If
            If Not String.IsNullOrEmpty(subTable1LinkName.Text) Then
                drNbitNewRow.Item("subTable1LinkName") = subTable1LinkName.Text
            Else
                drNbitNewRow.Item("subTable1LinkName") = ""
            End If

            ' An empty port stores 110, the standard POP3 port and the same value FormDataClear
            ' puts in the box; typed text such as "995" is passed as text and left to the column
            ' to convert.
            If Not String.IsNullOrEmpty(POP3Port.Text) Then
                drNbitNewRow.Item("Pop3Port") = POP3Port.Text            'POP3ポート
            Else
                drNbitNewRow.Item("Pop3Port") = 110            'POP3ポート
            End If
            drNbitNewRow.Item("POPSSL") = SSLCheck.CheckState '1->SSL
            drNbitNewRow.Item("Apop") = ApopCheck.CheckState            'Apop
            If Not String.IsNullOrEmpty(MarkFld.Text) Then
                drNbitNewRow.Item("MarkFld") = MarkFld.Text '件名マーク名をセット
            Else
                drNbitNewRow.Item("MarkFld") = "" '件名マーク名をセット
            End If
            If Not String.IsNullOrEmpty(CollateFld.Text) Then
                drNbitNewRow.Item("CollateFld") = CollateFld.Text  '集計区分名
            Else
                drNbitNewRow.Item("CollateFld") = ""  '集計区分名
            End If
            If Not String.IsNullOrEmpty(subMode.Text) Then
                drNbitNewRow.Item("SubjectMode") = subMode.Text             '件名抽出モード
            Else
                drNbitNewRow.Item("SubjectMode") = 0             '件名抽出モード
            End If
            If Not String.IsNullOrEmpty(dbFileType.Text) Then
                drNbitNewRow.Item("dbFileType") = dbFileType.Text         'データベースファイルタイプ
            Else
                drNbitNewRow.Item("dbFileType") = 0         'データベースファイルタイプ
            End If

            ' Same CryptFlag, Encrypt, CryptPasswd sequence as the POP3 password; because every
            ' password reuses CryptPasswd, each one must be read right after its own Encrypt call.
            If Not String.IsNullOrEmpty(dbPasswd.Text) Then
                Dim cryptoPassword As String
                CryptFlag = "Pass"
                cryptoPassword = dbPasswd.Text
                Call Encrypt(cryptoPassword)
                drNbitNewRow.Item("dbPassword") = CryptPasswd
            Else
                drNbitNewRow.Item("dbPassword") = ""
            End If


            If Not String.IsNullOrEmpty(defServerName.Text) Then
                drNbitNewRow.Item("ServerName") = defServerName.Text        'サーバ名
            Else
                drNbitNewRow.Item("ServerName") = ""        'サーバ名
            End If
            If Not String.IsNullOrEmpty(defDatabaseName.Text) Then
                drNbitNewRow.Item("DatabaseName") = defDatabaseName.Text    'データベース名
            Else
                drNbitNewRow.Item("DatabaseName") = ""    'データベース名
            End If
            If Not String.IsNullOrEmpty(dbUserID.Text) Then
                drNbitNewRow.Item("dbUserID") = dbUserID.Text               'NT認証では無い場合のユーザID認証情報
            Else
                drNbitNewRow.Item("dbUserID") = ""               'NT認証では無い場合のユーザID認証情報
            End If
            If Not String.IsNullOrEmpty(MessageFld.Text) Then
                drNbitNewRow.Item("MessageFld") = MessageFld.Text  'メッセージカラム名称
            Else
                drNbitNewRow.Item("MessageFld") = ""  'メッセージカラム名称
            End If
            If Not String.IsNullOrEmpty(CollateType.Text) Then
                drNbitNewRow.Item("CollateType") = CollateType.Text             '集計区分選択リスト
            Else
                drNbitNewRow.Item("CollateType") = 0             '集計区分選択リスト
            End If

            drNbitNewRow.Item("ContentTypeCheck") = ContentTypeCheck.CheckState  '本文エンコードチェックモードフラグ
            drNbitNewRow.Item("HeaderPickOut") = HeaderPickOut.CheckState   '"ヘッダまるごと添付チェックボックス")
            drNbitNewRow.Item("NewMsgOnly") = NewMsgOnly.CheckState     '"新着メールのみチェックフラグ")
            If Not String.IsNullOrEmpty(Charset.Text) Then
                drNbitNewRow.Item("CharsetText") = Charset.Text             '"受信メール文字コード")
            Else
                drNbitNewRow.Item("CharsetText") = ""             '"受信メール文字コード")
            End If
            ' Length > 0 here and <> "" in the next block make the same test on TextBox text, and
            ' the later assignment is the one that stands.
            If AttachSaveFolder.Text.Length > 0 Then
                drNbitNewRow.Item("AttachFolder") = AttachSaveFolder.Text    '"添付ファイル保存フォルダ")
            Else
                drNbitNewRow.Item("AttachFolder") = ""    '"添付ファイル保存フォルダ")
            End If
            If AttachSaveFolder.Text <> "" Then
                drNbitNewRow.Item("AttachFolder") = AttachSaveFolder.Text      '"添付ファイル保存フォルダ")
            Else
                drNbitNewRow.Item("AttachFolder") = ""      '"添付ファイル保存フォルダ")
            End If
            ' Attachment fields are taken from the list text, so whatever is shown in any of the
            ' five lists is saved under AttachField1 to AttachField5, and an empty list saves "".
            If AttachSaveField1.Text <> "" Then
                drNbitNewRow.Item("AttachField1") = AttachSaveField1.Text   '"添付ファイル保存フィールド１")
            Else
                drNbitNewRow.Item("AttachField1") = ""   '"添付ファイル保存フィールド１")
            End If
            If AttachSaveField2.Text <> "" Then
                drNbitNewRow.Item("AttachField2") = AttachSaveField2.Text   '"添付ファイル保存フィールド２")
            Else
                drNbitNewRow.Item("AttachField2") = ""   '"添付ファイル保存フィールド２")
            End If
            If AttachSaveField3.Text <> "" Then
                drNbitNewRow.Item("AttachField3") = AttachSaveField3.Text   '"添付ファイル保存フィールド３")
            Else
                drNbitNewRow.Item("AttachField3") = ""   '"添付ファイル保存フィールド３")
            End If
            If AttachSaveField4.Text <> "" Then
                drNbitNewRow.Item("AttachField4") = AttachSaveField4.Text   '"添付ファイル保存フィールド４")
            Else
                drNbitNewRow.Item("AttachField4") = ""   '"添付ファイル保存フィールド４")
            End If
            If AttachSaveField5.Text <> "" Then
                drNbitNewRow.Item("AttachField5") = AttachSaveField5.Text   '"添付ファイル保存フィールド5")
            Else
                drNbitNewRow.Item("AttachField5") = ""   '"添付ファイル保存フィールド5")
            End If

            ' The error-mail settings are saved whether or not SendErrorMail is checked; the flag
            ' itself is stored as its CheckState.
            drNbitNewRow.Item("SendErrorMail") = SendErrorMail.CheckState  'エラーメールフラグ
            If FromAddress.Text <> "" Then
                drNbitNewRow.Item("FromAddress") = FromAddress.Text  'エラーメールの送信元アドレス
            Else
                drNbitNewRow.Item("FromAddress") = ""  'エラーメールの送信元アドレス
            End If
            If ToAddress.Text <> "" Then
                drNbitNewRow.Item("ToAddress") = ToAddress.Text  'エラーメールの送信先アドレス
            Else
                drNbitNewRow.Item("ToAddress") = ""  'エラーメールの送信先アドレス
            End If
            If SMTPServer.Text <> "" Then
                drNbitNewRow.Item("SMTPServer") = SMTPServer.Text  'SMTPサーバー
            Else
                drNbitNewRow.Item("SMTPServer") = ""  'SMTPサーバー
            End If
            drNbitNewRow.Item("SMTPAuth") = SMTPAuth.CheckState  'SMTP認証フラグ
            If SMTPAccount.Text <> "" Then
                drNbitNewRow.Item("SMTPAccount") = SMTPAccount.Text   'SMTP認証アカウント
            Else
                drNbitNewRow.Item("SMTPAccount") = ""   'SMTP認証アカウント
            End If
            ' Third use of the encryption sequence; SMTPPasswd goes through it in the same way as
            ' the POP3 and database passwords.
            If Not String.IsNullOrEmpty(SMTPPasswd.Text) Then
                Dim cryptoPassword As String
                CryptFlag = "Pass"
                cryptoPassword = SMTPPasswd.Text
                Call Encrypt(cryptoPassword)
                drNbitNewRow.Item("SMTPPasswd") = CryptPasswd
            Else
                drNbitNewRow.Item("SMTPPasswd") = ""
            End If
            If Not String.IsNullOrEmpty(SMTPPort.Text) Then
                drNbitNewRow.Item("SMTPPort") = SMTPPort.Text   'SMTP認証ポート
            Else
                ' An empty SMTP port saves 25, the standard SMTP port, as DataChange and loading use.
                drNbitNewRow.Item("SMTPPort") = 25   'SMTP認証ポート
            End If

            '編集用データ作成
            dsNbitDataSet.Tables("TRegist").Rows.Add(drNbitNewRow)

            '新規レコードの保存指示
            Dim dcbDataBase As New OleDbCommandBuilder(daNbitDataAdapter)
            ' The OleDbCommandBuilder created just before attaches to this adapter and builds an
            ' INSERT from the SELECT statement. Because the new row went in through Rows.Add, it
            ' is in the Added state, so Update sends one INSERT for it. Rows loaded by Fill are
            ' Unchanged and are not sent.
            daNbitDataAdapter.Update(dsNbitDataSet, "TRegist")

        Catch exc As Exception
            ' Any exception inside the Try, whether from Fill, a column assignment, Encrypt or
            ' Update, ends here with one fixed message, so the user is not told which field or
            ' step failed.
            MessageBox.Show("受信メール設定の追加の際にエラーが発生しました。",
                _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DataAddition = -1
        Finally
            ' Closes the connection on both the success and failure paths; Close on an
            ' OleDbConnection that Fill and Update have already closed does not throw.
            If Not adoConn Is Nothing Then
                adoConn.Close()
            End If
        End Try
    End Function
#End Region
#End Region

End Class
