' Checks that the registration form's required inputs are filled in, and fills the table-name
' combo box from whichever database type the user picked. TextCheck goes through the fields that
' apply to the current receive mode, database type, receive method and sub-table checkboxes. It
' counts the blanks, remembers the last blank control, shows one message and focuses that control,
' then returns 0 when nothing is missing and 1 otherwise. Opening the table drop-down clears the
' field-name boxes that depend on the table, then calls one of five lookup routines chosen by
' dbFileType. Each lookup builds its connection from setDefConnectionString, replaces the combo
' items with the table names it reads, and closes the connection in Finally.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb

Partial Friend Class FRegist
    Inherits System.Windows.Forms.Form

    '入力項目チェック処理
    Private Function TextCheck() As Short

        ' Each failing check overwrites NotDataBox and strErrorMsg, so only the last blank field
        ' in code order is named and focused. For example, if SettingName and POP3Server are both
        ' blank, the message names the POP3 server. It is typed Object, so the later .name and
        ' .Focus calls are late-bound under Option Strict Off.
        Dim NotDataBox As Object
        Dim strErrorMsg As String
        Dim CheckFlag As Boolean
        Dim PortLen As String
        Dim i As Byte

        NotDataBox = Nothing
        PortLen = ""
        i = 0
        ' NotDataCnt is not a local of this method, so it is reset here on every call; without
        ' this, blanks counted by an earlier call would make a later valid form still fail.
        NotDataCnt = 0
        strErrorMsg = ""

        Try
            '設定名
            If Trim(SettingName.Text) = "" Then
                NotDataBox = SettingName
                strErrorMsg = "設定名"
                NotDataCnt = NotDataCnt + 1
            End If

            '件名
            If Option3.Checked = True Or Option4.Checked = True Then
                ' The subject is required only when Option3 or Option4 is chosen; with Option5
                ' alone it may stay empty.
                If Trim(subject.Text) = "" Then
                    NotDataBox = subject
                    strErrorMsg = "件名（Subject）"
                    NotDataCnt = NotDataCnt + 1
                End If
            End If

            '取り込み形式別 項目の入力チェック
            Select Case ReceiveMode.Text
                '固定長／CSV
                Case "1"
                    '区切り記号
                    If Trim(MarkList.Text) = "" Then
                        ' Receive mode "1" requires a delimiter; mode "3" requires a body output
                        ' field; any mode not listed adds no checks.
                        NotDataBox = MarkList
                        strErrorMsg = "区切り記号"
                        NotDataCnt = NotDataCnt + 1
                    End If
                    CheckFlag = True

                    'データベースタグ
                Case "2"
                    '定義ファイル名
                    If Trim(ExcelFileName.Text) = "" Then
                        ' The emptiness test is on ExcelFileName, but the control recorded and
                        ' focused is subCsvEdit, which falls under the "select" wording of the
                        ' message below.
                        NotDataBox = subCsvEdit
                        strErrorMsg = "データベースタグ:定義ファイル名"
                        NotDataCnt = NotDataCnt + 1
                    End If
                    CheckFlag = False

                    'XML形式
                Case "3"
                    '本文出力フィールド名
                    If Trim(MessageFld.Text) = "" Then
                        NotDataBox = MessageFld
                        strErrorMsg = "本文出力フィールド名"
                        NotDataCnt = NotDataCnt + 1
                    End If

                    '電子メール照合用
                Case "4"
                    '照合方法
                    If Trim(CollateTypeList.Text) = "" Then
                        ' Mode "4" needs all three collate settings; when several are blank,
                        ' MarkFld is reported because it is checked last.
                        NotDataBox = CollateTypeList
                        strErrorMsg = "照合方法"
                        NotDataCnt = NotDataCnt + 1
                    End If
                    '照合対象フィールド名
                    If Trim(CollateFld.Text) = "" Then
                        NotDataBox = CollateFld
                        strErrorMsg = "照合対象フィールド名"
                        NotDataCnt = NotDataCnt + 1
                    End If
                    '照合結果反映フィールド名
                    If Trim(MarkFld.Text) = "" Then
                        NotDataBox = MarkFld
                        strErrorMsg = "照合結果反映フィールド名"
                        NotDataCnt = NotDataCnt + 1
                    End If
            End Select

            '登録先ファイルの選択
            If Trim(dbFileType.Text) = "" Then
                ' A blank database type is counted here, and the Select Case below then matches
                ' nothing, so no server or file checks are added for it.
                NotDataBox = dbFileType
                strErrorMsg = "データベースの種類"
                NotDataCnt = NotDataCnt + 1
            End If
            Select Case dbFileType.Text
                ' File-based types need both a table and a file; defFileName is checked second, so
                ' it is the one reported when both are blank.
                Case "0", "1", "10", "11"
                    If Trim(defTableName.Text) = "" Then
                        NotDataBox = defTableName
                        strErrorMsg = "テーブル名"
                        NotDataCnt = NotDataCnt + 1
                    End If
                    If Trim(defFileName.Text) = "" Then
                        NotDataBox = defFileName
                        strErrorMsg = "データベースファイル名"
                        NotDataCnt = NotDataCnt + 1
                    End If
                Case "20", "21"
                    ' Types "20" and "21" need a server and a database name, while "30", "40" and
                    ' "50" need only defServerName, labelled as a server name or a data source
                    ' name.
                    If Trim(defServerName.Text) = "" Then
                        NotDataBox = defServerName
                        strErrorMsg = "サーバー名"
                        NotDataCnt = NotDataCnt + 1
                    End If
                    If Trim(defDatabaseName.Text) = "" Then
                        NotDataBox = defDatabaseName
                        strErrorMsg = "データベース名"
                        NotDataCnt = NotDataCnt + 1
                    End If
                Case "30"
                    If Trim(defServerName.Text) = "" Then
                        NotDataBox = defServerName
                        strErrorMsg = "サーバー名"
                        NotDataCnt = NotDataCnt + 1
                    End If
                Case "40"
                    If Trim(defServerName.Text) = "" Then
                        NotDataBox = defServerName
                        strErrorMsg = "データソース名"
                        NotDataCnt = NotDataCnt + 1
                    End If
                Case "50"
                    If Trim(defServerName.Text) = "" Then
                        NotDataBox = defServerName
                        strErrorMsg = "データソース名"
                        NotDataCnt = NotDataCnt + 1
                    End If
            End Select

            'Content-Typeが無い場合の文字コード
            If ContentTypeCheck.CheckState = System.Windows.Forms.CheckState.Checked Then
                If Trim(Charset.Text) = "" Then
                    NotDataBox = Charset
                    strErrorMsg = "Content-Typeが無い場合の文字コード"
                    NotDataCnt = NotDataCnt + 1
                End If
            End If

            'Subjectの認識方法
            If Option3.Checked = False And Option4.Checked = False And Option5.Checked = False Then
                ' None of the three Subject options is selected, so Option3 stands in for the
                ' whole group as the control to focus.
                NotDataBox = Option3
                strErrorMsg = "Subjectの認識方法"
                NotDataCnt = NotDataCnt + 1
            End If

            '変換フォルダ
            If CDbl(RcvMethod.Text) = 0 Then
                'POP3ポート番号
                If Trim(POP3Port.Text) = "" Then
                    ' These POP3 checks run only when RcvMethod parses to 0. They run in the order
                    ' port, password, account, server, so a blank server outranks the others in
                    ' the message.
                    NotDataBox = POP3Port
                    strErrorMsg = "POP3ポート番号"
                    NotDataCnt = NotDataCnt + 1
                Else
                    i = i + 1
                End If

                'パスワード
                If Trim(POP3PassWord.Text) = "" Then
                    NotDataBox = POP3PassWord
                    strErrorMsg = "パスワード"
                    NotDataCnt = NotDataCnt + 1
                End If

                'アカウント
                If Trim(POP3Account.Text) = "" Then
                    NotDataBox = POP3Account
                    strErrorMsg = "アカウント"
                    NotDataCnt = NotDataCnt + 1
                End If

                'POP3サーバー名
                If Trim(POP3Server.Text) = "" Then
                    NotDataBox = POP3Server
                    strErrorMsg = "POP3サーバー名"
                    NotDataCnt = NotDataCnt + 1
                End If
            Else
                ' Any non-zero receive method needs only the convert folder.
                If Trim(FileFolder.Text) = "" Then
                    NotDataBox = FileFolder
                    strErrorMsg = "コンバートフォルダ"
                    NotDataCnt = NotDataCnt + 1
                End If
            End If

            'サブテーブルの設定
            If subTableFlag.CheckState = System.Windows.Forms.CheckState.Checked Then
                ' Sub-table 1 fields are required only when its checkbox is checked. Both
                ' link-name boxes share one label, so the message does not say which side is
                ' blank.
                If Trim(mainLinkName.Text) = "" Then
                    NotDataBox = mainLinkName
                    strErrorMsg = "サブテーブル1テーブル間リンク設定"
                    NotDataCnt = NotDataCnt + 1
                End If
                If Trim(subLinkName.Text) = "" Then
                    NotDataBox = subLinkName
                    strErrorMsg = "サブテーブル1テーブル間リンク設定"
                    NotDataCnt = NotDataCnt + 1
                End If
                If Trim(subTableName.Text) = "" Then
                    NotDataBox = subTableName
                    strErrorMsg = "サブテーブル1テーブル名"
                    NotDataCnt = NotDataCnt + 1
                End If
                If Trim(subExcelFileName.Text) = "" Then
                    NotDataBox = subExcelFileName
                    strErrorMsg = "サブテーブル1定義ファイル名"
                    NotDataCnt = NotDataCnt + 1
                End If
            End If
            ' Sub-table 2 is checked on its own, whether or not sub-table 1 is enabled.
            If subTableFlag2.CheckState = System.Windows.Forms.CheckState.Checked Then
                If Trim(subTable1LinkName.Text) = "" Then
                    NotDataBox = subTable1LinkName
                    strErrorMsg = "サブテーブル2テーブル間リンク設定"
                    NotDataCnt = NotDataCnt + 1
                End If
                If Trim(subTable2LinkName.Text) = "" Then
                    NotDataBox = subTable2LinkName
                    strErrorMsg = "サブテーブル2テーブル間リンク設定"
                    NotDataCnt = NotDataCnt + 1
                End If
                If Trim(subTableName2.Text) = "" Then
                    NotDataBox = subTableName2
                    strErrorMsg = "サブテーブル2テーブル名"
                    NotDataCnt = NotDataCnt + 1
                End If
                If Trim(subExcelFileName2.Text) = "" Then
                    NotDataBox = subExcelFileName2
                    strErrorMsg = "サブテーブル2定義ファイル名"
                    NotDataCnt = NotDataCnt + 1
                End If
            End If

            '未入力項目がある場合の処理
            If NotDataCnt > 0 Then
                ' The wording follows the control's Name: the first list asks to enter, the second
                ' asks to select, and anything else, such as POP3Server, FileFolder or Charset,
                ' gets the combined "enter (select)" text.
                Select Case NotDataBox.name
                    Case "SettingName", "subject", "defFileName", "defServerName", "defDatabaseName", "defServerName", "POP3Port", "strPop3Password", "Email", "server"
                        MessageBox.Show("「" & strErrorMsg & "」を入力してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Case "MarkList", "subCsvEdit", "MessageFld", "CollateTypeList", "CollateFld", "MarkFld", "dbFileType", "defTableName", "Option3", "mainLinkName", "subLinkName", "subTableName", "subExcelFileName", "subTable1LinkName", "subTable2LinkName", "subTableName2", "subExcelFileName2"
                        MessageBox.Show("「" & strErrorMsg & "」を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Case Else
                        MessageBox.Show("「" & strErrorMsg & "」を入力(選択)してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Select
                'ポイント設定
                NotDataBox.Focus()
                ' A return of 1 tells the caller that registration must not go ahead; 0 means
                ' every applicable field is filled.
                TextCheck = 1
            Else
                TextCheck = 0
            End If
        Catch ex As Exception
            ' Any exception here, for example CDbl failing on non-numeric RcvMethod text, also
            ' returns 1 but shows no message and moves no focus.
            TextCheck = 1
        End Try

    End Function

    ''' <summary>
    ''' Field names chosen from the previous table no longer apply, so the collate and mark fields
    ''' are cleared; unlike clearTableText, MessageFld is left as it is.
    ''' </summary>
    Private Sub defTableName_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles defTableName.SelectedIndexChanged
        '照合対象フィールドをクリア
        CollateFld.Text = ""
        '照合結果反映フィールドをクリア
        MarkFld.Text = ""
    End Sub

    'テーブル名コンボボックスのドロップダウン時の処理
    Private Sub defTableName_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles defTableName.DropDown

        ' Types "0", "1", "20" and "21" share the OLE DB schema lookup, "10" and "11" use the
        ' Excel lookup, and "30", "40" and "50" each run their own query. Any other value does
        ' nothing, and the list keeps its old items.
        Select Case dbFileType.Text
            Case "0", "1"
                If Len(Trim(defFileName.Text)) > 0 Then
                    ' The field boxes are cleared before the lookup, so they are emptied even if
                    ' the lookup then fails.
                    clearTableText()
                    getTableName(defTableName)
                Else
                    MessageBox.Show("データファイル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            Case "10", "11"
                If Len(Trim(defFileName.Text)) > 0 Then
                    clearTableText()
                    getTableNameEXL(defTableName)
                Else
                    MessageBox.Show("データファイル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            'ＳＱＬ　テーブルリスト表示
            Case "20", "21"
                If Len(Trim(defServerName.Text)) > 0 Then
                    clearTableText()
                    getTableName(defTableName)
                Else
                    MessageBox.Show("サーバー名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            Case "30"
                If Len(Trim(defServerName.Text)) > 0 Then
                    clearTableText()
                    getTableNameORA(defTableName)
                Else
                    MessageBox.Show("サーバー名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Case "40"
                If Len(Trim(defServerName.Text)) > 0 Then
                    clearTableText()
                    getTableNameMySQL(defTableName)
                Else
                    MessageBox.Show("サーバー名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Case "50"
                If Len(Trim(defServerName.Text)) > 0 Then
                    clearTableText()
                    getTableNamePostgre(defTableName)
                Else
                    MessageBox.Show("サーバー名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Clears the three field-name boxes that depend on the selected table; any exception is
    ''' swallowed, so the caller continues regardless.
    ''' </summary>
    Private Sub clearTableText()
        Try
            With Me
                .MessageFld.Text = ""       '本文出力フィールド名
                .CollateFld.Text = ""       '照合対象フィールド名
                .MarkFld.Text = ""          '照合結果反映フィールド名
            End With
        Catch ex As Exception
        End Try

    End Sub

    'テーブル名一覧取得関数
    Private Sub getTableName(ByVal TargetComboBox As ComboBox)
        Dim myConnection As OleDbConnection
        Dim mySchema As DataTable
        Dim myRow As DataRow
        myConnection = New OleDbConnection

        Try

            ' The connection string is built from the form's current settings, so the file or
            ' server must be chosen first, as the drop-down handler enforces.
            myConnection.ConnectionString = setDefConnectionString()
            myConnection.Open()
            ' The restriction array filters only on TABLE_TYPE = "TABLE", which leaves out views
            ' and system tables. Column 2 of the Tables schema rowset is TABLE_NAME.
            mySchema = myConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New [Object]() {Nothing, Nothing, Nothing, "TABLE"})
            ' The schema is a disconnected DataTable, so the connection can close at once; the
            ' second Close in Finally is harmless on a closed connection.
            myConnection.Close()

            ' The list is cleared only after the schema read succeeds, so a failed lookup leaves
            ' the previous items in place.
            TargetComboBox.Items.Clear()

            For Each myRow In mySchema.Rows
                TargetComboBox.Items.Add(myRow.Item(2))
            Next myRow

        Catch ex As Exception
            MessageBox.Show("テーブル名一覧取得時にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not myConnection Is Nothing Then
                myConnection.Close()
            End If
        End Try
    End Sub

    Private Sub getTableNameEXL(ByVal TargetComboBox As ComboBox)
        Dim myExcelConnection As OleDbConnection
        Dim myExcelSchema As DataTable
        Dim myRow As DataRow
        myExcelConnection = New OleDbConnection
        Dim place As Integer
        Dim objString As String

        Try

            myExcelConnection.ConnectionString = setDefConnectionString()
            myExcelConnection.Open()
            ' This uses the same table-type restriction as getTableName, but the names are trimmed
            ' below before they are listed.
            myExcelSchema = myExcelConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New [Object]() {Nothing, Nothing, Nothing, "TABLE"})
            myExcelConnection.Close()

            TargetComboBox.Items.Clear()

            For Each myRow In myExcelSchema.Rows
                ' Excel sheet names come back with a trailing "$", so "Sheet1$" becomes "Sheet1".
                ' A name with no "$", such as a defined name, is not a sheet and is not listed.
                place = myRow.Item(2).IndexOf("$"c)
                ' IndexOf finds the first "$", so a name containing several keeps only the text
                ' before the first one: "A$B$" becomes "A".
                If place >= 0 Then
                    objString = myRow.Item(2).Substring(0, place)
                    TargetComboBox.Items.Add(objString)
                End If
            Next myRow

        Catch ex As Exception
            MessageBox.Show("テーブル名一覧取得時にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not myExcelConnection Is Nothing Then
                myExcelConnection.Close()
            End If
        End Try
    End Sub

    Private Sub getTableNameORA(ByVal TargetComboBox As ComboBox)
        Dim myConnection As OleDbConnection
        Dim sqlcmd As OleDbCommand
        Dim sqlreader As OleDbDataReader

        myConnection = New OleDbConnection

        Try

            myConnection.ConnectionString = setDefConnectionString()
            myConnection.Open()

            sqlcmd = New OleDbCommand
            sqlcmd.Connection = myConnection
            ' USER_TABLES lists only the tables owned by the connecting user, so tables in other
            ' schemas do not appear.
            sqlcmd.CommandText = "SELECT TABLE_NAME FROM USER_TABLES"

            'クエリを実行し、結果をDataReaderに払い出す
            sqlreader = sqlcmd.ExecuteReader()

            '一覧をクリア
            TargetComboBox.Items.Clear()

            While sqlreader.Read
                ' The column is read by name, which matches the single column selected above.
                TargetComboBox.Items.Add(sqlreader.Item("TABLE_NAME").ToString())
            End While

            '後始末
            sqlreader.Close()
        Catch ex As Exception
            MessageBox.Show("テーブル名一覧取得時にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not myConnection Is Nothing Then
                myConnection.Close()
            End If
        End Try
    End Sub

    Private Sub getTableNameMySQL(ByVal TargetComboBox As ComboBox)
        Dim myConnection As Odbc.OdbcConnection
        Dim sqlcmd As Odbc.OdbcCommand
        Dim sqlreader As Odbc.OdbcDataReader

        ' This uses ODBC rather than OLE DB, so the connection string from setDefConnectionString
        ' must suit an ODBC driver for this type.
        myConnection = New Odbc.OdbcConnection

        Try

            myConnection.ConnectionString = setDefConnectionString()
            myConnection.Open()

            sqlcmd = New Odbc.OdbcCommand
            sqlcmd.Connection = myConnection
            ' The single column returned by "show tables" is named after the database, so the
            ' value is read by ordinal 0 instead of by name.
            sqlcmd.CommandText = "show tables"

            'クエリを実行し、結果をDataReaderに払い出す
            sqlreader = sqlcmd.ExecuteReader()

            '一覧をクリア
            TargetComboBox.Items.Clear()

            While sqlreader.Read
                TargetComboBox.Items.Add(sqlreader.Item(0).ToString())
            End While

            '後始末
            sqlreader.Close()
        Catch ex As Exception
            MessageBox.Show("テーブル名一覧取得時にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not myConnection Is Nothing Then
                myConnection.Close()
            End If
        End Try
    End Sub

    Private Sub getTableNamePostgre(ByVal TargetComboBox As ComboBox)
        Dim myConnection As Odbc.OdbcConnection
        Dim sqlcmd As Odbc.OdbcCommand
        Dim sqlreader As Odbc.OdbcDataReader

        myConnection = New Odbc.OdbcConnection

        Try

            myConnection.ConnectionString = setDefConnectionString()
            myConnection.Open()

            sqlcmd = New Odbc.OdbcCommand
            sqlcmd.Connection = myConnection
            ' Names starting with "pg" and anything in information_schema are excluded, and the
            ' rest are sorted by name. A user table whose name starts with "pg" is therefore also
            ' left out.
            sqlcmd.CommandText = "select tablename from pg_tables where not tablename like 'pg%' and not schemaname = 'information_schema' order by tablename;"

            'クエリを実行し、結果をDataReaderに払い出す
            sqlreader = sqlcmd.ExecuteReader()

            '一覧をクリア
            TargetComboBox.Items.Clear()

            While sqlreader.Read
                ' Column 0 is tablename, the only selected column. Table names from different
                ' schemas are listed without a schema prefix.
                TargetComboBox.Items.Add(sqlreader.Item(0).ToString())
            End While

            '後始末
            sqlreader.Close()
        Catch ex As Exception
            MessageBox.Show("テーブル名一覧取得時にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not myConnection Is Nothing Then
                myConnection.Close()
            End If
        End Try
    End Sub
End Class
