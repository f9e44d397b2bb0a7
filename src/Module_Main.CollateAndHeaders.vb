' Reads values out of raw mail header text and marks matching rows in a database table whose table
' name, field names, connection string and file-type flag come from module-level state.
' CollateMailData and CollateMailData2 build an UPDATE from that state. They run it through OLE DB
' or ODBC depending on dbFileTypeFlag, and return 0 on success or a negative code on failure. The
' get* readers all take the header text plus a lowercased copy of it. They search the copy so that
' header names match in any case, then cut the value out of either string at the same positions,
' so the two strings must line up character for character. When a header is missing or cannot be
' parsed, each reader falls back to a default or to an empty string.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.Odbc
Partial Module Module_Main
    '返信先テーブル操作ルーチン

    '各種ファイルフォーマットへの接続文字列とSQL文の切り替え

    Function CollateMailData() As Short
        'Maildataテーブル内に送信元アドレスが存在す る場合、返信用テーブル内の該当するメールアド レスフィールドを更新する。
        '請求１～４用に「請求用」チャートを設定する。
        Dim values() As String
        ' Everything after the first blank line of TmpMessage is treated as the list of keys. If
        ' there is no blank line, IndexOf gives -1 and the text is taken from index 3.
        Dim tmpListString As String = TmpMessage.Substring(TmpMessage.IndexOf(vbCrLf & vbCrLf) + 4)
        Dim targetString As String = tmpListString
        Dim sqlStr As String = Nothing
        Dim fromMailAddress As String 'メールアドレス
        Dim lbracketNum, rbracketNum As Integer
        ' Splitting on vbCr alone leaves a leading vbLf on every line after the first; the Trim
        ' calls below remove it. A trailing line break gives a last element that trims to "", so
        ' one more UPDATE runs with an empty key.
        values = targetString.Split(vbCr)
        ' The bar itself is driven by mailTextNo further down; only the label text tracks the
        ' progress of this list.
        F_Calvibex.ProgressBar1.Minimum = 0
        F_Calvibex.ProgressBar1.Maximum = 100

        sqlStr = Nothing

        ' Refreshes the module-level strFromAddress as a side effect before any database work.
        strFromAddress = getFromAddress()
        lbracketNum = strHeaderFrom.IndexOf("<")
        rbracketNum = strHeaderFrom.IndexOf(">")
        'Fromヘッダに、「<>」が含まれていた場合、メールアドレス
        'のみで比較する。含まれない場合、アドレス全体で比較する
        If lbracketNum >= 0 Then 'メールアドレスを<>から抜き出す
            fromMailAddress = strHeaderFrom.Substring(lbracketNum + 1, rbracketNum - lbracketNum - 1)
        Else
            fromMailAddress = strHeaderFrom '<>がなかった場合全体で
        End If

        ' Return codes: -301 when a connection cannot be opened, -302 when a statement fails, -1
        ' for any other exception, and 0 otherwise.
        Try

            '接続文字列
            '「返信フラグ」が付与されているレコードに対しては、
            'mailaddressフィールドの値を比較する。
            'メールアドレスが一致すれば、返信処理は完了。

            '返信先更新SQL文の設定　'20150302
            ' cnt is the last index, not the count, so the last line shows 100%. With 5 lines cnt
            ' is 4 and cnt1 runs 0 to 4, giving 0, 25, 50, 75 and 100%.
            Dim cnt As Integer = values.GetUpperBound(0)
            ' When the match field and the mark field are the same, a single statement copies the
            ' first body line into the rows keyed by the second line. Otherwise, every line is
            ' used as a key and the mark is set to 1.
            If CollateFldName = MarkFldName Then
                '照合項目と更新項目を同時にセットする場合
                'Sql文の設定
                Select Case dbFileTypeFlag
                    ' These flags get bracketed identifiers, so table and field names may contain
                    ' spaces; flags 30, 40 and 50 get bare names.
                    Case 0, 1, 20, 21
                        sqlStr = "UPDATE [" & Trim(tableName) & "] SET [" & MarkFldName & "]=? WHERE [" & CollateFldName & "]=?"
                        q = q + 1
                    Case 30
                        sqlStr = "UPDATE " & Trim(tableName) & " SET " & MarkFldName & "=? WHERE " & CollateFldName & "=?"
                        q = q + 1
                    Case 40, 50
                        sqlStr = "UPDATE " & Trim(tableName) & " SET " & MarkFldName & "=? WHERE " & CollateFldName & "=?"
                        q = q + 1
                    Case 10, 11
                        ' Appends "$" inside the brackets, which is the worksheet table notation
                        ' the OLE DB providers use.
                        sqlStr = "UPDATE [" & Trim(tableName) & "$] SET [" & MarkFldName & "]=? WHERE [" & CollateFldName & "]=?"
                        q = q + 1
                    ' An unlisted flag leaves sqlStr as Nothing. No Case in the next Select
                    ' matches it, so nothing runs and the function still returns 0.
                    Case Else
                End Select
                'SQL実行
                Select Case dbFileTypeFlag
                    Case 0, 1, 10, 11, 20, 21, 30
                        Dim OleDbConnection1 As OleDbConnection
                        OleDbConnection1 = New OleDbConnection(setConnectionString)
                        Try
                            OleDbConnection1.Open()
                        Catch ex As Exception
                            Return -301
                        End Try
                        ' Both providers bind "?" placeholders by position, so the order of
                        ' AddWithValue calls is what matters: first the SET value, then the WHERE
                        ' key.
                        Dim OleDbCommand1 As OleDbCommand = New OleDbCommand(sqlStr, OleDbConnection1)
                        Try
                            ' A body with only one line makes values(1) throw here; the Catch
                            ' closes the connection and returns -302.
                            OleDbCommand1.Parameters.AddWithValue("?", values(0).Trim)
                            OleDbCommand1.Parameters.AddWithValue("?", values(1).Trim)
                            OleDbCommand1.ExecuteNonQuery()
                        Catch ex As Exception
                            OleDbConnection1.Close()
                            Return -302
                        End Try
                        If OleDbConnection1 IsNot Nothing Then
                            '接続を閉じる
                            OleDbConnection1.Close()
                        End If
                    Case 40, 50
                        Dim OdbcConnection1 As OdbcConnection
                        OdbcConnection1 = New OdbcConnection(setConnectionString)
                        Try
                            OdbcConnection1.Open()
                        Catch ex As Exception
                            Return -301
                        End Try
                        Try
                            Dim OdbcCommand1 As OdbcCommand = New OdbcCommand(sqlStr, OdbcConnection1)
                            OdbcCommand1.Parameters.AddWithValue("?", values(0).Trim)
                            OdbcCommand1.Parameters.AddWithValue("?", values(1).Trim)
                            OdbcCommand1.ExecuteNonQuery()
                        Catch ex As Exception
                            OdbcConnection1.Close()
                            Return -302
                        End Try
                        If OdbcConnection1 IsNot Nothing Then
                            '接続を閉じる
                            OdbcConnection1.Close()
                        End If
                End Select
            Else
                '照合項目を特定し、更新項目を請求用にする場合
                Dim cnt1 As Integer = 0
                ' Each key opens and closes its own connection and no transaction is used, so when
                ' a later line fails, the updates for earlier lines are already stored.
                For Each s As String In values
                    ' Pumps pending window messages so the label and progress bar repaint during a
                    ' long list.
                    Application.DoEvents()
                    ' The bar shows the module-level mailTextNo, which must stay within the 0 to
                    ' 100 range set above or the assignment throws.
                    F_Calvibex.ProgressBar1.Value = mailTextNo
                    If cnt = 0 Then
                        F_Calvibex.lblState.Text = "メールアドレス照合中　100%"
                    Else
                        ' Int truncates the percentage; with cnt 3 and cnt1 1 it gives 33.
                        F_Calvibex.lblState.Text = "メールアドレス照合中　" & Int(cnt1 / cnt * 100) & "%"
                    End If
                    F_Calvibex.lblState.Refresh()
                    Select Case dbFileTypeFlag
                        Case 0, 1, 20, 21
                            ' The mark value is the literal 1 in the SQL text, so only the key is
                            ' bound as a parameter.
                            sqlStr = "UPDATE [" & Trim(tableName) & "] SET [" & MarkFldName & "]= 1 WHERE [" & CollateFldName & "]=?"
                        Case 30
                            sqlStr = "UPDATE " & Trim(tableName) & " SET " & MarkFldName & "= 1 WHERE " & CollateFldName & "=?"
                            q = q + 1
                        Case 40, 50
                            sqlStr = "UPDATE " & Trim(tableName) & " SET " & MarkFldName & "= 1 WHERE " & CollateFldName & "=?"
                            q = q + 1
                        Case 10, 11
                            sqlStr = "UPDATE [" & Trim(tableName) & "$] SET [" & MarkFldName & "]= 1 WHERE [" & CollateFldName & "]=?"
                            q = q + 1
                        Case Else

                    End Select
                    Select Case dbFileTypeFlag
                        Case 0, 1, 10, 11, 20, 21, 30
                            Dim OleDbConnection1 As OleDbConnection
                            OleDbConnection1 = New OleDbConnection(setConnectionString)
                            Try
                                OleDbConnection1.Open()
                            Catch ex As Exception
                                Return -301
                            End Try
                            Dim OleDbCommand1 As OleDbCommand = New OleDbCommand(sqlStr, OleDbConnection1)
                            Try
                                ' values(cnt1) is the same element as s, because cnt1 starts at 0
                                ' and advances once per pass.
                                OleDbCommand1.Parameters.AddWithValue("?", values(cnt1).Trim)
                                OleDbCommand1.ExecuteNonQuery()
                            Catch ex As Exception
                                OleDbConnection1.Close()
                                Return -302
                            End Try
                            If OleDbConnection1 IsNot Nothing Then
                                '接続を閉じる
                                OleDbConnection1.Close()
                            End If
                        Case 40, 50
                            Dim OdbcConnection1 As OdbcConnection
                            OdbcConnection1 = New OdbcConnection(setConnectionString)
                            Try
                                OdbcConnection1.Open()
                            Catch ex As Exception
                                Return -301
                            End Try
                            Try
                                Dim OdbcCommand1 As OdbcCommand = New OdbcCommand(sqlStr, OdbcConnection1)
                                OdbcCommand1.Parameters.AddWithValue("?", values(cnt1).Trim)
                                OdbcCommand1.ExecuteNonQuery()
                            Catch ex As Exception
                                OdbcConnection1.Close()
                                Return -302
                            End Try
                            If OdbcConnection1 IsNot Nothing Then
                                '接続を閉じる
                                OdbcConnection1.Close()
                            End If
                    End Select
                    cnt1 = cnt1 + 1
                Next
            End If
            ' Reached after every key was processed, or when the flag matched no Case.
            Return 0
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Marks the rows whose match field equals the sender address taken from strHeaderFrom. Each
    ''' step and each return code follows CollateMailData, except that there is a single key and
    ''' each connection is closed in a Finally.
    ''' </summary>
    Function CollateMailData2() As Short
        '新方式で追加 20090217
        'Mailaddressテーブル内に送信元アドレスが存在する場合、受信テーブル内の該当するメールアドレスレフィールドを更新する。

        Dim sqlStr As String = Nothing

        Dim fromMailAddress As String 'メールアドレス
        Dim lbracketNum, rbracketNum As Integer

        strFromAddress = getFromAddress()

        lbracketNum = strHeaderFrom.IndexOf("<")
        rbracketNum = strHeaderFrom.IndexOf(">")
        'Fromヘッダに、「<>」が含まれていた場合、メールアドレス
        'のみで比較する。含まれない場合、アドレス全体で比較する
        If lbracketNum >= 0 Then 'メールアドレスを<>から抜き出す
            fromMailAddress = strHeaderFrom.Substring(lbracketNum + 1, rbracketNum - lbracketNum - 1)
        Else
            fromMailAddress = strHeaderFrom '<>がなかった場合全体で
        End If

        Try

            '返信先更新SQL文の設定　20150302
            Select Case dbFileTypeFlag
                Case 0, 1, 20, 21
                    sqlStr = "UPDATE [" & tableName.Trim & "] SET [" & MarkFldName & "]= 1 WHERE [" & CollateFldName & "]=?"
                    q = q + 1
                Case 30
                    sqlStr = "UPDATE " & tableName.Trim & " SET " & MarkFldName & "= 1 WHERE " & CollateFldName & "=?"
                    q = q + 1
                Case 40, 50
                    sqlStr = "UPDATE " & tableName.Trim & " SET " & MarkFldName & "= 1 WHERE " & CollateFldName & "=?"
                    q = q + 1
                Case 10, 11
                    sqlStr = "UPDATE [" & tableName.Trim & "$] SET [" & MarkFldName & "]= 1 WHERE [" & CollateFldName & "]=?"
                    q = q + 1
                Case Else
            End Select
            Select Case dbFileTypeFlag
                Case 0, 1, 10, 11, 20, 21, 30
                    Dim OleDbConnection1 As OleDbConnection
                    OleDbConnection1 = New OleDbConnection(setConnectionString)
                    Try
                        OleDbConnection1.Open()
                    Catch ex As Exception
                        Return -301
                    End Try
                    Dim OleDbCommand1 As OleDbCommand = New OleDbCommand(sqlStr, OleDbConnection1)
                    Try
                        ' The bare address is the only bound value; the mark is the literal 1
                        ' already in sqlStr.
                        OleDbCommand1.Parameters.AddWithValue("?", fromMailAddress)
                        OleDbCommand1.ExecuteNonQuery()
                    Catch ex As Exception
                        ' The Finally block still runs before this value is returned, so the
                        ' connection is closed on both success and failure.
                        Return -302
                    Finally
                        If OleDbConnection1 IsNot Nothing Then
                            '接続を閉じる
                            OleDbConnection1.Close()
                        End If
                    End Try
                Case 40, 50
                    Dim OdbcConnection1 As OdbcConnection
                    OdbcConnection1 = New OdbcConnection(setConnectionString)
                    Try
                        OdbcConnection1.Open()
                    Catch ex As Exception
                        Return -301
                    End Try
                    Try
                        Dim OdbcCommand1 As OdbcCommand = New OdbcCommand(sqlStr, OdbcConnection1)
                        OdbcCommand1.Parameters.AddWithValue("?", fromMailAddress)
                        OdbcCommand1.ExecuteNonQuery()
                    Catch ex As Exception
                        Return -302
                    Finally
                        If OdbcConnection1 IsNot Nothing Then
                            '接続を閉じる
                            OdbcConnection1.Close()
                        End If
                    End Try
            End Select
            Return 0
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns the Date header value, reformatted when it parses and left as written when it does
    ''' not. It also stores the text after the weekday in strHeaderOrgDate. It returns "" when there
    ''' is no Date line.
    ''' </summary>
    Function getDate(ByVal HeaderTxt As String, ByVal HeaderTxtLow As String) As String
        'Dateはそのままのかたちで
        Try

            Dim tmpA As Integer
            Dim tmpB As Integer
            Dim tmpC As Integer
            Dim ResultString As String
            Dim wkValues() As String
            Dim wkString As String
            Dim myfi_FormatInfo As System.Globalization.DateTimeFormatInfo
            Dim myString As String
            ' addNum is the length of the CrLf plus "date:" (2 + 5); the variant with a space
            ' before the colon needs 8.
            tmpA = HeaderTxtLow.IndexOf(vbCrLf & "date:")
            Dim addNum As Short = 7
            If tmpA = -1 Then
                tmpA = HeaderTxtLow.IndexOf(vbCrLf & "date :")
                addNum = 8
            End If

            ' Only matches after a line break count; a match at index 0 is treated like a missing
            ' header.
            If tmpA > 0 Then
                tmpC = HeaderTxtLow.IndexOf(vbCrLf, tmpA + 2)
                tmpA = tmpA + addNum
                If tmpC = -1 Then
                    ResultString = HeaderTxt.Substring(tmpA)
                Else
                    ResultString = HeaderTxt.Substring(tmpA, tmpC - tmpA)
                End If

                ' Drops everything up to the first comma, so "Tue, 5 Mar ..." becomes " 5 Mar
                ' ...". A comma at index 0 is kept.
                tmpB = ResultString.IndexOf(","c)
                If tmpB > 0 Then
                    ResultString = ResultString.Substring(tmpB + 1)
                End If

                ''順方向の表記に修正20101013
                strHeaderOrgDate = ResultString
                ' strHeaderOrgDate was assigned before the Trim, so the fallback returns the text
                ' with its leading space.
                Try
                    ResultString = ResultString.Trim
                    ' Expected parts are day, month abbreviation, year and time; anything after
                    ' the fourth part, such as the zone offset, is ignored. A doubled space yields
                    ' an empty part and the parse fails.
                    wkValues = ResultString.Split(" ")
                    myfi_FormatInfo = New System.Globalization.DateTimeFormatInfo()
                    ' The month name is looked up case-sensitively among the invariant
                    ' abbreviations, so "5 Mar" becomes "05 03". An unknown name gives -1 + 1 =
                    ' "00", which ParseExact rejects.
                    myString = wkValues(0).ToString.PadLeft(2, "0"c) & " " & (Array.IndexOf(myfi_FormatInfo.AbbreviatedMonthNames, wkValues(1)) + 1).ToString.PadLeft(2, "0"c) & " " & _
                    wkValues(2) & " " & wkValues(3)

                    wkString = "dd MM yyyy HH:mm:ss"
                    ' The resulting Date is turned into the String return value by the implicit
                    ' conversion that Option Strict Off allows, so the output format follows the
                    ' current culture.
                    getDate = DateTime.ParseExact(myString, wkString, Nothing)
                    Exit Function
                Catch ex As Exception
                    '元の形式で書き込む
                    getDate = strHeaderOrgDate
                    Exit Function
                End Try
            Else
                getDate = ""
                Exit Function
            End If

        Catch ex As Exception
            getDate = ""
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Returns the trimmed Message-ID value from its own line only, with any angle brackets kept.
    ''' It returns "" when the header is absent or an exception occurs.
    ''' </summary>
    Function getMessageID(ByVal HeaderTxt As String, ByVal HeaderTxtLow As String) As String
        Try

            Dim tmpA As Integer
            Dim tmpB As Integer
            Dim ResultString As String
            Dim addNum As Short = 13
            ' addNum is 2 for the CrLf plus 11 for "message-id:"; the fallback forms without CrLf
            ' subtract those 2.
            tmpA = HeaderTxtLow.IndexOf(vbCrLf & "message-id:")
            If tmpA = -1 Then
                tmpA = HeaderTxtLow.IndexOf(vbCrLf & "message-id :")
                addNum = 14
                If tmpA = -1 Then
                    ' Used only when no line starts with the name, for example when it is the very
                    ' first header of the text.
                    tmpA = HeaderTxtLow.IndexOf("message-id:")
                    addNum = 11
                    If tmpA = -1 Then
                        tmpA = HeaderTxtLow.IndexOf("message-id :")
                        addNum = 12
                    End If
                End If
            End If

            If tmpA >= 0 Then
                tmpA = tmpA + addNum
                ' The line end is found in HeaderTxt at the same offset, so a folded continuation
                ' line is not included.
                tmpB = HeaderTxt.IndexOf(vbCrLf, tmpA)
                If tmpB >= 0 Then
                    ResultString = HeaderTxt.Substring(tmpA, tmpB - tmpA)
                    getMessageID = ResultString.Trim
                    Exit Function
                Else
                    ResultString = HeaderTxt.Substring(tmpA)
                    getMessageID = ResultString.Trim
                    Exit Function
                End If
            Else
                getMessageID = ""
                Exit Function
            End If

        Catch ex As Exception
            getMessageID = ""
            Exit Function
        End Try
    End Function


    ''' <summary>
    ''' Returns the media type of the Content-Type header without its parameters, and "text/plain"
    ''' when the header is missing or cannot be cut out.
    ''' </summary>
    Function getContentType(ByVal HeaderTxt As String, ByVal HeaderTxtLow As String) As String

        Try

            Dim tmpA As Integer
            Dim tmpB As Integer
            Dim tmpC As Integer
            Dim ResultString As String
            Dim addNum As Short = 15
            '流れをはっきりさせるためにややこしい事をしている
            tmpA = HeaderTxtLow.IndexOf(vbCrLf & "content-type:")
            If tmpA = -1 Then
                tmpA = HeaderTxtLow.IndexOf(vbCrLf & "content-type :")
                addNum = 16
                If tmpA = -1 Then
                    tmpA = HeaderTxtLow.IndexOf("content-type:")
                    addNum = 13
                    If tmpA = -1 Then
                        tmpA = HeaderTxtLow.IndexOf("content-type :")
                        addNum = 14
                    End If
                End If
            End If

            If tmpA >= 0 Then
                ' Both positions are taken before addNum is added. The line-end search starts two
                ' characters in so it skips the CrLf that prefixed the match.
                tmpB = HeaderTxt.IndexOf(";"c, tmpA)
                tmpC = HeaderTxt.IndexOf(vbCrLf, tmpA + 2)
                tmpA = tmpA + addNum
                ' For "Content-Type: text/plain; charset=..." the ";" comes before the line end,
                ' so "text/plain" is returned.
                If tmpB >= 0 And tmpB < tmpC Then
                    '最後に付加されている";"がある場合。後にパラメータが続くもの
                    ResultString = HeaderTxt.Substring(tmpA, tmpB - tmpA)
                    getContentType = ResultString.Trim
                    Exit Function
                ElseIf tmpC >= 0 And (tmpB = -1 Or tmpB > tmpC) Then
                    ResultString = HeaderTxt.Substring(tmpA, tmpC - tmpA)
                    getContentType = ResultString.Trim
                    Exit Function
                ElseIf tmpB >= 0 And tmpC = -1 Then
                    ResultString = HeaderTxt.Substring(tmpA, tmpB - tmpA)
                    getContentType = ResultString.Trim
                    Exit Function
                Else
                    ' Neither a ";" nor a line break follows, so even a type on the final line
                    ' falls back to the default.
                    getContentType = "text/plain"
                    Exit Function
                End If
            Else
                getContentType = "text/plain"
                Exit Function
            End If

        Catch ex As Exception
            getContentType = "text/plain"
            Exit Function

        End Try
    End Function


    ''' <summary>
    ''' Returns the lowercased charset parameter with quotes removed, searching the whole header
    ''' text and taking the first occurrence. It falls back to the module-level strCharset when none
    ''' is found or parsing throws.
    ''' </summary>
    Function getCharset(ByVal HeaderTxt As String, ByVal HeaderTxtLow As String) As String
        'Add 20120807

        Try
            Dim tmpA As Integer
            Dim tmpB As Integer
            Dim tmpC As Integer
            Dim ResultString As String
            Dim addNum As Short = 8
            tmpA = HeaderTxtLow.IndexOf("charset=")
            If tmpA = -1 Then
                tmpA = HeaderTxtLow.IndexOf("charset =")
                addNum = 9
            End If

            If tmpA >= 0 Then
                tmpB = HeaderTxt.IndexOf(";"c, tmpA)
                tmpC = HeaderTxt.IndexOf(vbCrLf, tmpA)
                tmpA = tmpA + addNum
                ' The value ends at the line break or at a ";", whichever comes first, and
                ' otherwise at the end of the text. It is read from the lowered copy, so it is
                ' returned in lowercase.
                If tmpB = -1 And tmpC >= 0 Then
                    ResultString = HeaderTxtLow.Substring(tmpA, tmpC - tmpA).Trim
                ElseIf tmpB = -1 And tmpC = -1 Then
                    ResultString = HeaderTxtLow.Substring(tmpA).Trim
                ElseIf tmpB > tmpC And tmpC >= 0 Then
                    ResultString = HeaderTxtLow.Substring(tmpA, tmpC - tmpA).Trim
                ElseIf tmpB < tmpC Or tmpC = -1 Then
                    ResultString = HeaderTxtLow.Substring(tmpA, tmpB - tmpA).Trim
                Else
                    getCharset = ""
                    Exit Function
                End If
            Else
                getCharset = strCharset
                Exit Function
            End If

            '変換
            If ResultString.ToLower = "iso-2022-jp-2" Then
                ' Keeps the first 11 characters, so "iso-2022-jp-2" becomes "iso-2022-jp".
                ResultString = ResultString.Substring(0, 11)
            End If

            ' A quoted value such as charset="utf-8" becomes utf-8.
            getCharset = ResultString.Replace("""", "")

        Catch ex As Exception
            getCharset = strCharset
        End Try

    End Function

    ''' <summary>
    ''' Extracts an attachment file name from a name= parameter. It joins up to six folded lines and
    ''' decodes base64 or quoted-printable encoded words, or raw ISO-2022-JP text, into one string.
    ''' Unlike the other readers it has no Try, so an exception from a malformed header reaches the
    ''' caller. It returns "" when no name= is present.
    ''' </summary>
    Function getAttachFileName(ByVal tmpHeader As String, ByVal tmpHeaderLow As String) As String
        Dim strAttach As String = ""
        Dim s1 As String = Nothing
        Dim tmpA As Integer
        Dim tmpB As Short
        Dim i As Integer
        Dim b1 As Boolean
        Dim tmpIndex(6) As Integer
        Dim tmpString(6) As String
        Dim tmpString_up(6) As String
        Dim tmpStr2 As String = ""
        Dim i2 As Short
        Dim j2 As Integer
        Dim k2 As Integer
        Dim k3 As Integer
        Dim kStart As Integer
        Dim bStart As Integer
        Dim codePageStr As String
        Dim codePageStr_up As String

        ' The fallback forms match the first "name=" anywhere, which includes the tail of
        ' "filename=".
        tmpA = tmpHeaderLow.IndexOf(vbCrLf & "name=")
        tmpB = 7
        If tmpA = -1 Then
            tmpA = tmpHeaderLow.IndexOf(vbCrLf & "name =")
            tmpB = 8
            If tmpA = -1 Then
                tmpA = tmpHeaderLow.IndexOf("name=")
                tmpB = 5
                If tmpA = -1 Then
                    tmpA = tmpHeaderLow.IndexOf("name =")
                    tmpB = 6
                End If
            End If
        End If

        ' The offsets 7, 8, 5 and 6 are the lengths of each matched pattern, so adding tmpB to
        ' tmpA lands on the first character of the value.
        If tmpA = -1 Then
            getAttachFileName = strAttach
            Exit Function
        End If

        tmpA = tmpA + tmpB
        tmpIndex(0) = tmpHeader.IndexOf(vbCrLf, tmpA)
        b1 = False

        ' With no line break after the value, the text end is used and b1 blocks any search for
        ' continuation lines.
        If tmpIndex(0) = -1 Then
            tmpIndex(0) = tmpHeader.Length
            b1 = True
        End If

        If tmpIndex(0) >= 0 Then
            tmpString(0) = tmpHeader.Substring(tmpA, tmpIndex(0) - tmpA).Trim
        Else
            tmpString(0) = tmpHeader.Substring(tmpA).Trim
        End If
        '=?で開始する場合の検索
        If tmpIndex(0) = tmpA Then
            ' The value is empty on this line, so the value is taken instead from the next "=?" up
            ' to the line end after it.
            tmpIndex(0) = tmpHeader.IndexOf(vbCrLf, tmpA + 2)
            kStart = tmpHeader.IndexOf("=?", tmpA + 2)
            tmpString(0) = tmpHeader.Substring(kStart, tmpIndex(0) - kStart).Trim
        Else
            kStart = tmpA
            tmpString(0) = tmpHeader.Substring(tmpA, tmpIndex(0) - tmpA).Trim
        End If
        '(日本語を含む文字列の始まりを検索)
        k2 = tmpString(0).IndexOf("=?") + 2
        ' For an encoded word such as "=?UTF-8?B?...?=", the charset between "=?" and the next "?"
        ' is "UTF-8". Without "=?", codePageStr is "".
        If k2 >= 2 Then
            codePageStr = tmpString(0).Substring(k2, tmpString(0).IndexOf("?", k2) - k2)
        Else
            codePageStr = ""
        End If
        ' A UTF-8 Q word that starts with "=" is extended to the first "?=" followed by a line
        ' break. The line breaks inside it are then removed so the word is read as one.
        If tmpString(0).ToLower.StartsWith("=?utf-8?q?=") = True Then
            If tmpString(0).EndsWith("?=" & vbCrLf) = False Then '20101122
                tmpIndex(0) = tmpHeader.IndexOf("?=" & vbCrLf, tmpA) + 2
                tmpString(0) = tmpHeader.Substring(kStart, tmpIndex(0) - kStart).Trim
                'ファイル名の最後に必ず改行が付く
                tmpString(0) = tmpString(0).Replace(vbCrLf, "")
            End If
        End If

        '次の行を確認
        i2 = codePageStr.Length + 5
        ' i2 is the prefix length "=?" + charset + "?B?", which is 2 + length + 3; for "UTF-8" it
        ' is 10.
        codePageStr_up = codePageStr.ToUpper
        ' Each pass handles one physical line. tmpStr2 is never reset, so tmpString(i) ends up
        ' holding the name decoded so far through line i.
        For i = 0 To 5
            ' Searches run on an uppercase copy so that "?b?" and "?B?" both match, while the text
            ' is cut from the original line at the same offsets.
            tmpString_up(i) = tmpString(i).ToUpper
            '変換
            j2 = tmpString_up(i).IndexOf("=?" & codePageStr_up & "?B?")
            k3 = tmpString_up(i).IndexOf("=?" & codePageStr_up & "?Q?")

            If j2 >= 0 Then
                bStart = 0
                Do
                    'もし、既にコードが分かっている場合

                    If j2 >= 0 Then
                        ' Text between encoded words is trimmed before it is appended, so spaces
                        ' between adjacent words disappear.
                        tmpStr2 = tmpStr2 & tmpString(i).Substring(bStart, j2 - bStart).Trim
                    Else
                        tmpStr2 = tmpStr2 & tmpString(i).Substring(bStart).Trim
                    End If

                    If j2 >= 0 Then
                        Dim j3 As Integer
                        Dim dataStart As Integer = j2 + i2
                        ' A word with no closing "?=" ends the loop without appending the rest of
                        ' the line.
                        j3 = tmpString(i).IndexOf("?=", dataStart)
                        If j3 = -1 Then
                            j2 = -1
                        Else
                            Dim okB As Byte()
                            ' The bytes are turned into text with the encoding that getCodePage
                            ' returns for the charset named in the word.
                            okB = Module8.Base64Decode(tmpString(i).Substring(dataStart, j3 - dataStart)) 'Byte型配列を変換する
                            tmpStr2 = tmpStr2 & System.Text.Encoding.GetEncoding(getCodePage(codePageStr_up)).GetString(okB)
                        End If
                    End If

                    If j2 = -1 Then Exit Do

                    ' Moves past the current word's "?="; when no further word follows, the next
                    ' pass appends the remaining text and exits.
                    bStart = tmpString_up(i).IndexOf("?=", j2) + 2
                    j2 = tmpString_up(i).IndexOf("=?" & codePageStr_up & "?B?", bStart)
                Loop
                tmpString(i) = tmpStr2.Replace(vbCrLf, "")
            ElseIf k3 >= 0 Then
                'Quoted-Printableを用いている場合。. Name（=？code？特殊文字コード？＝）
                '“．”印は“　”と同じに

                '文字コードが同じ
                tmpStr2 = tmpStr2 & DecodeQPCharset(tmpString(i).Substring(k3 + i2, tmpString(i).IndexOf("?=", k3 + i2) - (k3 + i2)).Replace("_", " "), codePageStr)
                ' The preceding statement decodes only the first Q word on the line, turning "_"
                ' into a space before decoding, so an encoded "=5F" still yields "_".
                tmpString(i) = tmpStr2.Replace(vbCrLf, "")
            Else 'エンコードされていない、日本語がある場合を追加20040302, Ascii文字のみ。
                '追加でJISエンコードでエンコードされている場合
                If tmpString(i).IndexOf(ChrW(27) & "$B") = -1 Then
                    ' Text without an ESC $B sequence is appended as it is; text with one is
                    ' converted from ISO-2022-JP.
                    tmpStr2 = tmpStr2 & tmpString(i)
                Else
                    tmpStr2 = tmpStr2 & ToSjis_Conv(tmpString(i), "iso-2022-jp")

                End If

                tmpString(i) = tmpStr2.Replace(vbCrLf, "")
            End If
            ' s1 always holds the latest accumulated string, so after the loop it is the whole
            ' decoded name.
            s1 = tmpString(i)

            If b1 = False Then
                ' A space or tab after the line break marks a folded continuation, and the next
                ' line is queued for the following pass.
                If tmpHeader.Substring(tmpIndex(i) + 2, 1) = " " Then 'ファイル名がつぎの行にある場合。20040301
                    tmpIndex(i + 1) = tmpHeader.IndexOf(vbCrLf, tmpIndex(i) + 3)
                    If tmpIndex(i + 1) = -1 Then
                        ' Ending at Length - 2 makes the Substring length below reach exactly the
                        ' end of the text.
                        tmpIndex(i + 1) = tmpHeader.Length - 2
                        b1 = True
                    End If
                    ' The length is two more than the line itself, so the slice takes the
                    ' following CrLf, which Trim then removes.
                    tmpString(i + 1) = tmpHeader.Substring(tmpIndex(i) + 2, tmpIndex(i + 1) - tmpIndex(i)).Trim
                ElseIf tmpHeader.Substring(tmpIndex(i) + 2, 1) = vbTab Then 'ファイル名がつぎの行にある場合の別解釈。20060706
                    tmpIndex(i + 1) = tmpHeader.IndexOf(vbCrLf, tmpIndex(i) + 3)
                    If tmpIndex(i + 1) = -1 Then
                        tmpIndex(i + 1) = tmpHeader.Length - 2
                        b1 = True
                    End If
                    tmpString(i + 1) = tmpHeader.Substring(tmpIndex(i) + 2, tmpIndex(i + 1) - tmpIndex(i)).Trim
                    tmpString(i + 1) = tmpString(i + 1).Replace(vbTab, "")
                Else
                    ' Any other character starts a new header, so collection stops.
                    Exit For
                End If
            Else
                Exit For
            End If
        Next

        ' Removes quotes around the name and any NUL characters left by decoding.
        s1 = s1.Replace("""", "")
        strAttach = s1.Trim.Replace(ChrW(0), "")

        getAttachFileName = strAttach
        Exit Function

    End Function

    ''' <summary>
    ''' Returns the Content-Transfer-Encoding value in lowercase, such as "base64" for "BASE64". It
    ''' returns "unknown" when the header is absent and "" when an exception occurs.
    ''' </summary>
    Function getTransferEncoding(ByVal HeaderTxt As String, ByVal HeaderTxtLow As String) As String

        Try

            Dim tmpA As Integer
            Dim tmpB As Integer
            Dim ResultString As String
            Dim addNum As Short = 28
            '流れをはっきりさせるためにややこしい事をしている
            tmpA = HeaderTxtLow.IndexOf(vbCrLf & "content-transfer-encoding:")
            ' addNum is 2 for the CrLf plus 26 for the header name; the colon-with-space form and
            ' the forms without CrLf adjust it by one and by two.
            If tmpA = -1 Then
                tmpA = HeaderTxtLow.IndexOf(vbCrLf & "content-transfer-encoding :")
                addNum = 29
                If tmpA = -1 Then
                    tmpA = HeaderTxtLow.IndexOf("content-transfer-encoding:")
                    addNum = 26
                    If tmpA = -1 Then
                        tmpA = HeaderTxtLow.IndexOf("content-transfer-encoding :")
                        addNum = 27
                    End If
                End If
            End If


            If tmpA >= 0 Then
                ' The line end is searched from two characters past the match, skipping the CrLf
                ' that prefixed it.
                tmpB = HeaderTxt.IndexOf(vbCrLf, tmpA + 2)
                tmpA = tmpA + addNum
                ' After addNum is added, tmpA is at least 26, so any header followed by a line
                ' break takes this branch.
                If tmpA > 0 And Not tmpB = -1 Then
                    ResultString = HeaderTxtLow.Substring(tmpA, tmpB - tmpA)
                    getTransferEncoding = ResultString.ToLower.Trim
                    Exit Function
                ElseIf tmpB = -1 And tmpA < HeaderTxt.Length Then
                    '20080121ここは最終行のはずだけど、さもなくば。
                    ResultString = HeaderTxtLow.Substring(tmpA)
                    getTransferEncoding = ResultString.ToLower.Trim
                    Exit Function
                Else
                    '0 ならば
                    getTransferEncoding = "unknown"
                    Exit Function
                End If
            Else
                getTransferEncoding = "unknown"
                Exit Function
            End If

        Catch ex As Exception
            getTransferEncoding = ""
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Returns the disposition type, such as "attachment" from "Content-Disposition: attachment;
    ''' filename=...", in lowercase.
    ''' </summary>
    Function getDisposition(ByVal HeaderTxt As String, ByVal HeaderTxtLow As String) As String
        'Contetn-Dispostion:でヘッダを分割
        'それぞれに : が含まれている場合、name、valueとする
        Try

            Dim tmpA As Integer
            Dim tmpB As Integer
            Dim tmpC As Integer
            Dim ResultString As String
            Dim addNum As Short = 22
            '流れをはっきりさせるためにややこしい事をしている
            '便宜的に、先頭から;までを取得する
            tmpA = HeaderTxtLow.IndexOf(vbCrLf & "content-disposition:")
            ' Only the CrLf-prefixed forms are searched, so a Content-Disposition on the first
            ' line of the text gives "unknown".
            If tmpA = -1 Then
                tmpA = HeaderTxtLow.IndexOf(vbCrLf & "content-disposition :")
                addNum = 23
            End If

            If tmpA >= 0 Then
                tmpB = HeaderTxt.IndexOf(";", tmpA + 2)
                tmpC = HeaderTxt.IndexOf(vbCrLf, tmpA + 2)
                ' Whichever comes first, the ";" or the line break, ends the value.
                If tmpC >= 0 And tmpC < tmpB Then tmpB = tmpC
                tmpA = tmpA + addNum
                ' tmpA is at least 22 here, so this branch always runs. The value ends at the
                ' first ";" after the name, or at the line end if that comes first; with no ";"
                ' the length is negative and the Catch returns "".
                If tmpA > 0 Then
                    ResultString = HeaderTxtLow.Substring(tmpA, tmpB - tmpA)
                    getDisposition = ResultString.ToLower.Trim
                    Exit Function
                ElseIf tmpB = -1 And tmpA < HeaderTxt.Length Then
                    '20080121ここは最終行のはずだけど、さもなくば。
                    ResultString = HeaderTxtLow.Substring(tmpA)
                    getDisposition = ResultString.ToLower.Trim
                    Exit Function
                Else
                    '0 && tmpB=-1ならば
                    getDisposition = "unknown"
                    Exit Function
                End If
            Else
                ' A missing header gives "unknown", while an exception during extraction gives "".
                getDisposition = "unknown"
                Exit Function
            End If

        Catch ex As Exception
            getDisposition = ""
            Exit Function

        End Try

    End Function

End Module
