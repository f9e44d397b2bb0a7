' Implements the POP3 client side of mail retrieval and the MIME header parsing applied to fetched
' mail, using module-level state shared with the rest of Module_Main. Commands go out through
' SendData on the plain _stream or as UTF-8 bytes on _sslstream, as blnSslReceive selects, and
' replies land in _recMsg. SendRetrieve fetches message lngMailNo with TOP and then RETR, keeps
' the header in tmpHeader and returns the decoded message; SendDelete and SendQuit finish the
' session. TextPlainPart, with ContentCharset and ContentTransferEncoding, pulls the text/plain
' part out of a multipart body and records its type, charset and transfer encoding. The two log
' functions write the parsed header fields to a database.
Option Strict Off
Option Explicit On
Imports System.Text
Imports System.IO
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Security.Authentication
Imports System.Net.Mail


Partial Module Module_Main

    ''' <summary>
    ''' Returns the first text/plain part of a multipart body, including that part's header lines.
    ''' It relies on strBoundary already holding the message's boundary, and gives "" when no such
    ''' part is found or a lookup fails.
    ''' </summary>
    Public Function TextPlainPart(ByRef RecvBufText As String) As String
        'テキストメールのPLAIN TEXTの抽出関数
        On Error GoTo PlainError
        Dim tmpText As String
        Dim tmpROpos As Integer
        Dim tmpPlainPos As Integer
        Dim tmpBoundaryAsciiOp As Integer
        Dim tmpBoundaryAsciiCl As Integer
        Dim tmpBoundaryPos As Integer
        Dim tmpBoundaryText As String
        Dim tmpMultiBoundaryText As String
        Dim tmpBoundaryPosRev As Integer
        Dim RecvBufLen As Integer
        Dim InStr1 As String
        Dim HeaderText As String
        Dim tmpBoundaryMultiPart As String

        tmpBoundaryPos = 1                          'バウンダリーの位置
        tmpROpos = 1                                'バウンダリー内のヘッダープレーンテキストタイプ位置
        tmpBoundaryAsciiOp = 0                      'バウンダリーブロックの開始位置
        RecvBufLen = RecvBufText.Length             '受信テキストデータの長さ
        ' Header names are matched in this lowercased copy, while delimiters are searched in the
        ' original text because boundary strings are case-sensitive; both copies share the same
        ' positions.
        InStr1 = LCase(RecvBufText)                 '受信データの小文字化

        TextPlainPart = ""                          'テキストパートデータの初期化
        ' Each pass moves the position to the first header character of a part. If the delimiter
        ' is found at 100 and the boundary has 3 characters, CRLF and "--" take 100 to 103, the
        ' boundary 104 to 106 and its closing CRLF 107 to 108, so the header starts at 100 + 3 + 6
        ' = 109.
        Do While tmpBoundaryPos < RecvBufLen
            'テキストデータの抽出
            'RFC1521未対応サーバの存在の為に[tmpBoundaryPos + Len(tmpBoundary) + 1]の記述をやめる
            tmpBoundaryPos = InStr(tmpBoundaryPos, RecvBufText, vbCrLf & "--" & strBoundary) + strBoundary.Length + 6
            tmpROpos = InStr(tmpBoundaryPos, InStr1, vbCrLf & vbCrLf)       'ヘッダーの開始位置
            ' The match is literal and needs exactly one space after the colon, so
            ' "content-type:text/plain" is not recognised.
            tmpPlainPos = InStr(tmpBoundaryPos, InStr1, "content-type: text/plain")
            ' The part counts as text/plain when that header is found before the blank line that
            ' ends this part's header.
            If tmpPlainPos > 0 And tmpROpos > tmpPlainPos Then
                'プレーンテキストブロックの検出
                tmpBoundaryAsciiOp = InStr(tmpBoundaryPos, RecvBufText, vbCrLf & "--" & strBoundary) + 2
                ' The cut runs from the part's first header character up to the "--" of the next
                ' delimiter, because the +2 above steps over its CRLF. The result therefore ends
                ' with the part's last line break.
                TextPlainPart = Mid(RecvBufText, tmpBoundaryPos, tmpBoundaryAsciiOp - tmpBoundaryPos)
                Exit Do
            Else
                ' Otherwise, when a multipart/ content type is reported before the part's blank
                ' line, the text/plain part is taken from the nested multipart using that part's
                ' own delimiter.
                If tmpROpos > InStr(tmpBoundaryPos, InStr1, "content-type: multipart/") Then
                    tmpBoundaryPos = InStr(tmpBoundaryPos, InStr1, vbCrLf & "content-type: text/plain") + 2
                    ' Steps back from the text/plain header to the nearest CRLF "--" line, which
                    ' is the inner delimiter only when the content-type line directly follows it;
                    ' the +2 points at the "--".
                    tmpBoundaryPosRev = InStrRev(RecvBufText, vbCrLf & "--", tmpBoundaryPos) + 2
                    ' The length leaves out the CRLF that ends the delimiter line, so the stored
                    ' text is "--" plus the inner boundary, and the next line looks for its
                    ' following occurrence after a CRLF.
                    tmpMultiBoundaryText = Mid(RecvBufText, tmpBoundaryPosRev, tmpBoundaryPos - tmpBoundaryPosRev - 2)
                    tmpBoundaryAsciiOp = InStr(tmpBoundaryPos, RecvBufText, vbCrLf & tmpMultiBoundaryText) + 2
                    TextPlainPart = Mid(RecvBufText, tmpBoundaryPos, tmpBoundaryAsciiOp - tmpBoundaryPos)
                    Exit Do
                End If
            End If
            'オフセット設定
            '              RFC1521未対応サーバの存在の為に[tmpBoundaryAsciiOp + Len(tmpBoundary) + 1]の記述をやめる
            ' The next search starts at the delimiter that ends this part.
            tmpBoundaryPos = InStr(tmpBoundaryPos, RecvBufText, vbCrLf & "--" & strBoundary)
        Loop
        ' Only a found part updates the shared strHeaderType, strHeaderChar and
        ' strTransferEncoding; otherwise they keep whatever they held before.
        If TextPlainPart <> "" Then
            strHeaderType = ""
            strHeaderChar = ""
            strTransferEncoding = ""
            ' The extracted part begins with its header, so everything up to the first blank line,
            ' plus one CRLF, is taken as its header text.
            HeaderText = Left(TextPlainPart, InStr(TextPlainPart, vbCrLf & vbCrLf) + 2)
            strHeaderType = "text/plain"
            strHeaderChar = ContentCharset(HeaderText)
            strTransferEncoding = ContentTransferEncoding(HeaderText)
        End If
        Exit Function
' Any runtime error ends here with "". This includes the case where no further delimiter is found,
' the position becomes 0, and the next InStr is started at 0.
PlainError:
        TextPlainPart = ""
    End Function

    '文字コードの抽出関数
    Public Function ContentCharset(ByRef HeaderText As String) As String
        ' Reads the charset parameter from a header block. The value runs from just after
        ' "charset=" to the first ";" or CRLF, whichever comes first, loses surrounding double
        ' quotes and is returned lowercased. The result is "" when the parameter is absent or
        ' extraction fails.
        On Error GoTo CharsetError
        '文字コードの抽出
        ContentCharset = ""
        Dim InStr1 As String = LCase(HeaderText)
        Dim tmpCharOp As Integer = 0
        ' Adding the 8 characters of "charset=" means a missing key gives 0 + 8, which the next
        ' test rejects.
        tmpCharOp = InStr(InStr1, "charset=") + 8
        If tmpCharOp > 8 Then
            If InStr(tmpCharOp, HeaderText, ";") = 0 And InStr(tmpCharOp, HeaderText, vbCrLf) > 0 Then
                ContentCharset = Mid(HeaderText, tmpCharOp, InStr(tmpCharOp, HeaderText, vbCrLf) - tmpCharOp)
            ElseIf InStr(tmpCharOp, HeaderText, ";") = 0 And InStr(tmpCharOp, HeaderText, vbCrLf) = 0 Then
                ContentCharset = Mid(HeaderText, tmpCharOp)
            ElseIf InStr(tmpCharOp, HeaderText, ";") > InStr(tmpCharOp, HeaderText, vbCrLf) Then
                ContentCharset = Mid(HeaderText, tmpCharOp, InStr(tmpCharOp, HeaderText, vbCrLf) - tmpCharOp)
            ElseIf InStr(tmpCharOp, HeaderText, ";") < InStr(tmpCharOp, HeaderText, vbCrLf) Then
                ContentCharset = Mid(HeaderText, tmpCharOp, InStr(tmpCharOp, HeaderText, ";") - tmpCharOp)
            End If
            ' For charset="UTF-8"; the cut gives "UTF-8" with its quotes. Removing the first and
            ' last characters leaves UTF-8, which is returned as utf-8.
            If Left(ContentCharset, 1) = """" Then
                ContentCharset = Mid(ContentCharset, 2, ContentCharset.Length - 2)
            End If
            Return LCase(ContentCharset)
        Else
            Return ""
        End If

        Exit Function
CharsetError:
        ContentCharset = ""
    End Function

    '汎用受信関数
    Public Function ReceiveData() As Short
        ' Reads one server reply from the plain _stream into _recMsg, decoding it with code page
        ' 50220 (ISO-2022-JP).
        Try
            '非Sslモード受信
            Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(50220)

            'NetworkStreamからデータを受信する
            Dim resBytes As Byte() = New Byte(1024) {}
            Dim resSize As Integer = 0
            Dim stData As String = ""
            Dim ms As New System.IO.MemoryStream()
            If (_stream.CanRead) Then
                ' Reads chunks of up to 1025 bytes and keeps going only while DataAvailable
                ' reports bytes already waiting.
                Do
                    'データの一部を受信する
                    _stream.ReadTimeout = 10000
                    resSize = _stream.Read(resBytes, 0, resBytes.Length)
                    'Readが0を返した時はサーバーが切断したと判断
                    If (resSize = 0) Then
                        ' A zero-byte read means the peer closed the connection, and _recMsg
                        ' becomes "".
                        stData = ""
                        Exit Do
                    End If
                    '受信したデータを蓄積する
                    ms.Write(resBytes, 0, resSize)
                    ' The whole accumulated buffer is decoded again each time, so a multibyte
                    ' sequence split between two chunks is decoded as one.
                    stData = enc.GetString(ms.ToArray())
                Loop While _stream.DataAvailable
            End If
            ms.Close()
            '受信したデータを変数に渡す
            _recMsg = stData
        Catch ex As Exception
            ' エラー
        End Try
    End Function

    '汎用送信関数
    Public Function SendData(ByVal str As String) As Short
        ' Encodes the command with code page 50220 and writes it to the plain _stream. Errors are
        ' swallowed, so a failed write shows up only as a missing or unexpected reply.
        Try

            '送信するデータを作成
            Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(50220)

            '文字列をByte型配列に変換
            Dim sendBytes As Byte() = enc.GetBytes(str)
            '送信する
            _stream.Write(sendBytes, 0, sendBytes.Length)

        Catch ex As Exception
            ' エラー
        End Try
    End Function

    ''' <summary>
    ''' Certificate check with the RemoteCertificateValidationCallback signature. It logs the policy
    ''' errors and, when they are exactly RemoteCertificateChainErrors, prints each chain element's
    ''' subject, issuer, validity and status. It accepts the certificate only when there are no
    ''' policy errors at all.
    ''' </summary>
    Public Function ValidateServerCertificate(ByVal sender As Object, ByVal _
         certificate As X509Certificate, ByVal chain As X509Chain, _
         ByVal sslPolicyErrors As SslPolicyErrors) As Boolean
        Console.WriteLine("sslPolicyErrors: {0}", sslPolicyErrors)

        ' SslPolicyErrors is a flags value, so this equality skips the chain dump when chain
        ' errors come combined with a name mismatch or a missing certificate.
        If sslPolicyErrors = System.Net.Security.SslPolicyErrors.RemoteCertificateChainErrors Then
            For Each element As X509ChainElement In chain.ChainElements
                Console.WriteLine("発行先: {0}", element.Certificate.Subject)
                Console.WriteLine("発行者: {0}", element.Certificate.Issuer)
                Console.WriteLine("有効期間: {0} から {1}", element.Certificate.GetEffectiveDateString(), element.Certificate.GetExpirationDateString())

                For i As Integer = 0 To element.ChainElementStatus.Length - 1
                    Console.WriteLine("Status: {0}", element.ChainElementStatus(i).Status)
                    Console.WriteLine("StatusInformation: {0}", element.ChainElementStatus(i).StatusInformation)
                Next i
            Next element
        End If
        Return (sslPolicyErrors = System.Net.Security.SslPolicyErrors.None)
    End Function

    ''' <summary>
    ''' Performs a single Read of up to 2049 bytes from the SSL stream, decodes the bytes as UTF-8,
    ''' echoes the text to the console and returns it. A reply longer than one read delivers is
    ''' returned only in part.
    ''' </summary>
    Public Function ReadMessage(ByVal sslStream As SslStream) As String
        ' Read the  message sent by the server.
        Dim buffer As Byte() = New Byte(2048) {}
        Dim messageData As StringBuilder = New StringBuilder()
        Dim bytes As Integer = - 1
        bytes = sslStream.Read(buffer, 0, buffer.Length)
        Dim decoder As Decoder = Encoding.UTF8.GetDecoder()
        Dim chars As Char() = New Char(decoder.GetCharCount(buffer, 0, bytes)) {}
        decoder.GetChars(buffer, 0, bytes, chars, 0)
        messageData.Append(chars)
        Console.WriteLine(messageData)
        ReadMessage = messageData.ToString
    End Function

    ''' <summary>
    ''' Performs one Read on the SSL stream and returns the received bytes widened to an Integer
    ''' array of exactly the received length. The result is typed as Object because no return type
    ''' is declared.
    ''' </summary>
    Public Function bytReadMessage(ByVal sslStream As SslStream)

        Dim buffer As Byte() = New Byte(2048) {}
        Dim messageData As StringBuilder = New StringBuilder()
        Dim bytes As Integer = -1

        bytes = sslStream.Read(buffer, 0, buffer.Length)
        ' New Integer(bytes - 1) gives the array exactly bytes elements, and Array.Copy widens
        ' each Byte into an Integer.
        Dim ary() As Integer = New Integer(bytes - 1) {}
        Array.Copy(buffer, ary, bytes)
        bytReadMessage = ary
    End Function

    ''' <summary>
    ''' Returns the lowercased, trimmed value of the Content-Transfer-Encoding header in a header
    ''' block, or "" when the header is missing or parsing fails.
    ''' </summary>
    Public Function ContentTransferEncoding(ByRef HeaderText As String) As String
        Dim tmpEncodingOp As Integer
        Dim tmpEncodingCl As Integer
        Dim InStr1 As String
        Dim tmpHeader As String
        Try
            tmpHeader = HeaderText.ToLower
            'Transfer Encodingの検出
            If InStr(tmpHeader, "content-transfer-encoding:") > 0 Then
                ' 27 is the length of the name plus one trailing space. If that form is absent,
                ' InStr gives 0 and the sum is exactly 27, so the form without the space (26
                ' characters) is used instead.
                tmpEncodingOp = InStr(tmpHeader, "content-transfer-encoding: ") + 27
                If tmpEncodingOp = 27 Then tmpEncodingOp = InStr(tmpHeader, "content-transfer-encoding:") + 26
                ' The value ends at the next CRLF. For "Content-Transfer-Encoding: base64"
                ' followed by CRLF, this yields base64.
                tmpEncodingCl = InStr(tmpEncodingOp, HeaderText, vbCrLf)
                If tmpEncodingCl > 0 Then
                    InStr1 = Trim(Mid(HeaderText, tmpEncodingOp, tmpEncodingCl - tmpEncodingOp))
                ElseIf tmpEncodingCl = 0 And tmpEncodingOp < HeaderText.Length Then
                    InStr1 = Trim(Mid(HeaderText, tmpEncodingOp))
                Else
                    InStr1 = ""
                End If
            Else
                InStr1 = ""
            End If
            ContentTransferEncoding = InStr1.ToLower
        Catch ex As Exception
            ContentTransferEncoding = ""
        End Try
    End Function

    ''' <summary>
    ''' Extracts a boundary value, with BoundaryPos pointing at its first character. It uses the
    ''' same ";" or CRLF rules and quote removal as ContentCharset but does not lowercase, since
    ''' boundaries are matched case-sensitively in the body.
    ''' </summary>
    Public Function BoundaryText(ByRef HeaderText As String, ByRef BoundaryPos As Integer) As String
        Try
            BoundaryText = ""
            If InStr(BoundaryPos, HeaderText, ";") = 0 And InStr(BoundaryPos, HeaderText, vbCrLf) > 0 Then
                BoundaryText = Mid(HeaderText, BoundaryPos, InStr(BoundaryPos, HeaderText, vbCrLf) - BoundaryPos)
            ElseIf InStr(BoundaryPos, HeaderText, ";") = 0 And InStr(BoundaryPos, HeaderText, vbCrLf) = 0 Then
                BoundaryText = Mid(HeaderText, BoundaryPos)
            ElseIf InStr(BoundaryPos, HeaderText, ";") > InStr(BoundaryPos, HeaderText, vbCrLf) Then
                BoundaryText = Mid(HeaderText, BoundaryPos, InStr(BoundaryPos, HeaderText, vbCrLf) - BoundaryPos)
            ElseIf InStr(BoundaryPos, HeaderText, ";") < InStr(BoundaryPos, HeaderText, vbCrLf) Then
                BoundaryText = Mid(HeaderText, BoundaryPos, InStr(BoundaryPos, HeaderText, ";") - BoundaryPos)
            End If
            If Left(BoundaryText, 1) = """" Then
                BoundaryText = Mid(BoundaryText, 2, BoundaryText.Length - 2)
            End If
            Return BoundaryText
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Fetches message lngMailNo in two rounds over the active connection. TOP n 0 retrieves only
    ''' the header, which is stored in tmpHeader; RETR n then retrieves the whole message, whose
    ''' decoded text is returned after AsciiMailSplit. On an -ERR reply it sends QUIT and returns
    ''' 104 for TOP or 107 for RETR, which Option Strict Off turns into the strings "104" and "107".
    ''' </summary>
    Public Function SendRetrieve() As String
        Dim tmpByte() As Byte = Nothing
        Dim tmpReturn As String = ""
        Dim tmpMailText As String = ""
        Dim tmpBuff As String = ""
        Dim tmpCnt As Short
        Dim sslstream As System.Net.Sockets.NetworkStream
        Dim sslTcpClient As New System.Net.Sockets.TcpClient()
        Dim tmpMailHeader As String = ""
        '受信開始       
        If blnSslReceive = False Then
            'Sslなしでのデータ受信処理

            'BodyのSTATUS番号を元にテキスト取得
            tmpCnt = 0

            ' Reply chunks are kept as raw bytes so the whole message can be decoded again with
            ' another encoding once its charset is known.
            SendData("TOP " & lngMailNo.ToString & " 0" & vbCrLf)
            tmpMailText = ""
            Do While True
                Dim recBytes() As Byte = New Byte(2048) {}
                Dim resSize As Integer = -1
                '受信データサイズの初期化
                Try
                    '受信
                    resSize = _stream.Read(recBytes, 0, recBytes.Length)
                Catch ex As Exception
                    ' Only this TOP loop catches read failures; it then stops with whatever was
                    ' gathered so far.
                    Exit Do
                End Try
                Dim restext() As Byte = New Byte(resSize - 1) {}
                Array.Copy(recBytes, restext, resSize)
                '受信データサイズの再設定
                _recMsg = System.Text.Encoding.UTF8.GetString(restext)
                ' Each chunk is tested, and the reply's status line arrives at the start of the
                ' first one.
                If _recMsg.StartsWith("-ERR") Then
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    sslTcpClient.Close()
                    Return 104
                End If
                If tmpCnt = 0 Then
                    ' The first chunk becomes the buffer, and later chunks are appended by growing
                    ' it and copying to the old end; for example, 2049 bytes plus 600 gives 2649.
                    tmpByte = restext.Clone
                Else
                    Dim oldCnt As Long = tmpByte.Length
                    Array.Resize(tmpByte, tmpByte.Length + resSize)
                    Array.Copy(restext, 0, tmpByte, oldCnt, restext.Length)
                End If
                ' The complete byte buffer is decoded each time, so the terminator check also sees
                ' a CRLF "." CRLF that was split between two reads.
                tmpMailText = System.Text.Encoding.UTF8.GetString(tmpByte)
                tmpCnt = tmpCnt + 1
                ' IndexOf + 1 > 0 is the same as finding the POP3 terminator CRLF "." CRLF
                ' anywhere in the text so far.
                If (tmpMailText.IndexOf(vbCrLf & "." & vbCrLf) + 1) > 0 Then
                    Exit Do
                End If
                ' A zero-byte read yields an empty chunk and ends the loop.
                If _recMsg = "" Then
                    Exit Do
                End If
            Loop

            Dim posOp As Integer
            ' This cuts at the last "." so the terminator dot is dropped before the CRLF "." CRLF
            ' replacement. A reply with no "." is kept whole.
            posOp = tmpMailText.LastIndexOf(".")
            If posOp >= 0 Then tmpMailText = tmpMailText.Substring(0, posOp)
            ' tmpHeader is module state that addMailLog later stores in the Header column.
            tmpHeader = Replace(tmpMailText, vbCrLf & "." & vbCrLf, vbCrLf)

            SendData("RETR " & lngMailNo.ToString & vbCrLf)
            tmpMailText = ""
            tmpCnt = 0
            Do While True
                Dim recBytes() As Byte = New Byte(2048) {}
                Dim resSize As Integer = -1
                ' Unlike the TOP loop, a failing read here propagates to the caller.
                resSize = _stream.Read(recBytes, 0, recBytes.Length)
                Dim restext() As Byte = New Byte(resSize - 1) {}
                Array.Copy(recBytes, restext, resSize)
                _recMsg = System.Text.Encoding.UTF8.GetString(restext)
                If _recMsg.StartsWith("-ERR") Then
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    sslTcpClient.Close()
                    Return 107
                End If
                If tmpCnt = 0 Then
                    tmpByte = restext.Clone
                Else
                    Dim oldCnt As Long = tmpByte.Length
                    Array.Resize(tmpByte, tmpByte.Length + resSize)
                    Array.Copy(restext, 0, tmpByte, oldCnt, restext.Length)
                End If
                tmpMailText = System.Text.Encoding.UTF8.GetString(tmpByte)
                tmpCnt = tmpCnt + 1
                If (tmpMailText.IndexOf(vbCrLf & "." & vbCrLf) + 1) > 0 Then
                    Exit Do
                End If
                If _stream.CanRead = False Then Exit Do
                If _recMsg = "" Then Exit Do
            Loop
            If _recMsg.StartsWith("-ERR") Then               '.までで終わってる問題切り分けなので(2018.5.10)
                SendData("QUIT" & vbCrLf)
                ReceiveData()
                sslTcpClient.Close()
                Return ""
            End If
            ' CheckCharset inspects the UTF-8 decoded text, and its result picks the final
            ' decoding below.
            Dim TmpCharset As String

            'もらった文字コード系で判断のはずだけどうまく当てられる仕様にはならないので(2018.05.10)
            TmpCharset = CheckCharset(tmpMailText).ToLower

            ' When CheckCharset reports cp932, shift_jis or nothing, the raw bytes are decoded
            ' again as Shift_JIS (code page 932) instead of UTF-8.
            Select Case TmpCharset
                Case "cp932", "shift_jis", ""
                    ' Decoding the saved bytes with code page 932 replaces the UTF-8 text
                    ' entirely, which works only because tmpByte still holds the raw message.
                    tmpMailText = System.Text.Encoding.GetEncoding(932).GetString(tmpByte)
            End Select
            tmpReturn = tmpMailText
        Else
            ' The SSL branch repeats the same TOP then RETR sequence, writing UTF-8 commands
            ' straight to _sslstream and flushing after each one.
            Dim stMessage As String
            '20CF41
            stMessage = "TOP " & lngMailNo.ToString & " 0" & vbCrLf
            Dim bytes() As Byte
            bytes = System.Text.Encoding.UTF8.GetBytes(stMessage)
            _sslstream.Write(bytes)
            _sslstream.Flush()

            tmpMailText = ""
            tmpCnt = 0
            Do While True
                Dim recBytes() As Byte = New Byte(2048) {}
                Dim resSize As Integer = -1
                resSize = _sslstream.Read(recBytes, 0, recBytes.Length)
                Dim restext() As Byte = New Byte(resSize - 1) {}
                Array.Copy(recBytes, restext, resSize)
                _recMsg = System.Text.Encoding.UTF8.GetString(restext)
                If _recMsg.StartsWith("-ERR") Then
                    'ターゲットメールDELE済みの応答(2018.11.5)
                    stMessage = "QUIT" & vbCrLf
                    bytes = System.Text.Encoding.UTF8.GetBytes(stMessage)
                    _sslstream.Write(bytes)
                    _sslstream.Flush()
                    ' On -ERR the QUIT reply is read and the SSL stream is closed, so the session
                    ' cannot be reused after a 104 or 107 result.
                    _recMsg = ReadMessage(_sslstream)
                    _sslstream.Close()
                    sslTcpClient.Close()
                    Return 104
                End If
                If tmpCnt = 0 Then
                    tmpByte = restext.Clone
                Else
                    Dim oldCnt As Long = tmpByte.Length
                    Array.Resize(tmpByte, tmpByte.Length + resSize)
                    Array.Copy(restext, 0, tmpByte, oldCnt, restext.Length)
                End If
                tmpMailText = System.Text.Encoding.UTF8.GetString(tmpByte)
                tmpCnt = tmpCnt + 1
                If (tmpMailText.IndexOf(vbCrLf & "." & vbCrLf) + 1) > 0 Then
                    Exit Do
                End If
                If _recMsg = "" Then
                    Exit Do
                End If
            Loop

            Dim posOp As Integer
            posOp = tmpMailText.LastIndexOf(".")
            If posOp >= 0 Then tmpMailText = tmpMailText.Substring(0, posOp)
            tmpHeader = Replace(tmpMailText, vbCrLf & "." & vbCrLf, vbCrLf)

            '再度 取得コマンド発行
            '20CF41
            stMessage = "RETR " & lngMailNo.ToString & vbCrLf
            bytes = System.Text.Encoding.UTF8.GetBytes(stMessage)
            _sslstream.Write(bytes)
            _sslstream.Flush()
            tmpMailText = ""
            tmpCnt = 0
            Do While True
                Dim recBytes() As Byte = New Byte(2048) {}
                Dim resSize As Integer = -1
                resSize = _sslstream.Read(recBytes, 0, recBytes.Length)
                Dim restext() As Byte = New Byte(resSize - 1) {}
                Array.Copy(recBytes, restext, resSize)
                _recMsg = System.Text.Encoding.UTF8.GetString(restext)
                If _recMsg.StartsWith("-ERR") Then
                    stMessage = "QUIT" & vbCrLf
                    bytes = System.Text.Encoding.UTF8.GetBytes(stMessage)
                    _sslstream.Write(bytes)
                    _sslstream.Flush()
                    _recMsg = ReadMessage(_sslstream)
                    _sslstream.Close()
                    sslTcpClient.Close()
                    Return 107
                End If
                If tmpCnt = 0 Then
                    tmpByte = restext.Clone
                Else
                    Dim oldCnt As Long = tmpByte.Length
                    Array.Resize(tmpByte, tmpByte.Length + resSize)
                    Array.Copy(restext, 0, tmpByte, oldCnt, restext.Length)
                End If
                tmpMailText = System.Text.Encoding.UTF8.GetString(tmpByte)
                tmpCnt = tmpCnt + 1
                If (tmpMailText.IndexOf(vbCrLf & "." & vbCrLf) + 1) > 0 Then
                    Exit Do
                End If
                If _stream.CanRead = False Then Exit Do
                If _recMsg = "" Then Exit Do
            Loop
            If _recMsg.StartsWith("-ERR") Then               '.までで終わってる問題切り分けなので(2018.5.10)
                stMessage = "QUIT" & vbCrLf
                bytes = System.Text.Encoding.UTF8.GetBytes(stMessage)
                _sslstream.Write(bytes)
                _sslstream.Flush()
                _recMsg = ReadMessage(_sslstream)
                _sslstream.Close()
                sslTcpClient.Close()
                Return ""
            End If
            ' As in the plain branch: cp932, shift_jis or no charset is decoded as Shift_JIS.
            Select Case CheckCharset(tmpMailText).ToLower
                Case "cp932", "shift_jis", ""
                    tmpMailText = System.Text.Encoding.GetEncoding(932).GetString(tmpByte)
            End Select
            tmpReturn = tmpMailText
        End If
        '2CYR41
        tmpReturn = Replace(tmpReturn, vbCrLf & "." & vbCrLf, vbCrLf)

        ' The previous line removes the terminator left at the end of the RETR text, so a message
        ' ending in CRLF "." CRLF ends in a single CRLF. The cleaned message then goes through
        ' AsciiMailSplit with a second argument of 1, and that result is what callers receive.
        tmpReturn = AsciiMailSplit(tmpReturn, 1)
        SendRetrieve = tmpReturn

    End Function

    ''' <summary>
    ''' Marks message TargetMailNo for deletion. On a -ERR reply it sends QUIT and, with SSL, closes
    ''' the stream. It returns 0 whenever no exception occurs, including after -ERR, so callers must
    ''' inspect _recMsg to tell success from refusal; it returns 1 on an exception.
    ''' </summary>
    Public Function SendDelete(ByVal TargetMailNo As Integer) As Short

        'メール削除
        Dim tmpByte() As Byte = Nothing
        Dim sslTcpClient As New System.Net.Sockets.TcpClient()          'TcpClient取得
        Dim tmpReturn As String = ""
        Dim tmpMailText As String = ""
        Dim tmpBuff As String = ""
        '初期化
        Try
            If blnSslReceive = False Then
                SendData("DELE " & TargetMailNo.ToString & vbCrLf)
                ReceiveData()
                If _recMsg.StartsWith("-ERR") Then
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    sslTcpClient.Close()
                End If
            Else
                Dim stMessage As String
                stMessage = "DELE " & TargetMailNo.ToString & vbCrLf
                Dim bytes() As Byte
                bytes = System.Text.Encoding.UTF8.GetBytes(stMessage)
                _sslstream.Write(bytes)
                _sslstream.Flush()
                _recMsg = ReadMessage(_sslstream)
                If _recMsg.StartsWith("-ERR") Then
                    stMessage = "QUIT" & vbCrLf
                    bytes = System.Text.Encoding.UTF8.GetBytes(stMessage)
                    _sslstream.Write(bytes)
                    _sslstream.Flush()
                    _recMsg = ReadMessage(_sslstream)
                    _sslstream.Close()
                    sslTcpClient.Close()
                End If
            End If

            SendDelete = 0
        Catch ex As Exception
            SendDelete = 1
        End Try
    End Function

    ''' <summary>
    ''' Ends the POP3 session with QUIT and reads the reply. With SSL it also closes _sslstream,
    ''' while the plain _stream is not closed here. Returns 0, or 1 on an exception.
    ''' </summary>
    Public Function SendQuit() As Short
        'メールログアウト    
        Dim tmpByte() As Byte = Nothing
        Dim sslTcpClient As New System.Net.Sockets.TcpClient()          'TcpClient取得
        Dim tmpReturn As String = ""
        Dim tmpMailText As String = ""
        Dim tmpBuff As String = ""

        Try
            If blnSslReceive = False Then
                SendData("QUIT" & vbCrLf)       '1.02版　 修正
                ReceiveData()
                sslTcpClient.Close()
            Else
                Dim stMessage As String
                stMessage = "QUIT" & vbCrLf
                Dim bytes() As Byte
                bytes = System.Text.Encoding.UTF8.GetBytes(stMessage)
                _sslstream.Write(bytes)
                _sslstream.Flush()
                _recMsg = ReadMessage(_sslstream)
                _sslstream.Close()
                sslTcpClient.Close()
            End If

            SendQuit = 0
        Catch ex As Exception
            SendQuit = 1
        End Try
    End Function

    ''' <summary>
    ''' Returns the concatenated contents of the named file, or "" when no file exists under the
    ''' trimmed name.
    ''' </summary>
    Public Function getPART0001(ByRef tmpFileName As String) As String
        Dim tmpText As String = ""
        getPART0001 = ""
        If FileExists(Trim(tmpFileName)) Then
            ' Uses the fixed file number 1, so no other file may be open under that number when
            ' this runs.
            FileOpen(1, Trim(tmpFileName), OpenMode.Input)
            Dim tmpRec As Short = 1
            Do While (Not EOF(1))
                ' Input reads delimited fields, and the commas and line breaks that separate them
                ' are not kept in the result.
                Input(1, tmpText)
                getPART0001 = getPART0001 & tmpText
            Loop
            FileClose(1)
        End If
    End Function

    ''' <summary>
    ''' Writes an errorLog row with the current time, tmpFlag as the error code, the shared subject,
    ''' sender and recipient, tmpHeader, and the body of TmpMessage. Returns 0 on success and 1 on
    ''' any exception.
    ''' </summary>
    Public Function addMailLog(ByRef tmpFlag As Short) As Short
        Dim cpi As System.Data.OleDb.OleDbConnection
        Dim cmd As System.Data.OleDb.OleDbCommand
        Dim tmpBody As String
        Dim tmpSql As String
        Try
            cpi = New System.Data.OleDb.OleDbConnection(setLogConnectionString)      'データベース接続
            cpi.Open()
            '2016.07.29 Subject値の文字数制限（数える単位は不明）との事で文字数制限（保険的な運用）
            strHeaderSubject = strHeaderSubject.Trim
            ' Truncation rewrites the shared fields themselves, so later users such as
            ' addReceiveMailLog see the trimmed, capped values; a 300-character subject keeps its
            ' first 255.
            If 255 <= strHeaderSubject.Length Then strHeaderSubject = strHeaderSubject.Substring(0, 255)
            strHeaderFrom = strHeaderFrom.Trim
            If 255 <= strHeaderFrom.Length Then strHeaderFrom = strHeaderFrom.Substring(0, 255)
            strHeaderTo = strHeaderTo.Trim
            If 255 <= strHeaderTo.Length Then strHeaderTo = strHeaderTo.Substring(0, 255)
            ' The body starts after the first blank line, with +4 skipping CRLF CRLF. When
            ' TmpMessage has no blank line, IndexOf gives -1 and the body starts at index 3.
            tmpBody = TmpMessage.Substring(TmpMessage.IndexOf(vbCrLf & vbCrLf) + 4)   '2016.05.29
            tmpSql = "INSERT INTO errorLog ([Date], [ErrorCode], [subject], [From], [To], [Header], [Body])" & _
                  " VALUES (?, ?, ?, ?, ?, ?, ?)"
            ' OleDb binds ? placeholders by position, so parameters must be added in the column
            ' order of the INSERT; their names do not affect binding.
            cmd = New System.Data.OleDb.OleDbCommand(tmpSql, cpi)
            cmd.Parameters.Add("@Date", System.Data.OleDb.OleDbType.Date).Value = Now
            cmd.Parameters.AddWithValue("@ErrorCode", CInt(tmpFlag))
            cmd.Parameters.AddWithValue("@subject", strHeaderSubject)
            cmd.Parameters.AddWithValue("@From", strHeaderFrom)
            cmd.Parameters.AddWithValue("@To", strHeaderTo)
            ' If(tmpHeader, "") sends an empty string when tmpHeader is Nothing, for example
            ' before any TOP has stored a header.
            cmd.Parameters.AddWithValue("@Header", If(tmpHeader, ""))
            cmd.Parameters.AddWithValue("@Body", tmpBody)
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            cpi.Close()                                         'クローズ
            addMailLog = 0
        Catch ex As Exception
            addMailLog = 1
        End Try
    End Function

    ''' <summary>
    ''' Writes a receiveLog row for message lngMailNo with its error code, header fields, content
    ''' type and intSize as the mail size. Returns 0 on success and 1 on any exception.
    ''' </summary>
    Public Function addReceiveMailLog(ByRef intSize As Integer) As Short
        Dim cpi As System.Data.OleDb.OleDbConnection            'SQLコネクション作成
        Dim cmd As System.Data.OleDb.OleDbCommand               'COMMAND変数
        Dim tmpBody As String
        Dim tmpSql As String
        Try
            cpi = New System.Data.OleDb.OleDbConnection(setLogConnectionString)      'データベース接続
            cpi.Open()

            '2016.07.29 Subject値の文字数制限（数える単位は不明）との事で文字数制限（保険的な運用）
            strHeaderSubject = strHeaderSubject.Trim
            If 255 <= strHeaderSubject.Length Then strHeaderSubject = strHeaderSubject.Substring(0, 255)
            strHeaderFrom = strHeaderFrom.Trim
            If 255 <= strHeaderFrom.Length Then strHeaderFrom = strHeaderFrom.Substring(0, 255)
            strHeaderTo = strHeaderTo.Trim
            If 255 <= strHeaderTo.Length Then strHeaderTo = strHeaderTo.Substring(0, 255)
            ' An unset error code is logged as "0", and this default is written back to the shared
            ' strErrorCode.
            If String.IsNullOrEmpty(strErrorCode) = True Then strErrorCode = "0"
            tmpBody = TmpMessage.Substring(TmpMessage.IndexOf(vbCrLf & vbCrLf) + 4)   '2016.05.29
            tmpBody = Replace(tmpBody, "'", "''")
            tmpSql = "INSERT INTO receiveLog ( MailNo, ErrorCode, HeaderFrom, HeaderSubject, HeaderDate, HeaderType, MailSize, HeaderTo, MessageID ) " &
                     "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)"
            '補足：おそらくENCODEVING              strHeaderType 
            cmd = New System.Data.OleDb.OleDbCommand(tmpSql, cpi)
            ' The nine parameters follow the receiveLog column list one for one, since OleDb
            ' matches each ? by position.
            cmd.Parameters.AddWithValue("@MailNo", lngMailNo)
            cmd.Parameters.AddWithValue("@ErrorCode", strErrorCode)
            cmd.Parameters.AddWithValue("@HeaderFrom", strHeaderFrom)
            cmd.Parameters.AddWithValue("@HeaderSubject", strHeaderSubject)
            cmd.Parameters.AddWithValue("@HeaderDate", If(strHeaderDate, ""))
            cmd.Parameters.AddWithValue("@HeaderType", If(strHeaderType, ""))
            cmd.Parameters.AddWithValue("@MailSize", intSize)
            cmd.Parameters.AddWithValue("@HeaderTo", strHeaderTo)
            cmd.Parameters.AddWithValue("@MessageID", If(strHeaderMessageID, ""))
            cmd.ExecuteNonQuery()                                   '実行
            cmd.Dispose()                                           'オブジェクト破棄
            cpi.Close()                                             'クローズ
            addReceiveMailLog = 0
        Catch ex As Exception
            addReceiveMailLog = 1
        End Try
    End Function

End Module
