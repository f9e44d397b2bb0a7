' Reads every file in the configured convert folder and turns each .eml mail into a database
' record or a collation, depending on TableMode, then reports the run in rtnInfo. ConvertMail
' first checks the folder and the main and sub table definitions. It then reads each file, picks
' its header, and filters it by subject and duplicate MessageID. AsciiMailSplit pulls out and
' decodes the text part before the mode's conversion call, and each processed mail is added to the
' receive list and log. The three functions share module-level state: tmpHeader must hold the
' current mail's header before the header getters and AsciiMailSplit run. AsciiMailSplit in turn
' sets strHeaderType, strTransferEncoding, strHeaderChar and AttachFilePath for the code that
' follows.
Imports System.Text
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.Mail
Imports ADODB
Imports System.DirectoryServices
Imports System.Security.Cryptography

Partial Module Module_Main

    ''' <summary>
    ''' tmpCount selects the rtnInfo entry that receives the summary. Codes: 100 when the folder is
    ''' missing, -104 when a link count lookup fails, -111 or -112 when a field definition file
    ''' fails, -113 when a sub table is named "order", and -105 on any exception. A run that reaches
    ''' the end without one of these returns 0, the default for an unassigned Short.
    ''' </summary>
    Function ConvertMail(ByRef tmpCount As Integer, ByRef rid As Short) As Short   '指定フォルダ内のメールファイルを処理する
        ' OKflag and NGflag count converted and failed mails, and DelFlag counts deleted files.
        ' All three start at 0 by language default.
        Dim OKflag As Integer
        Dim NGflag As Integer
        Dim DelFlag As Integer

        Dim FileName As String
        Dim fSize As Long, retstr As String()
        Dim rtn As Short
        Dim retExcel As Short

        Dim Start As Integer
        Dim retBody As String
        Dim chkFlag As Integer
        Dim SubjectCount As Integer
        Dim ByteCount As Long
        Dim SourceMailString As String
        Dim SourceHeader As String

        Dim tmpFIELDNAME As String
        Dim tmpFIELDTYPE As String
        Dim rtnstr As String

        Dim retSort As String

        Dim strMsg As String

        Dim stm As StreamReader
        Dim MailListNum As Integer
        Dim ListIndex As Integer

        Dim objMHead As System.Exception
        Dim inteResult, AddID, DelID As Short

        ' An exception anywhere in this block ends the run with -105. It also skips the MessageID
        ' saving and the summary below.
        Try
            ' A missing folder returns 100 before any state is reset or rtnInfo is touched.
            If System.IO.Directory.Exists(strConvertFolder) = False Then
                ConvertMail = 100
                Exit Function
            End If

            ' Only the folder's top level is read, and files of every extension are taken here;
            ' the .eml check is inside the loop.
            Dim arrayFiles As String() = Directory.GetFiles(strConvertFolder, "*", SearchOption.TopDirectoryOnly)
            Application.DoEvents()
            ' These module-level values are reset on each run so the previous run's results don't
            ' leak into this one.
            CheckSubFlag = 0
            intAutoNumFlag = 0
            lngLinkNumMax = 0

            ' The doubled parentheses pass a copy, so getFieldName cannot change tableName even
            ' through a ByRef parameter. The same holds for rtnstr and tmpFIELDTYPE in the
            ' LinkNumMax calls below.
            Call getFieldName((RTrim(tableName)))
            ' File-based types pass an empty first argument, the table file name and the table
            ' name, while server types pass server, database and table. Any other dbFileTypeFlag
            ' skips the lookup and lngLinkNumMax stays 0.
            Select Case dbFileTypeFlag
                Case 0, 1, 10, 11
                    rtnstr = ""
                    tmpFIELDTYPE = RTrim(tableFileName)
                    tmpFIELDNAME = RTrim(tableName)
                    lngLinkNumMax = LinkNumMax((rtnstr), tmpFIELDTYPE, tmpFIELDNAME)
                    If lngLinkNumMax < 0 Then
                        ConvertMail = -104
                        Exit Function
                    End If

                Case 20, 21, 30, 40
                    tmpFIELDTYPE = RTrim(ServerName)
                    tmpFIELDNAME = RTrim(DatabaseName)
                    rtnstr = RTrim(tableName)
                    lngLinkNumMax = LinkNumMax((tmpFIELDTYPE), tmpFIELDNAME, rtnstr)
                    If lngLinkNumMax < 0 Then
                        ConvertMail = -104
                        Exit Function
                    End If
            End Select

            ' Mode 2 needs the field definition file. Its error code -53 maps to -111, and any
            ' other negative result maps to -112.
            If TableMode = 2 Then
                retExcel = getExcelFieldName(csvDefFileName)
                If retExcel < 0 Then
                    If retExcel = -53 Then
                        ConvertMail = -111
                        Exit Function
                    Else
                        ConvertMail = -112
                        Exit Function
                    End If
                End If

                ' A sub table whose trimmed name is exactly "order" is refused with -113 before
                ' any lookup runs. The match is case-sensitive.
                If subTableFlag = -1 Then
                    Dim SubLineCount As Long = 0
                    If RTrim(subTableName) = "order" Then
                        ConvertMail = -113
                        Exit Function
                    End If

                    tmpFIELDTYPE = RTrim(subTableName)
                    getSubFieldName(tmpFIELDTYPE)

                    ' Unlike the main table lookup, the file-based case here passes ServerName as
                    ' its first argument.
                    Select Case dbFileTypeFlag
                        Case 0, 1, 10, 11
                            tmpFIELDTYPE = RTrim(ServerName)
                            tmpFIELDNAME = RTrim(tableFileName)
                            rtnstr = RTrim(subTableName)
                            SubLineCount = SubLinkNumMax(tmpFIELDTYPE, tmpFIELDNAME, rtnstr)
                            If SubLineCount < 0 Then
                                ConvertMail = -104
                                Exit Function
                            End If

                        Case 20, 21, 30, 40
                            tmpFIELDTYPE = RTrim(ServerName)
                            tmpFIELDNAME = RTrim(DatabaseName)
                            rtnstr = RTrim(subTableName)
                            SubLineCount = SubLinkNumMax(tmpFIELDTYPE, tmpFIELDNAME, rtnstr)
                            If SubLineCount < 0 Then
                                ConvertMail = -104
                                Exit Function
                            End If
                    End Select

                    retExcel = getSubExcelFieldName(subExcelFileName)
                    If retExcel < 0 Then
                        If retExcel = -53 Then
                            ConvertMail = -111
                            Exit Function
                        Else
                            ConvertMail = -112
                            Exit Function
                        End If
                    End If
                    ' The second sub table follows the same pattern, but getSubFieldName2 takes
                    ' the connection arguments itself, and its negative result is the -104
                    ' failure.
                    If subTableFlag2 = -1 Then
                        If RTrim(subTableName2) = "order" Then
                            ConvertMail = -113
                            Exit Function
                        End If

                        Select Case dbFileTypeFlag
                            Case 0, 1, 10, 11
                                tmpFIELDTYPE = RTrim(ServerName)
                                tmpFIELDNAME = RTrim(tableFileName)
                                rtnstr = RTrim(subTableName2)
                                If getSubFieldName2(tmpFIELDTYPE, tmpFIELDNAME, rtnstr) < 0 Then
                                    ConvertMail = -104
                                    Exit Function
                                End If

                            Case 20, 21, 30, 40
                                tmpFIELDTYPE = RTrim(ServerName)
                                tmpFIELDNAME = RTrim(DatabaseName)
                                rtnstr = RTrim(subTableName2)
                                If getSubFieldName2(tmpFIELDTYPE, tmpFIELDNAME, rtnstr) < 0 Then
                                    ConvertMail = -104
                                    Exit Function
                                End If
                        End Select

                        retExcel = getSubExcelFieldName2(subExcelFileName2)
                        If retExcel < 0 Then
                            If retExcel = -53 Then
                                ConvertMail = -111
                                Exit Function
                            Else
                                ConvertMail = -112
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If

            ' fSize is the upper bound, so 3 files give fSize 2 and MailListNum 3, and
            ' aryMessageID gets one slot per file, indexed by cnt. An empty folder gives fSize -1,
            ' an empty array and no loop passes.
            fSize = arrayFiles.GetUpperBound(0)
            MailListNum = fSize + 1
            ReDim aryMessageID(fSize)

            F_Calvibex.ProgressBar1.Visible = True
            F_Calvibex.ProgressBar1.Minimum = 0
            F_Calvibex.ProgressBar1.Maximum = 100

            '入力のあるmlファイル内のデータを取得する
            strFID = ""
            ' cnt walks arrayFiles in step with For Each and is what the body actually indexes.
            ' Every path through the body, including each jump to Line10, must raise it exactly
            ' once or later files are read from the wrong slot.
            Dim cnt As Integer = 0
            For Each FileName In arrayFiles
                Application.DoEvents()
                ' StopFlag is checked once per file after DoEvents, so a stop request ends the
                ' loop between mails, never in the middle of one. The MessageID saving and summary
                ' still run.
                If StopFlag = 1 Then
                    Exit For
                End If
                ' strFID is a fourteen-digit timestamp followed by cnt and an underscore, so the
                ' third file (cnt 2) gets an ID ending in "2_".
                strFID = Now.ToString("yyyyMMddHHmmss") & cnt & "_"
                ' The percentage uses cnt + 1, so the bar is full on the last file. For example, 1
                ' of 3 gives 33.33, which CInt rounds to 33.
                F_Calvibex.ProgressBar1.Value = CInt((cnt + 1) / MailListNum * 100)
                F_Calvibex.lblState.Text = "メール受信処理中  " & cnt + 1 & "/" & MailListNum
                ' The file is first read as UTF-8 only to find the charset. When that charset is
                ' cp932, shift_jis or empty, the file is read again as code page 932 and that
                ' text replaces the first.
                Dim vread As New StreamReader(arrayFiles(cnt), System.Text.Encoding.UTF8)
                SourceMailString = vread.ReadToEnd()

                ' CheckCharset searches the whole text, body included, and returns the first
                ' charset it finds. Lowercasing lets the comparison below match any case.
                Dim charSet As String = CheckCharset(SourceMailString)
                charSet = charSet.ToLower
                If charSet = "cp932" Or charSet = "shift_jis" Or charSet = "" Then
                    stm = New StreamReader(arrayFiles(cnt), System.Text.Encoding.GetEncoding(932))
                    SourceMailString = stm.ReadToEnd()
                    stm.Close()
                End If

                ' ByteCount is the character count of the decoded text, not the file size on disk,
                ' so text read as code page 932 can count fewer than its bytes.
                ByteCount = SourceMailString.Length
                vread.Close()
                ' EndsWith here is case-sensitive, so a name ending in ".EML" is skipped like any
                ' other non-mail file.
                If arrayFiles(cnt).EndsWith(".eml") = False Then
                    cnt = cnt + 1
                Else
                    'ヘッダ部の取得
                    Start = SourceMailString.IndexOf(vbCrLf & vbCrLf)
                    If Start = -1 Then
                        Start = SourceMailString.IndexOf(vbLf & vbLf)
                        If Start >= 0 Then
                            SourceMailString = SourceMailString.Replace(vbLf, vbCrLf)
                            Start = SourceMailString.IndexOf(vbCrLf & vbCrLf)
                        Else
                            SourceMailString = SourceMailString.Replace(vbCr, vbCrLf)
                            Start = SourceMailString.IndexOf(vbCrLf & vbCrLf)
                        End If
                    End If
                    ' A file with no blank line even after conversion is no mail to process, and
                    ' is skipped like one.
                    If Start = -1 Then
                        cnt = cnt + 1
                        GoTo Line10
                    End If
                    ' tmpHeader is module-level. The getHeader functions below take no arguments
                    ' and read it, so it must be set first.
                    tmpHeader = SourceMailString.Substring(0, Start)
                    SourceHeader = tmpHeader

                    'Subject取得
                    strHeaderSubject = getHeaderSubject()
                    ' PerSubject 2 turns the subject filter off. A mail rejected by checkSubject
                    ' (-1) is skipped with no log, list row or count.
                    If PerSubject <> 2 Then
                        'Subjectフィルタ
                        CheckSubFlag = checkSubject(strHeaderSubject)
                        If CheckSubFlag = -1 Then
                            cnt = cnt + 1
                            GoTo Line10
                        End If
                    End If

                    ' lowHead is a lowercase copy, used by getDate and getMessageID for
                    ' case-insensitive search while the original keeps its case for the values.
                    Dim lowHead As String = tmpHeader.ToLower()

                    'From取得
                    strHeaderFrom = getHeaderFrom()
                    'To取得
                    strHeaderTo = getHeaderTo()

                    'ReplyTo取得
                    strHeaderReplyTo = getHeaderReplyTo()
                    'MessageID取得
                    strHeaderMessageID = getHeaderMessageID()
                    'Date取得
                    strHeaderDate = getDate(tmpHeader, lowHead)

                    ' The MessageID is stored in its file's slot before the duplicate check, so it
                    ' is saved later even when this mail fails conversion. Slots of skipped
                    ' non-mail files are left empty.
                    If MsgReceiveFlag <> 0 Then
                        'MessageIDの取得
                        strMessageID = getMessageID(tmpHeader, lowHead)
                        aryMessageID(cnt) = strMessageID
                        If CheckMessageID(strMessageID) > 0 Then     '重複するIDであれば次のメールへ
                            cnt = cnt + 1
                            GoTo Line10
                        End If
                    End If

                    ' An empty result means no text part was found or decoding threw. Such a mail
                    ' is skipped without being counted or listed.
                    retBody = AsciiMailSplit(SourceMailString, 0)
                    If retBody = "" Then      '処理対象でないメール
                        cnt = cnt + 1
                        GoTo Line10
                    End If
                    ' tmpHeader is replaced by the header of the decoded text, which is what the
                    ' conversion calls read. If retBody has no blank line, Substring throws and
                    ' the whole run ends with -105.
                    tmpHeader = retBody.Substring(0, retBody.IndexOf(vbCrLf & vbCrLf))
                    TmpMessage = retBody

                    If Not String.IsNullOrEmpty(retBody) Then

                        '変換処理を行う
                        Select Case TableMode
                            ' Modes 1 and 2 convert the decoded text. The sub table row is written
                            ' only when the main row succeeded, and either failure's code is
                            ' logged, mailed when SendErrFlag is set, and counted.
                            Case 1, 2
                                Call setTextData(retBody)
                                rtn = addNewData()
                                If subTableFlag = -1 And rtn = 0 Then
                                    rtn = setSubTableData()
                                End If

                                If rtn = 0 Then
                                    OKflag = OKflag + 1
                                Else
                                    Call addMailLog(rtn)
                                    If SendErrFlag = True Then
                                        Call setErrMail(rtn)
                                    End If
                                    NGflag = NGflag + 1
                                End If

                            ' Mode 3 passes only the original header, as read from the file, not
                            ' the decoded body.
                            Case 3
                                Call setTextData(SourceHeader)
                                rtn = AddNewMsgData()

                                If rtn = 0 Then
                                    OKflag = OKflag + 1
                                Else
                                    Call addMailLog(rtn)
                                    If SendErrFlag = True Then
                                        Call setErrMail(rtn)
                                    End If
                                    NGflag = NGflag + 1
                                End If

                            ' Mode 4 collates instead of inserting. CollateType 0 or 1 uses
                            ' CollateMailData, and higher values use CollateMailData2.
                            Case 4
                                If CollateType < 2 Then
                                    rtn = CollateMailData()
                                Else
                                    rtn = CollateMailData2()
                                End If

                                If rtn = 0 Then
                                    OKflag = OKflag + 1
                                Else
                                    Call addMailLog(rtn)
                                    If SendErrFlag = True Then
                                        Call setErrMail(rtn)
                                    End If
                                    NGflag = NGflag + 1
                                End If
                        End Select
                    End If

                    If rtn = 0 Then
                        strErrorCode = ""
                    Else
                        strErrorCode = rtn.ToString()
                    End If
                    '- 処理完了したメールファイルを削除する
                    If delMale = 1 And rtn = 0 Then
                        Try
                            File.Delete(arrayFiles(cnt))
                            DelFlag = DelFlag + 1
                        Catch objMHead
                            '- 正常変換したメールファイルを削除できない場合の処理
                        End Try
                    End If

                    ' The row holds position, error code, From, Subject, Date, content type,
                    ' character count, To, and two zero-padded numbers. The padding makes text
                    ' comparison order them like numbers, so 00000042 sorts before 00000100. The
                    ' mail number column reads lngMailNo before it is updated below, so it shows
                    ' the value left by the previous listed mail.
                    retstr = {CStr(cnt + 1), _
                        strErrorCode, _
                        strHeaderFrom, _
                        strHeaderSubject, _
                        strHeaderDate, _
                        strHeaderType, _
                        CStr(ByteCount), _
                        strHeaderTo, _
                        lngMailNo.ToString.PadLeft(8, "0"c), _
                        ByteCount.ToString.PadLeft(10, "0"c)}

                    Dim item As New ListViewItem(retstr)
                    F_Calvibex.ReceiveMailList.Items.Add(item)
                    ListIndex = F_Calvibex.ReceiveMailList.Items.Count - 1
                    F_Calvibex.ReceiveMailList.EnsureVisible(ListIndex)
                    ' lngMailNo becomes this file's position, so mails at cnt 0 and 3 leave 1 and
                    ' then 4.
                    lngMailNo = cnt + 1

                    inteResult = addReceiveMailLog(ByteCount)
                    cnt = cnt + 1
                End If
' Every skip jumps here after raising cnt, so the loop moves on to the next file.
Line10:
            Next

            'MessageIDの保存
            If MsgReceiveFlag <> 0 Then
                ' Old IDs are removed before the IDs gathered in this run are added. AddMessageID
                ' gets fSize, the upper bound of aryMessageID.
                DelID = DelMessageID()
                AddID = AddMessageID(fSize)
            End If

            retSort = ""
            strMsg = ""

            If SubjectCount > 0 Then
                retSort = SubjectCount & "通Subject不一致。"
            End If
            If chkFlag > 0 Then
                retSort = chkFlag & "通処理対象外。" & retSort
            End If
            ' The summary joins each count with its fixed label. For example, 3 converted and 1
            ' failed gives the success text for 3 followed by the error text for 1.
            If OKflag > 0 Then
                If NGflag = 0 Then
                    rtnInfo(tmpCount).Result = CType(OKflag & "通正常処理。", Char())
                Else
                    rtnInfo(tmpCount).Result = CType(OKflag & "通正常処理。" & NGflag & "通エラー。", Char())
                End If
            ElseIf NGflag > 0 Then
                rtnInfo(tmpCount).Result = CType(NGflag & "通エラー。", Char())
            End If
            ' When no mail was converted or failed, for instance when every file was skipped as
            ' non-mail, filtered or duplicate, the no-mail message is stored. Otherwise the
            ' trimmed counts text gets retSort appended.
            If RTrim(New String(rtnInfo(tmpCount).Result)) = "" And retSort = "" Then
                If strMsg = "" Then
                    rtnInfo(tmpCount).Result = CType("選択したフォルダにメールがありません。", Char())
                Else
                    rtnInfo(tmpCount).Result = CType(strMsg, Char())
                End If
            Else
                rtnInfo(tmpCount).Result = CType(RTrim(New String(rtnInfo(tmpCount).Result)) & retSort, Char())
            End If

            rtnInfo(tmpCount).rtnOK = OKflag
            rtnInfo(tmpCount).rtnNG = NGflag
            rtnInfo(tmpCount).delNG = 0
            ' Any failure sets rtnCode to -1, and with SendErrFlag set, ErrorNotification runs
            ' once for the whole run in addition to the per-mail error mails.
            If NGflag > 0 Then
                rtnInfo(tmpCount).rtnCode = -1
                If SendErrFlag = True Then
                    Call ErrorNotification()
                End If
            End If

            ' Only when ModeFlag is 0, at least one mail converted and TrialLevel is 0 are the
            ' registry state and trial limit updated. setLicenseNote runs only when
            ' setTrialLimitValue returns 0.
            If ModeFlag = 0 And OKflag > 0 Then
                If TrialLevel = 0 Then   'Trial check
                    Call ClassRegistry.setStateValue(1)
                    Dim ret As Integer = ClassRegistry.setTrialLimitValue()
                    If ret = 0 Then
                        Call setLicenseNote()
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception ends the run with -105. The counts gathered so far are not written to
            ' rtnInfo.
            ConvertMail = -105
        End Try

        Exit Function
    End Function

    ''' <summary>
    ''' Finds the first lowercase "charset=", or else "charset =", and returns its value without
    ''' quotes. For a header line reading charset="ISO-2022-JP" followed by CRLF, it returns
    ''' ISO-2022-JP. When neither form is present it returns strCharset.
    ''' </summary>
    Function CheckCharset(str As String) As String
        Try
            Dim charIndex As Integer
            Dim indexNum As Short
            charIndex = str.IndexOf("charset=")
            indexNum = 8
            If charIndex = -1 Then
                charIndex = str.IndexOf("charset =")
                indexNum = 9
            End If

            Dim charSet As String
            If charIndex >= 0 Then
                Dim TagPoint As Integer
                Dim ReturnPoint As Integer
                ' The value ends at whichever of the next ";" or CRLF comes first. A ";" found
                ' later on another line loses to the nearer CRLF.
                TagPoint = str.IndexOf(";"c, charIndex)
                ReturnPoint = str.IndexOf(vbCrLf, charIndex)
                charIndex = charIndex + indexNum
                If TagPoint = -1 And ReturnPoint >= 0 Then
                    charSet = str.Substring(charIndex, ReturnPoint - charIndex).Trim
                ElseIf TagPoint > ReturnPoint Then
                    charSet = str.Substring(charIndex, ReturnPoint - charIndex).Trim
                ElseIf TagPoint < ReturnPoint Then
                    charSet = str.Substring(charIndex, TagPoint - charIndex).Trim
                Else
                    Return ""
                End If
            Else
                Return strCharset
            End If

            ' iso-2022-jp-2 is cut to its first 11 characters, iso-2022-jp. This matches only an
            ' unquoted value, since quotes are removed afterwards.
            If charSet.ToLower = "iso-2022-jp-2" Then
                charSet = charSet.Substring(0, 11)
            End If
            Return charSet.Replace("""", "")
        Catch ex As Exception
            Return strCharset
        End Try
    End Function

    ''' <summary>
    ''' s is the whole CRLF-normalized mail, and tmpHeader must already hold its header. c is passed
    ''' through to PartDecode. The function returns the header and decoded text of the chosen text
    ''' part, or "" when none is found or anything throws.
    ''' </summary>
    Function AsciiMailSplit(ByVal s As String, ByVal c As Byte) As String
        Try
            Dim bodyStr As String
            Dim HeaderStr As String
            Dim HeaderStrL As String
            Dim BodyStrL As String
            Dim HeaderLen As Integer
            Dim iPtr As Integer
            Dim lPtr As Integer
            Dim tmpType As String
            Dim bound As String
            Dim tmpLen As Integer
            Dim MainLen As Integer
            Dim tmpPart As String
            Dim Part() As String
            Dim Cnt As Short
            Dim chk As String
            Dim result As String
            Dim localLoop As Short
            Dim tmpBound2 As String
            Dim tmpPart2() As String

            HeaderStr = tmpHeader
            HeaderStrL = tmpHeader.ToLower
            HeaderLen = tmpHeader.Length
            bodyStr = Nothing
            BodyStrL = Nothing

            'メールのタイプを取得
            tmpType = getContentType(tmpHeader, HeaderStrL)

            strHeaderType = tmpType
            Part = Nothing
            result = Nothing

            ' All five attachment slots are cleared so paths saved for the previous mail don't
            ' carry over.
            For localLoop = 0 To 4
                AttachFilePath(localLoop) = ""
            Next

            Select Case tmpType
                Case "multipart/mixed", "multipart/related"
                    ' The boundary value runs from just after "boundary=" to the line end or the
                    ' header end. Quotes are stripped and "--" is prefixed, so boundary="abc"
                    ' becomes --abc.
                    iPtr = HeaderStrL.IndexOf("boundary=", HeaderStrL.IndexOf("content-type")) + 9          'ヘッダーのContent-Typeのboundary検索
                    lPtr = HeaderStrL.IndexOf(vbCrLf, iPtr)
                    If lPtr = -1 Then
                        lPtr = HeaderStrL.Length
                    End If
                    bound = tmpHeader.Substring(iPtr, lPtr - iPtr)

                    bodyStr = HeaderStr
                    bound = "--" & bound.Replace("""", "")
                    ' The last occurrence is the closing delimiter. The loop stops when it reaches
                    ' it: delimiters at 100, 500 and 900 extract parts at 100 and 500 and exit at
                    ' 900.
                    tmpLen = s.LastIndexOf(bound)       '本文中のboundary検索
                    MainLen = 0
                    Cnt = 0
                    tmpPart = Nothing
                    Do Until MainLen > tmpLen
                        If Cnt = 0 Then
                            MainLen = s.IndexOf(bound)
                            ReDim Part(Cnt)
                        Else
                            MainLen = s.IndexOf(bound, MainLen + bound.Length)
                            ReDim Preserve Part(Cnt)
                        End If
                        If MainLen = tmpLen Then Exit Do
                        Part(Cnt) = PartExtract(s, bound, MainLen)
                        ' For a nested alternative part, the first or second sub-part that is
                        ' text/plain is used, and an HTML-only pair yields nothing. Its boundary
                        ' must end with CRLF, since no end-of-text fallback exists here.
                        If getContentType(Part(Cnt), Part(Cnt).ToLower) = "multipart/alternative" Then
                            ReDim tmpPart2(1)
                            iPtr = Part(Cnt).IndexOf("boundary=", Part(Cnt).ToLower.IndexOf("content-type")) + 9          'ヘッダーのContent-Typeのboundary検索
                            lPtr = Part(Cnt).IndexOf(vbCrLf, iPtr)
                            tmpBound2 = Part(Cnt).Substring(iPtr, lPtr - iPtr)
                            tmpBound2 = "--" & tmpBound2.Replace("""", "")

                            'plainテキストを取得するかHTMLテキストを取得するのか選択
                            tmpPart2(0) = PartExtract(Part(Cnt), tmpBound2, 0)
                            If getContentType(tmpPart2(0), tmpPart2(0).ToLower) = "text/plain" Then
                                ' bodyStr keeps the outer header plus the part's own header, and
                                ' BodyStrL starts four characters after the blank line, skipping
                                ' the CRLFCRLF.
                                bodyStr = HeaderStr & tmpPart2(0).Substring(0, tmpPart2(0).IndexOf(vbCrLf & vbCrLf))
                                BodyStrL = tmpPart2(0).Substring(tmpPart2(0).IndexOf(vbCrLf & vbCrLf) + 4)
                                result = HeaderStr & tmpPart2(0)
                            Else
                                ' The second sub-part is searched from an offset equal to the
                                ' first part's length.
                                tmpPart2(1) = PartExtract(Part(Cnt), tmpBound2, tmpPart2(0).Length)
                                If getContentType(tmpPart2(1), tmpPart2(1).ToLower) = "text/plain" Then
                                    bodyStr = HeaderStr & tmpPart2(1).Substring(0, tmpPart2(1).IndexOf(vbCrLf & vbCrLf))
                                    BodyStrL = tmpPart2(1).Substring(tmpPart2(1).IndexOf(vbCrLf & vbCrLf) + 4)
                                    result = HeaderStr & tmpPart2(1)
                                End If
                            End If
                        Else
                            ' Each non-alternative part goes through PartDecode, which saves
                            ' attachments and returns plain text parts undecoded. bodyStr and
                            ' BodyStrL are overwritten by every non-empty part, so the last one
                            ' wins, while result collects all of them.
                            chk = PartDecode(Part(Cnt), c)
                            If chk <> "" Then
                                bodyStr = HeaderStr & chk.Substring(0, chk.IndexOf(vbCrLf & vbCrLf))
                                BodyStrL = chk.Substring(chk.IndexOf(vbCrLf & vbCrLf) + 4)
                                If String.IsNullOrEmpty(result) Then
                                    result = HeaderStr & vbCrLf & vbCrLf & chk
                                Else
                                    result = result & vbCrLf & vbCrLf & chk
                                End If
                            End If
                        End If
                        Cnt = Cnt + 1
                    Loop

                ' Only the first two parts are checked for text/plain. If neither is plain, result
                ' stays Nothing and the function returns "".
                Case "multipart/alternative", "multipart/report"
                    bodyStr = HeaderStr
                    iPtr = HeaderStrL.IndexOf("boundary=", HeaderStrL.IndexOf("content-type")) + 9          'ヘッダーのContent-Typeのboundary検索
                    lPtr = HeaderStrL.IndexOf(vbCrLf, iPtr)
                    If lPtr = -1 Then
                        lPtr = HeaderStrL.Length
                    End If
                    bound = tmpHeader.Substring(iPtr, lPtr - iPtr)

                    bound = "--" & bound.Replace("""", "")
                    ReDim Part(1)
                    Dim tmpPart3 As String = Nothing

                    'plainテキストを取得するかHTMLテキストを取得するのか選択
                    Part(0) = PartExtract(s, bound, 0)
                    If getContentType(Part(0), Part(0).ToLower) = "text/plain" Then
                        bodyStr = HeaderStr & Part(0).Substring(0, Part(0).IndexOf(vbCrLf & vbCrLf))
                        BodyStrL = Part(0).Substring(Part(0).IndexOf(vbCrLf & vbCrLf) + 4)
                        result = HeaderStr & Part(0)
                    Else
                        Part(1) = PartExtract(s, bound, Part(0).Length)
                        If getContentType(Part(1), Part(1).ToLower) = "text/plain" Then
                            bodyStr = HeaderStr & Part(1).Substring(0, Part(1).IndexOf(vbCrLf & vbCrLf))
                            BodyStrL = Part(1).Substring(Part(1).IndexOf(vbCrLf & vbCrLf) + 4)
                            result = HeaderStr & Part(1)
                        End If
                    End If

                ' A forwarded mail is unwrapped by skipping the outer header and reading the inner
                ' header after the next blank line. An inner alternative is handled like above,
                ' with the inner header kept in front of the chosen text.
                Case "message/rfc822"
                    Dim StrTmpPos1 As Integer
                    Dim StrTmpMain1 As String
                    Dim StrTmpPos2 As Integer
                    Dim retTmpHeader1 As String
                    Dim retTmpHeader1_L As String
                    Dim retTmpContentType1 As String

                    StrTmpPos1 = s.IndexOf(vbCrLf & vbCrLf)
                    StrTmpMain1 = s.Substring(StrTmpPos1 + 4).Trim
                    StrTmpPos2 = StrTmpMain1.IndexOf(vbCrLf & vbCrLf)
                    retTmpHeader1 = StrTmpMain1.Substring(0, StrTmpPos2)
                    retTmpHeader1_L = retTmpHeader1.ToLower
                    retTmpContentType1 = getContentType(retTmpHeader1, retTmpHeader1_L)

                    Select Case retTmpContentType1
                        Case "multipart/alternative"
                            Dim lenPoint As Integer
                            Dim endPoint As Integer
                            Dim boundFDD As String
                            lenPoint = retTmpHeader1_L.IndexOf("boundary=", retTmpHeader1_L.IndexOf("content-type")) + 9
                            endPoint = retTmpHeader1_L.IndexOf(vbCrLf, lenPoint)
                            boundFDD = retTmpHeader1.Substring(lenPoint, endPoint - lenPoint)
                            boundFDD = "--" & boundFDD.Replace("""", "")
                            ReDim Part(1)
                            Dim tmpPart4 As String = Nothing

                            Part(0) = PartExtract(StrTmpMain1, boundFDD, 0)
                            If getContentType(Part(0), Part(0).ToLower) = "text/plain" Then
                                bodyStr = retTmpHeader1 & Part(0).Substring(0, Part(0).IndexOf(vbCrLf & vbCrLf))
                                BodyStrL = Part(0).Substring(Part(0).IndexOf(vbCrLf & vbCrLf) + 4)
                                result = retTmpHeader1 & Part(0)
                            Else
                                Part(1) = PartExtract(s, boundFDD, Part(0).Length)
                                If getContentType(Part(1), Part(1).ToLower) = "text/plain" Then
                                    bodyStr = retTmpHeader1 & Part(1).Substring(0, Part(1).IndexOf(vbCrLf & vbCrLf))
                                    BodyStrL = Part(1).Substring(Part(1).IndexOf(vbCrLf & vbCrLf) + 4)
                                    result = retTmpHeader1 & Part(1)
                                End If
                            End If

                        ' Any other inner type keeps the whole mail as result, with the text after
                        ' the first blank line as the body to decode.
                        Case Else
                            bodyStr = HeaderStr & s.Substring(0, s.IndexOf(vbCrLf & vbCrLf))
                            BodyStrL = s.Substring(s.IndexOf(vbCrLf & vbCrLf) + 4)
                            result = s

                    End Select

                ' Single-part mails such as text/plain split at the first blank line into header
                ' and body, and the whole mail is the result.
                Case Else
                    bodyStr = s.Substring(0, s.IndexOf(vbCrLf & vbCrLf))
                    BodyStrL = s.Substring(s.IndexOf(vbCrLf & vbCrLf) + 4)
                    result = s

            End Select

            If Not String.IsNullOrEmpty(result) Then
                result = result.TrimEnd()
                ' After trailing whitespace is trimmed, one final period is dropped, so a body
                ' whose last character is a period also loses it.
                If result.EndsWith(".") Then
                    result = result.Substring(0, result.Length - 1)
                End If
                ' The text after the outer header is searched first for the transfer encoding and
                ' charset. The whole result is the fallback, also when that search found no charset
                ' and gave the rule's charset for mails that name none.
                Dim tmpHead As String = result.Substring(HeaderLen)

                Dim head_Low As String = tmpHead.ToLower
                strTransferEncoding = getTransferEncoding(tmpHead, head_Low)
                strHeaderChar = getCharset(tmpHead, head_Low)
                ' When the text after the outer header names no transfer encoding, the whole
                ' result, outer header included, is searched.
                If strTransferEncoding = "unknown" Then
                    strTransferEncoding = getTransferEncoding(result, result.ToLower)
                End If
                If strHeaderChar = "" Or strHeaderChar = strCharset Then
                    strHeaderChar = getCharset(result, result.ToLower)
                End If
                ' A utf-8 body marked 7bit is treated as 8bit. It matches none of the decode
                ' branches below unless its charset is iso-2022-jp, so result is returned as
                ' assembled.
                If strHeaderChar = "utf-8" And (strTransferEncoding = "7bit") Then
                    strTransferEncoding = "8bit"
                End If

                ' Each decode branch rebuilds result from bodyStr and BodyStrL alone. For
                ' multipart/mixed this keeps only the last non-empty text part, not every part
                ' collected above.
                If strTransferEncoding = "7bit" Then
                    result = bodyStr & vbCrLf & vbCrLf & ToSjis_Conv(BodyStrL, strHeaderChar)
                ElseIf strTransferEncoding = "quoted-printable" Then
                    result = bodyStr + vbCrLf + vbCrLf + DecodeQPCharset(BodyStrL, strHeaderChar)
                ElseIf strTransferEncoding = "base64" Then
                    Dim retResult2 As String
                    Dim retResult3 As String
                    Dim retResult4 As Byte()

                    ' As in the branches above, the text part's body is decoded and its header
                    ' kept. Line breaks are removed before decoding because base64 text is wrapped.
                    retResult2 = Replace(BodyStrL, vbCrLf, "")

                    retResult4 = Base64Decode(retResult2)

                    retResult3 = ToSjis_ConvB(retResult4, strHeaderChar)
                    ' Decoded text that uses bare LF line ends is converted to CRLF, and a CRLF is
                    ' added at the end.
                    If retResult3.IndexOf(vbCrLf) = -1 Then
                        retResult3 = retResult3.Replace(vbLf, vbCrLf)
                    End If
                    result = bodyStr & vbCrLf & vbCrLf & retResult3 & vbCrLf

                ElseIf strHeaderChar = "iso-2022-jp" Then
                    result = bodyStr & vbCrLf & vbCrLf & ToSjis_Conv(BodyStrL, strHeaderChar)
                End If

                Return result

            Else
                Return ""
            End If

        Catch ex As Exception
            ' The exception is shown to the user, and "" makes ConvertMail skip the mail as one
            ' with nothing to process.
            MessageBox.Show(ex.ToString)
            Return ""
        End Try

    End Function

End Module
