' Decodes one MIME part of a received mail, and checks that the POP3 server configured on the
' FRegist form accepts the stored account. PartDecode splits a part at its first blank line and
' reads the content type, charset, transfer encoding and disposition from the header. It then
' either returns text to the caller or writes the part as a file under strAttachFolder, recording
' that file's path in the first free slot of AttachFilePath. POP3ConnectTest copies the form
' settings into module fields, logs in over plain TCP (USER/PASS or APOP) or over SSL on port 995,
' and returns 0 or -1. Both functions read and write module-level state shared across Module_Main.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Data
Imports System.Math
Imports System.IO
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Partial Module Module_Main

    ''' <summary>
    ''' Returns inline text, or "" when the part was saved as a file or dropped. When c is 0, files
    ''' are written and the folder gets its trailing backslash. For any other c, no file is written,
    ''' yet the path is still added to AttachFilePath, so the recorded list is the same as a c = 0
    ''' call would give.
    ''' </summary>
    Function PartDecode(ByVal charStr As String, ByVal c As Short) As String
        Dim charBody As String
        Dim strAttachFileName As String
        Dim strCharset As String
        Dim strContentType As String
        Dim ResultArr() As String
        Dim strTransferEncoding As String
        Dim strDisposition As String
        Dim intCharset As Integer

        PartDecode = ""

        Dim intP1 As Integer

        ' The header ends at the first CRLF CRLF. If the part has none, IndexOf gives -1 and
        ' Substring(0, -1) throws, so the caller must pass a part that starts with its header.
        intP1 = charStr.IndexOf(vbCrLf & vbCrLf)

        Dim charHead As String

        charHead = charStr.Substring(0, intP1)

        ' The +4 skips the four characters of the blank line. For "H: v" & vbCrLf & vbCrLf &
        ' "BODY", intP1 is 4 and the body starts at index 8.
        charBody = charStr.Substring(intP1 + 4)

        Dim strHead As String

        ' The lower-cased copy is made once here and handed, with the original, to each of the
        ' five header reads below.
        strHead = charHead.ToLower

        strContentType = getContentType(charHead, strHead)
        strCharset = getCharset(charHead, strHead)
        strTransferEncoding = getTransferEncoding(charHead, strHead)
        intCharset = getCodePage(strCharset)
        strDisposition = getDisposition(charHead, strHead)

        strAttachFileName = Nothing

        ' "image/png" gives {"image", "png"}. A type with no slash gives a one-element array, so
        ' the ResultArr(1) tests in the text branch would throw; the other branches read only
        ' ResultArr(0).
        ResultArr = strContentType.Split(CChar("/"))

        ' Every saved file is named strAttachFolder & strFID & name, so the folder must end in a
        ' backslash first: "C:\Mail" becomes "C:\Mail\". When c is not 0, the folder is used as it
        ' already stands.
        If c = 0 Then
            If Not strAttachFolder.EndsWith("\") Then
                strAttachFolder = strAttachFolder & "\"
            End If
        End If

        ' The top-level media type picks the handling. Text and message parts are returned or
        ' saved, and HTML is returned as text. Application, image, audio, video and model parts
        ' are saved as files. Any other type gives "" with nothing saved.
        Select Case ResultArr(0)
            Case "text", "message"
                If ResultArr(1) = "plain" Then
                    ' Only a plain part whose disposition is exactly "attachment" is saved. Inline
                    ' plain text goes to the Else branch and is returned whole.
                    If strDisposition = "attachment" Then
                        ' The extension test that follows is case-sensitive on two spellings only.
                        ' "memo.txt" and "MEMO.TXT" take the text path, while "Memo.Txt" goes to
                        ' the binary branch and is decoded as base64.
                        strAttachFileName = AttachFileNameOnly(getAttachFileName(charHead, strHead))
                        ' テキストファイルを添付している場合
                        If strAttachFileName.EndsWith(".txt") Or strAttachFileName.EndsWith(".TXT") Then
                            ' The three branches differ only in how the body becomes text before
                            ' it is written as Shift-JIS: quoted-printable decoded with the part's
                            ' charset, base64 read as code page 932, or any other encoding written
                            ' exactly as received.
                            If strTransferEncoding = "quoted-printable" Then
                                Try
                                    Dim sw As System.IO.StreamWriter
                                    Dim enc As System.Text.Encoding
                                    enc = System.Text.Encoding.GetEncoding("Shift-JIS")
                                    If c = 0 Then
                                        ' Passing False as the append flag overwrites an existing
                                        ' file of the same name.
                                        sw = New System.IO.StreamWriter(strAttachFolder & strFID & strAttachFileName, False, enc)
                                        sw.Write(DecodeQP2(charBody, strCharset))
                                        sw.Close()
                                    End If
                                    Dim i As Short
                                    ' Attachファイルパスの配列に追加します。
                                    For i = 0 To 4
                                        ' AttachFilePath holds five entries, and this path goes
                                        ' into the first one that is Nothing or empty. When all
                                        ' five are filled, the path is not recorded, although the
                                        ' file was still written.
                                        If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                            AttachFilePath(i) = strAttachFolder & strFID & strAttachFileName
                                            Exit For
                                        End If
                                    Next
                                Catch ex As Exception
                                End Try

                                ' Any error while opening, decoding or writing is swallowed by the
                                ' empty Catch. The exception jumps past the slot loop, so a failed
                                ' save records no path, and the part still returns "".
                                PartDecode = ""
                            ElseIf strTransferEncoding = "base64" Then
                                Try
                                    Dim sw As System.IO.StreamWriter
                                    Dim enc As System.Text.Encoding
                                    enc = System.Text.Encoding.GetEncoding("Shift-JIS")
                                    If c = 0 Then
                                        sw = New System.IO.StreamWriter(strAttachFolder & strFID & strAttachFileName, False, enc)
                                        Dim bytekConv() As Byte
                                        bytekConv = Convert.FromBase64String(charBody)
                                        ' The decoded bytes are read as code page 932 (the Japanese system code page)
                                        ' and then re-encoded to Shift-JIS by the writer.
                                        sw.Write(System.Text.Encoding.GetEncoding(932).GetString(bytekConv))
                                        sw.Close()
                                    End If
                                    Dim i As Short
                                    ' Attachファイルパスの配列に追加します。
                                    For i = 0 To 4
                                        If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                            AttachFilePath(i) = strAttachFolder & strFID & strAttachFileName
                                            Exit For
                                        End If
                                    Next
                                Catch ex As Exception
                                End Try
                                PartDecode = ""
                            Else
                                Try
                                    Dim sw As System.IO.StreamWriter
                                    Dim enc As System.Text.Encoding
                                    enc = System.Text.Encoding.GetEncoding("Shift-JIS")
                                    If c = 0 Then
                                        sw = New System.IO.StreamWriter(strAttachFolder & strFID & strAttachFileName, False, enc)
                                        ' Any other transfer encoding is written as the body text
                                        ' exactly as received.
                                        sw.Write(charBody)
                                        sw.Close()
                                    End If
                                    Dim i As Short
                                    ' Attachファイルパスの配列に追加します。
                                    For i = 0 To 4
                                        If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                            AttachFilePath(i) = strAttachFolder & strFID & strAttachFileName
                                            Exit For
                                        End If
                                    Next
                                Catch ex As Exception
                                End Try
                                PartDecode = ""
                            End If
                        Else
                            ' テキストファイル以外を添付している場合
                            Dim bytArray() As Byte
                            Dim fs As FileStream = Nothing
                            Dim bw As System.IO.BinaryWriter = Nothing
                            Try
                                ' Every other file name is treated as base64, whatever
                                ' strTransferEncoding says. Because the decode sits inside this
                                ' Try, bad base64 is swallowed and nothing is saved or recorded.
                                bytArray = Convert.FromBase64String(charBody)
                                If c = 0 Then
                                    ' FileMode.Create replaces any existing file with that name.
                                    fs = File.Open(strAttachFolder & strFID & strAttachFileName, FileMode.Create)
                                    bw = New BinaryWriter(fs)
                                    bw.Write(bytArray)
                                End If

                                Dim i As Short
                                ' Attachファイルパスの配列に追加します。
                                For i = 0 To 4
                                    If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                        AttachFilePath(i) = strAttachFolder & strFID & strAttachFileName
                                        Exit For
                                    End If
                                Next
                            Catch ex As Exception
                            Finally
                                ' Finally disposes the writer and then the stream it wraps,
                                ' whether or not the write succeeded. Both stay Nothing when c is
                                ' not 0, so the checks are needed.
                                If bw IsNot Nothing Then
                                    CType(bw, IDisposable).Dispose()
                                End If
                                If fs IsNot Nothing Then
                                    CType(fs, IDisposable).Dispose()
                                End If
                            End Try
                            PartDecode = ""
                        End If
                    Else
                        ' The text part is returned with its own header and not decoded here:
                        ' AsciiMailSplit decodes its body once, by the transfer encoding and
                        ' charset that header declares.
                        PartDecode = charStr
                    End If
                ElseIf ResultArr(1) = "html" Then
                    ' HTML parts are never saved, and each branch below returns text.
                    If strTransferEncoding = "quoted-printable" Then
                        PartDecode = UntaggedText(CStr(DecodeQP(charStr)))
                    ElseIf strTransferEncoding = "base64" Then
                        Dim strFirst As String
                        Dim strLast As String
                        ' Mid and InStr are 1-based. For "H: v" & vbCrLf & vbCrLf & "<p>", InStr
                        ' gives 5, so strFirst is "H: v" plus the CR, and strLast starts at
                        ' position 9, the first body character.
                        strFirst = Mid(charStr, 1, InStr(charStr, vbCrLf & vbCrLf))
                        strLast = Mid(charStr, InStr(charStr, vbCrLf & vbCrLf) + 4)
                        Dim strData() As Byte
                        strData = Convert.FromBase64String(strLast)
                        ' The body bytes are read as UTF-8, whatever charset the header named. Two
                        ' CRLFs are put in front, so the result is an empty header followed by a
                        ' blank line and the body.
                        PartDecode = vbCrLf & vbCrLf & System.Text.Encoding.UTF8.GetString(strData)
                    Else
                        ' HTMLメールの中身を消去する場合
                        PartDecode = UntaggedText(charStr)
                    End If
                ElseIf ResultArr(1) = "rfc822" Then
                    ' Reached for text/rfc822 or message/rfc822. The part is saved under its
                    ' attachment name with the body written unchanged as Shift-JIS, whatever its
                    ' transfer encoding or disposition.
                    strAttachFileName = AttachFileNameOnly(getAttachFileName(charHead, strHead))
                    Try
                        Dim sw As System.IO.StreamWriter
                        Dim enc As System.Text.Encoding
                        enc = System.Text.Encoding.GetEncoding("Shift-JIS")
                        If c = 0 Then
                            sw = New System.IO.StreamWriter(strAttachFolder & strFID & strAttachFileName, False, enc)
                            sw.Write(charBody)
                            sw.Close()
                        End If
                        Dim i As Short
                        ' Attachファイルパスの配列に追加します。
                        For i = 0 To 4
                            If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                AttachFilePath(i) = strAttachFolder & strFID & strAttachFileName
                                Exit For
                            End If
                        Next
                    Catch ex As Exception
                    End Try
                    PartDecode = ""
                Else
                    ' Other text or message subtypes are returned, not saved. Only
                    ' quoted-printable is decoded, and it is applied to the whole part, header
                    ' included.
                    If strTransferEncoding = "quoted-printable" Then
                        PartDecode = DecodeQP(charStr)
                    Else
                        PartDecode = charStr
                    End If
                End If
            Case "application"
                ' For application parts the disposition is not read, so every application part is
                ' saved under its attachment name.
                strAttachFileName = AttachFileNameOnly(getAttachFileName(charHead, strHead))
                ' テキストファイルを添付している場合
                If strAttachFileName.EndsWith(".csv") Or strAttachFileName.EndsWith(".CSV") Then
                    ' Only ".csv" and ".CSV" take this text path; any other spelling falls to the
                    ' base64 branch below.
                    If strTransferEncoding = "quoted-printable" Then
                        Try
                            Dim sw As System.IO.StreamWriter
                            Dim enc As System.Text.Encoding
                            ' Unlike the .txt case, this branch writes with the part's own
                            ' charset. An unrecognised charset name makes GetEncoding throw, the
                            ' Catch swallows it, and nothing is saved or recorded.
                            enc = System.Text.Encoding.GetEncoding(strCharset)
                            If c = 0 Then
                                sw = New System.IO.StreamWriter(strAttachFolder & strFID & strAttachFileName, False, enc)
                                sw.Write(DecodeQP2(charBody, strCharset))
                                sw.Close()
                            End If
                            Dim i As Short
                            ' Attachファイルパスの配列に追加します。
                            For i = 0 To 4
                                If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                    AttachFilePath(i) = strAttachFolder & strFID & strAttachFileName
                                    Exit For
                                End If
                            Next
                        Catch ex As Exception
                        End Try
                        PartDecode = ""
                    ElseIf strTransferEncoding = "base64" Then
                        Try
                            Dim sw As System.IO.StreamWriter
                            Dim enc As System.Text.Encoding
                            ' Base64 CSV is handled like base64 .txt: the bytes are read as code
                            ' page 932 and written as Shift-JIS.
                            enc = System.Text.Encoding.GetEncoding("Shift-JIS")
                            If c = 0 Then
                                sw = New System.IO.StreamWriter(strAttachFolder & strFID & strAttachFileName, False, enc)
                                Dim bytekConv() As Byte
                                bytekConv = Convert.FromBase64String(charBody)
                                sw.Write(System.Text.Encoding.GetEncoding(932).GetString(bytekConv))
                                sw.Close()
                            End If
                            Dim i As Short
                            ' Attachファイルパスの配列に追加します。
                            For i = 0 To 4
                                If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                    AttachFilePath(i) = strAttachFolder & strFID & strAttachFileName
                                    Exit For
                                End If
                            Next
                        Catch ex As Exception
                        End Try
                        PartDecode = ""
                    Else
                        Try
                            Dim sw As System.IO.StreamWriter
                            Dim enc As System.Text.Encoding
                            enc = System.Text.Encoding.GetEncoding("Shift-JIS")
                            If c = 0 Then
                                sw = New System.IO.StreamWriter(strAttachFolder & strFID & strAttachFileName, False, enc)
                                sw.Write(charBody)
                                sw.Close()
                            End If
                            Dim i As Short
                            ' Attachファイルパスの配列に追加します。
                            For i = 0 To 4
                                If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                    AttachFilePath(i) = strAttachFolder & strFID & strAttachFileName
                                    Exit For
                                End If
                            Next
                        Catch ex As Exception
                        End Try
                        PartDecode = ""
                    End If
                Else
                    ' それ以外のファイルを添付している場合
                    Dim bytArray() As Byte
                    ' Here the decode sits outside any Try, and the Try below has no Catch.
                    ' Invalid base64 or a file error therefore reaches the caller, while the same
                    ' failures in the text/plain attachment branch are swallowed.
                    bytArray = Convert.FromBase64String(charBody)
                    Dim fs As FileStream = Nothing
                    Dim bw As System.IO.BinaryWriter = Nothing
                    Try
                        If c = 0 Then
                            fs = File.Open(strAttachFolder & strFID & strAttachFileName, FileMode.Create)
                            bw = New BinaryWriter(fs)
                            bw.Write(bytArray)
                        End If

                        Dim i As Short
                        ' Attachファイルパスの配列に追加します。
                        For i = 0 To 4
                            If String.IsNullOrEmpty(AttachFilePath(i)) Then
                                AttachFilePath(i) = strAttachFolder & strFID & strAttachFileName
                                Exit For
                            End If
                        Next
                    Finally
                        ' The BinaryWriter is disposed before the FileStream it wraps; both are
                        ' skipped when c is not 0.
                        If bw IsNot Nothing Then
                            CType(bw, IDisposable).Dispose()
                        End If
                        If fs IsNot Nothing Then
                            CType(fs, IDisposable).Dispose()
                        End If
                    End Try
                    PartDecode = ""
                End If
            Case "image"
                ' Image parts are always saved, inline ones too, because disposition is not read.
                ' The body is taken to be base64, and bad data or file errors reach the caller.
                strAttachFileName = AttachFileNameOnly(getAttachFileName(charHead, strHead))
                Dim bytArray() As Byte
                bytArray = Convert.FromBase64String(charBody)
                Dim fs As FileStream = Nothing
                Dim bw As System.IO.BinaryWriter = Nothing
                Try
                    If c = 0 Then
                        fs = File.Open(strAttachFolder & strFID & strAttachFileName, FileMode.Create)
                        bw = New BinaryWriter(fs)
                        bw.Write(bytArray)
                    End If

                    Dim i As Short
                    ' Attachファイルパスの配列に追加します。
                    For i = 0 To 4
                        If String.IsNullOrEmpty(AttachFilePath(i)) Then
                            AttachFilePath(i) = strAttachFolder & strFID & strAttachFileName
                            Exit For
                        End If
                    Next

                Finally
                    If bw IsNot Nothing Then
                        CType(bw, IDisposable).Dispose()
                    End If
                    If fs IsNot Nothing Then
                        CType(fs, IDisposable).Dispose()
                    End If
                End Try
                PartDecode = ""
            Case "audio", "video", "model"
                ' Audio, video and model parts follow exactly the same path as images.
                strAttachFileName = AttachFileNameOnly(getAttachFileName(charHead, strHead))
                ' それ以外のファイルを添付している場合
                Dim bytArray() As Byte
                bytArray = Convert.FromBase64String(charBody)
                Dim fs As FileStream = Nothing
                Dim bw As System.IO.BinaryWriter = Nothing
                Try
                    If c = 0 Then
                        fs = File.Open(strAttachFolder & strFID & strAttachFileName, FileMode.Create)
                        bw = New BinaryWriter(fs)
                        bw.Write(bytArray)
                    End If

                    Dim i As Short
                    ' Attachファイルパスの配列に追加します。
                    For i = 0 To 4
                        If String.IsNullOrEmpty(AttachFilePath(i)) Then
                            AttachFilePath(i) = strAttachFolder & strFID & strAttachFileName
                            Exit For
                        End If
                    Next

                Finally
                    If bw IsNot Nothing Then
                        CType(bw, IDisposable).Dispose()
                    End If
                    If fs IsNot Nothing Then
                        CType(fs, IDisposable).Dispose()
                    End If
                End Try
                PartDecode = ""
            ' Parts with any other top-level type, multipart included, are not opened here and
            ' give an empty result.
            Case Else
                ' 何もしない
                PartDecode = ""

        End Select

    End Function

    ''' <summary>
    ''' Returns only the text after the last backslash or slash, so a single file-name segment is
    ''' joined to strAttachFolder. "..\x\a.pdf" gives "a.pdf", "dir/b.png" gives "b.png", a plain
    ''' name comes back unchanged, and a name ending in a separator gives "". Nothing is returned as
    ''' Nothing.
    ''' </summary>
    Private Function AttachFileNameOnly(ByVal name As String) As String
        If name Is Nothing Then
            Return name
        End If
        Dim p As Integer = name.LastIndexOfAny(New Char() {"\"c, "/"c})
        If p >= 0 Then
            Return name.Substring(p + 1)
        End If
        Return name
    End Function

    ''' <summary>
    ''' Returns 0 when the server accepted the login, and -1 after showing an error box. The server,
    ''' account, password, port and SSL flag read from FRegist stay in module fields after the call,
    ''' whatever the result.
    ''' </summary>
    Function POP3ConnectTest() As Short
        Dim bytPass As Byte
        Dim authStr As String
        Dim authKey() As Byte
        Dim md5Target() As Byte
        Dim md5Obj As MD5CryptoServiceProvider
        Dim sbuf As StringBuilder
        Dim strReturnApop As String
        Dim intSsl As Short
        Dim strReturn As String
        Dim bytSend() As Byte

        Dim _client As New TcpClient

        Dim fr As FRegist
        fr = FRegist
        strPOP3ServerName = fr.POP3Server.Text
        strPop3Account = fr.POP3Account.Text
        strPop3Password = fr.POP3PassWord.Text
        ' intSsl is set from the APOP checkbox; 1 selects the APOP login in the plain-TCP path.
        If fr.SSLCheck.CheckState = CheckState.Checked Then
            blnSslReceive = True
        Else
            blnSslReceive = False
        End If
        If fr.ApopCheck.CheckState = CheckState.Checked Then
            intSsl = 1
        Else
            intSsl = 0
        End If
        POP3PortNum = fr.POP3Port.Text
        fr = Nothing

        ' Plain TCP path: connect, read the greeting, then log in with either USER/PASS or APOP.
        ' The APOP setting is used only in this path.
        If blnSslReceive = False Then

            Try
                _client.Connect(strPOP3ServerName, POP3PortNum)
                _stream = _client.GetStream()
            Catch ex As Exception
                MessageBox.Show("POP3サーバー名ならびにポート番号を確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                POP3ConnectTest = -1
                Return POP3ConnectTest
            End Try

            ' The greeting must be read before any command, so that later replies pair up with
            ' their commands. The APOP branch also takes its timestamp from this reply in _recMsg.
            ReceiveData()

            If intSsl = 0 Then
                ' Each command is followed by ReceiveData, so _recMsg holds that command's own
                ' reply when it is tested.
                SendData("USER " & strPop3Account & vbCrLf)
                ReceiveData()
                If _recMsg.StartsWith("+OK") Then
                    SendData("PASS " & strPop3Password & vbCrLf)
                    ReceiveData()
                    ' The success case is an empty Then; a rejection is handled in Else, and
                    ' success falls through to the final 0.
                    If _recMsg.StartsWith("+OK") Then
                    Else
                        ' On rejection the session is ended with QUIT, and its reply is read
                        ' before the client is closed.
                        SendData("QUIT" & vbCrLf)
                        ReceiveData()
                        _client.Close()
                        MessageBox.Show("アカウント・パスワードを確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        POP3ConnectTest = -1
                        Exit Function
                    End If
                Else
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    _client.Close()
                    MessageBox.Show("アカウントを確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    POP3ConnectTest = -1
                    Exit Function
                End If
            Else
                ' APOP（ユーザー、パスワードとも暗号化）の設定がされている場合

                ' ユーザー名を取得するための文字列解析
                Try
                    ' The timestamp is the greeting text from the first "<" to the first ">",
                    ' inclusive: "+OK ready <77.12@srv>" gives "<77.12@srv>". With no "<", IndexOf
                    ' gives -1, Substring throws, and the error is reported as a server without
                    ' APOP support.
                    strReturnApop = _recMsg.Substring(_recMsg.IndexOf("<"c), _recMsg.IndexOf(">"c) - _recMsg.IndexOf("<"c) + 1)
                Catch ex As Exception
                    MessageBox.Show("サーバーのAPOP対応を確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    POP3ConnectTest = -1
                    Exit Function
                End Try

                ' Timestamp + Passwordの作成
                strReturnApop += strPop3Password

                ' MD5 Hashの作成
                md5Obj = New MD5CryptoServiceProvider
                ' Encoding.Default turns the timestamp plus password into bytes in the system code
                ' page, so a non-ASCII password is hashed as those code-page bytes.
                md5Target = System.Text.Encoding.Default.GetBytes(strReturnApop)
                authKey = md5Obj.ComputeHash(md5Target)

                'APOP ユーザー名 MD5 Hash値 \r\nの形式でサーバーへ送信し結果を受信する
                sbuf = New StringBuilder()

                ' Each of the 16 MD5 bytes becomes two lower-case hex digits (byte 10 gives "0a"),
                ' making the 32-character digest sent after the account name.
                For Each bytPass In authKey
                    sbuf.Append(bytPass.ToString("x2"))
                Next
                authStr = sbuf.ToString.ToLower
                SendData("APOP " & strPop3Account & " " & authStr & vbCrLf)
                ReceiveData()
                If _recMsg.StartsWith("+OK") Then
                Else
                    SendData("QUIT" & vbCrLf)
                    ReceiveData()
                    _client.Close()
                    MessageBox.Show("ユーザー名・パスワードを確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    POP3ConnectTest = -1
                    Exit Function
                End If
            End If

        Else
            Try

                ' ---------- SSL通信による確認 ------------------
                If POP3PortNum = 995 Then
                    _client.Connect(strPOP3ServerName, POP3PortNum)
                    _stream = _client.GetStream()

                    ' ValidateServerCertificate decides whether the server certificate is
                    ' accepted. AuthenticateAsClient checks it against the server name and throws
                    ' on failure, which the Catch reports as a server name or port problem.
                    _sslstream = New SslStream(_stream, False, AddressOf ValidateServerCertificate, Nothing)
                    _sslstream.AuthenticateAsClient(strPOP3ServerName)
                Else
                    MessageBox.Show("ポート番号を確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    POP3ConnectTest = -1
                    Return POP3ConnectTest
                End If
            Catch ex As Exception
                MessageBox.Show("POP3サーバー名・ポート番号を確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                POP3ConnectTest = -1
                Return POP3ConnectTest
            End Try

            ' Over SSL only USER/PASS is used, whatever the APOP checkbox says. This first read
            ' takes the greeting; each later command is sent as UTF-8 bytes and flushed before
            ' ReadMessage waits for its reply.
            strReturn = ReadMessage(_sslstream)
            bytSend = System.Text.Encoding.UTF8.GetBytes("USER " & strPop3Account & vbCrLf)
            _sslstream.Write(bytSend)
            _sslstream.Flush()
            strReturn = ReadMessage(_sslstream)
            If strReturn.StartsWith("+OK") Then
                bytSend = System.Text.Encoding.UTF8.GetBytes("PASS " & strPop3Password & vbCrLf)
                _sslstream.Write(bytSend)
                _sslstream.Flush()
                strReturn = ReadMessage(_sslstream)
                If strReturn.StartsWith("+OK") Then
                Else
                    ' On rejection QUIT is sent and its reply read, and then the SSL stream is
                    ' closed before the TCP client.
                    bytSend = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                    _sslstream.Write(bytSend)
                    _sslstream.Flush()
                    strReturn = ReadMessage(_sslstream)
                    _sslstream.Close()
                    _client.Close()

                    MessageBox.Show("アカウント・パスワードを確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    POP3ConnectTest = -1
                    Exit Function
                End If
            Else
                bytSend = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
                _sslstream.Write(bytSend)
                _sslstream.Flush()
                strReturn = ReadMessage(_sslstream)
                _sslstream.Close()
                _client.Close()

                MessageBox.Show("アカウントを確認してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                POP3ConnectTest = -1
                Exit Function
            End If

        End If

        ' Reached only when every reply that was checked began with "+OK".
        POP3ConnectTest = 0

    End Function

End Module
