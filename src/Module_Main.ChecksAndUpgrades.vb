' Reads mail header lines into database field slots, checks address characters, and maintains the
' account settings table ConnectRule and the log database. setTextStrH fills the shared fieldData
' array from the shared DBField list and the strHeader* values. defaultCheck loads the rows marked
' Validity=True into global settings; defaultClick clears Validity on every row except accountNo.
' UpdateRegistDB adds newer ConnectRule columns and then calls UpdateDBFieldNull so that text
' columns accept empty strings. UpdateLogDB, checkFieldName and mysqlGetAiField check or upgrade
' the other databases.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports ADODB

Partial Module Module_Main
    ''' <summary>
    ''' Return record for one account run. The three Char arrays are marshaled by value with a fixed
    ''' size of 256, so the unmanaged layout has a fixed length. In a Structure, execDate declared
    ''' with Dim is Public.
    ''' </summary>
    Public Structure rtnInfoCode
        Dim execDate As Date
        <VBFixedString(256), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256)> Public Account() As Char
        <VBFixedString(256), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256)> Public Result() As Char
        <VBFixedString(256), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256)> Public subject() As Char
        Public rtnCode As Short
        Public rtnOK As Integer
        Public rtnNG As Integer
        Public delOK As Integer
        Public delNG As Integer
    End Structure


    'メールヘッダーの設定
    Public Function setTextStrH(ByRef tmpStr As String, ByRef tmpStr2 As String) As Short
        Dim ii As Integer
        Dim iPos As Integer
        Dim org_temp As String

        setTextStrH = 0

        ' Space-filled buffer as long as tmpStr2. getMailStrH receives it, and its content is
        ' copied into the field only when that call returns 0.
        org_temp = New String(" "c, tmpStr2.Length)
        For ii = 1 To fieldNum

            ' Length of the header name before the colon. For "  Reply-To: a@b", LTrim gives
            ' "Reply-To: a@b", the colon is at 9, so iPos is 8 and the name is "Reply-To". If
            ' there is no colon (-1) or the colon comes first (0), no field can match.
            iPos = InStr(1, LTrim(tmpStr), ":") - 1
            If iPos > 0 Then
                ' A field matches the header name, case-insensitively, as "reply-to", as
                ' "_reply-to", or with hyphens turned into underscores as "reply_to". A field
                ' matched only by the underscore rule, such as "reply_to", is not one of the named
                ' cases below and goes to Case Else.
                If LCase(Trim(DBField(ii).name)) = LCase(RTrim(Left(LTrim(tmpStr), iPos))) Or LCase(Trim(DBField(ii).name)) = "_" & LCase(RTrim(Left(LTrim(tmpStr), iPos))) Or LCase(Trim(DBField(ii).name)) = Replace(LCase(RTrim(Left(LTrim(tmpStr), iPos))), "-", "_") Then
                    ' With PickOutFlag 0, header values are stored as they stand and date takes
                    ' strHeaderOrgDate. Otherwise from, to, reply-to and return-path pass through
                    ' AddressPickOut, and date takes strHeaderDate.
                    If PickOutFlag = 0 Then
                        Select Case LCase(DBField(ii).name)
                            Case "subject", "_subject"
                                fieldData(ii) = strHeaderSubject
                            Case "from", "_from"
                                fieldData(ii) = strHeaderFrom
                            Case "to", "_to"
                                fieldData(ii) = strHeaderTo
                            Case "Reply-To", "reply-to", "_reply-to"
                                fieldData(ii) = strHeaderReplyTo
                            Case "date", "_date"
                                fieldData(ii) = strHeaderOrgDate	'メール受信日時
                            Case Else
                                If getMailStrH(DBField(ii).name, DBField(ii).Type, DBField(ii).Size, 2, org_temp) = 0 Then
                                    fieldData(ii) = org_temp
                                End If
                        End Select
                    Else
                        Select Case LCase(DBField(ii).name)
                            Case "subject", "_subject"
                                fieldData(ii) = strHeaderSubject
                            Case "from", "_from"
                                fieldData(ii) = AddressPickOut(strHeaderFrom)
                            Case "to", "_to"
                                fieldData(ii) = AddressPickOut(strHeaderTo)
                            Case "Reply-To", "reply-to", "_reply-to"
                                fieldData(ii) = AddressPickOut(strHeaderReplyTo)
                            ' return-path gets its own case only in this branch. With PickOutFlag
                            ' 0 it is read through Case Else unchanged.
                            Case "return-path", "_return-path"
                                If getMailStrH(DBField(ii).name, DBField(ii).Type, DBField(ii).Size, 2, org_temp) = 0 Then
                                    fieldData(ii) = AddressPickOut(org_temp)
                                End If
                            Case "date", "_date"
                                fieldData(ii) = strHeaderDate		'メール差出日時
                            Case Else
                                If getMailStrH(DBField(ii).name, DBField(ii).Type, DBField(ii).Size, 2, org_temp) = 0 Then
                                    fieldData(ii) = org_temp
                                End If
                        End Select
                    End If
                    ' Only the first matching field is filled, and the function returns 0.
                    GoTo end_flag
                End If
            End If
        Next ii

        ' No field matched the line, so the result is -1.
        setTextStrH = -1
end_flag:
    End Function

    'メールアドレスの書式チェック
    Public Function checkAddress(ByRef tmpAddr As String) As Short
        Dim ii As Short
        Dim org_temp As String

        ' Each character is uppercased, so only A–Z, digits, '@' (code 64), '-', '.' and '_' pass.
        ' For "a+b@c", '+' (43) returns -1. An empty string returns 0.
        For ii = 1 To tmpAddr.Length
            org_temp = UCase(Mid(tmpAddr, ii, 1))
            If (Asc(org_temp) < 64 Or Asc(org_temp) > 90) And Not IsNumeric(org_temp) Then
                If Not (Asc(org_temp) = Asc("-")) And Not (Asc(org_temp) = Asc(".")) And Not (Asc(org_temp) = Asc("_")) Then
                    checkAddress = -1
                    Exit Function
                End If
            End If
        Next ii

        checkAddress = 0
    End Function

    '基本情報をデフォルトにセット
    Public Sub defaultClick()
        Dim adoConnect As ADODB.Connection = New ADODB.Connection
        Dim ArrangeDB As Short
        Dim iCnt As Integer
        Dim rowMaxCount As Integer
        Dim adoRecordSet As ADODB.Recordset = New Recordset
        Dim btStr As String

        ' Does nothing when the settings file path starts with a space.
        If Asc(Left(defNbitFile, 1)) = 32 Then Exit Sub

        adoConnect.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Trim(defNbitFile)
        adoConnect.Open()


        btStr = "SELECT ID, Pop3Account, Validity FROM ConnectRule "
        ' Selects every account row except the current accountNo. Str puts a leading space before
        ' a non-negative number, which the SQL accepts.
        btStr = btStr & "WHERE ID<>" & Str(accountNo)

        ' Only a failure to open the recordset is handled. It sets UpdateDb to False and shows a
        ' warning.
        On Error GoTo erProc1
        adoRecordSet.Open(btStr, adoConnect, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        On Error GoTo 0

        ' MoveLast then MoveFirst gives RecordCount its full value before the loop. An empty
        ' result leaves rowMaxCount at 0.
        If Not adoRecordSet.EOF Then
            adoRecordSet.MoveLast()
            rowMaxCount = adoRecordSet.RecordCount
            adoRecordSet.MoveFirst()
        End If

        iCnt = 0
        Do Until adoRecordSet.EOF
            iCnt = iCnt + 1
            ' Each other row gets Validity False. After this, defaultCheck can read a valid row
            ' only for accountNo.
            If iCnt <= rowMaxCount Then
                adoRecordSet.Fields("Validity").Value = False
                adoRecordSet.Update()
            End If
            adoRecordSet.MoveNext()
        Loop

        adoRecordSet.Close()
        adoConnect.Close()
        On Error GoTo 0

        Exit Sub
erProc1:
        ArrangeDB = -1	'データベースの整理(中止)
        UpdateDb = False
        MessageBox.Show("データベースを開くことができません。ファイルを確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        adoConnect.Close()
        Exit Sub
    End Sub

    '基本情報のインポート（起動時）
    Public Function defaultCheck() As Short
        Dim adoConnect As New OleDbConnection
        Dim stSenderName As String

        Try
            adoConnect.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Trim(defNbitFile)
            adoConnect.Open()

            Dim myCommand As New OleDbCommand
            myCommand.Connection = adoConnect
            myCommand.CommandText = "SELECT * FROM ConnectRule WHERE Validity=True"

            Dim myReader As OleDbDataReader
            myReader = myCommand.ExecuteReader

            ' Every row with Validity=True is read in turn, so with several rows the last one's
            ' values stay in the globals. With no rows the globals are unchanged and the function
            ' returns 0, the default.
            Do Until Not myReader.Read()
                strPOP3ServerName = Trim(myReader.Item("Pop3Server").ToString)
                strPop3Account = Trim(myReader.Item("Pop3Account").ToString)
                CryptFlag = "Pass"
                stSenderName = Trim(myReader.Item("Pop3Password").ToString)
                ' The stored password is read into stSenderName and decrypted with CryptFlag set
                ' to "Pass". The plain value is then taken from OrgPasswd, not from the call.
                Cryptogram.Decrypt(stSenderName)
                strPop3Password = OrgPasswd
                If myReader.Item("Apop") = True Then
                    Apop = 1
                Else
                    Apop = 0
                End If
                defaultCheck = 0
                If myReader.Item("MailDelete") = True Then
                    delMale = 1
                Else
                    delMale = 0
                End If
                If myReader.Item("NewMsgOnly") = True Then
                    MsgReceiveFlag = 1
                Else
                    MsgReceiveFlag = 0
                End If
                ' A blank CharsetText falls back to DEFAULT_CHARASET only when content-type
                ' checking is on. With it off, strCharset is empty.
                If myReader.Item("ContentTypeCheck") = True Then
                    TypeCheckFlag = 1
                    If IsDBNull(myReader.Item("CharsetText")) Then
                        strCharset = DEFAULT_CHARASET
                    Else
                        strCharset = myReader.Item("CharsetText").ToString()
                    End If
                Else
                    TypeCheckFlag = 0
                    strCharset = ""
                End If

                If myReader.Item("HeaderPickOut") = True Then
                    PickOutFlag = 1
                Else
                    PickOutFlag = 0
                End If
                Separator = myReader.Item("Separator").ToString
                ' A stored separator of 0 is replaced by 1.
                If Separator = 0 Then Separator = 1
            Loop
            myReader.Close()

        Catch ex As Exception
            MessageBox.Show("bppRule.nbsが存在しないためプログラムを起動できません。(1)", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            defaultCheck = -1
        Finally
            If adoConnect IsNot Nothing Then
                adoConnect.Close()
            End If
        End Try

    End Function

    'Access2000以上でAllowZeroLengthをとる
    Public Sub DBNullStringPermit(ByRef tmpFileName As String, ByRef tmpTableName As String)
        Dim oCatalog As ADOX.Catalog
        Dim col As ADOX.Column
        Dim oTable_Attributes As Object
        Dim ConString As String
        Dim oConnect As ADODB.Connection

        ' A blank file or table name does nothing.
        If tmpFileName.Trim = "" Or tmpTableName.Trim = "" Then Exit Sub

        Try

            ConString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & tmpFileName & ";"
            oConnect = New ADODB.Connection
            oConnect.Open(ConString)

            oCatalog = New ADOX.Catalog
            oCatalog.let_ActiveConnection(oConnect)

            oTable_Attributes = Nothing
            ' Columns whose Attributes compare equal to oTable_Attributes are skipped. Of the
            ' others, only ADO types 202 (adVarWChar) and 203 (adLongVarWChar) are changed.
            For Each col In oCatalog.Tables(tmpTableName).Columns
                'JetOLEDB:Long_Text の設定値を見つけたら変更
                If col.Attributes = oTable_Attributes Then
                ElseIf col.Type = 202 Or col.Type = 203 Then
                    ' The column is fetched again from the table by name before its provider
                    ' property is set.
                    col = oCatalog.Tables(tmpTableName).Columns(col.Name)
                    col.Properties("Jet OLEDB:Allow Zero Length").Value = True
                End If
            Next

        Catch ex As Exception
        Finally
            ' Errors are swallowed. The connection is closed whenever it was opened.
            If oConnect IsNot Nothing AndAlso oConnect.State <> ObjectStateEnum.adStateClosed Then
                oConnect.Close()
            End If
        End Try
    End Sub

    '存在するテーブルのフィールドかチェック
    Public Function checkFieldName(ByRef tmpFileName As String, ByRef tmpTableName As String, ByRef tmpFieldName As String) As Short
        Dim oConnect As ADODB.Connection
        Dim ConString As String
        Dim oRecordSet As ADODB.Recordset
        Dim fi As ADODB.Field

        ' -1 is the result for blank input and for any failure to open the file or the table.
        checkFieldName = -1
        If Trim(tmpFileName) = "" Then Exit Function
        If Trim(tmpTableName) = "" Then Exit Function
        If Trim(tmpFieldName) = "" Then Exit Function

        On Error GoTo checkFieldName_Err

        ConString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Trim(tmpFileName)
        oConnect = New ADODB.Connection
        oConnect.Open(ConString)

        oRecordSet = New ADODB.Recordset

        ' Option 2 (adCmdTable) opens tmpTableName as a table name, only to read its field list.
        oRecordSet.Open(Trim(tmpTableName), oConnect, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, 2)
        On Error GoTo 0

        For Each fi In oRecordSet.Fields
            ' The name is right-trimmed and compared ignoring case, so "mailno " matches field
            ' "MailNo".
            If UCase(RTrim(tmpFieldName)) = UCase(fi.Name) Then
                checkFieldName = 0
                GoTo checkFieldName_Close
            End If
        Next

        On Error GoTo 0
        ' The table opened but has no such field.
        checkFieldName = -2

' Both the found (0) and not-found (-2) paths fall through here and into the label below, so the
' recordset and then the connection are closed.
checkFieldName_Close:
        oRecordSet.Close()

' Shared by the error jump and the normal fall-through. It closes only a connection that is still
' open.
checkFieldName_Err:
        If oConnect IsNot Nothing AndAlso oConnect.State <> ObjectStateEnum.adStateClosed Then
            oConnect.Close()
        End If
    End Function

    'レジストリの変更を行う
    Public Function UpdateRegistDB() As Short
        Dim adoConnect As New OleDbConnection(setDefNbitConnectionString)

        ' Resume Next lets each ALTER TABLE fail alone, for example when a column already exists,
        ' and the later ones still run. This makes the upgrade safe to repeat. The return value is
        ' never set, so it is 0.
        On Error Resume Next

        '新規フィールドの設定
        adoConnect.Open()
        Dim myCommand As OleDbCommand

        Dim strQuery As String = "ALTER TABLE ConnectRule ADD SendErrorMail BIT"
        myCommand = New OleDbCommand(strQuery, adoConnect)
        myCommand.ExecuteNonQuery()
        myCommand.Dispose()

        strQuery = "ALTER TABLE ConnectRule ADD FromAddress TEXT(255)"
        myCommand = New OleDbCommand(strQuery, adoConnect)
        myCommand.ExecuteNonQuery()
        myCommand.Dispose()

        strQuery = "ALTER TABLE ConnectRule ADD ToAddress TEXT(255)"
        myCommand = New OleDbCommand(strQuery, adoConnect)
        myCommand.ExecuteNonQuery()
        myCommand.Dispose()

        strQuery = "ALTER TABLE ConnectRule ADD SMTPServer TEXT(255)"
        myCommand = New OleDbCommand(strQuery, adoConnect)
        myCommand.ExecuteNonQuery()
        myCommand.Dispose()

        strQuery = "ALTER TABLE ConnectRule ADD SMTPAuth BIT"
        myCommand = New OleDbCommand(strQuery, adoConnect)
        myCommand.ExecuteNonQuery()
        myCommand.Dispose()

        strQuery = "ALTER TABLE ConnectRule ADD SMTPAccount TEXT(100)"
        myCommand = New OleDbCommand(strQuery, adoConnect)
        myCommand.ExecuteNonQuery()
        myCommand.Dispose()

        strQuery = "ALTER TABLE ConnectRule ADD SMTPPasswd TEXT(50)"
        myCommand = New OleDbCommand(strQuery, adoConnect)
        myCommand.ExecuteNonQuery()
        myCommand.Dispose()

        strQuery = "ALTER TABLE ConnectRule ADD SMTPPort SHORT"
        myCommand = New OleDbCommand(strQuery, adoConnect)
        myCommand.ExecuteNonQuery()
        myCommand.Dispose()

        strQuery = "ALTER TABLE ConnectRule ADD TeigiOption BIT"
        myCommand = New OleDbCommand(strQuery, adoConnect)
        myCommand.ExecuteNonQuery()
        myCommand.Dispose()

        ' With SysFileType 1 the common application-data copy of bppRule.nbs is passed; otherwise
        ' the per-user copy is used.
        If SysFileType = 1 Then
            UpdateDBFieldNull(strCommonAppDataPath & "\bppRule.nbs", "ConnectRule")		'移行処理
        Else
            UpdateDBFieldNull(strAppDataPath & "\bppRule.nbs", "ConnectRule")		'移行処理
        End If

        If adoConnect IsNot Nothing Then
            adoConnect.Close()
        End If
    End Function

    'ログファイルのバージョンアップ
    Public Sub UpdateLogDB()
        Try
            If Integer.Parse(RegVersion.Replace(".", "")) < 1042 Then

                Using adoConnect As New OleDbConnection(setEVLogConnectionString)
                    adoConnect.Open()

                    Dim strQuery As String = "CREATE TABLE receiveLog(MailNo Long,ErrorCode TEXT(50),HeaderFrom TEXT(255),HeaderSubject TEXT(255),HeaderDate TEXT(255),HeaderType TEXT(50),MailSize Long,HeaderTo TEXT(255),MessageID TEXT(255))"
                    Dim myCommand As OleDbCommand
                    myCommand = New OleDbCommand(strQuery, adoConnect)
                    myCommand.ExecuteNonQuery()
                    myCommand.Dispose()
                End Using

            End If
        Catch e As Exception
            MessageBox.Show("ログファイルのバージョンアップに失敗しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    'フィールド追加対応(nullの保存を許可)----------------------start
    Public Sub UpdateDBFieldNull(ByVal strMdbFile As String, ByVal strMdbTable As String)
        Dim oCatalog As ADOX.Catalog
        Dim col As ADOX.Column

        col = New ADOX.Column

        Try
            oCatalog = New ADOX.Catalog
            ' The catalog is bound through setDefNbitConnectionString(), and strMdbTable selects
            ' the table.
            oCatalog.let_ActiveConnection(setDefNbitConnectionString())

            For Each col In oCatalog.Tables(strMdbTable).Columns
                ' Every 202/203 text column is allowed to store an empty string, including columns
                ' just added by UpdateRegistDB.
                If col.Type = 202 Or col.Type = 203 Then
                    col = oCatalog.Tables(strMdbTable).Columns(col.Name)
                    col.Properties("Jet OLEDB:Allow Zero Length").Value = True
                End If
            Next
        Catch ex As Exception
            ' Any error shows a message. Finally drops both references.
            MessageBox.Show("空文字列の許可時にエラーが発生しました", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            oCatalog = Nothing
            col = Nothing
        End Try
    End Sub
    'フィールド追加対応(nullの保存を許可)----------------------end

    '===============================================================
    '	プロシージャ名	:  Function mysqlGetAiField()
    '	機能説明		:  オートインクリメントフィールドの名称取得関数
    '	引数			:  ByRef tableName as string
    '	戻り値			:  オートインクリメントフィールドの名称、該当なしの場合、空文字列
    '===============================================================
    Public Function mysqlGetAiField(ByRef tableName As String) As String

        On Error GoTo erProc

        Dim adoConnect As New ADODB.Connection
        Dim adoRecordSet As New Recordset
        Dim btStr As String
        Dim tempStr As String

        tempStr = ""
        mysqlGetAiField = tempStr

        ' Only dbFileTypeFlag 40 queries the server. Every other type returns the empty string.
        If dbFileTypeFlag <> 40 Then Exit Function

        adoConnect.ConnectionString = setConnectionString()
        adoConnect.Open()

        ' A failure while connecting goes to erProc and shows the MySQL error. After this line, a
        ' query failure closes the connection quietly and still returns "".
        On Error GoTo OpenErrProc
        ' SHOW COLUMNS returns one row per column, and its first field is the column name. The
        ' filter keeps only auto-increment columns.
        btStr = "SHOW COLUMNS FROM " & tableName & " WHERE Extra LIKE '%auto_increment%'"
        adoRecordSet.Open(btStr, adoConnect, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        If adoRecordSet.BOF = True Or adoRecordSet.EOF = True Then
        Else
            ' Only the first matching column's name is returned.
            tempStr = adoRecordSet.Fields(0).Value
            mysqlGetAiField = tempStr
        End If

        adoRecordSet.Close()
        On Error GoTo 0

        adoConnect.Close()
        adoConnect = Nothing
        adoRecordSet = Nothing

        Exit Function

erProc:

        MessageBox.Show("MySQLの接続に失敗しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Exit Function

OpenErrProc:
        adoConnect.Close()
        adoConnect = Nothing
        adoRecordSet = Nothing

        Exit Function

    End Function

End Module
