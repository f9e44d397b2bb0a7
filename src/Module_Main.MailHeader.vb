Option Strict Off
Option Explicit On


Imports System.Text
Imports System.Security.Cryptography
Imports System.Net.Sockets
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Partial Module Module_Main

    '受信用

    'POP3アカウント設定用

    '2017/02/14 ５－７追加
    '2017/02/17

    'メールヘッダー受信用

    '本文読み込み停止ボタンフラグ

    'TLS暗号通信でPOP3情報を取得するモード


    '自動送受信間隔設定
    'Calvibex機能メニューのメール送受信タイマー設定＆Calvibexのボタン選択で動作する処理
    '設定した間隔で、自動的に受信する
    Public Function setRASInterval() As Short

        ' Two routines drive mail receiving from the main form: setRASInterval arms or stops
        ' F_Calvibex.Timer1, works out nextExecTime and colours the status label from the last
        ' receive results, while getMailHeader does a POP3 session and fills
        ' FMailDel.MailHeaderList with one row per matching message. getMailHeader talks over a
        ' plain TCP stream through SendData/ReceiveData and _recMsg, or, when blnSslReceive is
        ' set, over an SslStream through ReadMessage. The session order is login, optionally UIDL
        ' so that LastReadMsgNo can give the last message already read, STAT for the message
        ' count, then TOP and LIST for each message. Header fields are parsed from the
        ' module-level tmpHeader with helper functions and filtered by subject against
        ' TargetMailSubject. Results are returned as codes: 100 connect failure, 101 login
        ' failure, 102 nothing new, 103 bad UIDL/STAT reply, 104 "-ERR" while reading; the normal
        ' end gives the Short default 0.
        Dim i As Integer

        ' Every control touched in this routine belongs to the main form F_Calvibex.
        With F_Calvibex

            .ProgressBar1.Visible = False

            ' autoConnectMode 0 means manual only; 1 means a fixed interval after the last run;
            ' any other value means once a day at autoConnectTime.
            If autoConnectMode = 0 Then
                '自動受信なし
                '自動設定なしは、タイマーを停止する
                .Timer1.Enabled = False
                .lblState.Text = "手動接続モード"
            Else
                .Timer1.Enabled = True
                ' The interval is in milliseconds, so the timer ticks every 10 seconds whatever
                ' autoConnectInterval is; the due time itself is kept in nextExecTime.
                .Timer1.Interval = 10000

                '次回起動時間を算出する
                If autoConnectMode = 1 Then
                    Dim time1 As Date

                    ' i has not been assigned yet, so this reads the first rtnInfo entry;
                    ' Date.Parse throws if execDate is not a date string. Example: execDate
                    ' "10:00" with an interval of 30 gives 10:30.
                    time1 = Date.Parse(rtnInfo(i).execDate)
                    nextExecTime = time1.AddMinutes(autoConnectInterval)
                Else
                    ' The next daily run is at the set time of day, the first such time after now.
                    nextExecTime = Date.Today.Add(autoConnectTime.TimeOfDay)
                    ' Example: with a set time of 09:00 and now at 10:15, today's 09:00 has
                    ' passed, so the next run is 09:00 tomorrow; because the test is <=, a time
                    ' exactly equal to now also moves to tomorrow.
                    If nextExecTime <= Now Then nextExecTime = nextExecTime.AddDays(1)
                    ' Only daily mode stores the computed time, as its ToString text.
                    ClassRegistry.setConnectTimeValue(nextExecTime.ToString)  'RegistryStringに格納
                End If

                ' Shows only hour and minute in 24-hour form, so a time on the next day looks the
                ' same as one today.
                .lblState.Text = "次回接続時間 : " & nextExecTime.ToString("HH:mm")
            End If

            If autoConnectMode = 0 Then
                '自動受信なし
                .Timer1.Enabled = False
            Else
                .Timer1.Enabled = True
            End If

            '受信処理結果に異常がある場合は、赤文字で表示
            For i = 0 To rtnCount - 1
                ' Any nonzero rtnCode among the first rtnCount results turns the label red; if
                ' rtnCount is 0 the loop does not run and the label goes black.
                If rtnInfo(i).rtnCode <> 0 Then
                    ' RGB builds an OLE colour value that FromOle turns into a Color; Exit
                    ' Function skips the black reset below and leaves the return value at 0.
                    .lblState.ForeColor = ColorTranslator.FromOle(RGB(255, 0, 0))
                    Exit Function
                End If
            Next
            ' Reached only when every checked result had rtnCode 0.
            .lblState.ForeColor = ColorTranslator.FromOle(RGB(0, 0, 0))
        End With

    End Function

    ''' <summary>
    ''' rid is only passed on to LastReadMsgNo; the caller gets one of the numeric codes below, or 0
    ''' when the message loop finishes or is left with Exit For.
    ''' </summary>
    Public Function getMailHeader(ByRef rid As Short) As Short
        ' One client serves both modes; the error paths close it before returning.
        Dim tcpClient As New TcpClient()
        ' ary is reused: first it collects the raw UIDL listing, then the raw TOP reply of each
        ' message in turn.
        Dim ary() As Byte 'バイト配列 このプロシージャで全てのメールのUIDLのバイト配列を作る
        Dim mLength As Integer
        Dim msglng As Long
        Dim ackend As Integer 'uidlのもっとも後ろの位置 String
        Dim OK As String
        Dim NG As String
        Dim zerMsg, Uidl, strErr As String
        Dim i As Short
        Dim errcode As Short
        Dim strCharset As String
        Dim intLineCount As Short
        Dim msgReceive As String

        Dim bytmsgR() As Byte
        Dim bytHeader() As Byte
        Dim bytmsgs() As Byte
        Dim bytes1() As Byte
        Dim bytes As Integer
        Dim tmp As Integer

        zerMsg = ""
        OK = ""
        NG = ""
        strErr = ""

        ' Lets the form repaint before the connect call blocks the UI thread.
        Application.DoEvents()

        ' Module-level counters are reset at the start of every receive run.
        NothingDBFlg = False '2017/02/17追加
        intAutoNumFlag = 0 '2017/02/14 ５－７追加
        lngLinkNumMax = 0 '2017/02/14 ５－７追加

        ' The plain branch uses SendData/ReceiveData with the reply left in _recMsg; the TLS
        ' branch writes bytes to _sslstream itself and reads replies with ReadMessage.
        If blnSslReceive = False Then
            'Sslモード以外

            Try
                ' Any exception from connecting or getting the stream ends the call with 100
                ' before any POP3 command is sent.
                tcpClient.Connect(strPOP3ServerName, POP3PortNum)
                _stream = tcpClient.GetStream()
            Catch ex As Exception
                Return 100
            End Try
            '接続確立の応答を受信する
            ReceiveData()

            If errcode = 0 Then
                'USER ログイン名
                '+OK 応答が返る。

                SendData("USER " & strPop3Account & vbCrLf)
                ReceiveData()
                ' POP3 positive replies begin with "+OK"; any other reply counts as a failed login
                ' step.
                If _recMsg.StartsWith("+OK") Then
                    'PASS パスワード
                    'メールアカウントのPASSを流し込む
                    SendData("PASS " & strPop3Password & vbCrLf)
                    ReceiveData()
                    If _recMsg.StartsWith("+OK") Then
                    Else
                        'NGならQUIT
                        SendData("QUIT" & vbCrLf)
                        ReceiveData()
                        tcpClient.Close()
                        Return 101
                    End If

                Else
                    'NGならQUIT
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    tcpClient.Close()
                    Return 101
                End If

            Else

                '"<" から ">"の文字列を取得する
                Dim APOPKEY As String = _recMsg.Substring(_recMsg.IndexOf("<"c), _recMsg.IndexOf(">"c) - _recMsg.IndexOf("<"c) + 1)

                '文字列をMD5に変換する
                APOPKEY = APOPKEY & strPop3Password
                ' The APOP digest is the MD5 of the greeting's "<...>" timestamp followed by the
                ' password, sent as lowercase hex; for a greeting "+OK ready <1.2@host>" the key
                ' is "<1.2@host>" plus the password. If the greeting has no "<", IndexOf gives -1
                ' and the Substring above throws.
                Dim cryptMD5 As New System.Security.Cryptography.MD5CryptoServiceProvider()

                Dim binBuf As Byte() =
                    System.Text.Encoding.Default.GetBytes(APOPKEY)

                ' Encoding.Default turns the key into bytes with the system default encoding
                ' before hashing.
                Dim binHash As Byte() = cryptMD5.ComputeHash(binBuf)

                Dim sbHash As New System.Text.StringBuilder()
                For Each b As Byte In binHash
                    sbHash.Append(b.ToString("x2"))
                Next b

                Dim HashToStr As String = sbHash.ToString().ToLower()

                ' APOP stands in for the USER/PASS pair in this branch.
                SendData("APOP " & strPop3Account & " " & HashToStr & vbCrLf)

                ReceiveData()

                If _recMsg.StartsWith("+OK") Then
                Else
                    'NGならQUIT
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    tcpClient.Close()
                    Return 101
                End If

            End If

            'UIDL(全メッセージの番号とUIDを取得する)

            If MsgReceiveFlag Then
                'UIDLは一部にエラーを含んでいる場合"-ERR"が返る。
                'これでは判断ができないため、ダウンロード実行中に"-ERR"を検出した場合、
                'DBの登録は行わないこととする。
                SendData("UIDL " & vbCrLf)

                ' UIDL is multi-line and its length depends on the message count, so chunks are
                ' read until the terminator arrives or the stream ends.
                Uidl = ""
                i = 0
                Do
                    '長さは、すべてのメールのナンバリング数に依存するため、長さは予想できない

                    ReDim bytHeader(1024 * 2)
                    bytes = -1
                    ' Read blocks until data arrives and returns 0 when the server closes the
                    ' connection; bytmsgR is then empty, _recMsg becomes "" and the loop stops.
                    ' The buffer holds 2049 bytes because ReDim gives the upper bound.
                    bytes = _stream.Read(bytHeader, 0, bytHeader.Length)
                    ReDim bytmsgR(bytes - 1)
                    Array.Copy(bytHeader, bytmsgR, bytes)

                    ' _recMsg holds only this chunk, so "-ERR" is caught only when it starts a
                    ' chunk.
                    _recMsg = Encoding.UTF8.GetString(bytmsgR)

                    If _recMsg.StartsWith("-ERR") Then
                        'NGならQUIT
                        SendData("QUIT" & vbCrLf)
                        ReceiveData()
                        tcpClient.Close()
                        Return 104 'UIDL中のエラー
                    End If

                    If i = 0 Then
                        ' Raw bytes are joined before decoding so that a multi-byte UTF-8
                        ' character split across two reads still decodes correctly.
                        ary = CType(bytmsgR.Clone(), Byte())
                    Else
                        Dim p2 As Long = ary.Length
                        Array.Resize(ary, ary.Length + bytes)
                        Array.Copy(bytmsgR, 0, ary, p2, bytmsgR.Length)
                    End If

                    ' The whole buffer is decoded again on each pass; a multi-line reply ends with
                    ' CRLF "." CRLF.
                    Uidl = System.Text.Encoding.UTF8.GetString(ary)

                    i = i + 1

                Loop While Uidl.IndexOf(vbCrLf & "." & vbCrLf) + 1 <= 0 AndAlso _recMsg <> ""

                ' A listing that does not start with "+OK" ends the session with 103.
                If Uidl.StartsWith("+OK") Then
                    '+OK の場合次へ
                    Select Case Uidl
                        Case NG, ""
                            'UIDLが０の場合は終了
                            SendData("QUIT" & vbCrLf)
                            ReceiveData()
                            tcpClient.Close()
                            Return 102 '!MsgReceiveFlag
                    End Select

                    tmpUidl = Uidl
                    If tmpUidl.StartsWith("+OK") Then
                        ' Drops the status line. Example: "+OK" CRLF "1 abc" CRLF "2 def" CRLF "."
                        ' CRLF becomes "1 abc" CRLF "2 def" CRLF "." CRLF, and the Replace below
                        ' then leaves "1 abc" CRLF "2 def" CRLF.
                        ackend = tmpUidl.IndexOf(vbCrLf)
                        tmpUidl = tmpUidl.Substring(ackend + 2)
                    End If

                    tmpUidl = Replace(tmpUidl, vbCrLf & "." & vbCrLf, vbCrLf)

                    ' LastReadMsgNo gives the number of the last message already handled, and
                    ' fetching starts after it; a result of 5 makes the loop start at message 6.
                    msglng = LastReadMsgNo(rid, tmpUidl)
                    mLength = msglng + 1
                Else
                    'NGならQUIT
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    tcpClient.Close()
                    Return 103 'パラメータエラー
                End If
            Else
                ' With UIDL checking off, every message from 1 is fetched.
                mLength = 1

            End If


            'STAT
            '+OK メッセージ数 メッセージサイズ
            'なお、OKの後にメッセージサイズが続く（半角スペース区切り）
            SendData("STAT" & vbCrLf)
            ReceiveData()

            Dim i3 As Long

            If _recMsg.StartsWith("+OK") Then

                ' For a reply "+OK 12 34567" the last space is at index 6, so Substring(4, 2)
                ' gives "12"; Option Strict Off converts the text to Long implicitly.
                i3 = _recMsg.Substring(4, _recMsg.LastIndexOf(" ") - 4) 'OKの後に続く数値が受信総数
                If MsgReceiveFlag = 0 Then
                    msglng = i3
                Else
                    ' msglng becomes the count of new messages, for example 12 - 5 = 7; when it is
                    ' 0 the session quits with 102.
                    msglng = i3 - msglng
                End If
                '=== 20180420 === EDIT STR FOR 障害No.10784対応
                If msglng = 0 Then
                    '=== 20180420 === EDIT END
                    'QUIT
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    tcpClient.Close()
                    Return 102 '!MsgReceiveFlag
                Else
                    F_Calvibex.ProgressBar1.Minimum = 0
                    ' The bar works in percent, not in message numbers.
                    F_Calvibex.ProgressBar1.Maximum = 100
                End If
            Else
                'NGならQUIT
                SendData("QUIT" & vbCrLf)
                ReceiveData()
                tcpClient.Close()
                Return 103 'パラメータエラー
            End If

            ' Runs from the first unread message through the STAT total inclusive; if mLength is
            ' above i3 no message is fetched.
            For lngMailNo = mLength To i3

                FMailDel.lblInfo.Text = "メール受信処理中  " & lngMailNo & "/" & i3
                Application.DoEvents()
                CheckSubFlag = 0
                ' Example: message 3 of 12 gives 25; the floating-point result is converted
                ' implicitly to the Integer Value.
                F_Calvibex.ProgressBar1.Value = (lngMailNo / i3) * 100

                intLineCount = 0

                ' TOP with 0 lines returns only the header block and the blank line after it.
                SendData("TOP " & lngMailNo.ToString() & " 0" & vbCrLf) '対象メール No プラス０行

                msgReceive = ""
                'メール取得

                Do
                    ReDim bytmsgR(1024 * 2)
                    tmp = -1
                    ' Same chunked read and end-of-stream rule as the UIDL loop above.
                    tmp = _stream.Read(bytmsgR, 0, bytmsgR.Length)

                    ReDim bytes1(tmp - 1)
                    Array.Copy(bytmsgR, bytes1, tmp)

                    _recMsg = Encoding.UTF8.GetString(bytes1)

                    If _recMsg.StartsWith("-ERR") Then
                        'NGならQUIT
                        SendData("QUIT" & vbCrLf)
                        ReceiveData()
                        tcpClient.Close()
                        Return 104 'メール中エラー
                    End If

                    If intLineCount = 0 Then
                        ary = CType(bytes1.Clone(), Byte())
                    Else
                        Dim p2 As Long = ary.Length
                        Array.Resize(ary, ary.Length + tmp)
                        Array.Copy(bytes1, 0, ary, p2, bytes1.Length)
                    End If

                    msgReceive = System.Text.Encoding.UTF8.GetString(ary)

                    intLineCount = intLineCount + 1

                Loop While msgReceive.IndexOf(vbCrLf & "." & vbCrLf) + 1 <= 0 AndAlso _recMsg <> ""

                ' The charset is first read from the UTF-8 decoding; for cp932, shift_jis or no
                ' charset, the same raw bytes are decoded again with Encoding.Default.
                strCharset = CheckCharset(msgReceive).ToLower 'Charset種別を取得

                If strCharset = "cp932" Or strCharset = "shift_jis" Or strCharset = "" Then
                    msgReceive = System.Text.Encoding.Default.GetString(ary) 'Charset種別がcp932の場合の処理
                End If

                ' tmpHeader is module-level, and the no-argument helpers getHeaderSubject and
                ' getHeaderFrom are called only after it is set.
                tmpHeader = Replace(msgReceive, vbCrLf & "." & vbCrLf, vbCrLf)

                ' The number goes through its string form into Integer, so values above
                ' Integer.MaxValue would overflow.
                lngHeaderID = CInt(lngMailNo.ToString)

                Uidl = Nothing

                ' The parsing helpers are given both the original header text and this lowercased
                ' copy.
                Uidl = tmpHeader.ToLower()

                strHeaderSubject = getHeaderSubject()

                '件名の前方一致の処理
                If PerSubject = 1 Then
                    '前方一致
                    If strHeaderSubject <> TargetMailSubject Then
                        ' Requires the whole subject to equal TargetMailSubject, so "Report 1" is
                        ' skipped when the target is "Report"; a skipped message gets no LIST and
                        ' no row.
                        Continue For
                    End If
                ElseIf PerSubject = 0 Then
                    'チェックなし

                    If CBool(strHeaderSubject.IndexOf(TargetMailSubject) = -1) Then
                        ' A containment test; when TargetMailSubject is empty, IndexOf returns 0
                        ' and every message passes. PerSubject values other than 0 and 1 do no
                        ' filtering at all.
                        Continue For
                    End If
                End If

                strHeaderDate = getDate(tmpHeader, Uidl)
                strHeaderFrom = getHeaderFrom()
                strHeaderType = getContentType(tmpHeader, Uidl)
                strHeaderChar = getCharset(tmpHeader, Uidl)
                strTransferEncoding = getTransferEncoding(tmpHeader, Uidl)

                If strHeaderChar = "shift_jis" Then

                    ' tmpHeader is decoded again from the raw bytes with the code page getCodePage
                    ' gives, but only after the fields above were already taken from the earlier
                    ' decoding.
                    Dim codePage As Integer = getCodePage(strHeaderChar)

                    tmpHeader = Encoding.GetEncoding(codePage). _
                        GetString(ary)

                End If

                If _recMsg.StartsWith("-ERR") Then
                    'NGならQUIT
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    tcpClient.Close()
                    Return 104
                End If

                ' LIST n answers "+OK n size", so the third space-separated field is the size:
                ' "+OK 3 1520" gives 1520.
                SendData("LIST " & lngMailNo.ToString & vbCrLf)
                ReceiveData()

                Dim lngMessageSize As Integer


                lngMessageSize = 0

                If _recMsg.StartsWith("+OK") Then

                    Dim tempMessage() As String
                    '取得メールサイズ
                    Dim rttmp As String = _recMsg
                    tempMessage = rttmp.Split(New [Char]() {" "c})
                    lngMessageSize = CInt(tempMessage(2))

                Else
                    'NGならQUIT
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    tcpClient.Close()
                    ' After QUIT the loop ends and the function falls through with return value 0.
                    Exit For
                End If

                Dim ackmsgtemp() As String

                ' Row columns: number, from, subject, date, content type, size, charset, number
                ' padded to 7 digits, size padded to 10 digits, transfer encoding; the padding
                ' keeps text order equal to numeric order, so "0000009" sorts before "0000010".
                ackmsgtemp = New String() {lngHeaderID, strHeaderFrom, strHeaderSubject, strHeaderDate, _
                                                strHeaderType, lngMessageSize, strHeaderChar, Format(lngHeaderID, "0000000"), Format(lngMessageSize, "0000000000"), strTransferEncoding}
                FMailDel.MailHeaderList.Items.Add(New ListViewItem(ackmsgtemp))

                'ListViewのスクロール
                Dim lvirowidth As Integer
                lvirowidth = FMailDel.MailHeaderList.Items.Count - 1
                ' Scrolls the list so that the row just added is on screen.
                FMailDel.MailHeaderList.EnsureVisible(lvirowidth)

                ' StopFlag is checked only after a row is added, so a stop ends the loop after the
                ' current message and returns 0.
                If StopFlag = 1 Then
                    'NGならQUIT
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    tcpClient.Close()
                    Exit For

                End If
            Next lngMailNo


        Else
            'SslTrueの場合

            Try
                ' TLS mode: the handshake runs before any POP3 traffic, so the greeting is read
                ' already encrypted.
                tcpClient.Connect(strPOP3ServerName, POP3PortNum)

                _stream = tcpClient.GetStream()
                ' With leaveInnerStreamOpen False, closing the SslStream closes the network stream
                ' too; ValidateServerCertificate decides whether the server certificate is
                ' accepted.
                _sslstream = New SslStream(_stream, False, New RemoteCertificateValidationCallback(AddressOf ValidateServerCertificate), Nothing)
                ' A failed handshake or a rejected certificate throws and ends in 100 through the
                ' Catch below.
                _sslstream.AuthenticateAsClient(strPOP3ServerName)

            Catch ex As Exception
                tcpClient.Close()
                Return 100
            End Try
            '接続確立の応答を受信する
            OK = ReadMessage(_sslstream)

            'USER ログイン名
            '+OK 応答が返る。

            Dim strAckTmp As Byte() = Encoding.UTF8.GetBytes("USER " & strPop3Account & vbCrLf)
            ' Commands are encoded as UTF-8 and flushed so that each reaches the server before its
            ' reply is read; the greeting read above is not checked.
            _sslstream.Write(strAckTmp)
            _sslstream.Flush()
            ' Every single-line reply in this branch goes through ReadMessage into OK.
            OK = ReadMessage(_sslstream)
            If OK.StartsWith("+OK") Then
                'PASS パスワード
                'メールアカウントのPASSを流し込む
                strAckTmp = Encoding.UTF8.GetBytes("PASS " & strPop3Password & vbCrLf)
                _sslstream.Write(strAckTmp)
                _sslstream.Flush()

                OK = ReadMessage(_sslstream)

                If OK.StartsWith("+OK") Then
                Else
                    'NGならQUIT
                    strAckTmp = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                    _sslstream.Write(strAckTmp)
                    _sslstream.Flush()
                    OK = ReadMessage(_sslstream)

                    _sslstream.Close()
                    tcpClient.Close()
                    Return 101 'PASSエラー
                End If

            Else
                'NGならQUIT
                strAckTmp = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                _sslstream.Write(strAckTmp)
                _sslstream.Flush()
                OK = ReadMessage(_sslstream)

                _sslstream.Close()
                tcpClient.Close()
                Return 101 'USERエラー
            End If

            'UIDL(全メッセージの番号とUIDを取得する)

            If MsgReceiveFlag Then
                'UIDLは一部にエラーを含んでいる場合"-ERR"が返る。
                'これでは判断ができないため、ダウンロード実行中に"-ERR"を検出した場合、
                'DBの登録は行わないこととする。
                strAckTmp = Encoding.UTF8.GetBytes("UIDL " & vbCrLf)
                ' The UIDL listing is read with the same chunk-joining loop as in the plain
                ' branch, but from _sslstream.
                _sslstream.Write(strAckTmp)
                _sslstream.Flush()

                Uidl = ""
                i = 0
                Do
                    '長さは、すべてのメールのナンバリング数に依存するため、長さは予想できない

                    ReDim bytmsgs(1024 * 2)
                    bytes = -1
                    ' A return of 0 from Read empties OK, which ends the loop.
                    bytes = _sslstream.Read(bytmsgs, 0, bytmsgs.Length)
                    ReDim bytes1(bytes - 1)
                    Array.Copy(bytmsgs, bytes1, bytes)

                    OK = Encoding.UTF8.GetString(bytes1)

                    If OK.StartsWith("-ERR") Then
                        'NGならQUIT
                        strAckTmp = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                        _sslstream.Write(strAckTmp)
                        _sslstream.Flush()
                        OK = ReadMessage(_sslstream)

                        _sslstream.Close()
                        tcpClient.Close()
                        Return 104 'UIDL中のエラー
                    End If

                    If i = 0 Then
                        ary = CType(bytes1.Clone(), Byte())
                    Else
                        Dim p2 As Long = ary.Length
                        Array.Resize(ary, ary.Length + bytes)
                        Array.Copy(bytes1, 0, ary, p2, bytes1.Length)
                    End If

                    Uidl = System.Text.Encoding.UTF8.GetString(ary)

                    i = i + 1

                Loop While Uidl.IndexOf(vbCrLf & "." & vbCrLf) + 1 <= 0 AndAlso OK <> ""

                If Uidl.StartsWith("+OK") Then
                    '+OK の場合次へ

                    tmpUidl = Uidl

                    tmpUidl = Replace(tmpUidl, vbCrLf & "." & vbCrLf, vbCrLf)
                    ' The same LastReadMsgNo call and start number as in the plain branch.
                    msglng = LastReadMsgNo(rid, tmpUidl)
                    mLength = msglng + 1
                Else
                    'NGならQUIT
                    strAckTmp = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                    _sslstream.Write(strAckTmp)
                    _sslstream.Flush()
                    OK = ReadMessage(_sslstream)
                    _sslstream.Close()
                    tcpClient.Close()
                    Return 103 'パラメータエラー
                End If

            End If


            'STAT
            '+OK メッセージ数 メッセージサイズ
            'なお、OKの後にメッセージサイズが続く（半角スペース区切り）
            strAckTmp = Encoding.UTF8.GetBytes("STAT" & vbCrLf)
            _sslstream.Write(strAckTmp)
            _sslstream.Flush()

            OK = ReadMessage(_sslstream)

            Dim i3 As Long

            If OK.StartsWith("+OK") Then

                ' The STAT reply is parsed in the same way: "+OK 12 34567" gives 12.
                i3 = OK.Substring(4, OK.LastIndexOf(" ") - 4) 'OKの後に続く数値が受信総数
                If MsgReceiveFlag = 0 Then
                    msglng = i3
                Else
                    msglng = i3 - msglng
                End If
                '=== 20180420 === EDIT STR FOR 障害No.10784対応
                If msglng = 0 Then
                    '=== 20180420 === EDIT END
                    'QUIT
                    strAckTmp = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                    _sslstream.Write(strAckTmp)
                    _sslstream.Flush()

                    OK = ReadMessage(_sslstream)

                    _sslstream.Close()
                    tcpClient.Close()
                    Return 102 '!MsgReceiveFlag
                Else
                    F_Calvibex.ProgressBar1.Minimum = 0
                    F_Calvibex.ProgressBar1.Maximum = 100
                End If
            Else
                'NGならQUIT
                strAckTmp = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                _sslstream.Write(strAckTmp)
                _sslstream.Flush()

                OK = ReadMessage(_sslstream)

                _sslstream.Close()
                tcpClient.Close()
                Return 103 'パラメータエラー
            End If


            ' This loop covers messages 1 through i3.
            For lngMailNo = 1 To i3

                Application.DoEvents()
                CheckSubFlag = 0
                F_Calvibex.ProgressBar1.Value = (lngMailNo / i3) * 100

                '対象メール No プラス１０行
                strAckTmp = Encoding.UTF8.GetBytes("TOP " & lngMailNo.ToString() & " 10" & vbCrLf)
                ' TOP with 10 asks for the header block plus the first 10 body lines.
                _sslstream.Write(strAckTmp)
                _sslstream.Flush()

                'メール取得
                Dim strMessageTmp As String

                strMessageTmp = ""
                intLineCount = 0

                Do
                    ReDim bytmsgs(1024 * 2)
                    tmp = -1
                    ' Same chunk-joining read as above; the reply ends at CRLF "." CRLF or when
                    ' the stream ends.
                    tmp = _sslstream.Read(bytmsgs, 0, bytmsgs.Length)

                    ReDim bytes1(tmp - 1)
                    Array.Copy(bytmsgs, bytes1, tmp)

                    OK = Encoding.UTF8.GetString(bytes1)

                    If OK.StartsWith("-ERR") Then
                        'NGならQUIT
                        strAckTmp = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                        _sslstream.Write(strAckTmp)
                        _sslstream.Flush()

                        OK = ReadMessage(_sslstream)

                        _sslstream.Close()
                        tcpClient.Close()
                        Return 104 'メール中エラー
                    End If

                    If intLineCount = 0 Then
                        ary = CType(bytes1.Clone(), Byte())
                    Else
                        Dim p2 As Long = ary.Length
                        Array.Resize(ary, ary.Length + tmp)
                        Array.Copy(bytes1, 0, ary, p2, bytes1.Length)
                    End If

                    strMessageTmp = System.Text.Encoding.UTF8.GetString(ary)

                    intLineCount = intLineCount + 1

                Loop While strMessageTmp.IndexOf(vbCrLf & "." & vbCrLf) + 1 <= 0 AndAlso OK <> ""

                ' Here the text stays in its UTF-8 decoding, with no charset check and no second
                ' decoding.
                tmpHeader = Replace(strMessageTmp, vbCrLf & "." & vbCrLf, vbCrLf)
                lngHeaderID = CInt(lngMailNo.ToString)
                Uidl = Nothing

                Uidl = tmpHeader.ToLower()

                strHeaderSubject = getHeaderSubject()

                '件名の前方一致の処理
                If PerSubject = 1 Then
                    '前方一致
                    If strHeaderSubject <> TargetMailSubject Then
                        Continue For
                    End If
                ElseIf PerSubject = 0 Then
                    'チェックなし
                    If CBool(strHeaderSubject.IndexOf(TargetMailSubject) = -1) Then
                        Continue For
                    End If
                End If

                strHeaderDate = getDate(tmpHeader, Uidl)
                strHeaderFrom = getHeaderFrom()
                strHeaderType = getContentType(tmpHeader, Uidl)
                strHeaderChar = getCharset(tmpHeader, Uidl)
                strTransferEncoding = getTransferEncoding(tmpHeader, Uidl)


                If OK.StartsWith("-ERR") Then
                    'NGならQUIT
                    strAckTmp = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                    _sslstream.Write(strAckTmp)
                    _sslstream.Flush()

                    OK = ReadMessage(_sslstream)

                    _sslstream.Close()
                    tcpClient.Close()
                    Return 104
                End If


                strAckTmp = Encoding.UTF8.GetBytes("LIST " & lngMailNo.ToString() & vbCrLf)
                _sslstream.Write(strAckTmp)
                _sslstream.Flush()

                OK = ReadMessage(_sslstream)

                Dim lgMessageSize As Integer


                lgMessageSize = 0

                If OK.StartsWith("+OK") Then
                    Dim tempMessage() As String
                    '取得メールサイズ
                    Dim rttmp As String = OK
                    tempMessage = rttmp.Split(New [Char]() {" "c})
                    ' The size is the third field of "+OK n size".
                    lgMessageSize = CInt(tempMessage(2))
                Else
                    'NGならQUIT
                    strAckTmp = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                    _sslstream.Write(strAckTmp)
                    _sslstream.Flush()

                    OK = ReadMessage(_sslstream)

                    _sslstream.Close()
                    tcpClient.Close()
                    ' The loop ends after QUIT, and the function returns 0.
                    Exit For
                End If

                Dim ackmsgtemp2() As String

                ackmsgtemp2 = New String() {lngHeaderID, strHeaderFrom, strHeaderSubject, strHeaderDate, _
                                                strHeaderType, lgMessageSize, strHeaderChar, Format(lngHeaderID, "0000000"), Format(lgMessageSize, "0000000000"), strTransferEncoding}
                ' The row has the same ten-column layout as in the plain branch.
                FMailDel.MailHeaderList.Items.Add(New ListViewItem(ackmsgtemp2))

                'ListViewのスクロール
                Dim lvirowidth2 As Integer
                lvirowidth2 = FMailDel.MailHeaderList.Items.Count - 1
                FMailDel.MailHeaderList.EnsureVisible(lvirowidth2)

                ' Stopping takes effect only between messages.
                If StopFlag = 1 Then
                    'NGならQUIT
                    strAckTmp = Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                    _sslstream.Write(strAckTmp)
                    _sslstream.Flush()

                    OK = ReadMessage(_sslstream)

                    _sslstream.Close()
                    tcpClient.Close()
                    Exit For

                End If

            Next lngMailNo

        End If
    End Function

End Module
