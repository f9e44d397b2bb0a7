' Reads fields out of a received mail and prepares the database side that receives them.
' getFromAddress decodes the From header held in tmpHeader, AddressPickOut and ConvertHeaderDate
' clean an address and a date, and getCurrency pulls a number out of text. checkDefTableName,
' getFieldName and LinkNumMax check the target table, load its column list and read its highest
' link number. setTextData clears the field buffers and calls analysisMailStr, which splits the
' body into the module-level mailText/mailNo arrays that getMailStr later searches by key. Because
' of that shared state, analysisMailStr must run before getMailStr, and getFieldName must size
' fieldData before setTextData clears it.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.IO

Partial Module Module_Main


    ''' <summary>
    ''' Returns the decoded display text of the From header in tmpHeader, and also stores it in the
    ''' module-level strHeaderFrom. Text around MIME encoded words ("=?charset?B?...?=" or "?Q?") is
    ''' kept, encoded payloads are decoded, and up to five folded lines are joined in order. Returns
    ''' "" when no From field is found or when any step throws.
    ''' </summary>
    Function getFromAddress() As String

        Dim i As Integer
        Dim tmpLineNo(5) As Integer
        Dim tmpStr(5) As String
        Dim tmpStrEnc(5) As String
        Dim tmpFrom As String = ""
        Dim tmpStrfind As String = Nothing
        Dim ofs As Short
        Dim findPos As Integer
        Dim tmpfindPos As Integer
        Dim encode As Short
        Dim strEncode As String
        Dim strEncodeUpper As String
        Try
            tmpStrfind = tmpHeader.ToLower()
            ' The match needs a CRLF before "from:", so a From field on the very first header line
            ' is not found. Searching the lowercased copy makes the field name case-insensitive,
            ' and its positions are then used on tmpHeader itself.
            findPos = tmpStrfind.IndexOf(ControlChars.CrLf + "from:")
            ' 7 is the length of CRLF plus "from:", so findPos lands just after the colon.
            ofs = 7
            If findPos = -1 Then
                getFromAddress = ""
                Exit Function
            End If
            findPos = findPos + ofs
            ' The value ends at the next CRLF, or at the end of the header when From is the last
            ' field.
            tmpLineNo(0) = tmpHeader.IndexOf(ControlChars.CrLf, findPos)
            If tmpLineNo(0) = -1 Then
                tmpLineNo(0) = tmpHeader.Length
            End If
            If tmpLineNo(0) >= 0 Then
                tmpStr(0) = tmpHeader.Substring(findPos, tmpLineNo(0) - findPos).Trim()
            Else
                tmpStr(0) = tmpHeader.Substring(findPos).Trim()
            End If
            ' The CRLF comes right after the colon, so the value is empty on the From line itself.
            ' It is then taken from the next line, starting at that line's first "=?".
            If tmpLineNo(0) = findPos Then
                tmpLineNo(0) = tmpHeader.IndexOf(ControlChars.CrLf, findPos + 2)
                tmpfindPos = tmpHeader.IndexOf("=?", (findPos + 2))
                tmpStr(0) = tmpHeader.Substring(tmpfindPos, tmpLineNo(0) - tmpfindPos).Trim()
            Else
                tmpfindPos = findPos
                tmpStr(0) = tmpHeader.Substring(findPos, tmpLineNo(0) - findPos).Trim()
            End If
            'エンコーディング取得
            Dim firstZure As Integer = tmpStr(0).IndexOf("=?") + 2
            If firstZure >= 2 Then
                strEncode = tmpStr(0).Substring(firstZure, tmpStr(0).IndexOf("?", firstZure) - firstZure)
            Else
                strEncode = "unknown"
            End If
            ' A UTF-8 Q-encoded word that does not close on this line is read again from tmpHeader
            ' up to the first "?=" followed by CRLF. The CRLFs are then removed so the word is
            ' decoded in one piece.
            If tmpStr(0).ToLower.StartsWith("=?utf-8?q?=") AndAlso Not tmpStr(0).EndsWith("?=" & ControlChars.CrLf) Then
                tmpLineNo(0) = tmpHeader.IndexOf("?=" & ControlChars.CrLf, findPos) + 2
                tmpStr(0) = tmpHeader.Substring(tmpfindPos, tmpLineNo(0) - tmpfindPos).Trim()
                tmpStr(0) = tmpStr(0).Replace(ControlChars.CrLf, "")
            End If
            ' encode is the length of the prefix "=?" + charset + "?B?". For "UTF-8" that is 2 + 5
            ' + 3 = 10, so findPos + encode points at the first payload character.
            encode = strEncode.Length + 5
            '----ここまで取得----
            strEncodeUpper = strEncode.ToUpper
            i = 0

            ' Each pass handles one physical line, tmpStr(i). tmpFrom is never reset, so it
            ' accumulates the decoded text of all lines handled so far.
            Do
                ' Searches run on an uppercased copy so that charset and B/Q markers match in any
                ' case, while substrings are cut from the original line.
                tmpStrEnc(i) = tmpStr(i).ToUpper
                findPos = tmpStrEnc(i).IndexOf("=?" & strEncodeUpper & "?B?")
                Dim findPosQ As Integer = tmpStrEnc(i).IndexOf("=?" & strEncodeUpper & "?Q?")
                If findPos >= 0 Then
                    Dim stPos As Integer
                    stPos = 0
                    ' Walks every B-encoded word on the line. Plain text before each word is
                    ' appended trimmed, then the decoded payload is appended. stPos moves past
                    ' each closing "?=" so the next search starts after it.
                    Do
                        If findPos >= 0 Then
                            tmpFrom = tmpFrom + tmpStr(i).Substring(stPos, findPos - stPos).Trim()
                        Else
                            tmpFrom = tmpFrom + tmpStr(i).Substring(stPos).Trim()
                        End If
                        If findPos >= 0 Then
                            ' An encoded word without a closing "?=" ends the walk, and nothing
                            ' from it is decoded.
                            If tmpStr(i).IndexOf("?=", findPos) = -1 Then
                                findPos = -1
                            Else
                                tmpFrom = tmpFrom + ToSjis_ConvB(Base64Decode(tmpStr(i).Substring(findPos + encode, tmpStr(i).IndexOf("?=", findPos) - (findPos + encode))), strEncode)
                            End If
                        End If
                        If findPos = -1 Then Exit Do
                        stPos = tmpStrEnc(i).IndexOf("?=", findPos) + 2
                        findPos = tmpStrEnc(i).IndexOf("=?" & strEncodeUpper & "?B?", stPos)
                    Loop
                    tmpStr(i) = tmpFrom.Replace(ControlChars.CrLf, "")
                ElseIf findPosQ >= 0 Then
                    ' Only the first Q-encoded word on the line is decoded. Text before and after
                    ' it is not copied.
                    tmpFrom = tmpFrom + DecodeQP(tmpStr(i).Substring(findPosQ + encode, tmpStr(i).IndexOf("?=", findPosQ + encode) - (findPosQ + encode)))
                    tmpStr(i) = tmpFrom.Replace(ControlChars.CrLf, "")
                Else
                    ' ESC "$B" is the ISO-2022-JP escape that switches to JIS X 0208. Only raw
                    ' lines that contain it go through the converter; others are appended
                    ' unchanged.
                    If tmpStr(i).IndexOf(Chr(27) & "$B") = -1 Then
                        tmpFrom = tmpFrom + tmpStr(i)
                    Else
                        tmpFrom = tmpFrom + ToSjis_Conv(tmpStr(i), "iso-2022-jp")
                    End If
                    tmpStr(i) = tmpFrom.Replace(ControlChars.CrLf, "")
                End If
                ' strHeaderFrom is overwritten on every pass, so after the loop it holds the text
                ' of all joined lines.
                strHeaderFrom = tmpStr(i)
                ' A line that starts with a space or tab continues the previous header field
                ' (folding). It is read up to its CRLF and decoded on the next pass, while any
                ' other first character ends the field.
                If tmpHeader.Substring(tmpLineNo(i) + 2, 1) = " " Then
                    tmpLineNo(i + 1) = tmpHeader.IndexOf(ControlChars.CrLf, tmpLineNo(i) + 3)
                    tmpStr(i + 1) = tmpHeader.Substring(tmpLineNo(i) + 2, tmpLineNo(i + 1) - tmpLineNo(i)).Trim()
                ElseIf tmpHeader.Substring(tmpLineNo(i) + 2, 1) = ControlChars.Tab Then
                    tmpLineNo(i + 1) = tmpHeader.IndexOf(ControlChars.CrLf, tmpLineNo(i) + 3)
                    tmpStr(i + 1) = tmpHeader.Substring(tmpLineNo(i) + 2, tmpLineNo(i + 1) - tmpLineNo(i)).Trim()
                    tmpStr(i + 1) = tmpStr(i + 1).Replace(ControlChars.Tab, "")
                Else
                    Exit Do
                End If
                i = i + 1
            Loop While i <= 4
            getFromAddress = strHeaderFrom.Trim()
        Catch ex As Exception
            getFromAddress = ""
        End Try
    End Function

    ''' <summary>
    ''' Reduces an address field to the bare address. The text between the first "&lt;" and the
    ''' first "&gt;" is kept when a "&lt;" exists, and then every double quote is removed. For
    ''' example, `"Taro" &lt;x&gt;` becomes "x", and `"Taro"` becomes "Taro". ByRef, so the caller's
    ''' string is changed too.
    ''' </summary>
    Function AddressPickOut(ByRef strTarget As String) As String
        Dim pos As Short
        If InStr(strTarget, "<") > 0 Then
            strTarget = Mid(strTarget, InStr(strTarget, "<") + 1, InStr(strTarget, ">") - InStr(strTarget, "<") - 1)
        End If
        pos = 0
        Do While InStr(strTarget, Chr(34)) > 0
            pos = InStr(strTarget, Chr(34))
            If pos = 1 Then
                strTarget = Mid(strTarget, 2)
            Else
                strTarget = Mid(strTarget, 1, pos - 1) + Mid(strTarget, pos + 1)
            End If
        Loop
        AddressPickOut = strTarget
    End Function

    ''' <summary>
    ''' Parses a mail Date value such as "Mon, day Mon year hh:mm:ss +hhmm" and shifts it to UTC+9.
    ''' Any parse or conversion error returns the OLE Automation zero date instead of raising.
    ''' ByRef, so the caller's string is left trimmed.
    ''' </summary>
    Function ConvertHeaderDate(ByRef strdate As String) As Date
        Dim tmpTime As Date
        Dim diffTime As Short
        Dim tmpStr1 As String
        Dim strSp() As String
        On Error GoTo ErrorCatch
        ' Runs of two spaces are collapsed once, so that Split gives one token per part in common
        ' layouts.
        strdate = Replace(Trim(strdate), "  ", " ")
        tmpStr1 = Left(strdate, 5)
        If InStr(tmpStr1, ",") Then
            strSp = Split(strdate, " ")
        Else
            ' When there is no weekday with a comma in the first five characters, a dummy "AAA, "
            ' is prefixed. This keeps day, month, year, time and zone at indexes 1 to 5.
            strSp = Split("AAA, " & strdate, " ")
        End If
        tmpTime = Date.Parse(strSp(1) & "-" & strSp(2) & "-" & strSp(3) & " " & strSp(4))
        If InStrRev(strSp(5), Chr(10)) Then
            ' diffTime is the number of hours to add to reach UTC+9. "+0000" gives 9 - 0 = 9,
            ' "+0900" gives 0, and "-0500" gives 14. Half-hour zones such as "+0530" give 3.7,
            ' which is rounded to 4 when stored in the Short.
            diffTime = 9 - CShort(Left(strSp(5), InStrRev(strSp(5), Chr(10)))) / 100
        Else
            diffTime = 9 - CShort(strSp(5)) / 100
        End If
        ' OA dates count days, so the hour shift is added as diffTime / 24 of a day.
        Return Date.FromOADate(tmpTime.ToOADate + (diffTime / 24))
ErrorCatch:
        Return Date.FromOADate(0)
    End Function

    ''' <summary>
    ''' Returns the text from the first digit to the last digit of tmpStr, passed through CDec and
    ''' Str. "abc12.5xyz" has its first digit at 4 and its last at 7, so "12.5" is converted and
    ''' returned as " 12.5", with Str's leading space for non-negative values. Returns "" when
    ''' tmpStr has no digit.
    ''' </summary>
    Function getCurrency(ByRef tmpStr As String) As String
        Dim num As Short
        Dim strLen As Short
        Dim secondNum As Short
        getCurrency = ""
        strLen = tmpStr.Length
        For num = 1 To strLen
            If IsNumeric(Mid(tmpStr, num, 1)) Then
                secondNum = num
                Exit For
            End If
        Next
        If secondNum = 0 Then Exit Function
        For num = strLen To 1 Step -1
            If IsNumeric(Mid(tmpStr, num, 1)) Then
                strLen = num
                Exit For
            End If
        Next
        If secondNum = 0 Then Exit Function
        getCurrency = Str(CDec(Mid(tmpStr, secondNum, (strLen - secondNum + 1))))
    End Function

    ''' <summary>
    ''' Checks whether the Access file named by the module field tableFileName (not a parameter)
    ''' contains a user table named tmpTableName. Returns -1 if the file is missing, 0 if the table
    ''' is found, and -2 if it is not found or the connection fails.
    ''' </summary>
    Function checkDefTableName(ByRef tmpTableName As String, ByRef AccessPwd As String) As Short
        Dim Cn As New ADODB.Connection
        Dim cnt As Object
        Dim rs As Recordset
        Dim tmpFileName As String = RTrim(nbitcom.oTrim(tableFileName))
        If FileExists(tmpFileName) = False Then
            checkDefTableName = -1  ' NotExistFile
            Exit Function
        End If
        ' Flag 0 uses the Jet 4.0 provider and flag 1 uses the ACE 12.0 provider. With any other
        ' flag no connection string is set, so Open fails and the password message is shown.
        If dbFileTypeFlag = 0 Then  'ADD 1998/10/09
            Cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" & nbitcom.oTrim(tableFileName) & ";" & "Jet OLEDB:Database Password=" & AccessPwd & ";"
        ElseIf dbFileTypeFlag = 1 Then
            Cn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;" & "Data Source=" & Trim(nbitcom.oTrim(tableFileName)) & ";" & "Jet OLEDB:Database Password=" & AccessPwd & ";"
        End If
        ' Only Open is guarded. Any failure there, not only a wrong password, jumps to SKIP, and
        ' later errors propagate to the caller.
        On Error GoTo SKIP
        Cn.Open()
        On Error GoTo 0
        rs = Cn.OpenSchema(SchemaEnum.adSchemaTables)
        cnt = 0
        Do Until rs.EOF
            ' Only rows of type "TABLE" are compared, so views and system tables never match. The
            ' trimmed names are compared case-sensitively.
            If rs.Fields("TABLE_TYPE").Value = "TABLE" Then
                If Trim(tmpTableName) = Trim(rs.Fields("TABLE_NAME").Value) Then
                    checkDefTableName = 0
                    rs.Close()
                    Cn.Close()
                    Exit Function
                End If
            End If
            rs.MoveNext()
        Loop
        rs.Close()
        Cn.Close()
        checkDefTableName = -2
        Exit Function
SKIP:
        MessageBox.Show("データベースのパスワードが正しくありません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        checkDefTableName = -2
    End Function

    ''' <summary>
    ''' Loads the column list from the module-level schema table into the 1-based DBField array
    ''' (name, size, provider type). fieldData is sized to match and fieldNum is set to the column
    ''' count. Element 0 stays unused. Any exception is swallowed, leaving the arrays partly filled.
    ''' </summary>
    Sub getFieldName(ByRef tmpTableName As String)
        Dim num As Integer
        Dim row As DataRow
        Try
            ReDim DBField(schema.Rows.Count)
            ReDim fieldData(schema.Rows.Count)
            fieldNum = schema.Rows.Count
            num = 1
            For Each row In schema.Rows
                DBField(num).name = row("ColumnName")
                DBField(num).Size = row("ColumnSize")
                DBField(num).Type = row("ProviderType")
                num = num + 1
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the largest value of the link column subLinkName in tmpTableName. The result is -1
    ''' when a file-based target is missing or the query fails. It is 0 when the table name or link
    ''' column is blank, or when the maximum cannot be read as a Short, for example on an empty
    ''' table.
    ''' </summary>
    Function LinkNumMax(ByRef tmpServerName As String, ByRef tmpFileName As String, ByRef tmpTableName As String) As Short
        Dim tmpConnection As DbConnection = Nothing
        Dim tmpCmd As DbCommand
        Dim cSQL As String
        Dim rd As DbDataReader
        If String.IsNullOrEmpty(tmpTableName) Then
            Exit Function
        End If

        Select Case dbFileTypeFlag
            ' Flags 0, 1, 10 and 11 name a file, so the file must exist before connecting.
            Case 0, 1, 10, 11   'ADD 1998/10/09 '150531
                ' 出力先ファイルが存在するか検索
                If File.Exists(tmpFileName) = False Then
                    MessageBox.Show("出力先ファイル(" & tmpFileName & ")が存在しないため処理を中止します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    LinkNumMax = -1
                    Exit Function
                End If
        End Select
        Dim connectionString As String = setConnectionString()
        ' Flags 40 and 50 connect through ODBC, and every other flag uses OLE DB. Both use the
        ' string built by setConnectionString.
        If dbFileTypeFlag = "40" Or dbFileTypeFlag = "50" Then
            tmpConnection = New System.Data.Odbc.OdbcConnection(connectionString)
            tmpCmd = New System.Data.Odbc.OdbcCommand
        Else
            tmpConnection = New System.Data.OleDb.OleDbConnection(connectionString)
            tmpCmd = New System.Data.OleDb.OleDbCommand
        End If
        Try
            With tmpCmd
                .Connection = tmpConnection
                tmpConnection.Open()
                ' The connection is opened before this check, so a bad connection string is
                ' reported even when no link column is configured.
                If subLinkName.Trim() = "" Then
                    LinkNumMax = 0
                    Exit Function
                End If
                cSQL = "SELECT MAX(" & Trim(subLinkName) & ") FROM " & tmpTableName
                Debug.Print(cSQL)
                .CommandText = cSQL
                rd = .ExecuteReader()
                ' A failed Read or a value that does not convert to Short, such as DBNull, is
                ' swallowed here and leaves the result at 0.
                Try
                    rd.Read()
                    LinkNumMax = rd.GetValue(0)
                    Exit Function
                Catch ex As Exception
                End Try
                rd.Close()
                tmpConnection.Close()
            End With
        Catch ex As Exception
            MessageBox.Show("LinkNumMaxの処理でエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            LinkNumMax = -1
        Finally
            ' Finally also runs on the Exit Function paths inside the Try, so the connection is
            ' closed on every exit from this block.
            If tmpConnection IsNot Nothing Then
                tmpConnection.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Fills the field buffers from one mail text. The buffers are cleared, analysisMailStr builds
    ''' the line tables, and then each CR-terminated line of tmpData is handed to the setter chosen
    ''' by TableMode, together with the rest of the text from that line on. The function value is
    ''' never assigned, so it returns 0.
    ''' </summary>
    Function setTextData(ByRef tmpData As String) As Short
        Dim endPos As Integer
        Dim fieldNo As Integer
        Dim headerLen As Integer
        Dim num As Integer
        Dim strSep As String
        Dim recNo As Integer = 1
        Dim stPos As Integer
        Dim lineStr As String
        Dim restStr As String
        Cut255 = 0
        headerLen = tmpHeader.Length
        For num = 1 To fieldNum
            fieldData(num) = ""
        Next
        fieldMemo = ""
        strSep = vbCr
        ' tmpData is ByRef, so analysisMailStr also appends a CR to it here. That guarantees the
        ' last line is terminated for the walk below.
        analysisMailStr(tmpData)
        num = 1
        stPos = 1
        fieldNo = 1
        Do While stPos < tmpData.Length
            ' FinedString is given the 1-based start and the CR separator. The line runs from
            ' stPos up to the returned end position.
            endPos = nbitcom.FinedString(stPos, tmpData, strSep)
            lineStr = Mid(tmpData, stPos, endPos - stPos)
            restStr = Mid(tmpData, stPos, tmpData.Length - stPos)
            If TableMode = 1 Then
                setTextStr(lineStr, restStr)
            ElseIf TableMode = 2 Then
                ' With TeigiOption set in mode 2, lines that start before position
                ' tmpHeader.Length go to the plain setter, and only later lines go to setTextStrE.
                ' That setter carries fieldNo from line to line.
                If TeigiOption Then
                    If stPos < headerLen Then
                        setTextStr(lineStr, restStr)
                    Else
                        fieldNo = setTextStrE(recNo, lineStr, restStr, fieldNo)
                    End If
                Else
                    fieldNo = setTextStrE(recNo, lineStr, restStr, fieldNo)
                End If
            ElseIf TableMode = 3 Then
                setTextStrH(lineStr, restStr)
            End If
            ' Skips the CR and the LF that follows it. This assumes CRLF line ends.
            stPos = endPos + 2
        Loop
    End Function

    ''' <summary>
    ''' Splits mailStr into the 1-based mailText array and fills mailNo with the field number for
    ''' each line. mailTextNo is always at least 1, because a CR is appended first. The function
    ''' value is never assigned.
    ''' </summary>
    Function analysisMailStr(ByRef mailStr As String) As Short
        Dim pos As Integer
        Dim stPos As Integer = 1
        Dim strLen As Integer
        Dim prevNo As Short = 1
        ' Appending CR terminates the last line. Because the parameter is ByRef, the caller's
        ' string keeps the extra CR.
        mailStr = mailStr & vbCr
        ' 行数を数える
        mailTextNo = 0
        pos = InStr(stPos, mailStr, vbCr)
        Do While pos > 0
            mailTextNo = mailTextNo + 1
            stPos = pos + 1
            pos = InStr(stPos, mailStr, vbCr)
        Loop
        ' Arrays are 1-based, so they are sized to the line count and element 0 is unused.
        ReDim mailText(mailTextNo)
        ReDim mailNo(mailTextNo)
        ' 各行のテキストを取得
        stPos = 1
        mailTextNo = 0
        pos = InStr(stPos, mailStr, vbCr)
        Do While pos > 0
            ' After the first line, pos points one past each CR, so later lines keep their CR. For
            ' "ab\r\ncd\r\nef\r" the lines are "ab", "cd\r" and "ef\r". getMailStr relies on that
            ' trailing CR when it trims values.
            mailTextNo = mailTextNo + 1
            strLen = pos - stPos
            mailText(mailTextNo) = Mid(mailStr, stPos, strLen)
            ' A line that starts with the LF of a CRLF pair has that LF removed.
            If Left(mailText(mailTextNo), 1) = vbLf Then
                mailText(mailTextNo) = Mid(mailText(mailTextNo), 2)
            End If
            stPos = pos + 1
            pos = InStr(stPos, mailStr, vbCr)
            If pos > 0 Then
                pos = pos + 1
            End If
        Loop
        ' 各行に対応するフィールドNoを取得
        For pos = 1 To mailTextNo
            ' Modes 1 and 3 map each line on its own, while mode 2 also passes the last non-zero
            ' field number found.
            If TableMode = 1 Then
                mailNo(pos) = serchFieldName(mailText(pos))
            ElseIf TableMode = 2 Then
                mailNo(pos) = serchFieldNameE(mailText(pos), prevNo)
                If mailNo(pos) > 0 Then
                    prevNo = mailNo(pos)
                End If
            ElseIf TableMode = 3 Then
                mailNo(pos) = serchFieldName(mailText(pos))
            End If
        Next
        ' フィールドNoのない行は直前の行のフィールドNoを引き継ぐ
        stPos = mailNo(1)
        For pos = 1 To mailTextNo
            If stPos > 0 And mailNo(pos) = 0 Then
                mailNo(pos) = stPos
            Else
                stPos = mailNo(pos)
            End If
        Next
    End Function

    ''' <summary>
    ''' Finds the first body line whose key equals tmpStr and returns its value through rtnStr,
    ''' trimmed at the end, or "" when no line matches. For long text types, the following lines
    ''' that share the same mailNo are appended, joined by LF. The function returns 0 whether or not
    ''' an error occurs. On an error a message is shown and rtnStr is left unchanged.
    ''' </summary>
    Function getMailStr(ByRef tmpStr As String, ByRef tmpType As Integer, ByRef tmpSize As Integer, ByRef tmpOfs As Short, ByRef rtnStr As Object, NextKey As String) As Short
        Dim lineNo As Integer
        Dim bracketFlag As Short
        Dim nextNo As Integer
        Dim sepPos As Short
        Dim fieldNo As Integer
        Dim rtnData As String = ""
        Dim lineStr As String
        Dim keyStr As String
        Try
            bracketFlag = 0
            For lineNo = 1 To mailTextNo
                lineStr = mailText(lineNo).TrimStart()
                ' 区切り文字の位置を取得
                If Separator = 1 Then
                    sepPos = lineStr.IndexOf(":")
                ElseIf Separator = 2 Then
                    sepPos = lineStr.IndexOf(";")
                ElseIf Separator = 3 Then
                    sepPos = lineStr.IndexOf("=")
                ElseIf Separator = 4 Then
                    sepPos = lineStr.IndexOf("-")
                ElseIf Separator = 5 Then
                    sepPos = lineStr.IndexOf("]")
                    bracketFlag = 1
                ElseIf Separator = 11 Then
                    sepPos = lineStr.IndexOf("：")
                ElseIf Separator = 12 Then
                    sepPos = lineStr.IndexOf("；")
                ElseIf Separator = 13 Then
                    sepPos = lineStr.IndexOf("＝")
                ElseIf Separator = 14 Then
                    sepPos = lineStr.IndexOf("－")
                ElseIf Separator = 15 Then
                    sepPos = lineStr.IndexOf("］")
                    bracketFlag = 1
                ElseIf Separator = 21 Then
                    sepPos = lineStr.IndexOf("】")
                    bracketFlag = 1
                Else
                    sepPos = lineStr.IndexOf(":")
                End If
                ' sepPos must be above 0, so a line that starts with the separator has no key and
                ' is skipped.
                If sepPos > 0 Then
                    If bracketFlag = 0 Then
                        keyStr = lineStr.Substring(0, sepPos).TrimEnd()
                        ' The key also matches when tmpStr is the key with a leading "_", or the
                        ' key with each "-" turned into "_". So a mail line "Mail-Addr: x" fills a
                        ' field named "Mail_Addr".
                        If keyStr = tmpStr Or "_" & keyStr = tmpStr Or Replace(keyStr, "-", "_") = tmpStr Then
                            fieldNo = mailNo(lineNo)
                            ' The value runs from after the separator to the end of the line,
                            ' without the trailing CR that lines after the first carry.
                            ' "Name:Taro\r" with the separator at 4 gives "Taro".
                            rtnData = lineStr.Substring(sepPos + 1).TrimEnd(ControlChars.Cr)
                            ' Continuation lines with the same mailNo are appended only for long
                            ' text types. For flags 0, 1, 20, 21 and 30 these are the ADO types
                            ' 201 and 203 (long varchar and long wide varchar), or 200 and 202
                            ' (varchar and wide varchar) when the size exceeds 255.
                            Select Case dbFileTypeFlag
                                Case 0, 1, 20, 21, 30
                                    If tmpType = 201 Or tmpType = 203 Then
                                        For nextNo = lineNo + 1 To mailTextNo
                                            If mailNo(nextNo) = fieldNo Then
                                                rtnData = rtnData & vbLf & mailText(nextNo)
                                            Else
                                                ' Setting nextNo to mailTextNo ends the inner For at
                                                ' the first line that belongs to a different field.
                                                lineNo = nextNo - 1
                                                nextNo = mailTextNo
                                            End If
                                        Next
                                    ElseIf (tmpType = 200 Or tmpType = 202) AndAlso tmpSize > 255 Then
                                        For nextNo = lineNo + 1 To mailTextNo
                                            If mailNo(nextNo) = fieldNo Then
                                                rtnData = rtnData & vbLf & mailText(nextNo)
                                            Else
                                                lineNo = nextNo - 1
                                                nextNo = mailTextNo
                                            End If
                                        Next
                                    End If
                                Case 10, 11
                                    ' For flags 10 and 11 continuation lines are always appended,
                                    ' each without its last character (its CR). A CR inside the
                                    ' first value is taken to be its last character and removed.
                                    If rtnData.IndexOf(ControlChars.Cr) > 0 Then
                                        rtnData = rtnData.Substring(0, rtnData.Length - 1)
                                    End If
                                    For nextNo = lineNo + 1 To mailTextNo
                                        If mailNo(nextNo) = fieldNo Then
                                            ' A first value that starts with CR counts as empty,
                                            ' so the first continuation line becomes the value
                                            ' without a leading LF.
                                            If rtnData.IndexOf(ControlChars.Cr) = 0 Then
                                                rtnData = ""
                                            ElseIf rtnData.IndexOf(ControlChars.Lf) = 0 Then
                                                rtnData = rtnData.Substring(0, 2)
                                            End If
                                            ' A non-empty NextKey stops the appending at the first
                                            ' continuation line that contains it. That line is not
                                            ' included.
                                            If NextKey = "" Then
                                                If rtnData <> "" Then
                                                    rtnData = rtnData & vbLf & mailText(nextNo).Substring(0, mailText(nextNo).Length - 1)
                                                Else
                                                    rtnData = mailText(nextNo).Substring(0, mailText(nextNo).Length - 1)
                                                End If
                                            ElseIf mailText(nextNo).IndexOf(NextKey) = -1 Then
                                                If rtnData <> "" Then
                                                    rtnData = rtnData & vbLf & mailText(nextNo).Substring(0, mailText(nextNo).Length - 1)
                                                Else
                                                    rtnData = mailText(nextNo).Substring(0, mailText(nextNo).Length - 1)
                                                End If
                                            Else
                                                Exit For
                                            End If
                                        Else
                                            lineNo = nextNo - 1
                                            nextNo = mailTextNo
                                        End If
                                    Next
                                ' For flag 40 the numbers follow the OdbcType enumeration: NText
                                ' (12) and Text (18) always take continuation lines, and NVarChar
                                ' (13) and VarChar (22) take them only when the size exceeds 255.
                                Case 40
                                    If tmpType = 12 Or tmpType = 18 Then
                                        For nextNo = lineNo + 1 To mailTextNo
                                            If mailNo(nextNo) = fieldNo Then
                                                rtnData = rtnData & vbLf & mailText(nextNo)
                                            Else
                                                lineNo = nextNo - 1
                                                nextNo = mailTextNo
                                            End If
                                        Next
                                    ElseIf (tmpType = 13 Or tmpType = 22) AndAlso tmpSize > 255 Then
                                        For nextNo = lineNo + 1 To mailTextNo
                                            If mailNo(nextNo) = fieldNo Then
                                                rtnData = rtnData & vbLf & mailText(nextNo)
                                            Else
                                                lineNo = nextNo - 1
                                                nextNo = mailTextNo
                                            End If
                                        Next
                                    End If
                            End Select
                            ' Only the first matching line is used, even if the key appears again
                            ' later.
                            Exit For
                        End If
                    ElseIf bracketFlag = 1 AndAlso lineStr.Substring(1, sepPos - 1).TrimEnd() = tmpStr Then
                        fieldNo = mailNo(lineNo)
                        ' The length is taken from the untrimmed mailText line minus 2, which also
                        ' drops the trailing CR. "[Name]Taro\r" has length 11 and sepPos 5, which
                        ' gives Substring(6, 4) = "Taro".
                        rtnData = lineStr.Substring(sepPos + 1, mailText(lineNo).Length - sepPos - 2)
                        Select Case dbFileTypeFlag
                            Case 0, 1, 20, 21, 30
                                If tmpType = 201 Or tmpType = 203 Then
                                    For nextNo = lineNo + 1 To mailTextNo
                                        If mailNo(nextNo) = fieldNo Then
                                            rtnData = rtnData & vbLf & mailText(nextNo)
                                        Else
                                            lineNo = nextNo - 1
                                            nextNo = mailTextNo
                                        End If
                                    Next
                                ElseIf (tmpType = 200 Or tmpType = 202) AndAlso tmpSize > 255 Then
                                    For nextNo = lineNo + 1 To mailTextNo
                                        If mailNo(nextNo) = fieldNo Then
                                            rtnData = rtnData & vbLf & mailText(nextNo)
                                        Else
                                            lineNo = nextNo - 1
                                            nextNo = mailTextNo
                                        End If
                                    Next
                                End If
                            Case 10, 11
                                If rtnData.IndexOf(ControlChars.Cr) > 0 Then
                                    rtnData = rtnData.Substring(0, rtnData.Length - 1)
                                End If
                                For nextNo = lineNo + 1 To mailTextNo
                                    If mailNo(nextNo) = fieldNo Then
                                        If rtnData.IndexOf(ControlChars.Cr) = 0 Then
                                            rtnData = ""
                                        ElseIf rtnData.IndexOf(ControlChars.Lf) = 0 Then
                                            rtnData = rtnData.Substring(0, 2)
                                        End If
                                        If NextKey = "" Then
                                            If rtnData <> "" Then
                                                rtnData = rtnData & vbLf & mailText(nextNo).Substring(0, mailText(nextNo).Length - 1)
                                            Else
                                                rtnData = mailText(nextNo).Substring(0, mailText(nextNo).Length - 1)
                                            End If
                                        ElseIf mailText(nextNo).IndexOf(NextKey) = -1 Then
                                            If rtnData <> "" Then
                                                rtnData = rtnData & vbLf & mailText(nextNo).Substring(0, mailText(nextNo).Length - 1)
                                            Else
                                                rtnData = mailText(nextNo).Substring(0, mailText(nextNo).Length - 1)
                                            End If
                                        Else
                                            Exit For
                                        End If
                                    Else
                                        lineNo = nextNo - 1
                                        nextNo = mailTextNo
                                    End If
                                Next
                            Case 40
                                If tmpType = 12 Or tmpType = 18 Then
                                    For nextNo = lineNo + 1 To mailTextNo
                                        If mailNo(nextNo) = fieldNo Then
                                            rtnData = rtnData & vbLf & mailText(nextNo)
                                        Else
                                            lineNo = nextNo - 1
                                            nextNo = mailTextNo
                                        End If
                                    Next
                                ElseIf (tmpType = 13 Or tmpType = 22) AndAlso tmpSize > 255 Then
                                    For nextNo = lineNo + 1 To mailTextNo
                                        If mailNo(nextNo) = fieldNo Then
                                            rtnData = rtnData & vbLf & mailText(nextNo)
                                        Else
                                            lineNo = nextNo - 1
                                            nextNo = mailTextNo
                                        End If
                                    Next
                                End If
                        End Select
                        Exit For
                    End If
                End If
            Next
            ' For flags 10 and 11, values longer than 255 characters are cut to 255. Cut255
            ' records this, and setTextData resets it for each mail.
            If (dbFileTypeFlag = 10 Or dbFileTypeFlag = 11) AndAlso rtnData.Length > 255 Then
                rtnData = rtnData.Substring(0, 255)
                Cut255 = 1
            End If
            rtnStr = rtnData.TrimEnd()
            getMailStr = 0
        Catch ex As Exception
            MessageBox.Show("getMailStrの処理でエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

End Module
