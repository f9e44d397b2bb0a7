' Saves the edited receive-mail settings from this form's controls back into one ConnectRule row,
' and handles the form's dropdowns, checkboxes and combo selections. DataChange loads the row
' whose SettingName equals TargetSetting, copies each control into a column, and encrypts the
' three passwords through Cryptogram. It then writes the row back through an OleDbCommandBuilder.
' The dropdown handlers fill field lists by reading column names from the configured data source.
' Other handlers turn the selected separator label into a numeric code, parse the account number
' and confirm mail deletion.
Option Strict Off
Option Explicit On
Partial Friend Class FRegist
	Inherits System.Windows.Forms.Form

    'データの変更
    Private Function DataChange() As Short
        Dim con As OleDb.OleDbConnection
        Dim da As OleDb.OleDbDataAdapter

        ' Fill creates the "TRegist" table inside this DataSet, and every later step edits its
        ' first row.
        Dim ds As New DataSet("RuleSet")

        ' The connection is not opened here; Fill and Update open and close it themselves when
        ' they find it closed.
        con = New OleDb.OleDbConnection(setDefNbitConnectionString())
        Try

            TargetSetting = Replace(TargetSetting, "'", "'")
            da = New OleDb.OleDbDataAdapter( _
            "SELECT * FROM ConnectRule " & _
            "WHERE (((ConnectRule.SettingName)=?))", con)
            ' OLE DB binds "?" placeholders by position, so this one value feeds the SettingName
            ' condition; If(...) sends an empty string instead of Nothing.
            da.SelectCommand.Parameters.AddWithValue("?", If(TargetSetting, ""))
            ' If no row matches, the Rows(0) access below throws and the Catch returns -1. If
            ' several rows match, only the first is edited and saved.
            da.Fill(ds, "TRegist")

            '設定名称
            If Not String.IsNullOrEmpty(SettingName.Text) Then
                ' Each text field follows the same rule: non-empty text is stored as typed, and an
                ' empty box stores "" (or a numeric default) instead of leaving the old value.
                ds.Tables("TRegist").Rows(0)("SettingName") = SettingName.Text
            Else
                ds.Tables("TRegist").Rows(0)("SettingName") = ""
            End If

            '件名のサブジェクト
            If Not String.IsNullOrEmpty(subject.Text) Then
                ds.Tables("TRegist").Rows(0)("MailSubject") = subject.Text
            Else
                ds.Tables("TRegist").Rows(0)("MailSubject") = ""
            End If
            '受信方法
            If Not String.IsNullOrEmpty(RcvMethod.Text) Then
                ' An empty receive method is saved as 0, not "", so the column gets a numeric
                ' default.
                ds.Tables("TRegist").Rows(0)("ReceiveMethod") = RcvMethod.Text
            Else
                ds.Tables("TRegist").Rows(0)("ReceiveMethod") = 0
            End If
            'サーバー
            If Not String.IsNullOrEmpty(POP3Server.Text) Then
                ds.Tables("TRegist").Rows(0)("Pop3Server") = POP3Server.Text
            Else
                ds.Tables("TRegist").Rows(0)("Pop3Server") = ""
            End If
            'アカウント
            If Not String.IsNullOrEmpty(POP3Account.Text) Then
                ds.Tables("TRegist").Rows(0)("Pop3Account") = POP3Account.Text
            Else
                ds.Tables("TRegist").Rows(0)("Pop3Account") = ""
            End If
            'パスワード
            If Not String.IsNullOrEmpty(POP3PassWord.Text) Then
                ' CryptFlag is set before each Encrypt call, and the encrypted text is then read
                ' from CryptPasswd. The flag must be set first, and the result must be read before
                ' the next Encrypt call replaces it.
                CryptFlag = "Pass"
                Cryptogram.Encrypt((POP3PassWord.Text))
                ds.Tables("TRegist").Rows(0)("Pop3Password") = CryptPasswd
            Else
                ds.Tables("TRegist").Rows(0)("Pop3Password") = ""
            End If
            '処理されたファイルの移動先
            If Not String.IsNullOrEmpty(FileFolder.Text) Then
                ds.Tables("TRegist").Rows(0)("ConvertFolder") = FileFolder.Text
            Else
                ds.Tables("TRegist").Rows(0)("ConvertFolder") = ""
            End If

            '処理されたファイルの有効フラグ
            ds.Tables("TRegist").Rows(0)("Validity") = Validity.CheckState

            'メールの削除指定
            ds.Tables("TRegist").Rows(0)("MailDelete") = MailDelete.CheckState
            '受信モード
            If Not String.IsNullOrEmpty(ReceiveMode.Text) Then
                ds.Tables("TRegist").Rows(0)("TableMode") = ReceiveMode.Text
            Else
                ds.Tables("TRegist").Rows(0)("TableMode") = ""
            End If
            'テイギオプション（レッツ２用）
            ds.Tables("TRegist").Rows(0)("TeigiOption") = RM2Option.CheckState
            '区切り文字
            If Not String.IsNullOrEmpty(MarkType.Text) Then
                ds.Tables("TRegist").Rows(0)("Separator") = MarkType.Text
            Else
                ds.Tables("TRegist").Rows(0)("Separator") = ""
            End If
            'インポートファイル名
            If Not String.IsNullOrEmpty(defFileName.Text) Then
                ds.Tables("TRegist").Rows(0)("FileName") = defFileName.Text
            Else
                ds.Tables("TRegist").Rows(0)("FileName") = ""
            End If
            'インポートテーブル
            If Not String.IsNullOrEmpty(defTableName.Text) Then
                ds.Tables("TRegist").Rows(0)("TableName") = defTableName.Text
            Else
                ds.Tables("TRegist").Rows(0)("TableName") = ""
            End If
            'エクセルファイル名
            If Not String.IsNullOrEmpty(ExcelFileName.Text) Then
                ds.Tables("TRegist").Rows(0)("ExcelFileName") = ExcelFileName.Text
            Else
                ds.Tables("TRegist").Rows(0)("ExcelFileName") = ""
            End If
            'サブテーブルフラグ
            ds.Tables("TRegist").Rows(0)("subTableFlag") = subTableFlag.CheckState
            'サブリンク名
            If Not String.IsNullOrEmpty(subLinkName.Text) Then
                ds.Tables("TRegist").Rows(0)("subLinkName") = subLinkName.Text
            Else
                ds.Tables("TRegist").Rows(0)("subLinkName") = ""
            End If
            'サブエクセルファイル
            If Not String.IsNullOrEmpty(subExcelFileName.Text) Then
                ds.Tables("TRegist").Rows(0)("subExcelFileName") = subExcelFileName.Text
            Else
                ds.Tables("TRegist").Rows(0)("subExcelFileName") = ""
            End If
            'サブインポートテーブル
            If Not String.IsNullOrEmpty(subTableName.Text) Then
                ds.Tables("TRegist").Rows(0)("subTableName") = subTableName.Text
            Else
                ds.Tables("TRegist").Rows(0)("subTableName") = ""
            End If
            'メインリンク名
            If Not String.IsNullOrEmpty(mainLinkName.Text) Then
                ds.Tables("TRegist").Rows(0)("mainLinkName") = mainLinkName.Text
            Else
                ds.Tables("TRegist").Rows(0)("mainLinkName") = ""
            End If
            'サブテーブルフラグ
            ds.Tables("TRegist").Rows(0)("subTableFlag2") = subTableFlag2.CheckState
            'サブテーブル２のリンク名
            If Not String.IsNullOrEmpty(subTable2LinkName.Text) Then
                ds.Tables("TRegist").Rows(0)("subTable2LinkName") = subTable2LinkName.Text
            Else
                ds.Tables("TRegist").Rows(0)("subTable2LinkName") = ""
            End If
            'サブエクセルファイル２
            If Not String.IsNullOrEmpty(subExcelFileName2.Text) Then
                ds.Tables("TRegist").Rows(0)("subExcelFileName2") = subExcelFileName2.Text
            Else
                ds.Tables("TRegist").Rows(0)("subExcelFileName2") = ""
            End If
            'サブインポートテーブル２
            If Not String.IsNullOrEmpty(subTableName2.Text) Then
                ds.Tables("TRegist").Rows(0)("subTableName2") = subTableName2.Text
            Else
                ds.Tables("TRegist").Rows(0)("subTableName2") = ""
            End If
            'サブテーブル1のリンク名
            If Not String.IsNullOrEmpty(subTable1LinkName.Text) Then
                ds.Tables("TRegist").Rows(0)("subTable1LinkName") = subTable1LinkName.Text
            Else
                ds.Tables("TRegist").Rows(0)("subTable1LinkName") = ""
            End If

            'ポート番号
            If Not String.IsNullOrEmpty(POP3Port.Text) Then
                ' The port text is converted to the column's type on assignment. Non-numeric text
                ' such as "abc" throws, and the Catch then returns -1 before Update runs, so
                ' nothing is saved.
                ds.Tables("TRegist").Rows(0)("Pop3Port") = POP3Port.Text
            Else
                ' An empty POP3 port falls back to 110, the standard POP3 port.
                ds.Tables("TRegist").Rows(0)("Pop3Port") = 110
            End If
            'SSLチェックボックスの値
            ds.Tables("TRegist").Rows(0)("POPSSL") = SSLCheck.CheckState
            'APOPフラグ
            ds.Tables("TRegist").Rows(0)("Apop") = ApopCheck.CheckState

            '区切り文字番号
            If Not String.IsNullOrEmpty(MarkFld.Text) Then
                ds.Tables("TRegist").Rows(0)("MarkFld") = MarkFld.Text
            Else
                ds.Tables("TRegist").Rows(0)("MarkFld") = ""
            End If

            '照合フィールド
            If Not String.IsNullOrEmpty(CollateFld.Text) Then
                ds.Tables("TRegist").Rows(0)("CollateFld") = CollateFld.Text
            Else
                ds.Tables("TRegist").Rows(0)("CollateFld") = ""
            End If
            'サブジェクトモード
            If Not String.IsNullOrEmpty(subMode.Text) Then
                ds.Tables("TRegist").Rows(0)("SubjectMode") = subMode.Text
            Else
                ds.Tables("TRegist").Rows(0)("SubjectMode") = ""
            End If
            'データベースタイプ
            If Not String.IsNullOrEmpty(dbFileType.Text) Then
                ' An empty database type is saved as 0, matching the type values checked elsewhere
                ' in this form.
                ds.Tables("TRegist").Rows(0)("dbFileType") = dbFileType.Text
            Else
                ds.Tables("TRegist").Rows(0)("dbFileType") = 0
            End If
            'データベースパスワード
            If Not String.IsNullOrEmpty(dbPasswd.Text) Then
                CryptFlag = "Pass"
                ' Same CryptFlag/Encrypt/CryptPasswd sequence as the POP3 password, applied to the
                ' database password.
                Cryptogram.Encrypt((dbPasswd.Text))
                ds.Tables("TRegist").Rows(0)("dbPassword") = CryptPasswd
            Else
                ds.Tables("TRegist").Rows(0)("dbPassword") = ""
            End If
            'サーバー名
            If Not String.IsNullOrEmpty(defServerName.Text) Then
                ds.Tables("TRegist").Rows(0)("ServerName") = defServerName.Text
            Else
                ds.Tables("TRegist").Rows(0)("ServerName") = ""
            End If
            'データベース名
            If Not String.IsNullOrEmpty(defDatabaseName.Text) Then
                ds.Tables("TRegist").Rows(0)("DatabaseName") = defDatabaseName.Text
            Else
                ds.Tables("TRegist").Rows(0)("DatabaseName") = ""
            End If

            'ユーザーID
            If Not String.IsNullOrEmpty(dbUserID.Text) Then
                ds.Tables("TRegist").Rows(0)("dbUserID") = dbUserID.Text
            Else
                ds.Tables("TRegist").Rows(0)("dbUserID") = ""
            End If

            'メッセージフィールド
            If Not String.IsNullOrEmpty(MessageFld.Text) Then
                ds.Tables("TRegist").Rows(0)("MessageFld") = MessageFld.Text
            Else
                ds.Tables("TRegist").Rows(0)("MessageFld") = ""
            End If

            '照合タイプ
            If Not String.IsNullOrEmpty(CollateType.Text) Then
                ds.Tables("TRegist").Rows(0)("CollateType") = CollateType.Text
            Else
                ' An empty collation type is saved as 0.
                ds.Tables("TRegist").Rows(0)("CollateType") = 0
            End If

            'コンテントタイプチェックボックス
            ds.Tables("TRegist").Rows(0)("ContentTypeCheck") = ContentTypeCheck.CheckState
            'ヘッダー取り込みチェックボックス
            ds.Tables("TRegist").Rows(0)("HeaderPickOut") = HeaderPickOut.CheckState
            '更新メッセージのみ
            ds.Tables("TRegist").Rows(0)("NewMsgOnly") = NewMsgOnly.CheckState
            'キャラクタセット
            If Not String.IsNullOrEmpty(Charset.Text) Then
                ds.Tables("TRegist").Rows(0)("CharsetText") = Charset.Text
            Else
                ds.Tables("TRegist").Rows(0)("CharsetText") = ""
            End If

            'アタッチフォルダー
            If Not String.IsNullOrEmpty(AttachSaveFolder.Text) Then
                ds.Tables("TRegist").Rows(0)("AttachFolder") = AttachSaveFolder.Text
            Else
                ds.Tables("TRegist").Rows(0)("AttachFolder") = ""
            End If

            ' The five attachment field boxes map one-to-one onto AttachField1 to AttachField5 and
            ' follow the empty-to-"" rule.
            If Not String.IsNullOrEmpty(AttachSaveField1.Text) Then
                ds.Tables("TRegist").Rows(0)("AttachField1") = AttachSaveField1.Text
            Else
                ds.Tables("TRegist").Rows(0)("AttachField1") = ""
            End If

            If Not String.IsNullOrEmpty(AttachSaveField2.Text) Then
                ds.Tables("TRegist").Rows(0)("AttachField2") = AttachSaveField2.Text
            Else
                ds.Tables("TRegist").Rows(0)("AttachField2") = ""
            End If

            If Not String.IsNullOrEmpty(AttachSaveField3.Text) Then
                ds.Tables("TRegist").Rows(0)("AttachField3") = AttachSaveField3.Text
            Else
                ds.Tables("TRegist").Rows(0)("AttachField3") = ""
            End If

            If Not String.IsNullOrEmpty(AttachSaveField4.Text) Then
                ds.Tables("TRegist").Rows(0)("AttachField4") = AttachSaveField4.Text
            Else
                ds.Tables("TRegist").Rows(0)("AttachField4") = ""
            End If

            If Not String.IsNullOrEmpty(AttachSaveField5.Text) Then
                ds.Tables("TRegist").Rows(0)("AttachField5") = AttachSaveField5.Text
            Else
                ds.Tables("TRegist").Rows(0)("AttachField5") = ""
            End If


            'エラーメール指定
            ds.Tables("TRegist").Rows(0)("SendErrorMail") = SendErrorMail.CheckState

            If Not String.IsNullOrEmpty(FromAddress.Text) Then
                'From
                ds.Tables("TRegist").Rows(0)("FromAddress") = FromAddress.Text
            Else
                ds.Tables("TRegist").Rows(0)("FromAddress") = ""
            End If
            If Not String.IsNullOrEmpty(ToAddress.Text) Then
                'To
                ds.Tables("TRegist").Rows(0)("ToAddress") = ToAddress.Text
            Else
                ds.Tables("TRegist").Rows(0)("ToAddress") = ""
            End If
            If Not String.IsNullOrEmpty(SMTPServer.Text) Then
                'サーバー
                ds.Tables("TRegist").Rows(0)("SMTPServer") = SMTPServer.Text
            Else
                ds.Tables("TRegist").Rows(0)("SMTPServer") = ""
            End If
            'SMTP認証
            ds.Tables("TRegist").Rows(0)("SMTPAuth") = SMTPAuth.CheckState

            If Not String.IsNullOrEmpty(SMTPAccount.Text) Then
                'ユーザー
                ds.Tables("TRegist").Rows(0)("SMTPAccount") = SMTPAccount.Text
            Else
                ds.Tables("TRegist").Rows(0)("SMTPAccount") = ""
            End If
            If Not String.IsNullOrEmpty(SMTPPasswd.Text) Then
                'パスワード
                CryptFlag = "Pass"
                ' The SMTP password is encrypted the same way, so all three stored passwords go
                ' through Cryptogram.
                Cryptogram.Encrypt((SMTPPasswd.Text))
                ds.Tables("TRegist").Rows(0)("SMTPPasswd") = CryptPasswd
            Else
                ds.Tables("TRegist").Rows(0)("SMTPPasswd") = ""
            End If

            If Not String.IsNullOrEmpty(SMTPPort.Text) Then
                'ポート
                ds.Tables("TRegist").Rows(0)("SMTPPort") = SMTPPort.Text
            Else
                ' An empty SMTP port falls back to 25, the standard SMTP port.
                ds.Tables("TRegist").Rows(0)("SMTPPort") = 25
            End If

            ' Creating the builder registers it with the adapter, which then derives the UPDATE
            ' statement from the SELECT. The builder must exist before Update runs, even though
            ' excmd is never used again.
            Dim excmd As New OleDb.OleDbCommandBuilder(da)
            ' Only the single modified row is sent as an UPDATE. Any exception thrown earlier
            ' skips this, leaving the stored settings unchanged.
            da.Update(ds, "TRegist")

        Catch ex As Exception
            MessageBox.Show("受信メール設定の更新の際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' On success nothing is assigned, so the function returns the Short default of 0; -1
            ' marks failure.
            DataChange = -1
        Finally
            If Not con Is Nothing Then
                ' This runs on both paths, so the connection is released even after a failed
                ' update.
                con.Close()
            End If
        End Try

    End Function

	
	
	''' <summary>
	''' Keeps accountNo in step with the ID box on every edit.
	''' </summary>
	Private Sub ID_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ID.TextChanged
        ' Any conversion error jumps to EndSub. For example, "12" gives 12, while "", "abc" or a
        ' value too large for Integer gives 0.
        On Error GoTo EndSub

		accountNo = CInt(ID.Text)
		Exit Sub
EndSub: 
		accountNo = 0
	End Sub
	
	''' <summary>
	''' Rebuilds the collation field list each time the dropdown opens, so it reflects the current
	''' table settings.
	''' </summary>
	Private Sub CollateFld_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CollateFld.DropDown
        getCollateFld()
	End Sub
	
	''' <summary>
	''' Reads the column named in MarkFld from the table in defTableName and shows that column's
	''' .NET type in a message box.
	''' </summary>
	Private Sub MarkFldCheck()
        Dim cn As New OleDb.OleDbConnection
		Dim cmd As New OleDb.OleDbCommand
		Dim dr As OleDb.OleDbDataReader
		
		Try
            With cn
                .ConnectionString = setDefNbitConnectionString()
                .Open()
            End With

            'テーブル名取得
            With cmd
                .Connection = cn
                ' The column and table names are joined straight into the SQL text. Only the table
                ' name is trimmed, so surrounding spaces in MarkFld stay in the query.
                .CommandText = "SELECT " & MarkFld.Text & " FROM " & Trim(defTableName.Text)
                dr = .ExecuteReader()
            End With
            ' GetFieldType(0) reports the CLR type of the first selected column, which here is the
            ' MarkFld column.
            MessageBox.Show(dr.GetFieldType(0).ToString)
            dr.Close()
        Catch ex As Exception
            ' Any failure ends the sub without a message. Finally still runs, so the connection is
            ' closed.
            Exit Sub
        Finally
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Fills the main link name dropdown with the column names of the table named in subTableName,
    ''' using the default connection string.
    ''' </summary>
    Private Sub mainLinkName_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mainLinkName.DropDown
        Dim cn As Common.DbConnection = Nothing
        Dim cmd As Common.DbCommand
        Dim dr As Common.DbDataReader

        Dim s As String = setDefConnectionString()

        'テーブル名取得に使うOLEDBOJECT接続文字列
        If dbFileType.Text = "40" Or dbFileType.Text = "50" Then
            cn = New Odbc.OdbcConnection(s)
            cmd = New Odbc.OdbcCommand
        Else
            cn = New OleDb.OleDbConnection(s)
            cmd = New OleDb.OleDbCommand
        End If

        Try
            Dim i As Short
            Dim fName As String
            Dim sqlQuery As String

            'データベースファイル名
            With cmd
                .Connection = cn
                cn.Open()


                ' For types "10" and "11" the table name is wrapped in brackets with a "$" suffix;
                ' other types use the name as typed.
                If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
                    sqlQuery = "SELECT * FROM [" + subTableName.Text + "$]"
                Else
                    sqlQuery = "SELECT * FROM " + subTableName.Text
                End If

                .CommandText = sqlQuery
                ' The query returns full rows, but only the reader's schema is used below, so no
                ' row data is read.
                dr = .ExecuteReader()
            End With

            fName = ""

            ' The list is cleared only after the query succeeds. If the query fails, the previous
            ' items stay in the dropdown.
            mainLinkName.Items.Clear()
            ' Each result column adds one item, in column order; a table with zero columns leaves
            ' the list empty.
            For i = 0 To dr.FieldCount - 1
                fName = dr.GetName(i)
                mainLinkName.Items.Add(fName)
            Next i

            dr.Close()
            cn.Close()

        Catch ex As Exception

        Finally
            ' Errors are swallowed silently. Closing a connection that is already closed does no
            ' harm, so this is safe after the explicit close above.
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try
    End Sub

	''' <summary>
	''' Rebuilds the separator field list each time the dropdown opens.
	''' </summary>
	Private Sub MarkFld_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MarkFld.DropDown
        getMarkFld()
	End Sub
	
	
	''' <summary>
	''' Asks for confirmation only when the box is currently unchecked. OK checks it and Cancel
	''' leaves it unchecked, while a box that is already checked is left to the control itself.
	''' </summary>
	Private Sub mailDelete_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs)
		If MailDelete.CheckState = System.Windows.Forms.CheckState.Unchecked Then
			'メール削除確認
			If MessageBox.Show("削除設定にチェックすると受信後、電子メールが削除されます。" &  vbCr & "削除設定を行いますが、テストで正常に読み込めることを確認しましたか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK Then
				MailDelete.CheckState = System.Windows.Forms.CheckState.Checked
			Else
				MailDelete.CheckState = System.Windows.Forms.CheckState.Unchecked
			End If
		End If
	End Sub
	
	''' <summary>
	''' Turns the displayed separator label into the code stored in MarkType: 1 to 5 for half-width
	''' marks, 11 to 15 for the full-width versions, and 21 for the lenticular bracket. A label not
	''' listed here leaves MarkType unchanged.
	''' </summary>
	Private Sub MarkList_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MarkList.SelectedIndexChanged
		If MarkList.Text = ": (半角ｺﾛﾝ)" Then
			MarkType.Text = CStr(1)
		ElseIf MarkList.Text = "; (半角ｾﾐｺﾛﾝ)" Then 
			MarkType.Text = CStr(2)
		ElseIf MarkList.Text = "= (半角ｲｺｰﾙ)" Then 
			MarkType.Text = CStr(3)
		ElseIf MarkList.Text = "- (半角ﾊｲﾌﾝ)" Then 
			MarkType.Text = CStr(4)
		ElseIf MarkList.Text = "] (半角ｽｸｴｱﾌﾞﾗｹｯﾄ)" Then 
			MarkType.Text = CStr(5)
		ElseIf MarkList.Text = "： (全角ｺﾛﾝ)" Then 
			MarkType.Text = CStr(11)
		ElseIf MarkList.Text = "； (全角ｾﾐｺﾛﾝ)" Then 
			MarkType.Text = CStr(12)
		ElseIf MarkList.Text = "＝ (全角ｲｺｰﾙ)" Then 
			MarkType.Text = CStr(13)
		ElseIf MarkList.Text = "－ (全角ﾊｲﾌﾝ)" Then 
			MarkType.Text = CStr(14)
		ElseIf MarkList.Text = "］ (全角ｽｸｴｱﾌﾞﾗｹｯﾄ)" Then 
			MarkType.Text = CStr(15)
		ElseIf MarkList.Text = "】 (ｽﾐﾂｷｶｯｺ)" Then 
			MarkType.Text = CStr(21)
		End If
	End Sub
	
    Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' setRegistForm runs first, and the fields are then cleared only if the active form carries
    ''' this dialog's caption.
    ''' </summary>
    Private Sub DatabaseType_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DatabaseType.SelectedIndexChanged
        'ファイルタイプのコンボボックスを選択するときに以下の処理を呼んでいる
        setRegistForm()
        Try
            ' ActiveForm is Nothing when no form of the application has focus. Reading .Text then
            ' throws, and the empty Catch ends the handler with nothing cleared.
            Dim ff As Form = Form.ActiveForm
            If ff.Text = "受信メール設定" Then
                Select Case dbFileType.Text
                    ' Types 0, 1, 10 and 11 are checked against the file name, and all other types
                    ' against the server name. dbTypeChangeClear runs only when that field already
                    ' holds text, so a fresh form is not cleared.
                    Case CStr(0), CStr(1), CStr(10), CStr(11)
                        If Not String.IsNullOrEmpty(defFileName.Text) Then
                            'ファイル名がある場合、クリア処理を実行する
                            dbTypeChangeClear()
                        End If
                    Case Else
                        If Not String.IsNullOrEmpty(defServerName.Text) Then
                            'サーバー名がある場合、クリア処理を実行する
                            dbTypeChangeClear()
                        End If
                End Select
            End If
        Catch ex As Exception

        End Try

    End Sub

End Class
