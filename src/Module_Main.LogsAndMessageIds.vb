' Records mail-receiving activity in an OLE DB database and sends accumulated error records by
' mail. setErrMail builds up error lines in strLineData, and ErrorNotification sends them and
' clears them only when the send succeeds. addEventLogStart and addEventLog insert rows into
' eventLog from rtnInfo entries, while DelMessageID, AddMessageID and CheckMessageID manage the
' last_msgid table. LastReadMsgNo stores message number and UIDL pairs in uidl and reads the
' highest number that also appears in last_uidl. UidlCopy replaces a rule's last_uidl rows with
' rows from uidl and then empties uidl.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Data.OleDb
Imports System.Net.Mail

Partial Module Module_Main

#Region "非定型変数の定義"
#End Region

#Region "エラーメールの設定"
    ''' <summary>
    ''' Appends one comma-separated record built from the current header globals. The first call
    ''' also writes a column heading line, and every record is preceded by a blank line. For
    ''' example, with strLineData empty and ErrCode 3, the result is the heading, a blank line, and
    ''' then "3, date, from, subject, to".
    ''' </summary>
    Public Sub setErrMail(ByRef ErrCode As Short)
        If String.IsNullOrEmpty(strLineData) Then
            strLineData = "ErrorCode, Date, From, Subject, To" & ControlChars.CrLf & ControlChars.CrLf & ErrCode & ", " & strHeaderDate & ", " & strHeaderFrom & ", " & strHeaderSubject & ", " & strHeaderTo
        Else
            strLineData = strLineData & ControlChars.CrLf & ControlChars.CrLf & ErrCode & ", " & strHeaderDate & ", " & strHeaderFrom & ", " & strHeaderSubject & ", " & strHeaderTo
        End If
    End Sub
#End Region

#Region "エラーメールの設定"
    Public Function ErrorNotification() As Short
        Dim message As MailMessage = Nothing
        Dim smtp As SmtpClient = Nothing
        Dim subject As String
        Try
            subject = "Error notification by CalvibexPRO"
            ' The body is everything setErrMail has gathered since the last successful send.
            message = New MailMessage(strFromAdd, strToAdd, subject, strLineData)
            smtp = New SmtpClient
            smtp.Host = strSMTPServer
            ' Credentials are attached only when SMTPAuthFlag is set; otherwise the message is
            ' sent without authentication.
            If SMTPAuthFlag Then
                smtp.Credentials = New System.Net.NetworkCredential(strSMTPAccount, strSMTPPasswd)
            End If
            smtp.Port = SMTPPortNo
            smtp.Send(message)
            ' Cleared only after Send returns. When the send fails, the function returns -1 and
            ' the records stay in strLineData for the next attempt.
            strLineData = Nothing
            Return 0
        Catch ex As Exception
            Return -1
        Finally
            ' Both objects are disposed whether the send succeeded or failed.
            If message IsNot Nothing Then message.Dispose()
            If smtp IsNot Nothing Then smtp.Dispose()
        End Try
    End Function
#End Region

#Region "イベントログへのログ記録"
    ''' <summary>
    ''' Inserts one start-of-processing row for rtnInfo(i), with a fixed result text and all four
    ''' counters set to 0. It returns 0 on success and -1 on any error.
    ''' </summary>
    Public Function addEventLogStart(ByVal i As Integer) As Short
        Dim strAccount As String
        Dim strResult As String
        Dim strSQLCmd As String
        Dim strSubject As String
        Dim sqlConn As OleDbConnection = Nothing
        Dim sqlComm As OleDbCommand
        Try
            sqlConn = New OleDbConnection(setEVLogConnectionString)
            sqlConn.Open()
            ' The field is passed to the String constructor as a character array. Each text value
            ' is capped at 255 characters: a 300-character account keeps its first 255, while
            ' shorter values pass through unchanged.
            strAccount = New String(rtnInfo(i).Account)
            If 255 <= strAccount.Length Then
                strAccount = strAccount.Substring(0, 255)
            End If
            strResult = "受信処理を開始しました。"
            strSubject = New String(rtnInfo(i).subject)
            If 255 <= strSubject.Length Then
                strSubject = strSubject.Substring(0, 255)
            End If
            ' The timestamp is written into the SQL as a #...# literal from the string form of
            ' Now, while the text fields go through parameters. OLE DB uses positional ? markers,
            ' so the Add calls must stay in Account, Result, subject order; the parameter names
            ' are not used for matching.
            strSQLCmd = "INSERT INTO eventLog ([Date], [Account], [Result], [subject], rtnOK, rtnNG, delOK, delNG)" & _
                        " VALUES (#" & Now & "#,?,?,?,0,0,0,0)"
            sqlComm = New OleDbCommand(strSQLCmd, sqlConn)
            sqlComm.Parameters.AddWithValue("@Account", strAccount)
            sqlComm.Parameters.AddWithValue("@Result", strResult)
            sqlComm.Parameters.AddWithValue("@subject", strSubject)
            sqlComm.ExecuteNonQuery()
            sqlComm.Dispose()
            Return 0
        Catch ex As Exception
            addEventLogStart = -1
            Exit Function
        Finally
            ' The connection is closed on both paths.
            If sqlConn IsNot Nothing Then sqlConn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Writes one row for rtnInfo entry n, or with no n for each entry from 0 to rtnCount-1, and
    ''' returns how many entries had rtnOK &gt; 0. For example, rtnOK values of 2, 0 and 5 return 2.
    ''' Any error returns 0, even if some rows were already inserted.
    ''' </summary>
    Public Function addEventLog(Optional ByVal n As Integer = -1) As Short
        Dim strAccount As String
        Dim strResult As String
        Dim strSQLCmd As String
        Dim strSubject As String
        Dim sqlConn As OleDbConnection = Nothing
        Dim sqlComm As OleDbCommand = Nothing
        Dim i As Integer
        Try
            addEventLog = 0
            sqlConn = New OleDbConnection(setEVLogConnectionString)
            sqlConn.Open()
            ' With n below 0 the loop runs from 0 to rtnCount-1, so an rtnCount of 0 inserts
            ' nothing and returns 0. With n = 3 it runs once, for entry 3 only.
            For i = If(n < 0, 0, n) To If(n < 0, rtnCount - 1, n)
                strAccount = New String(rtnInfo(i).Account)
                If 255 <= strAccount.Length Then
                    strAccount = strAccount.Substring(0, 255)
                End If
                strResult = New String(rtnInfo(i).Result)
                If 255 <= strResult.Length Then
                    strResult = strResult.Substring(0, 255)
                End If
                strSubject = New String(rtnInfo(i).subject)
                If 255 <= strSubject.Length Then
                    strSubject = strSubject.Substring(0, 255)
                End If
                strSQLCmd = "INSERT INTO eventLog ([Date], [Account], [Result], [subject], rtnOK, rtnNG, delOK, delNG)" & _
                            " VALUES (#" & Now & "#,?,?,?," & rtnInfo(i).rtnOK & "," & rtnInfo(i).rtnNG & "," & rtnInfo(i).delOK & "," & rtnInfo(i).delNG & ")"
                sqlComm = New OleDbCommand(strSQLCmd, sqlConn)
                sqlComm.Parameters.AddWithValue("@Account", strAccount)
                sqlComm.Parameters.AddWithValue("@Result", strResult)
                sqlComm.Parameters.AddWithValue("@subject", strSubject)
                sqlComm.ExecuteNonQuery()
                sqlComm.Dispose()
                If rtnInfo(i).rtnOK > 0 Then addEventLog = addEventLog + 1
            Next i
            Return addEventLog
        Catch ex As Exception
            addEventLog = 0
            Exit Function
        Finally
            If sqlComm IsNot Nothing Then sqlComm.Dispose()
            If sqlConn IsNot Nothing Then sqlConn.Close()
        End Try
    End Function
#End Region

#Region "最終読込メッセージＩＤのクリア"
    ''' <summary>
    ''' Removes every row from last_msgid. It returns 0 on success and -1 on error.
    ''' </summary>
    Public Function DelMessageID() As Short
        Dim strSQLCmd As String
        Dim sqlConn As OleDbConnection
        Dim sqlComm As OleDbCommand
        Try
            sqlConn = New OleDbConnection(setEVLogConnectionString)
            sqlConn.Open()
            strSQLCmd = "DELETE FROM last_msgid"
            sqlComm = New OleDbCommand(strSQLCmd, sqlConn)
            sqlComm.ExecuteNonQuery()
            sqlConn.Close()
            Return 0
        Catch ex As Exception
            Return -1
        End Try
    End Function
#End Region

#Region "最終読込メッセージＩＤの登録"
    ''' <summary>
    ''' Loads last_msgid into a DataSet, adds rows for aryMessageID(0) through aryMessageID(n), and
    ''' writes the new rows back. The data adapter opens and closes the connection itself. Success
    ''' leaves the return value at its default of 0.
    ''' </summary>
    Public Function AddMessageID(ByVal n As Integer) As Short
        Dim strSQLCmd As String
        Dim sqlDataAdapter As OleDbDataAdapter
        Dim sqlCommBldr As OleDbCommandBuilder
        Dim sqlConn As OleDbConnection
        Dim sqlDataSet As DataSet = New DataSet("UIDL")
        Dim sqlDataRow As DataRow
        Dim i As Integer
        sqlConn = New OleDbConnection(setEVLogConnectionString)
        strSQLCmd = "SELECT * FROM last_msgid"
        Try
            sqlDataAdapter = New OleDbDataAdapter(strSQLCmd, sqlConn)
            sqlDataAdapter.Fill(sqlDataSet, "t_msgid")
            ' The upper bound is inclusive, so n is the last index: n = 2 adds three rows, and a
            ' negative n adds none.
            For i = 0 To n
                sqlDataRow = sqlDataSet.Tables("t_msgid").NewRow()
                sqlDataRow("MessageID") = aryMessageID(i)
                sqlDataSet.Tables("t_msgid").Rows.Add(sqlDataRow)
            Next i
            ' The command builder generates the INSERT from the SELECT * above. Any error
            ' makes the function return -1.
            sqlCommBldr = New OleDbCommandBuilder(sqlDataAdapter)
            sqlDataAdapter.Update(sqlDataSet, "t_msgid")
        Catch ex As Exception
            AddMessageID = -1
        End Try
    End Function
#End Region

#Region "最終読込メッセージＩＤのチェック"
    ' エラーコード
    ' 0 「未登録」
    ' 1 - 「登録済み」
    ' -1 - 「エラー」
    Public Function CheckMessageID(ByRef msgid As String) As Short
        Dim strSQLCmd As String
        Dim sqlConn As OleDbConnection
        Dim sqlComm As OleDbCommand
        Dim rtn As Integer
        Try
            sqlConn = New OleDbConnection(setEVLogConnectionString)
            sqlConn.Open()
            strSQLCmd = "SELECT COUNT(*) FROM last_msgid WHERE MessageID = ?"
            sqlComm = New OleDbCommand(strSQLCmd, sqlConn)
            ' A Nothing msgid is searched for as an empty string.
            sqlComm.Parameters.AddWithValue("@MessageID", If(msgid, ""))
            ' The COUNT is converted implicitly because Option Strict is off. A MessageID stored
            ' twice returns 2, not 1.
            rtn = sqlComm.ExecuteScalar
            sqlConn.Close()
            Return rtn
        Catch ex As Exception
            Return -1
        End Try
    End Function
#End Region

#Region "最終読込メッセージＩＤの設定"
    ' 返り値は最終読込メッセージで最大の順位
    Public Function LastReadMsgNo(ByRef rid As Short, ByRef orgTextData As String) As Short
        Dim TextLine() As String
        Dim i As Integer
        Dim MyCommand As OleDbCommand
        Dim sqlConn As OleDbConnection
        Dim strSQLCmd As String
        Dim sqlDataSet As DataSet
        Dim sqlDataAdapter As OleDbDataAdapter
        Dim sqlDataRow As DataRow
        Dim sqlCommBldr As OleDbCommandBuilder
        Dim TmpMsgNo As Integer
        Dim MaxMsgNo As Short
        Dim MyReader As OleDbDataReader = Nothing
        ' The caller's orgTextData is modified too, because it is passed ByRef. Spaces become line
        ' breaks, so "1 abc" followed by "2 def" splits into the tokens 1, abc, 2, def.
        orgTextData = Replace(orgTextData, " ", ControlChars.CrLf)
        TextLine = Split(orgTextData, ControlChars.CrLf)
        sqlDataSet = New DataSet("UIDL")
        sqlConn = New OleDbConnection(setEVLogConnectionString)
        strSQLCmd = "SELECT * FROM uidl"
        Try
            sqlDataAdapter = New OleDbDataAdapter(strSQLCmd, sqlConn)
            sqlDataAdapter.Fill(sqlDataSet, "t_uidl")
        Catch ex As Exception
        End Try
        ' If Fill failed, the t_uidl table does not exist, and the exception from NewRow is
        ' swallowed here as well.
        Try
            ' Tokens are read in pairs as MsgNo and UIDL. For the tokens 1, abc, 2, def, UBound is
            ' 3, so i takes the values 0 and 2. A trailing empty token from a final line break, or
            ' an unpaired last token, is skipped.
            For i = 0 To UBound(TextLine) - 1 Step 2
                sqlDataRow = sqlDataSet.Tables("t_uidl").NewRow()
                sqlDataRow("Ruleid") = rid
                sqlDataRow("MsgNo") = TextLine(i)
                sqlDataRow("UIDL") = TextLine(i + 1)
                sqlDataSet.Tables("t_uidl").Rows.Add(sqlDataRow)
            Next
        Catch ex As Exception
        End Try
        ' A new adapter with the same SELECT gives the command builder its source for generating
        ' the INSERT. Errors from this Update, and from the Open below, are not caught here and
        ' reach the caller.
        sqlDataAdapter = New OleDbDataAdapter(strSQLCmd, sqlConn)
        sqlCommBldr = New OleDbCommandBuilder(sqlDataAdapter)
        sqlDataAdapter.Update(sqlDataSet, "t_uidl")
        '２．アカウントを指定してmsgnoの最大値を取得
        MyCommand = New OleDbCommand
        ' データベースへの参照と SQL 文字列をコマンドへ引き渡す。
        sqlConn.Open()
        MyCommand.Connection = sqlConn
        ' The join matches on both Uidl and Ruleid across all rules; rid is not used as a filter
        ' here.
        MyCommand.CommandText = "SELECT Max(uidl.MsgNo) " + _
            "FROM uidl INNER JOIN last_uidl ON (uidl.Uidl = last_uidl.Uidl) " + _
            "AND (uidl.Ruleid = last_uidl.Ruleid)"
        Try
            MyReader = MyCommand.ExecuteReader()
            TmpMsgNo = 0
            ' Max always yields one row. When nothing matches, the value is DBNull, GetInt32
            ' throws, and MaxMsgNo keeps its default of 0. A maximum above 32767 makes CShort
            ' throw, which also leaves 0.
            While MyReader.Read
                TmpMsgNo = MyReader.GetInt32(0)
            End While
            MaxMsgNo = CShort(TmpMsgNo)
        Catch ex As Exception
        Finally
            If MyReader IsNot Nothing Then MyReader.Close()
            sqlConn.Close()
        End Try
        Return MaxMsgNo
    End Function
#End Region

#Region "最終読込ＵＩＤの更新"
    ''' <summary>
    ''' The delete, copy and clear steps run on one connection without a transaction. If the copy
    ''' fails after the delete, last_uidl holds no rows for rid and the function returns -1. Success
    ''' leaves the return value at 0.
    ''' </summary>
    Public Function UidlCopy(ByRef rid As Short, ByRef lngMsgNo As Integer) As Integer
        Dim strSQL As String
        Dim sqlConn As OleDbConnection = Nothing
        Dim sqlComm As OleDbCommand
        Try
            sqlConn = New OleDbConnection(setEVLogConnectionString)
            sqlConn.Open()
            strSQL = "DELETE * From last_uidl WHERE Ruleid=" & rid
            sqlComm = New OleDbCommand(strSQL, sqlConn)
            sqlComm.ExecuteNonQuery()
            sqlComm.Dispose()
            If lngMsgNo = 0 Then
                ' A zero lngMsgNo copies every uidl row. This relies on uidl and last_uidl having
                ' the same column order. Otherwise only rows with MsgNo at or below lngMsgNo are
                ' copied; for example, 5 copies messages 1 to 5.
                strSQL = "INSERT INTO last_uidl SELECT uidl.* FROM uidl"
            Else
                strSQL = "INSERT INTO last_uidl ( Ruleid, MsgNo, Uidl ) SELECT uidl.Ruleid, uidl.MsgNo, uidl.Uidl" & _
                         " From uidl WHERE uidl.MsgNo<=" & lngMsgNo
            End If
            sqlComm = New OleDbCommand(strSQL, sqlConn)
            sqlComm.ExecuteNonQuery()
            sqlComm.Dispose()
            strSQL = "DELETE * From uidl"
            sqlComm = New OleDbCommand(strSQL, sqlConn)
            sqlComm.ExecuteNonQuery()
            sqlComm.Dispose()
        Catch ex As Exception
            UidlCopy = -1
        Finally
            If sqlConn IsNot Nothing Then sqlConn.Close()
        End Try
    End Function
#End Region

#Region "テンポラリーＵＩＤＬテーブルのクリア"
    ''' <summary>
    ''' Empties uidl through setRegConnectionString, not the event-log connection string used by the
    ''' other methods here. Errors are ignored, and the return value is always 0.
    ''' </summary>
    Public Function UidlClear() As Integer
        Dim strSQL As String
        Dim sqlConn As OleDbConnection
        Dim sqlComm As OleDbCommand
        Try
            sqlConn = New OleDbConnection(setRegConnectionString)
            sqlConn.Open()
            strSQL = "DELETE * From uidl"
            sqlComm = New OleDbCommand(strSQL, sqlConn)
            sqlComm.ExecuteNonQuery()
            sqlComm.Dispose()
            sqlConn.Close()
        Catch ex As Exception
        End Try
    End Function
#End Region

#Region "パラメータテーブルよりＡＣコントロールへ"
    ''' <summary>
    ''' Adds the trimmed Pop3Account of each ConnectRule row where Validity is Yes to the Account
    ''' control's item list. The connection string is built directly from defNbitFile. Existing
    ''' items are not cleared, so repeated calls add duplicates. On failure a message box is shown,
    ''' and the return value is always 0.
    ''' </summary>
    Public Function getAccountInfo() As Short

        Dim _conn As OleDbConnection = New OleDbConnection()
        Try
            _conn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Trim(defNbitFile)
            _conn.Open()
            Dim cmd As New OleDbCommand()
            cmd.Connection = _conn
            cmd.CommandText = "SELECT Pop3Account From ConnectRule WHERE Validity=Yes;"
            Dim MyReader As OleDbDataReader = cmd.ExecuteReader()
            While MyReader.Read
                ' The emptiness check runs before Trim, so an account made only of spaces is added
                ' as an empty item.
                If Not String.IsNullOrEmpty(MyReader("Pop3Account").ToString()) Then My.Forms.F_Calvibex.Account.Items.Add(MyReader("Pop3Account").ToString().Trim())
            End While
            MyReader.Close()
        Catch ex As Exception
            MessageBox.Show("テーブルを開くことができません。ファイルを確認してください", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally
            If _conn IsNot Nothing Then
                _conn.Close()
            End If
        End Try

    End Function

#End Region

End Module
