' Runs mail-import configurations stored in the ConnectRule table of the Jet database at
' defNbitFile. It runs every row marked valid, or the one row named by TargetRule. For each row it
' copies the settings into module-level variables and decrypts stored passwords through
' Cryptogram. It then loads the target main table and up to two sub tables, with their schemas,
' into tbl, tbl1, tbl2 and schema, schema1, schema2, and passes the row's ID to getMail for POP3
' receiving or to ConvertMail otherwise. Each row's outcome goes into the matching rtnInfo entry
' and is logged with addEventLog; some result codes end the whole run by jumping to _ErrHandler.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Net.Mail

Partial Module Module_Main
    ''' <summary>
    ''' ConnMode 1 selects only the configuration whose SettingName equals TargetRule; any other
    ''' value processes every row with Validity set, in ID order. ConnMode is also handed on to
    ''' getMail. The return value stays 0 unless filling a main table fails, which returns -108.
    ''' </summary>
    Public Function ExecCalvibex(ByRef ConnMode As Byte, ByVal TargetRule As String) As Short
        ' i is both the count of rows handled so far and the rtnInfo index for the current
        ' configuration; it starts at 0 and rises by one per row read.
        Dim i, rowCnt As Integer
        Dim cn As OleDbConnection
        Dim dr As OleDbDataReader
        Dim cmd As OleDbCommand
        Dim strSQL As String
        Dim ConnStr As String
        Dim retVal, retVal2 As Short

        cn = New OleDbConnection
        Cursor.Current = Cursors.WaitCursor
        ' Cleared at the start so the check made before each configuration's mail step only sees a
        ' value set during this run.
        StopFlag = 0

        ' The settings database is opened with the Jet OLE DB provider; the path is trimmed first,
        ' so stray spaces in defNbitFile do not break the connection.
        ConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Trim(defNbitFile)
        cn.ConnectionString = ConnStr
        cn.Open()

        cmd = New OleDbCommand
        cmd.Connection = cn

        ' 対象設定数の取得
        cmd = New OleDbCommand("SELECT COUNT(*) FROM ConnectRule WHERE Validity=True", cn)
        ' The count always filters on Validity, in both modes, and it alone sizes rtnInfo and
        ' rtnCount below.
        rowCnt = CInt(cmd.ExecuteScalar)

        If ConnMode = 1 Then
            strSQL = "SELECT * FROM ConnectRule WHERE SettingName = ?"
            ' OLE DB binds ? markers by position, so the parameter name is not matched against
            ' anything. If turns a Nothing TargetRule into an empty string so the parameter always
            ' has a value. The parameter stays on cmd, which is reused with the new CommandText.
            cmd.Parameters.AddWithValue("@SettingName", If(TargetRule, ""))
        Else
            strSQL = "SELECT * FROM ConnectRule WHERE Validity=True ORDER BY ConnectRule.ID"
        End If

        cmd.CommandText = strSQL
        dr = cmd.ExecuteReader
        ' Creates elements 0 to rowCnt+1. With 3 enabled rows, indexes 0 to 4 exist, rtnCount is
        ' 3, and the rows fill entries from index 0.
        ReDim rtnInfo(0 To rowCnt + 1)
        rtnCount = rowCnt

        ' Stamps the first entry before any row is read, so it carries a time even when no row
        ' matches; each processed row restamps its own entry later.
        rtnInfo(0).execDate = Now

        Do Until dr.Read() = False

            If IsDBNull(dr("POP3Port")) Then
                ' A null port falls back to 110, the standard POP3 port; a non-null value is
                ' converted to Short, so non-numeric text throws here.
                POP3PortNum = 110
            Else
                POP3PortNum = CShort(dr("POP3Port").ToString)
            End If

            If IsDBNull(dr("Pop3Account")) Then
                ' A missing required setting records a message and code 1002 in this row's entry
                ' but does not stop the row. A later missing setting, or the mail step's result,
                ' overwrites Result, so only the last message remains.
                rtnInfo(i).Result = "アカウント名が設定されておりません。"
                rtnInfo(i).rtnCode = 1002
                strPop3Account = ""
            Else
                strPop3Account = dr("Pop3Account").ToString.Trim
            End If

            If dr("POPSSL") = True Then
                blnSslReceive = True
            Else
                blnSslReceive = False
            End If

            If IsDBNull(dr("SettingName")) Then
                rtnInfo(i).Result = "受信メール設定名が設定されておりません。"
                rtnInfo(i).rtnCode = 1002
                SettingName = ""
            Else
                SettingName = dr("SettingName").ToString.Trim
            End If

            rtnInfo(i).subject = dr("MailSubject").ToString.Trim

            Dim recvMethod As Short
            ' デフォルトは0(POP3受信)
            If IsDBNull(dr("ReceiveMethod")) Then
                recvMethod = 0
            Else
                recvMethod = dr("ReceiveMethod")
            End If

            If recvMethod = 0 Then

                rtnInfo(i).Account = dr("Pop3Account").ToString.Trim
                If IsDBNull(dr("Pop3Server")) Then
                    rtnInfo(i).Result = "受信メールサーバー名が設定されておりません。"
                    rtnInfo(i).rtnCode = 1002
                    strPOP3ServerName = ""
                Else
                    strPOP3ServerName = dr("Pop3Server").ToString.Trim
                End If

                ' Cryptogram.Decrypt is called with CryptFlag set to "Pass", and the plain text is
                ' then read from OrgPasswd. The database and SMTP passwords repeat these three
                ' steps, so the flag is set again before each call.
                CryptFlag = "Pass"
                Dim pop3encCode As String = dr("Pop3Password").ToString.Trim
                Cryptogram.Decrypt(pop3encCode)
                strPop3Password = OrgPasswd

                If dr("Apop") = True Then
                    Apop = 1
                Else
                    Apop = 0
                End If

            ElseIf (IsDBNull(dr("ConvertFolder"))) Then

                rtnInfo(i).Result = "コンバートファイルフォルダーが設定されていません。"
                rtnInfo(i).rtnCode = 1002
                strConvertFolder = ""

            Else

                strConvertFolder = dr("ConvertFolder").ToString.Trim

            End If

            If IsDBNull(dr("FileName")) Then
                rtnInfo(i).Result = "データベースファイル名が設定されておりません。"
                rtnInfo(i).rtnCode = 1002
                tableFileName = ""
            Else
                tableFileName = dr("FileName").ToString.Trim
            End If

            If IsDBNull(dr("TableName")) Then
                rtnInfo(i).Result = "テーブル名が設定されておりません。"
                rtnInfo(i).rtnCode = 1002
                tableName = ""
            Else
                tableName = dr("TableName").ToString.Trim
            End If

            ' A blank ExcelFileName leaves csvDefFileName empty rather than holding spaces.
            If Trim(dr("ExcelFileName").ToString).Length > 0 Then csvDefFileName = Trim(dr("ExcelFileName").ToString) Else csvDefFileName = ""

            ' Table mode 3 requires a field for the message body; the header field name is taken
            ' only in this mode.
            If Val(dr("TableMode").ToString) = 3 Then

                If IsDBNull(dr("MessageFld")) Then
                    rtnInfo(i).Result = "本文出力フィールド名が設定されておりません。"
                    rtnInfo(i).rtnCode = 1002
                    MessageFldName = ""
                Else
                    MessageFldName = dr("MessageFld").ToString
                End If

                If IsDBNull(dr("HeaderFld").ToString) = False Then
                    HeaderFldName = dr("HeaderFld").ToString
                End If

            End If

            If Val(dr("TableMode").ToString) = 4 Then

                ' Table mode 4 needs a collation type, a field to collate on and a field to mark.
                ' When CollateType is null it is not assigned, so it keeps its earlier value.
                If IsDBNull(dr("CollateType")) Then
                    rtnInfo(i).Result = "照合方法が設定されておりません。"
                    rtnInfo(i).rtnCode = 1002
                Else
                    CollateType = CShort(dr("CollateType").ToString)
                End If

                If IsDBNull(dr("CollateFld")) Then
                    rtnInfo(i).Result = "照合対象フィールド名が設定されておりません。"
                    rtnInfo(i).rtnCode = 1002
                    CollateFldName = ""
                Else
                    CollateFldName = dr("CollateFld").ToString
                End If

                If IsDBNull(dr("MarkFld")) Then
                    rtnInfo(i).Result = "照合結果反映フィールド名が設定されておりません。"
                    rtnInfo(i).rtnCode = 1002
                    MarkFldName = ""
                Else
                    MarkFldName = dr("MarkFld").ToString
                End If

            End If

            ' SubjectMode text is compared with 0, 1 and 2 under Option Strict Off. Any other
            ' value leaves PerSubject as an earlier row or call set it.
            If dr("SubjectMode").ToString = 1 Then
                PerSubject = 1
            ElseIf dr("SubjectMode").ToString = 0 Then
                PerSubject = 0
            ElseIf dr("SubjectMode").ToString = 2 Then
                PerSubject = 2

            End If

            ' A null file type counts as 0. The flag chooses the loading path below: 40 and 50 use
            ' ODBC, and the rest use OLE DB, with types 10 and 11 treated as Excel sheets.
            If IsDBNull(dr("dbFileType")) Then
                dbFileTypeFlag = CShort(0)
            Else
                dbFileTypeFlag = CShort(dr("dbFileType").ToString)
            End If

            If IsDBNull(dr("ServerName").ToString) Then
                ServerName = ""
            Else
                ServerName = dr("ServerName").ToString
            End If

            If IsDBNull(dr("DatabaseName").ToString) Then
                DatabaseName = ""
            Else
                DatabaseName = dr("DatabaseName").ToString
            End If

            If IsDBNull(dr("dbUserID").ToString) Then
                dbUserID = ""
            Else
                dbUserID = dr("dbUserID").ToString
            End If

            If Trim(dr("MailSubject").ToString).Length > 0 Then convSubject = Trim(dr("MailSubject").ToString) Else convSubject = ""

            If dr("mailDelete") = True Then
                delMale = 1
            Else
                delMale = 0
            End If


            If dr("NewMsgOnly") = True Then
                MsgReceiveFlag = 1
            Else
                MsgReceiveFlag = 0
            End If


            ' With content-type checking on, the charset comes from CharsetText, or
            ' DEFAULT_CHARASET when that column is null; with it off, the charset is cleared.
            If dr("ContentTypeCheck") = True Then
                TypeCheckFlag = 1
                If IsDBNull(dr("CharsetText")) Then
                    strCharset = DEFAULT_CHARASET
                Else
                    strCharset = dr("CharsetText").ToString
                End If
            Else
                TypeCheckFlag = 0
                strCharset = ""
            End If


            If dr("HeaderPickOut") = True Then
                PickOutFlag = 1
            Else
                PickOutFlag = 0
            End If

            ' dbPassword is replaced only when the column holds non-blank text. A blank column
            ' leaves the value from the previous row or call.
            If Trim(dr("dbPassword").ToString) <> "" Then
                CryptFlag = "Pass"
                Dim encDbPassword As String = Trim(dr("dbPassword").ToString)
                Cryptogram.Decrypt(encDbPassword)
                dbPassword = OrgPasswd
            End If


            Separator = dr("Separator").ToString
            ' A stored separator of 0 is turned into 1.
            If Separator = 0 Then Separator = 1

            ' A blank TableMode becomes 0; this value decides below whether any tables are loaded
            ' for the row.
            If Trim(dr("TableMode").ToString).Length > 0 Then TableMode = dr("TableMode").ToString Else TableMode = 0

            If dr("TeigiOption") = True Then
                TeigiOption = True
            Else
                TeigiOption = False
            End If

            If dr("subTableFlag") = True Then
                ' -1 and 0 are the numeric forms of True and False in VB; later tests compare
                ' against -1.
                subTableFlag = -1
            Else
                subTableFlag = 0
            End If


            If subTableFlag = -1 Then

                ' With sub tables on, sub table 1 needs a definition file, its table name and a
                ' link field on each side. A second sub table is read only when subTableFlag2 is
                ' also set.
                If IsDBNull(dr("subExcelFileName")) Then
                    rtnInfo(i).Result = "定義ファイルが設定されておりません。"
                    rtnInfo(i).rtnCode = 1002
                    subExcelFileName = ""
                Else
                    subExcelFileName = Trim(dr("subExcelFileName").ToString)
                End If

                If IsDBNull(dr("mainLinkName")) Then
                    rtnInfo(i).Result = "リンクフィールド名が設定されておりません。"
                    rtnInfo(i).rtnCode = 1002
                    mainLinkName = ""
                Else
                    mainLinkName = Trim(dr("mainLinkName").ToString)
                End If

                If IsDBNull(dr("subTableName")) Then
                    rtnInfo(i).Result = "サブテーブル名が設定されておりません。"
                    rtnInfo(i).rtnCode = 1002
                    subTableName = ""
                Else
                    subTableName = Trim(dr("subTableName").ToString)
                End If

                If IsDBNull(dr("subLinkName")) Then
                    rtnInfo(i).Result = "リンクフィールド名が設定されておりません。"
                    rtnInfo(i).rtnCode = 1002
                    subLinkName = ""
                Else
                    subLinkName = Trim(dr("subLinkName").ToString)
                End If

                If dr("subTableFlag2") = True Then
                    subTableFlag2 = -1
                Else
                    subTableFlag2 = 0
                End If

                If subTableFlag2 = -1 Then

                    If IsDBNull(dr("subExcelFileName2")) Then
                        rtnInfo(i).Result = "定義ファイルが設定されておりません。"
                        rtnInfo(i).rtnCode = 1002
                        subExcelFileName2 = ""
                    Else
                        subExcelFileName2 = Trim(dr("subExcelFileName2").ToString)
                    End If


                    If IsDBNull(dr("subTableName2")) Then
                        rtnInfo(i).Result = "サブテーブル名が設定されておりません。"
                        rtnInfo(i).rtnCode = 1002
                        subTableName2 = ""
                    Else
                        subTableName2 = Trim(dr("subTableName2").ToString)
                    End If

                    If IsDBNull(dr("subTable2LinkName")) Then
                        rtnInfo(i).Result = "リンクフィールド名が設定されておりません。"
                        rtnInfo(i).rtnCode = 1002
                        subTable2LinkName = ""
                    Else
                        subTable2LinkName = Trim(dr("subTable2LinkName").ToString)
                    End If

                    If IsDBNull(dr("subTable1LinkName")) Then
                        rtnInfo(i).Result = "リンクフィールド名が設定されておりません。"
                        rtnInfo(i).rtnCode = 1002
                        subTable1LinkName = ""
                    Else
                        subTable1LinkName = Trim(dr("subTable1LinkName").ToString)
                    End If

                Else

                    ' Cleared so a row without a second sub table does not inherit one from an
                    ' earlier row.
                    subExcelFileName2 = ""
                    subTableName2 = ""
                    subTable2LinkName = ""
                    subTable1LinkName = ""

                End If

            Else
                ' Clears every sub-table setting so a row without sub tables cannot reuse names
                ' left by an earlier row.
                subExcelFileName = ""
                mainLinkName = ""
                subTableName = ""
                subLinkName = ""
                subExcelFileName2 = ""
                subTableName2 = ""
                subTable2LinkName = ""
                subTable1LinkName = ""

            End If


            If IsDBNull(dr("AttachFolder").ToString) Then
                strAttachFolder = ""
            Else
                strAttachFolder = dr("AttachFolder").ToString
            End If

            If IsDBNull(dr("AttachField1").ToString) Then
                strAttachField1 = ""
            Else
                strAttachField1 = dr("AttachField1").ToString
            End If

            If IsDBNull(dr("AttachField2").ToString) Then
                strAttachField2 = ""
            Else
                strAttachField2 = dr("AttachField2").ToString
            End If

            If IsDBNull(dr("AttachField3").ToString) Then
                strAttachField3 = ""
            Else
                strAttachField3 = dr("AttachField3").ToString
            End If

            If IsDBNull(dr("AttachField4").ToString) Then
                strAttachField4 = ""
            Else
                strAttachField4 = dr("AttachField4").ToString
            End If

            If IsDBNull(dr("AttachField5").ToString) Then
                strAttachField5 = ""
            Else
                strAttachField5 = dr("AttachField5").ToString
            End If

            If dr("SendErrorMail") = True Then
                SendErrFlag = True
            Else
                SendErrFlag = False
            End If

            ' DBNull.ToString returns an empty string, so IsNullOrEmpty treats a null column and
            ' an empty one alike.
            If String.IsNullOrEmpty(dr("FromAddress").ToString) Then
                strFromAdd = ""
            Else
                strFromAdd = dr("FromAddress").ToString
            End If

            If String.IsNullOrEmpty(dr("ToAddress").ToString) Then
                strToAdd = ""
            Else
                strToAdd = dr("ToAddress").ToString
            End If

            If String.IsNullOrEmpty(dr("SMTPServer").ToString) Then
                strSMTPServer = ""
            Else
                strSMTPServer = dr("SMTPServer").ToString
            End If

            If dr("SMTPAuth") = True Then
                SMTPAuthFlag = True
            Else
                SMTPAuthFlag = False
            End If

            If String.IsNullOrEmpty(dr("SMTPAccount").ToString) Then
                strSMTPAccount = ""
            Else
                strSMTPAccount = dr("SMTPAccount").ToString
            End If

            If String.IsNullOrEmpty(dr("SMTPPasswd").ToString) Then
                strSMTPPasswd = ""
            Else
                CryptFlag = "Pass"
                Dim encSmptpPasswd As String = dr("SMTPPasswd").ToString.Trim
                Cryptogram.Decrypt(encSmptpPasswd)
                strSMTPPasswd = OrgPasswd
            End If

            If String.IsNullOrEmpty(dr("SMTPPort").ToString) Then
                ' An empty SMTP port falls back to 25, the standard SMTP port.
                SMTPPortNo = CShort(25)
            Else
                SMTPPortNo = CShort(dr("SMTPPort").ToString)
            End If

            ' Replaces the account set earlier with the account and server joined by "@".
            ' strPOP3ServerName is assigned only on the POP3 path, so other rows join whatever
            ' value it currently holds.
            rtnInfo(i).Account = Trim(strPop3Account) & "@" & Trim(strPOP3ServerName)
            rtnInfo(i).execDate = Now

            Dim mailRet As Integer

            Try
                ' A failure to write the start log entry is swallowed, so logging problems do not
                ' stop the run.
                addEventLogStart(i)
            Catch ex As Exception
            End Try

            ' Table mode 4 loads no tables here; every other mode fills the main table and any sub
            ' tables before the mail step.
            If TableMode = 4 Then

            Else

                Dim ds As New DataSet("MainSet")

                ' ＳＱＬ文字１ ***************************************************************************************
                If dbFileTypeFlag = "40" Or dbFileTypeFlag = "50" Then

                    ' Types 40 and 50, compared as text under Option Strict Off, open the target
                    ' through ODBC using setConnectionString.
                    Dim odbcConn As New OdbcConnection(setConnectionString)

                    Try


                        MainTableName = tableName.Trim

                        ' With sub tables, the main rows are sorted on the main link field so they
                        ' come back ordered by the key that joins them to the sub tables.
                        If subTableFlag = 0 Then
                            strSQL = "SELECT * FROM " & MainTableName
                        Else
                            strSQL = "SELECT * FROM " & MainTableName & " ORDER BY " & mainLinkName.ToString.Trim
                        End If

                        Dim odbcCMD As New OdbcCommand(strSQL, odbcConn)
                        Dim odbcDap As New OdbcDataAdapter
                        odbcDap.SelectCommand = odbcCMD

                        'Connectionを開く
                        odbcConn.Open()

                        'プリペアド・ステートメントの作成
                        Try
                            odbcDap.SelectCommand.Prepare()
                            odbcDap.Fill(ds, "TMain")
                        Catch exc As Exception
                            ' A failed Fill returns -108 and ends the run. Leaving the Try by GoTo
                            ' still runs Finally, so the connection is closed. Any other error in
                            ' the outer Try is swallowed, and tbl and schema keep their previous
                            ' contents.
                            retVal = -108
                            GoTo _ErrHandler
                        End Try

                        tbl = ds.Tables("TMain")

                        ' The query runs a second time on the still-open connection only to read
                        ' column metadata with GetSchemaTable. This has to happen before Finally
                        ' closes the connection.
                        Dim odbcDR As OdbcDataReader = odbcDap.SelectCommand.ExecuteReader()
                        schema = odbcDR.GetSchemaTable()
                        odbcDR.Close()

                    Catch exc As Exception
                    Finally
                        ' 後処理****************************************************

                        If Not odbcConn Is Nothing Then
                            odbcConn.Close()
                        End If

                        ' **************************************************************

                    End Try

                    If subTableFlag = -1 Then

                        Dim dts As New DataSet("Sub1Set")
                        ' Sub table 1 gets its own connection. Errors here are swallowed, so on
                        ' failure tbl1 and schema1 keep whatever they held before.
                        Dim tcn As New OdbcConnection(setConnectionString)

                        Try

                            SubTable1Name = subTableName.Trim

                            Dim cmdc As New OdbcCommand("SELECT * FROM " & SubTable1Name, tcn)
                            Dim dapc As New OdbcDataAdapter
                            dapc.SelectCommand = cmdc
                            tcn.Open()
                            dapc.SelectCommand.Prepare()
                            dapc.Fill(dts, "TSub1")
                            tbl1 = dts.Tables("TSub1")
                            Dim drc As OdbcDataReader = dapc.SelectCommand.ExecuteReader()
                            schema1 = drc.GetSchemaTable()
                            drc.Close()

                        Catch exc As Exception


                        Finally

                            ' 後処理****************************************************

                            If Not tcn Is Nothing Then
                                tcn.Close()
                            End If

                            ' **************************************************************

                        End Try

                        If subTableFlag2 = -1 Then

                            Dim dts2 As New DataSet("Sub2Set")
                            ' Sub table 2 is loaded the same way into tbl2 and schema2, on a
                            ' separate connection, only when the second sub-table flag is set.
                            Dim tcn2 As New OdbcConnection(setConnectionString)

                            Try

                                SubTable2Name = Trim(subTableName2)

                                Dim cmdc2 As New OdbcCommand("SELECT * FROM " & SubTable2Name, tcn2)
                                Dim dapc2 As New OdbcDataAdapter

                                dapc2.SelectCommand = cmdc2

                                tcn2.Open()
                                dapc2.SelectCommand.Prepare()
                                dapc2.Fill(dts2, "TSub2")
                                tbl2 = dts2.Tables("TSub2")
                                Dim drc2 As OdbcDataReader = dapc2.SelectCommand.ExecuteReader()
                                schema2 = drc2.GetSchemaTable()
                                drc2.Close()

                            Catch exc As Exception



                            Finally
                                ' 後処理****************************************************

                                If Not tcn2 Is Nothing Then
                                    tcn2.Close()
                                End If
                                ' **************************************************************

                            End Try

                        End If

                    End If

                    ' ＳＱＬ文字２ ***************************************************************************************
                Else


                    Dim cn1 As New OleDbConnection(setConnectionString)

                    Try

                        ' Excel sheets have to be named in brackets with a trailing $: a table
                        ' name of Sheet1 becomes [Sheet1$]. Every other type uses the trimmed name
                        ' as it is.
                        Select Case dbFileTypeFlag
                            Case 0, 1, 20, 21, 40 'Files
                                MainTableName = tableName.Trim
                            Case 10, 11 'Excel
                                MainTableName = "[" & tableName.Trim & "$]"
                            Case 30 'XML
                                MainTableName = tableName.Trim
                            Case Else
                                MainTableName = tableName.Trim
                        End Select

                        cn1.Open()

                        If subTableFlag = 0 Then
                            strSQL = "SELECT * FROM " & MainTableName
                        Else
                            strSQL = "SELECT * FROM " & MainTableName & " ORDER BY " & mainLinkName.ToString.Trim
                        End If

                        ' This constructor builds the adapter's SelectCommand from the SQL text
                        ' and the open connection, so Prepare and ExecuteReader below act on that
                        ' command.
                        Dim oleDap As New OleDbDataAdapter(strSQL, cn1)

                        'プリペアド・ステートメントの作成
                        Try
                            oleDap.SelectCommand.Prepare()
                            oleDap.Fill(ds, "TMain")
                        Catch exc As Exception
                            retVal = -108
                            GoTo _ErrHandler
                        End Try

                        tbl = ds.Tables("TMain")

                        Dim oleDR As OleDbDataReader = oleDap.SelectCommand.ExecuteReader()
                        schema = oleDR.GetSchemaTable()
                        oleDR.Close()

                    Catch exc As Exception
                    Finally
                        ' 後処理****************************************************

                        If Not cn1 Is Nothing Then
                            cn1.Close()
                        End If

                        ' **************************************************************

                    End Try

                    If subTableFlag = -1 Then

                        Dim dts As New DataSet("Sub1Set")
                        ' Same loading steps as the ODBC path for sub table 1, with Excel sheet
                        ' names bracketed the same way as the main table.
                        Dim cn11 As New OleDbConnection(setConnectionString)

                        Try

                            Select Case dbFileTypeFlag
                                Case 0, 1, 20, 21, 40 'Files
                                    SubTable1Name = subTableName.Trim
                                Case 10, 11 'Excel
                                    SubTable1Name = "[" & subTableName.Trim & "$]"
                                Case 30 'XML
                                    SubTable1Name = subTableName.Trim
                                Case Else
                                    SubTable1Name = subTableName.Trim
                            End Select

                            cn11.Open()
                            Dim dap As New OleDbDataAdapter("SELECT * FROM " & SubTable1Name, cn11)
                            dap.SelectCommand.Prepare()
                            dap.Fill(dts, "TSub1")
                            tbl1 = dts.Tables("TSub1")
                            Dim dr1 As OleDbDataReader = dap.SelectCommand.ExecuteReader()
                            schema1 = dr1.GetSchemaTable()
                            dr1.Close()

                        Catch exc As Exception

                        Finally

                            ' 後処理****************************************************

                            If Not cn11 Is Nothing Then
                                cn11.Close()
                            End If

                            ' **************************************************************

                        End Try

                        If subTableFlag2 = -1 Then

                            Dim dts2 As New DataSet("Sub2Set")
                            ' Sub table 2 on the OLE DB path; a failure is swallowed, so tbl2 and
                            ' schema2 keep their earlier contents.
                            Dim cn3 As New OleDbConnection(setConnectionString)

                            Try

                                Select Case dbFileTypeFlag
                                    Case 0, 1, 20, 21, 40 'Files
                                        SubTable2Name = Trim(subTableName2)
                                    Case 10, 11 'Excel
                                        SubTable2Name = "[" & Trim(subTableName2) & "$]"
                                    Case 30 'XML
                                        SubTable2Name = Trim(subTableName2)
                                    Case Else
                                        SubTable2Name = Trim(subTableName2)
                                End Select

                                cn3.Open()

                                Dim dap2 As New OleDbDataAdapter("SELECT * FROM " & SubTable2Name, cn3)

                                dap2.SelectCommand.Prepare()
                                dap2.Fill(dts2, "TSub2")
                                tbl2 = dts2.Tables("TSub2")
                                Dim dr2 As OleDbDataReader = dap2.SelectCommand.ExecuteReader()
                                schema2 = dr2.GetSchemaTable()
                                dr2.Close()

                            Catch exc As Exception

                            Finally
                                ' 後処理****************************************************

                                If Not cn3 Is Nothing Then
                                    cn3.Close()
                                End If
                                ' **************************************************************

                            End Try

                        End If

                    End If
                End If

            End If

            Dim TargetFile As Short
            ' The ConnectRule row's ID is what identifies the configuration to getMail and
            ' ConvertMail.
            TargetFile = dr("ID")

            If StopFlag = 1 Then
                ' Once StopFlag is 1, the current and remaining configurations get no mail step,
                ' and the run ends at _ErrHandler.
                GoTo _ErrHandler
            End If

            ' メイン処理
            If recvMethod = 0 Then
                ' Passing i lets the mail step write into the same rtnInfo entry this loop has
                ' been filling.
                mailRet = getMail(i, TargetFile, ConnMode)
            Else
                mailRet = ConvertMail(i, TargetFile)
            End If

            ' Codes 100, 101, -104, -110, -111, -112 and -113 log the row, set the status label
            ' and end the run. Codes 102, 103, 104, 107 and -105 only mark the entry with 1002 and
            ' go on. For the positive codes, non-POP3 rows get an empty Result.
            If mailRet = 0 Then
                'Normal To Be Here
            ElseIf mailRet = 100 Then

                If recvMethod = 0 Then
                    rtnInfo(i).Result = "POP3サーバー名ならびにポート番号を確認してください"
                Else
                    rtnInfo(i).Result = ""
                End If

                rtnInfo(i).rtnCode = 1002
                ' The row is logged here because jumping to _ErrHandler skips the addEventLog call
                ' at the end of the loop.
                addEventLog(i)
                F_Calvibex.lblState.Text = "処理を中止しました。イベントログを確認してください。"
                GoTo _ErrHandler

            ElseIf mailRet = 101 Then

                If recvMethod = 0 Then
                    rtnInfo(i).Result = "ユーザー名またはパスワードを確認してください。"
                Else
                    rtnInfo(i).Result = ""
                End If

                rtnInfo(i).rtnCode = 1002
                addEventLog(i)
                F_Calvibex.lblState.Text = "処理を中止しました。イベントログを確認してください。"
                GoTo _ErrHandler

            ElseIf mailRet = 102 Then

                If recvMethod = 0 Then
                    rtnInfo(i).Result = "メールボックスにメールがありません。"
                Else
                    rtnInfo(i).Result = ""
                End If

                rtnInfo(i).rtnCode = 1002

            ElseIf mailRet = 103 Then

                If recvMethod = 0 Then
                    rtnInfo(i).Result = "メールの件数取得に失敗しました。"
                Else
                    rtnInfo(i).Result = ""
                End If
                rtnInfo(i).rtnCode = 1002

            ElseIf mailRet = 104 Then

                If recvMethod = 0 Then
                    rtnInfo(i).Result = "ヘッダーの取得に失敗しました。"
                Else
                    rtnInfo(i).Result = ""
                End If

                rtnInfo(i).rtnCode = 1002


            ElseIf mailRet = 107 Then

                If recvMethod = 0 Then
                    rtnInfo(i).Result = "メールの取得に失敗しました。"
                Else
                    rtnInfo(i).Result = ""
                End If

                rtnInfo(i).rtnCode = 1002

            Else
                If mailRet = -104 Then
                    rtnInfo(i).Result = "データベースファイルが存在しない可能性があります。"
                    rtnInfo(i).rtnCode = 1002
                    addEventLog(i)
                    F_Calvibex.lblState.Text = "処理を中止しました。イベントログを確認してください。"
                    GoTo _ErrHandler
                ElseIf mailRet = -105 Then
                    rtnInfo(i).Result = "何らかの理由でメールの取得に失敗しました。"
                    rtnInfo(i).rtnCode = 1002
                ElseIf mailRet = -110 Then
                    rtnInfo(i).Result = "テータベースにテーブルが見つかりません。"
                    rtnInfo(i).rtnCode = 1002
                    addEventLog(i)
                    F_Calvibex.lblState.Text = "処理を中止しました。イベントログを確認してください。"
                    GoTo _ErrHandler

                ElseIf mailRet = -111 Then
                    rtnInfo(i).Result = "定義ファイルが見つかりません。"
                    rtnInfo(i).rtnCode = 1002
                    addEventLog(i)
                    F_Calvibex.lblState.Text = "処理を中止しました。イベントログを確認してください。"
                    GoTo _ErrHandler

                ElseIf mailRet = -112 Then
                    rtnInfo(i).Result = "定義ファイルを確認してください。"
                    rtnInfo(i).rtnCode = 1002
                    addEventLog(i)
                    F_Calvibex.lblState.Text = "処理を中止しました。イベントログを確認してください。"
                    GoTo _ErrHandler

                ElseIf mailRet = -113 Then
                    rtnInfo(i).Result = "サブテーブル1またはサブテーブル2のテーブル名に予約語が使用されている可能性があります。"
                    rtnInfo(i).rtnCode = 1002
                    addEventLog(i)
                    F_Calvibex.lblState.Text = "処理を中止しました。イベントログを確認してください。"
                    GoTo _ErrHandler

                End If
            End If

            ' Every row that was not stopped is logged here, including rows already marked with
            ' code 1002.
            retVal2 = addEventLog(i)

            ' A positive log result updates the registry state, but only outside ModeFlag and only
            ' while TrialLevel is 0.
            If retVal2 > 0 And ModeFlag = 0 Then
                If TrialLevel = 0 Then
                    ClassRegistry.setStateValue(1)

                    ' setLicenseNote runs only when setTrialLimitValue returns 0.
                    If ClassRegistry.setTrialLimitValue = 0 Then
                        setLicenseNote()
                    End If

                End If

            End If

            ' Advancing i moves the next configuration to the next rtnInfo entry.
            i = i + 1
        Loop

        ' The reader and the settings connection are closed only on this path, after all rows have
        ' been read.
        dr.Close()

        ' レジストリへRAS間隔を登録
        setRASInterval()

        If Not cn Is Nothing Then
            cn.Close()
        End If

_ErrHandler:
        ' A scheduled run that ended early sets its next time too, or Timer1 would start it again
        ' at once.
        If autoConnectMode <> 0 And nextExecTime <= Now Then setRASInterval()

        ' Returns 0, or -108 after a failed main table Fill; row-level results are reported
        ' through rtnInfo, not through this value.
        Return retVal

    End Function
End Module
