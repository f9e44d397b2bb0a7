' Builds a connection string from the form's type code, file, server and credential fields, then
' opens that source to fill the field drop-down lists with column names; it also checks collation
' choices and whether a setting name is already taken. setDefConnectionString is the shared first
' step: each list-filling routine and the auto-increment check call it, pick ODBC or OLE DB by the
' same type code, run SELECT * on the chosen table and read only the reader's column schema. Two
' selection handlers keep the mark field and the collation field consistent with the collation
' type, which is stored as text in CollateType. Connection-rule lists come from a separate rules
' database and are written into the ConnectList form's ListView.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Data.Odbc
Partial Friend Class FRegist
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Its check state is changed by NewMsgOnly_MouseDown only after the user confirms.
    ''' </summary>
    Public WithEvents NewMsgOnly As System.Windows.Forms.CheckBox

    '接続文字列
    Private Function setDefConnectionString() As String

        ' Starts empty, so a type code that matches no Case gives an empty connection string.
        Dim tmpDefConnectionString As String = ""

        ' The type code is compared as text, so "0" matches but "00" or " 0" matches nothing.
        Select Case dbFileType.Text
            Case "0"
                'MDB(97Later)
                tmpDefConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Trim(defFileName.Text) & ";Jet OLEDB:Database Password=" & dbPasswd.Text & ";"

            Case "1"
                'MDB(2007Later)
                tmpDefConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Trim(defFileName.Text) & ";Jet OLEDB:Database Password=" & dbPasswd.Text & ";"

            ' Spreadsheet sources pass Extended Properties and no password; the callers address
            ' the sheet by wrapping the table name as [name$].
            Case "10"
                'EXCEL(97Later)
                tmpDefConnectionString = "Provider=" & "Microsoft.Jet.OLEDB.4.0" & ";Data Source=" & Trim(defFileName.Text) & ";Extended Properties=Excel 8.0;"

            ' HDR=YES treats the first sheet row as column names, which is what the list fillers
            ' later read through GetName.
            Case "11"
                'EXCEL(2007Later)
                tmpDefConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0" & ";Data Source=" & Trim(defFileName.Text) & ";Extended Properties=""Excel 12.0;HDR=YES"";"

            ' With integrated security the string carries no user ID or password, so dbUserID and
            ' dbPasswd are ignored for this code.
            Case "20" 'SQL Server
                tmpDefConnectionString = "Provider=" & "SQLOLEDB" & _
                ";Server=" & Trim(defServerName.Text) & _
                ";Database=" & Trim(defDatabaseName.Text) & _
                ";Persist Security Info=FALSE;Integrated Security=SSPI" '統合セキュリティ使う場合
                'ユーザID使わない場合はパスワードがいらないっぽい
            Case "21" 'SQL Server
                ' Same server and database fields as code 20, but signed in with the user ID and
                ' password typed on the form.
                tmpDefConnectionString = "PROVIDER=" & "SQLOLEDB" & _
                ";Data Source=" & Trim(defServerName.Text) & _
                ";Initial catalog=" & Trim(defDatabaseName.Text) & ";User ID=" & dbUserID.Text & _
                ";Password=" & dbPasswd.Text & ";"

            ' Values are wrapped in single quotes, and unlike the other cases the server name is
            ' not trimmed.
            Case "30"
                'ORACLE
                tmpDefConnectionString = "Provider=" & "OraOLEDB.Oracle" & _
                ";Data Source='" & defServerName.Text & "';User ID='" & dbUserID.Text & "';Password='" & dbPasswd.Text & "'"

            ' Codes 40 and 50 build the same DSN-based string; the callers open both of these
            ' codes with the ODBC classes instead of OLE DB.
            Case "40" 'MySQL
                tmpDefConnectionString = "Provider=" & "MSDASQL;DSN=" & Trim(defServerName.Text) & _
                ";UID=" & dbUserID.Text & ";PWD=" & dbPasswd.Text & ";"
            Case "50" 'MySQL5
                tmpDefConnectionString = "Provider=" & "MSDASQL;DSN=" & Trim(defServerName.Text) & _
                ";UID=" & dbUserID.Text & ";PWD=" & dbPasswd.Text & ";"

        End Select

        setDefConnectionString = tmpDefConnectionString

    End Function

    '添付ファイル保存フィールドのリストボックス更新
    Private Sub getAttachSaveFld(ByVal TargetNo As Short)

        Dim cn As System.Data.Common.DbConnection = Nothing

        Dim rd As System.Data.Common.DbDataReader
        Dim cmd As System.Data.Common.DbCommand
        ' The string is rebuilt from the current form contents on every call, so edits to the
        ' type, file or table fields take effect on the next refresh.
        Dim CS As String = setDefConnectionString()
        ' Only codes 40 and 50 use ODBC; every other code, including one no Case matched, goes
        ' through OLE DB.
        If dbFileType.Text = "40" Or dbFileType.Text = "50" Then
            cn = New System.Data.Odbc.OdbcConnection(CS)
            cmd = New System.Data.Odbc.OdbcCommand

        Else
            cn = New OleDbConnection(CS)
            cmd = New OleDbCommand
        End If

        Try

            Dim i As Short
            Dim tmpStr As String
            Dim tmpSelectSQL As String
            Dim tmpFieldTypeStr As String

            cmd.Connection = cn
            cn.Open()

            '参照元テーブル名
            If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
                'EXCEL
                tmpSelectSQL = "SELECT * FROM [" & defTableName.Text & "$]"
            Else
                ' Other sources use the table name exactly as typed, with no brackets or quoting
                ' added.
                tmpSelectSQL = "SELECT * FROM " & defTableName.Text
            End If

            'テーブルのフィールド名を取得する
            cmd.CommandText = tmpSelectSQL
            'SQL文実行
            rd = cmd.ExecuteReader

            '参照先テーブルのフィールドを参照元フィールドに追加
            tmpStr = ""

            '参照元フィールドをクリア
            MessageFld.Items.Clear()
            ' All five attachment lists and MessageFld are cleared, but only the list chosen by
            ' TargetNo is refilled, so the other lists are left empty after the call.
            AttachSaveField1.Items.Clear()
            AttachSaveField2.Items.Clear()
            AttachSaveField3.Items.Clear()
            AttachSaveField4.Items.Clear()
            AttachSaveField5.Items.Clear()

            ' Only the reader's schema is used and no row is read, so an empty table still yields
            ' its column names.
            For i = 0 To rd.FieldCount - 1 'インデックスを0からに修正（回数は同じ）
                tmpFieldTypeStr = rd.GetFieldType(i).FullName.ToString
                ' Only text columns are offered: for columns ID (Int32), Subject (String) and Body
                ' (String), the loop adds Subject and Body.
                If tmpFieldTypeStr = "System.String" Then

                    tmpStr = rd.GetName(i) '(i - 1)をiに修正
                    ' A TargetNo outside 1 to 5 adds nothing to any list.
                    Select Case TargetNo
                        Case 1
                            AttachSaveField1.Items.Add(tmpStr)
                        Case 2
                            AttachSaveField2.Items.Add(tmpStr)
                        Case 3
                            AttachSaveField3.Items.Add(tmpStr)
                        Case 4
                            AttachSaveField4.Items.Add(tmpStr)
                        Case 5
                            AttachSaveField5.Items.Add(tmpStr)
                    End Select

                End If

            Next

            rd.Close()
            cn.Close()

        Catch ex As Exception

        Finally
            ' An exception ends the work without a message; lists keep whatever was added before
            ' it, and the connection is closed on every path.
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try

    End Sub

    '参照元フィルドを設定
    Private Sub getMessageFld()
        Dim cn As System.Data.Common.DbConnection = Nothing

        Dim rd As System.Data.Common.DbDataReader
        Dim cmd As System.Data.Common.DbCommand
        Dim CS As String = setDefConnectionString()

        If dbFileType.Text = "40" Or dbFileType.Text = "50" Then
            cn = New System.Data.Odbc.OdbcConnection(CS)
            cmd = New System.Data.Odbc.OdbcCommand
        Else
            cn = New OleDbConnection(CS)
            cmd = New OleDbCommand
        End If


        Try


            Dim i As Short
            Dim tmpStr As String
            Dim tmpSelectSQL As String
            Dim tmpFieldTypeStr As String

            cmd.Connection = cn
            cn.Open()

            '参照元テーブル名
            If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
                'EXCEL
                tmpSelectSQL = "SELECT * FROM [" & defTableName.Text & "$]"
            Else
                tmpSelectSQL = "SELECT * FROM " & defTableName.Text
            End If

            'テーブルのフィールド名を取得する
            cmd.CommandText = tmpSelectSQL
            'SQL文実行
            rd = cmd.ExecuteReader

            '参照先テーブルのフィールドを参照元フィールドに追加
            tmpStr = ""

            '参照元フィールドをクリア
            MessageFld.Items.Clear()
            ' Uses the same text-column filter as getAttachSaveFld and fills only MessageFld.
            For i = 0 To rd.FieldCount - 1 'インデックスを0からに修正（回数は同じ）
                tmpFieldTypeStr = rd.GetFieldType(i).FullName.ToString
                If tmpFieldTypeStr = "System.String" Then
                    tmpStr = rd.GetName(i) '(i - 1)をiに修正
                    MessageFld.Items.Add(tmpStr)
                End If
            Next

            rd.Close()
            cn.Close()

        Catch ex As Exception

        Finally
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try

    End Sub

    '参照元フィルドを設定
    Private Sub getCollateFld()
        Dim cn As System.Data.Common.DbConnection = Nothing


        Dim rd As System.Data.Common.DbDataReader
        Dim cmd As System.Data.Common.DbCommand
        Dim CS As String = setDefConnectionString()

        If dbFileType.Text = "40" Or dbFileType.Text = "50" Then
            cn = New System.Data.Odbc.OdbcConnection(CS)
            cmd = New System.Data.Odbc.OdbcCommand
        Else
            cn = New OleDbConnection(CS)
            cmd = New OleDbCommand
        End If

        Try

            Dim i As Short
            Dim tmpStr As String
            Dim tmpSelectSQL As String

            cmd.Connection = cn
            cn.Open()

            '参照元テーブル名
            If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
                'EXCEL
                tmpSelectSQL = "SELECT * FROM [" & defTableName.Text & "$]"
            Else
                tmpSelectSQL = "SELECT * FROM " & defTableName.Text
            End If

            'テーブルのフィールド名を取得する
            cmd.CommandText = tmpSelectSQL
            'SQL文実行
            rd = cmd.ExecuteReader

            '参照先テーブルのフィールドを参照元フィールドに追加
            tmpStr = ""

            '参照元フィールドをクリア
            CollateFld.Items.Clear()
            ' Every column is listed whatever its type, unlike the message and attachment lists.
            For i = 0 To rd.FieldCount - 1 'インデックスを0からに修正（回数は同じ）

                tmpStr = rd.GetName(i) '(i - 1)をiに修正
                CollateFld.Items.Add(tmpStr)

            Next

            rd.Close()
            cn.Close()

        Catch ex As Exception

        Finally
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try

    End Sub

    '参照元マーク欄を設定
    Private Sub getMarkFld()
        Dim cn As System.Data.Common.DbConnection = Nothing


        Dim rd As System.Data.Common.DbDataReader
        Dim cmd As System.Data.Common.DbCommand
        Dim CS As String = setDefConnectionString()

        If dbFileType.Text = "40" Or dbFileType.Text = "50" Then
            cn = New System.Data.Odbc.OdbcConnection(CS)
            cmd = New System.Data.Odbc.OdbcCommand
        Else
            cn = New OleDbConnection(CS)
            cmd = New OleDbCommand
        End If

        Try

            Dim i As Short

            Dim tmpStr As String
            Dim tmpSelectSQL As String

            cmd.Connection = cn
            cn.Open()

            '参照元テーブル名
            If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
                'EXCEL
                tmpSelectSQL = "SELECT * FROM [" & defTableName.Text & "$]"
            Else
                tmpSelectSQL = "SELECT * FROM " & defTableName.Text
            End If

            'テーブルのフィールド名を取得する
            cmd.CommandText = tmpSelectSQL
            'SQL文実行
            rd = cmd.ExecuteReader

            '参照先テーブルのフィールドを参照元フィールドに追加
            tmpStr = ""

            '参照元フィールドをクリア
            MarkFld.Items.Clear()
            ' Like the collation list, every column is offered, so the same name can appear in
            ' both lists and the selection handlers must compare them.
            For i = 0 To rd.FieldCount - 1 'インデックスを0からに修正（回数は同じ）
                tmpStr = rd.GetName(i) '(i - 1)をiに修正
                MarkFld.Items.Add(tmpStr)
            Next

            rd.Close()
            cn.Close()

        Catch ex As Exception

        Finally
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try


    End Sub

    'MySQL自動インクリメント型チェック
    Private Sub mysqlAiCheck()


        ' Uses the ADODB classes rather than the DbConnection classes used by the list fillers.
        Dim cnMySQLchk As ADODB.Connection = New ADODB.Connection
        Dim rstMysqlChk As ADODB.Recordset = New ADODB.Recordset


        Dim tmpSQL As String 'SQL作業用

        Dim tmpTABLE_NAME As String

        tmpTABLE_NAME = ""

        'SQL文、自動インクリメント型カラム検索
        '存在する場合は、Count('AUTO_INCREMENT')の値は1以上となる。
        '存在しない場合は、0となる。


        If Me.subTableFlag.CheckState = System.Windows.Forms.CheckState.Unchecked Then

            '主テーブルの場合:

            tmpSQL = "SHOW COLUMNS FROM " & defTableName.Text & " WHERE Extra LIKE '%auto_increment%'"
            ' Main table when subTableFlag is unchecked, first sub-table when only subTableFlag is
            ' checked, otherwise the second sub-table; the label names the table in the prompt.
            tmpTABLE_NAME = "メインテーブル"
        ElseIf Me.subTableFlag2.CheckState = System.Windows.Forms.CheckState.Unchecked Then

            '副テーブルの場合:
            tmpSQL = "SHOW COLUMNS FROM " & subTableName.Text & " WHERE Extra LIKE '%auto_increment%'"
            tmpTABLE_NAME = "サブテーブル１"
        Else
            tmpSQL = "SHOW COLUMNS FROM " & subTableName2.Text & " WHERE Extra LIKE '%auto_increment%'"
            tmpTABLE_NAME = "サブテーブル２"
        End If

        ' The connection string comes from the same builder and type code as the list fillers.
        cnMySQLchk.ConnectionString = setDefConnectionString()

        'クエリ接続先等定義(DbOpenSet)の設定を行う。
        On Error GoTo DbOpenErr
        ' A failed open jumps to DbOpenErr, which leaves without a message.
        cnMySQLchk.Open()
        On Error GoTo 0

        'SQL実行（データ１件求める場合）
        On Error GoTo tmpFldErr
        ' The statement returns one row per auto-increment column, so an empty result (BOF or EOF)
        ' means the table has none and the user is asked to confirm.
        rstMysqlChk.Open(tmpSQL, cnMySQLchk)

        '先頭にレコードがない場合、終端レコードである場合、レコード操作不能。
        If rstMysqlChk.BOF = True Or rstMysqlChk.EOF = True Then

            '自動インクリメント型が１つもない場合、エラー
            If MessageBox.Show(tmpTABLE_NAME & "にオートインクリメント型のフィールドがありません。" & vbNewLine & _
                                "正しく更新できない場合がありますがよろしいですか？", _AssemblyName, _
                                MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.OK Then


            End If

        End If

        'SQL実行（データ１件求める場合）
        On Error GoTo tmpFldEnd
        '閉じる
        rstMysqlChk.Close()
        'DBの解放
        On Error GoTo 0
        ' Normal path: the recordset and the connection are closed, then both references are
        ' released.
        cnMySQLchk.Close()

        cnMySQLchk = Nothing
        rstMysqlChk = Nothing

        Exit Sub
' Reached only when the connection could not be opened.
DbOpenErr:
        Exit Sub
tmpFldErr:

        Exit Sub
' Reached when closing the recordset fails; the connection is still closed and both references
' released.
tmpFldEnd:

        cnMySQLchk.Close()

        cnMySQLchk = Nothing
        rstMysqlChk = Nothing
        Exit Sub

    End Sub

    '接続設定リストを再取得(接続設定の削除後に再読み込み用)
    Private Sub ConnectListUpdate()

        Dim cn As New OleDbConnection()

        Try

            Dim intLoop1 As Short 'IF用
            Dim intLoop2 As Integer 'ループ用

            Dim myReader As OleDbDataReader
            Dim myCommand As OleDbCommand

            ' One ListView row: setting name, mail subject, receive-method label and validity
            ' label, in that column order.
            Dim Items(3) As String

            Dim SettingName As String '設定名
            Dim MailSubject As String 'メール件名
            Dim ReceiveMethod As String '受信方法
            Dim Validity As String '有効（無効）


            ' Reads the rules database through setDefNbitConnectionString, not the source built by
            ' setDefConnectionString.
            cn.ConnectionString = setDefNbitConnectionString()

            cn.Open()

            myCommand = New OleDbCommand
            myCommand.Connection = cn
            'データ抽出
            myCommand.CommandText = "SELECT SettingName,MailSubject,ReceiveMethod,Validity FROM ConnectRule ORDER BY ID;"
            'SQL文実行
            myReader = myCommand.ExecuteReader

            With My.Forms.ConnectList.ListView1
                .FullRowSelect = True
                .GridLines = True
                ' Ascending sorting makes the ListView order rows by their first column, the
                ' setting name, rather than by the ID order of the query.
                .Sorting = SortOrder.Ascending
                .View = View.Details
                .Items.Clear()
            End With

            Do While myReader.Read() = True

                '設定名
                SettingName = myReader.Item("SettingName").ToString
                'メール件名
                MailSubject = myReader.Item("MailSubject").ToString

                'データの受信方法
                ReceiveMethod = "メールサーバー"
                ' A ReceiveMethod of 0 shows the mail-server label; any other value shows the
                ' eml-file label.
                If myReader.Item("ReceiveMethod") = 0 Then
                    ReceiveMethod = "メールサーバー"
                Else
                    ReceiveMethod = "emlファイル"
                End If

                '有効（無効）
                Validity = "有効"
                ' True shows the enabled label; any other value shows the disabled label.
                If myReader.Item("Validity") = True Then
                    Validity = "有効"
                Else
                    Validity = "無効"
                End If

                Items(0) = SettingName
                Items(1) = MailSubject
                Items(2) = ReceiveMethod
                Items(3) = Validity


                '追加
                My.Forms.ConnectList.ListView1.Items.Add(New ListViewItem(Items))


            Loop

            myReader.Close()
            intLoop1 = My.Forms.ConnectList.ListView1.Items.Count

            'データを全行解析し接続設定有効の行の色を変更する
            For intLoop2 = 0 To intLoop1 - 1 Step 1

                ' Rows are coloured by reading back the fourth column's text, so this comparison
                ' must match the label written above exactly.
                If My.Forms.ConnectList.ListView1.Items(intLoop2).SubItems(3).Text = "有効" Then
                    My.Forms.ConnectList.ListView1.Items(intLoop2).BackColor = System.Drawing.Color.Gold
                End If

            Next

        Catch ex As Exception
            ' A failure shows one error message, and the Finally block still closes the
            ' connection.
            MessageBox.Show("受信メール設定リスト取得の際にエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try

    End Sub

    '件名一覧取得
    Private Sub getSubjectList()

        ' Opens the rules file directly with the Jet provider and defNbitFile instead of
        ' setDefNbitConnectionString.
        Dim cn As New ADODB.Connection

        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Trim(defNbitFile)) '"defNbitFile"データベースへの接続

        ' rst is not declared in this method, so each call replaces whatever recordset that
        ' variable held.
        rst = New ADODB.Recordset

        Dim sql As String = "SELECT MailSubject,Validity FROM ConnectRule ORDER BY ID;" 'レコードセットへ格納するクエリーを定義
        ' A keyset cursor with optimistic locking is used, although the loop below only reads
        ' forward.
        rst.Open(sql, cn, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)  'を使用し取得したデータをオープン

        Dim tmpVal As String

        My.Forms.ConnectList.ListView1.Items.Clear()
        Dim newItem As ListViewItem

        While rst.EOF = False '接続テーブルの終端まで
            ' Rows with a null subject are skipped, so the list can hold fewer rows than the
            ' table.
            If IsDBNull(rst.Fields("MailSubject").Value) = True Then
                '何もしない
            Else
                If rst.Fields("Validity").Value = True Then
                    tmpVal = "有効"
                Else
                    tmpVal = "無効"
                End If



                ' The item starts with empty text, which is then replaced by the subject value.
                newItem = My.Forms.ConnectList.ListView1.Items.Add("")
                newItem.Text = rst.Fields("MailSubject").Value

                '桁数追加
                If newItem.SubItems.Count > 1 Then
                    newItem.SubItems(1).Text = tmpVal
                Else
                    ' A new item holds only its own text as sub-item 0, so this branch is the one
                    ' that normally runs and puts the validity label in the second column.
                    newItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, tmpVal))
                End If
                newItem = Nothing
            End If

            ' Without MoveNext the loop would never reach EOF.
            rst.MoveNext() '次のレコードへ
        End While

        rst.Close()
        cn.Close()

    End Sub

    '照合項目選択での処理
    Private Sub CollateFld_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CollateFld.SelectedIndexChanged

        'マークと切り替わったときにマークを空値に
        If Len(MarkFld.Text) = 0 Then
            Exit Sub
        End If

        ' Changing the collation field clears the mark field, so the pair has to be chosen again
        ' and is rechecked by MarkFld_SelectedIndexChanged.
        MarkFld.Text = ""

    End Sub

    '照合種別での処理２
    Private Sub CollateTypeList_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CollateTypeList.SelectedIndexChanged

        'hidden項目に書き込んで使う
        CollateType.Text = CollateTypeList.SelectedIndex.ToString

        'マーク、照合のいづれも未設定なら判定は行わない
        If Len(MarkFld.Text) = 0 And Len(CollateFld.Text) = 0 Then
            ' The selected index is kept as text; choosing the third entry stores "2", which the
            ' Select Case below and MarkFld_SelectedIndexChanged read.
            Exit Sub
        End If

        'マーク欄が存在すれば判定を行う
        Select Case Me.CollateType.Text
            ' Types 0 and 2 need two different fields: collation Status with mark Status clears
            ' both and warns.
            Case "0", "2"

                If MarkFld.Text = CollateFld.Text Then
                    '重複エラー

                    '設定クリア
                    CollateFld.Text = ""
                    MarkFld.Text = ""

                    MessageBox.Show("照合結果反映フィールドは照合フィールドと別でなければなりません。" & vbNewLine & "照合結果反映フィールドと照合フィールドの設定をクリアしました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)


                End If
            ' Type 1 needs the same field, so a blank mark with collation field ID also counts as
            ' a mismatch and clears both.
            Case "1"

                If MarkFld.Text <> CollateFld.Text Then

                    '非重複エラー
                    '設定クリア
                    CollateFld.Text = ""
                    MarkFld.Text = ""

                    MessageBox.Show("照合結果反映フィールドは照合フィールドと同じでなければなりません。" & vbNewLine & "照合結果反映フィールドと照合フィールドの設定をクリアしました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                End If
        End Select

    End Sub

    '未読のみ（新着メール）処理項目チェック
    Private Sub NewMsgOnly_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs)

        ' Only an unchecked box prompts: OK checks it, Cancel leaves it unchecked; when the box is
        ' already checked this method changes nothing.
        If Me.NewMsgOnly.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            '未チェック

            If MessageBox.Show("未読メールのみ処理しますがよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) <> System.Windows.Forms.DialogResult.OK Then
                '処理中止

                Me.NewMsgOnly.CheckState = System.Windows.Forms.CheckState.Unchecked

            Else
                'チェック

                Me.NewMsgOnly.CheckState = System.Windows.Forms.CheckState.Checked

            End If
        End If


    End Sub


    '照合結果反映欄を設定
    Private Sub MarkFld_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MarkFld.SelectedIndexChanged

        '照合項目が未設定なら判定は行わない
        If Len(CollateFld.Text) = 0 Then
            ' With no collation field chosen the mark is accepted here and is checked later when
            ' the collation type changes.
            Exit Sub
        End If

        '照合項目とマーク項目が一致していないかをチェック
        Select Case Me.CollateType.Text
            ' Same rules as CollateTypeList_SelectedIndexChanged, but only the mark field is
            ' cleared and focused, leaving the collation field as chosen.
            Case 0, 2

                If Me.MarkFld.Text = Me.CollateFld.Text Then
                    MsgBox("照合結果反映フィールドは照合フィールドと別でなければなりません。", MsgBoxStyle.Critical)
                    Me.MarkFld.Text = ""
                    Me.MarkFld.Focus()
                End If

            Case 1

                If Me.MarkFld.Text <> Me.CollateFld.Text Then
                    '非重複エラー
                    MsgBox("照合結果反映フィールドは照合フィールドと同じでなければなりません。", MsgBoxStyle.Critical)
                    Me.MarkFld.Text = ""
                    Me.MarkFld.Focus()
                End If

        End Select


    End Sub


    '本文フィールドを設定
    Private Sub MessageFld_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MessageFld.DropDown
        ' The list is rebuilt each time it opens, so it follows the current connection and table
        ' fields.
        getMessageFld()
    End Sub


    'プレビュー＆編集
    Private Sub subCsvEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subCsvEdit.Click
        ' A table name is required first, then a definition file name; whitespace alone counts as
        ' no file.
        If defTableName.Text.Length = 0 Then
            MessageBox.Show("先にテーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ElseIf ExcelFileName.Text.Trim = "" Then
            MessageBox.Show("先に参照ボタンをクリックして編集する定義ファイルを選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else

            ' The flag and csvDefFileName are both set before FGrid opens modally, so they hold
            ' these values while the grid form is shown.
            ExcelFileFlag.Text = 1

            csvDefFileName = ExcelFileName.Text.Trim

            My.Forms.FGrid.ShowDialog()

        End If

    End Sub

    '取り消し
    Private Sub CancelButton_Renamed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton_Renamed.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns 1 when the entered setting name conflicts with a stored rule, otherwise 0.
    ''' </summary>
    Private Function ChkSetting() As Short

        Try


            Dim cn As New OleDbConnection()
            Dim tmpCount As Integer
            Dim Command As New OleDb.OleDbCommand()
            Dim outPut As Integer = 0

            cn.ConnectionString = setDefNbitConnectionString()
            cn.Open()

            Command.Connection = cn
            Command.CommandText = "SELECT Count(*) FROM ConnectRule WHERE SettingName = ?;"
            ' OLE DB binds parameters by position, so the "?" name only fills the one placeholder
            ' in order.
            Command.Parameters.AddWithValue("?", SettingName.Text)
            ' ExecuteScalar returns an Object; with Option Strict Off it is converted to Integer
            ' on assignment.
            tmpCount = Command.ExecuteScalar

            cn.Close()

            ' Returns 1 for a duplicate SettingName and 0 otherwise. For a new rule (mode 0), a copy
            ' (mode 2) or a rule renamed in the editor, any existing row with the name conflicts. A
            ' rule saved under its own name (TargetSetting) accepts one row, its own; two or more
            ' conflict.
            If tmpCount > 0 Then
                ' For example, editing rule A (mode 1) and saving it as A with a count of 1 gives
                ' 0; the same count in mode 0 gives 1.
                If intFRegistOpenMode <> 1 Or SettingName.Text <> TargetSetting Then
                    outPut = 1
                Else
                    ' A count of 2 under the rule's own name means another row shares it, so 1 is
                    ' returned.
                    If tmpCount = 1 Then
                        outPut = 0
                    Else
                        outPut = 1
                    End If
                End If

            Else
                outPut = 0
            End If

            ChkSetting = outPut

        Catch ex As Exception

        End Try


    End Function

End Class
