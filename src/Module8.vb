' Reads fields from the raw mail header in tmpHeader, turns MIME encoded words into plain text,
' and supplies helpers for slicing, masking and exporting text. Each header getter finds its field
' through a lowercased copy of the header. It reads the first line and a fixed number of folded
' continuation lines. Base64 (B) words go through Base64Decode, ToSjis_ConvB and GetString, Q
' words through DecodeQPCharset, and raw ISO-2022-JP text through ToSjis_Conv. Decoded pieces
' build up in one buffer, so the value returned is the joined text of all lines read. tmpHeader
' must be set before these functions are called, and PerSubject and convSubject must be set before
' checkSubject is called.
Imports System.Text
Imports System.Text.RegularExpressions

Module Module8

    Private Const Base64Chars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/"
    Private Const Decode16Chars As String = "0123456789ABCDEF"

    ''' <summary>
    ''' Returns 0 when tmpSubject matches convSubject under the mode in PerSubject, and -1
    ''' otherwise. Mode 1 needs the whole subject to equal the trimmed convSubject. Mode 0 only
    ''' needs the subject to contain it, and mode 2 accepts every subject. Any other mode, or any
    ''' exception, gives -1. Only convSubject is trimmed, so with mode 0 and convSubject " Order "
    ''' the subject "New Order 5" matches.
    ''' </summary>
    Public Function checkSubject(ByVal tmpSubject As String) As Short
        Try
            If PerSubject = 1 Then
                If tmpSubject = convSubject.Trim Then
                    checkSubject = 0
                Else
                    checkSubject = -1
                End If
            ElseIf PerSubject = 0 Then
                If tmpSubject.IndexOf(convSubject.Trim) >= 0 Then
                    checkSubject = 0
                Else
                    checkSubject = -1
                End If
            ElseIf PerSubject = 2 Then
                checkSubject = 0
            Else
                checkSubject = -1
            End If
        Catch ex As Exception
            checkSubject = -1
        End Try

    End Function

    ''' <summary>
    ''' Masks the names Content-Type, boundary and Content-Transfer-Encoding in a header with
    ''' asterisks of the same length. It also collapses blank lines when the header ends with one.
    ''' Each name is found in a lowercased copy, and the original-case text at that spot is read
    ''' with Mid. Every occurrence of that exact text is then replaced, and because the length stays
    ''' the same, later positions still line up. The ByRef argument is only read.
    ''' </summary>
    Public Function ReduceHeader(ByRef OrgHeaderText As String) As String
        On Error GoTo Err_Renamed
        Dim tmpText As String
        Dim ret As String = ""
        Dim Wtxt As String
        Dim WLen As Integer

        tmpText = LCase(OrgHeaderText)

        Dim slen As String = ""
        Dim scut As String = OrgHeaderText
        '//カット位置探し
        WLen = InStr(tmpText, vbCrLf & "content-type:") + 2
        ' InStr is 1-based and gives 0 when nothing is found, so WLen is 2 on a miss and the test
        ' needs more than 2. The +2 steps over the CRLF. For "From: a" & CRLF & "Content-Type: x"
        ' the CRLF is at 8, WLen is 10, and Mid reads the 13 characters "Content-Type:".
        If WLen > 2 Then
            slen = Mid(OrgHeaderText, WLen, 13)
            scut = Replace(OrgHeaderText, slen, "*******-****:", 1, -1, CompareMethod.Binary)
        End If
        '//カット位置探し
        slen = ""
        ' This search starts at WLen, which is 2 when no Content-Type line was found, so then
        ' nearly the whole header is searched. "boundary=" is 9 characters and is masked with nine
        ' characters.
        Dim BLen As Integer = InStr(WLen, tmpText, "boundary=")
        If BLen > 0 Then
            WLen = BLen
            slen = Mid(OrgHeaderText, WLen, 9)
            scut = Replace(scut, slen, "********=", 1, -1, CompareMethod.Binary)
        End If
        '//カット位置探し
        slen = ""
        ' This search starts at the last position found: the boundary, the Content-Type line, or
        ' 2. A hit points at the CRLF, so Mid starts two characters later and reads the 26
        ' characters of "content-transfer-encoding:".
        WLen = InStr(WLen, tmpText, vbCrLf & "content-transfer-encoding:")
        If WLen > 0 Then
            slen = Mid(OrgHeaderText, WLen + 2, 26)
            scut = Replace(scut, slen, "*******-********-********:", 1, -1, CompareMethod.Binary)
        End If
        ' Only when the masked text ends with CRLF CRLF is each CRLF CRLF pair replaced by a
        ' single CRLF. This removes the blank lines, including the closing one.
        If Right(scut, 4) = vbCrLf & vbCrLf Then
            Wtxt = Replace(scut, vbCrLf & vbCrLf, vbCrLf, 1, -1, CompareMethod.Binary)
            ReduceHeader = Wtxt
        Else
            ReduceHeader = scut
        End If
        Exit Function

' Any runtime error returns the header unmasked.
Err_Renamed:
        ReduceHeader = OrgHeaderText
        Exit Function

    End Function

    ''' <summary>
    ''' Returns the decoded Subject value from tmpHeader, joining the first line with up to five
    ''' folded lines. When the header has no Subject field, the first assignment makes the result
    ''' the string "0" rather than "".
    ''' </summary>
    Public Function getHeaderSubject() As String

        getHeaderSubject = 0

        Dim a As Short
        Dim s1 As Integer
        Dim s2 As Integer
        Dim tmpStr, tmpCode, sjis, Ret As String
        Dim Row(6) As Integer
        Dim x(6) As String
        Dim y(6) As String
        Dim i, j, si, br, kk, tmptmp As Integer

        Dim bytDec() As Byte
        Dim buf As String = "" 'バッファ
        Dim Charset As String = Nothing
        Dim Str As String = Nothing

        tmpStr = tmpHeader.ToLower
        ' Four forms are tried in turn, and a is the offset from the match to just past the colon.
        ' CRLF plus "subject:" is 10 characters, and 11 with a space before the colon. The forms
        ' without the leading CRLF give 8 and 9, and they also match a field on the very first
        ' line.
        s1 = tmpStr.IndexOf(vbCrLf & "subject:") '5
        a = 10
        If s1 = -1 Then
            s1 = tmpStr.IndexOf(vbCrLf & "subject :") '6
            a = 11
            If s1 = -1 Then
                s1 = tmpStr.IndexOf("subject:") '0
                a = 8
                If s1 = -1 Then
                    s1 = tmpStr.IndexOf("subject :") '1
                    a = 9
                End If
            End If
        End If

        If s1 = -1 Then
            Exit Function
        End If
        s1 += a

        ' Row(0) is the end of the first value line. With no CRLF after it, the value runs to the
        ' end of the header and tmpBKn stops the loop from looking for folded lines.
        Row(0) = tmpHeader.IndexOf(vbCrLf, s1)
        Dim tmpBKn As Boolean = False
        If Row(0) = -1 Then
            Row(0) = tmpHeader.Length
            tmpBKn = True
        End If
        If Row(0) >= 0 Then
            x(0) = tmpHeader.Substring(s1, Row(0) - s1).Trim
        Else
            x(0) = tmpHeader.Substring(s1).Trim
        End If

        ' An empty first line means the value starts on the next, folded line. kk marks the first
        ' encoded word of the value, on either line.
        If Row(0) = s1 Then
            ' Row(0) now ends the following line, and x(0) starts at the first "=?" after the
            ' field name. If there is no "=?", Substring fails and the value is empty.
            Row(0) = tmpHeader.IndexOf(vbCrLf, s1 + 2)
            kk = tmpHeader.IndexOf("=?", s1 + 2)
            Try
                x(0) = tmpHeader.Substring(kk, Row(0) - kk).Trim
            Catch exx As Exception
                x(0) = ""
            End Try
        Else
            x(0) = tmpHeader.Substring(s1, Row(0) - s1).Trim
            kk = tmpHeader.IndexOf("=?", s1)
        End If

        'iso-2022-jp-2 -> iso-2022-jp
        Dim mscs As Integer = x(0).IndexOf("=?") + 2
        Dim ccode As String = ""
        ' mscs is 1 when x(0) holds no "=?", so ccode stays empty. Otherwise ccode is the charset
        ' name of the first encoded word, such as "UTF-8" from a word starting "=?UTF-8?B?".
        If mscs >= 2 Then
            ccode = x(0).Substring(mscs, x(0).IndexOf("?", mscs) - mscs)
        End If
        ' An ISO-2022-JP-2 word is relabelled as ISO-2022-JP and decoded with that charset. Any
        ' text before its "?B?" is dropped along with the old prefix.
        If ccode.ToUpper = "ISO-2022-JP-2" Then
            ccode = "iso-2022-jp"
            Dim ss3 As Integer = x(0).IndexOf("?B?") + 3
            x(0) = "=?ISO-2022-JP?B?" + x(0).Substring(ss3)
        End If

        'コンテントがUTF-8 Q と改行だった
        If x(0).ToLower.StartsWith("=?utf-8?q?=") Then
            If Not x(0).EndsWith("?=" & vbCrLf) Then
                ' Row(0) moves just past the first "?=" that ends a line after the field name. The
                ' value is cut from the first "=?" up to that point with line breaks removed, so a
                ' Q word broken over several lines is read as one.
                Row(0) = tmpHeader.IndexOf("?=" & vbCrLf, s1) + 2
                x(0) = tmpHeader.Substring(kk, Row(0) - kk).Trim
                x(0) = x(0).Replace(vbCrLf, "")
            End If
        End If

        ' cslen is the length of the "=?charset?B?" prefix: 2 for "=?", the name, and 3 for "?B?",
        ' so "UTF-8" gives 10. A word is matched only when its charset equals that of the first
        ' word, and words in other charsets stay as plain text.
        Dim cslen As Short = (ccode.Length + 5)
        Dim csname As String = ccode.ToUpper
        br = 0
        Do While True
            ' y is an uppercase copy used only to find markers, so "=?utf-8?b?" also matches.
            ' Payloads are always cut from x, because Base64 is case-sensitive.
            y(br) = x(br).ToUpper
            If ccode.ToUpper = "ISO-2022-JP-2" Then
                Dim ss3 As Integer = x(br).IndexOf("?B?") + 3
                x(br) = "=?ISO-2022-JP?B?" + x(br).Substring(ss3)
            End If
            i = y(br).IndexOf("=?" + csname + "?B?")
            j = y(br).IndexOf("=?" + csname + "?Q?")
            If i >= 0 Then
                ' si marks the first character of x(br) not yet copied. The plain text before each
                ' word is appended trimmed, so spaces between adjacent encoded words disappear.
                si = 0
                Do While True
                    If i >= 0 Then
                        buf += x(br).Substring(si, i - si).Trim
                    Else
                        buf += x(br).Substring(si).Trim
                    End If
                    If i >= 0 Then
                        s2 = i + cslen
                        tmptmp = x(br).IndexOf("?=", s2)
                        ' A word without a closing "?=" ends the scan of this line and is not
                        ' added.
                        If tmptmp = -1 Then
                            i = -1
                        Else
                            ' Base64Decode returns Nothing on invalid Base64, and ToSjis_ConvB
                            ' turns the bytes into text using the word's own charset.
                            buf += ToSjis_ConvB(Base64Decode(x(br).Substring(s2, tmptmp - s2)), ccode)
                        End If
                    End If
                    If i = -1 Then
                        Exit Do
                    End If
                    ' The scan resumes after the closing "?=" of the word just decoded, looking
                    ' for the next word in the same charset.
                    si = y(br).IndexOf("?=", i) + 2
                    i = y(br).IndexOf("=?" + csname + "?B?", si)
                Loop
                ' buf holds every line decoded so far, so x(br), and Ret below, carry the whole
                ' joined value rather than this line alone.
                x(br) = buf.Replace(vbCrLf, "")
            ElseIf j >= 0 Then
                ' Only the first Q-encoded word on the line is decoded. Text around it is not
                ' added. An underscore in a Q word stands for a space.
                buf += DecodeQPCharset(x(br).Substring(j + cslen, x(br).IndexOf("?=", j + cslen) - (j + cslen)).Replace("_", " "), ccode)
                x(br) = buf.Replace(vbCrLf, "")
            Else
                'jis対処 2011/07/24
                If x(br).IndexOf(Chr(27) + "$B") = -1 Then
                    buf += x(br)
                Else
                    buf += ToSjis_Conv(x(br), "iso-2022-jp")
                End If
                x(br) = buf.Replace(vbCrLf, "")
            End If
            Ret = x(br)
            ' A line is folded when the character right after its CRLF is a space or a tab. The
            ' next line is cut from there through its own CRLF, and Trim strips the indent and
            ' that CRLF.
            If Not tmpBKn Then
                tmpStr = tmpHeader.Substring(Row(br) + 2, 1)
                If tmpStr = " " Then
                    Row(br + 1) = tmpHeader.IndexOf(vbCrLf, Row(br) + 3)
                    x(br + 1) = tmpHeader.Substring(Row(br) + 2, Row(br + 1) - Row(br)).Trim
                ElseIf tmpStr = vbTab Then
                    Row(br + 1) = tmpHeader.IndexOf(vbCrLf, Row(br) + 3)
                    x(br + 1) = tmpHeader.Substring(Row(br) + 2, Row(br + 1) - Row(br)).Trim
                    ' A tab-folded line also loses every tab inside it.
                    x(br + 1) = x(br + 1).Replace(vbTab, "")
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If
            br = br + 1
            ' br runs from 0 to 5, six lines at most, which fits Row, x and y sized 7.
            If br > 5 Then
                Exit Do
            End If
        Loop

        ' NUL characters are removed from the result, besides the outer trim.
        getHeaderSubject = Ret.Trim.Replace(Chr(0), "")

    End Function

    ''' <summary>
    ''' Returns the text between the first occurrence of boundary at or after s and the next
    ''' occurrence, without either marker. It returns "" when either marker is missing or s is out
    ''' of range. For "--b" &amp; CRLF &amp; "A" &amp; CRLF &amp; "--b" with boundary "--b" and s 0,
    ''' the first marker ends at 3 and the second starts at 8. The result is the five characters
    ''' CRLF, "A", CRLF.
    ''' </summary>
    Public Function PartExtract(ByVal AllStr As String, ByVal boundary As String, ByVal s As Integer) As String

        Try
            Dim boundary1 As Integer
            Dim boundary2 As Integer

            boundary1 = AllStr.IndexOf(boundary, s)

            If boundary1 = -1 Then
                PartExtract = ""
                Exit Function
            End If
            boundary1 = boundary1 + boundary.Length
            ' The second search starts one character after the end of the first marker.
            boundary2 = AllStr.IndexOf(boundary, boundary1 + 1)
            If boundary2 = -1 Then
                PartExtract = ""
                Exit Function
            End If


            If boundary1 < boundary2 Then
                PartExtract = AllStr.Substring(boundary1, boundary2 - boundary1)
            Else
                PartExtract = ""
            End If

        Catch ex As Exception
            PartExtract = ""
        End Try

    End Function

    ''' <summary>
    ''' Returns the text between the first skey at or after s and the next eKey, excluding both
    ''' keys. It returns "" when either key is missing or on any exception. For "name=Tom;" with
    ''' keys "name=" and ";" from 0, TxtCut1 is 5, the ";" is found at 8, and the result is "Tom".
    ''' The search for eKey begins one character past the end of skey.
    ''' </summary>
    Public Function TxtExtract(ByVal aStr As String, ByVal skey As String, ByVal eKey As String, ByVal s As Integer) As String
        Try
            Dim TxtCut1, TxtCut2 As Integer
            TxtCut1 = aStr.IndexOf(skey, s)

            If TxtCut1 = -1 Then
                TxtExtract = ""
                Exit Function
            End If
            TxtCut1 = TxtCut1 + skey.Length

            TxtCut2 = aStr.IndexOf(eKey, TxtCut1 + 1)
            If TxtCut2 = -1 Then
                TxtExtract = ""
                Exit Function
            End If

            If TxtCut1 < TxtCut2 Then
                TxtExtract = aStr.Substring(TxtCut1, TxtCut2 - TxtCut1)
            Else
                TxtExtract = ""
            End If
        Catch ex As Exception
            TxtExtract = ""
        End Try

    End Function

    ''' <summary>
    ''' Returns the decoded From value by the same steps as getHeaderSubject, but reads at most four
    ''' folded lines and gives "" when the field is missing. The whole body is in one Try, so any
    ''' exception during parsing also returns "".
    ''' </summary>
    Public Function getHeaderFrom() As String
        Try
            Dim a As Short
            Dim s1 As Integer
            Dim s2 As Integer
            Dim tmpStr, tmpCode, tmptmp, sjis, Ret As String
            Dim Row(5) As Integer
            Dim x(5) As String
            Dim y(5) As String
            Dim ic, si, br, lengs, kk As Integer

            Dim bytDec() As Byte
            Dim buf As String = "" 'バッファ
            Dim Charset As String = Nothing
            Dim Str As String = Nothing
            Dim cslen As Short

            tmpStr = tmpHeader.ToLower
            a = 0
            ' As for Subject, a is the distance from the match to past the colon. It is 7 for CRLF
            ' plus "from:" and 8 with a space. The forms without the CRLF give 5 and 6.
            s1 = tmpStr.IndexOf(vbCrLf & "from:") '5
            a = 7
            If s1 = -1 Then
                s1 = tmpStr.IndexOf(vbCrLf & "from :") '6
                a = 8
                If s1 = -1 Then
                    s1 = tmpStr.IndexOf("from:") '0
                    a = 5
                    If s1 = -1 Then
                        s1 = tmpStr.IndexOf("from :") '1
                        a = 6
                    End If
                End If
            End If
            If s1 = -1 Then
                getHeaderFrom = ""
                Exit Function
            End If
            s1 = s1 + a

            Row(0) = tmpHeader.IndexOf(vbCrLf, s1)
            Dim tmpBKn As Boolean = False
            If Row(0) = -1 Then
                Row(0) = tmpHeader.Length
                tmpBKn = True
            End If
            If Row(0) >= 0 Then
                x(0) = tmpHeader.Substring(s1, Row(0) - s1).Trim
            Else
                x(0) = tmpHeader.Substring(s1).Trim
            End If
            ' A value on the following line is cut from its first "=?". There is no local Try
            ' here, so a missing "=?" is caught by the outer Try and the whole result is "".
            If Row(0) = s1 Then
                Row(0) = tmpHeader.IndexOf(vbCrLf, s1 + 2)
                kk = tmpHeader.IndexOf("=?", s1 + 2)
                x(0) = tmpHeader.Substring(kk, Row(0) - kk).Trim
            Else
                x(0) = tmpHeader.Substring(s1, Row(0) - s1).Trim
                kk = tmpHeader.IndexOf("=?", s1)
            End If

            'iso-2022-jp-2 -> iso-2022-jp
            Dim mscs As Integer = x(0).IndexOf("=?") + 2
            Dim ccode As String = ""
            If mscs >= 2 Then
                ccode = x(0).Substring(mscs, x(0).IndexOf("?", mscs) - mscs)
            End If
            If ccode.ToUpper = "ISO-2022-JP-2" Then
                ccode = "iso-2022-jp"
                Dim ss3 As Integer = x(0).IndexOf("?B?") + 3
                x(0) = "=?ISO-2022-JP?B?" + x(0).Substring(ss3)
            End If

            'コンテントがUTF-8 Q と改行だった
            If x(0).ToLower.StartsWith("=?utf-8?q?=") Then
                If Not x(0).EndsWith("?=" & vbCrLf) Then
                    Row(0) = tmpHeader.IndexOf("?=" & vbCrLf, s1) + 2
                    x(0) = tmpHeader.Substring(kk, Row(0) - kk).Trim
                    x(0) = x(0).Replace(vbCrLf, "")
                End If
            End If

            cslen = (ccode.Length + 5)
            Dim csname As String = ccode.ToUpper
            br = 0
            Do While True
                If ccode.ToUpper = "ISO-2022-JP-2" Then
                    Dim ss3 As Integer = x(br).IndexOf("?B?") + 3
                    x(br) = "=?ISO-2022-JP?B?" + x(br).Substring(ss3)
                End If
                y(br) = x(br).ToUpper
                ic = y(br).IndexOf("=?" + csname + "?B?")
                lengs = y(br).IndexOf("=?" + csname + "?Q?")
                ' This is the same B-word loop as in getHeaderSubject. Plain text between words is
                ' trimmed and appended, and each payload runs from ic + cslen to the next "?=".
                ' The scan then resumes after that "?=".
                If ic >= 0 Then
                    si = 0
                    Do While True
                        If ic >= 0 Then
                            buf += x(br).Substring(si, ic - si).Trim
                        Else
                            buf += x(br).Substring(si).Trim
                        End If
                        If ic >= 0 Then
                            If x(br).IndexOf("?=", ic) = -1 Then
                                ic = -1
                            Else
                                buf += ToSjis_ConvB(Base64Decode(x(br).Substring(ic + cslen, x(br).IndexOf("?=", ic) - (ic + cslen))), ccode)
                            End If
                        End If
                        If ic = -1 Then
                            Exit Do
                        End If
                        si = y(br).IndexOf("?=", ic) + 2
                        ic = y(br).IndexOf("=?" + csname + "?B?", si)
                    Loop
                    x(br) = buf.Replace(vbCrLf, "")
                ElseIf lengs >= 0 Then
                    ' The search for the closing "?=" starts after the prefix. A Q payload may
                    ' begin with "=", and "?Q?=" inside the prefix would otherwise look like the
                    ' end of the word.
                    buf += DecodeQPCharset(x(br).Substring(lengs + cslen, x(br).IndexOf("?=", lengs + cslen) - (lengs + cslen)).Replace("_", " "), ccode)
                    x(br) = buf.Replace(vbCrLf, "")
                Else
                    'jis対処 2011/07/24
                    If x(br).IndexOf(Chr(27) + "$B") = -1 Then
                        buf += x(br)
                    Else
                        buf += ToSjis_Conv(x(br), "iso-2022-jp")
                    End If
                    x(br) = buf.Replace(vbCrLf, "")
                End If
                ' Ret takes the joined value of all lines read so far on each pass.
                Ret = x(br)
                If Not tmpBKn Then
                    tmpStr = tmpHeader.Substring(Row(br) + 2, 1)
                    If tmpStr = " " Then
                        Row(br + 1) = tmpHeader.IndexOf(vbCrLf, Row(br) + 3)
                        x(br + 1) = tmpHeader.Substring(Row(br) + 2, Row(br + 1) - Row(br)).Trim
                    ElseIf tmpStr = vbTab Then
                        Row(br + 1) = tmpHeader.IndexOf(vbCrLf, Row(br) + 3)
                        x(br + 1) = tmpHeader.Substring(Row(br) + 2, Row(br + 1) - Row(br)).Trim
                        x(br + 1) = x(br + 1).Replace(vbTab, "")
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
                br = br + 1
                ' br runs from 0 to 4, so at most five lines are read, fitting Row, x and y sized
                ' 6.
                If br > 4 Then
                    Exit Do
                End If
            Loop

            ' Unlike the Subject result, NUL characters are not removed here.
            getHeaderFrom = Ret.Trim


        Catch ex As Exception
            getHeaderFrom = ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the decoded To value by the same steps as getHeaderFrom, reading up to five lines.
    ''' There is no Try, so an exception reaches the caller.
    ''' </summary>
    Public Function getHeaderTo() As String

        Dim a As Short
        Dim s1 As Integer
        Dim s2 As Integer
        Dim tmpStr, tmpCode, tmptmp, sjis, Ret As String
        Dim Row(5) As Integer
        Dim x(5) As String
        Dim y(5) As String
        Dim ic, si, br, lengs, kk As Integer

        Dim bytDec() As Byte
        Dim buf As String = "" 'バッファ
        Dim Charset As String = Nothing
        Dim Str As String = Nothing
        Dim cslen As Short

        tmpStr = tmpHeader.ToLower
        ' Only the form with CRLF before "to:" is accepted. This keeps names ending in "to:", such
        ' as Reply-To, from matching, but a To field on the very first header line is not found.
        ' The a of 5 covers the CRLF and "to:".
        s1 = tmpStr.IndexOf(vbCrLf & "to:")
        a = 5
        If s1 = -1 Then
            getHeaderTo = ""
            Exit Function
        End If
        s1 = s1 + a

        Row(0) = tmpHeader.IndexOf(vbCrLf, s1)
        Dim tmpBKn As Boolean = False
        If Row(0) = -1 Then
            Row(0) = tmpHeader.Length
            tmpBKn = True
        End If
        If Row(0) >= 0 Then
            x(0) = tmpHeader.Substring(s1, Row(0) - s1).Trim
        Else
            x(0) = tmpHeader.Substring(s1).Trim
        End If
        If Row(0) = s1 Then
            Row(0) = tmpHeader.IndexOf(vbCrLf, s1 + 2)
            kk = tmpHeader.IndexOf("=?", s1 + 2)
            x(0) = tmpHeader.Substring(kk, Row(0) - kk).Trim
        Else
            x(0) = tmpHeader.Substring(s1, Row(0) - s1).Trim
            kk = tmpHeader.IndexOf("=?", s1)
        End If

        'iso-2022-jp-2 -> iso-2022-jp
        Dim mscs As Integer = x(0).IndexOf("=?") + 2
        Dim ccode As String = ""
        If mscs >= 2 Then
            ccode = x(0).Substring(mscs, x(0).IndexOf("?", mscs) - mscs)
        End If
        If ccode.ToUpper = "ISO-2022-JP-2" Then
            ccode = "iso-2022-jp"
            Dim ss3 As Integer = x(0).IndexOf("?B?") + 3
            x(0) = "=?ISO-2022-JP?B?" + x(0).Substring(ss3)
        End If

        'コンテントがUTF-8 Q と改行だった
        If x(0).ToLower.StartsWith("=?utf-8?q?=") Then
            If Not x(0).EndsWith("?=" & vbCrLf) Then
                Row(0) = tmpHeader.IndexOf("?=" & vbCrLf, s1) + 2
                x(0) = tmpHeader.Substring(kk, Row(0) - kk).Trim
                x(0) = x(0).Replace(vbCrLf, "")
            End If
        End If

        cslen = (ccode.Length + 5)
        Dim csname As String = ccode.ToUpper
        br = 0
        Do While True
            If ccode.ToUpper = "ISO-2022-JP-2" Then
                Dim ss3 As Integer = x(0).IndexOf("?B?") + 3
                x(0) = "=?ISO-2022-JP?B?" + x(0).Substring(ss3)
            End If
            y(br) = x(br).ToUpper
            ic = y(br).IndexOf("=?" + csname + "?B?")
            lengs = y(br).IndexOf("=?" + csname + "?Q?")
            If ic >= 0 Then
                si = 0
                Do While True
                    If ic >= 0 Then
                        buf += x(br).Substring(si, ic - si).Trim
                    Else
                        buf += x(br).Substring(si).Trim
                    End If
                    If ic >= 0 Then
                        If x(br).IndexOf("?=", ic) = -1 Then
                            ic = -1
                        Else
                            buf += ToSjis_ConvB(Base64Decode(x(br).Substring(ic + cslen, x(br).IndexOf("?=", ic) - (ic + cslen))), ccode)
                        End If
                    End If
                    If ic = -1 Then
                        Exit Do
                    End If
                    si = y(br).IndexOf("?=", ic) + 2
                    ic = y(br).IndexOf("=?" + csname + "?B?", si)
                Loop
                x(br) = buf.Replace(vbCrLf, "")
            ElseIf lengs >= 0 Then
                buf += DecodeQPCharset(x(br).Substring(lengs + cslen, x(br).IndexOf("?=", lengs + cslen) - (lengs + cslen)).Replace("_", " "), ccode)
                x(br) = buf.Replace(vbCrLf, "")
            Else
                'jis対処 2011/07/24
                If x(br).IndexOf(Chr(27) + "$B") = -1 Then
                    buf += x(br)
                Else
                    buf += ToSjis_Conv(x(br), "iso-2022-jp")
                End If
                x(br) = buf.Replace(vbCrLf, "")
            End If
            Ret = x(br)

            If Not tmpBKn Then
                tmpStr = tmpHeader.Substring(Row(br) + 2, 1)
                If tmpStr = " " Then
                    Row(br + 1) = tmpHeader.IndexOf(vbCrLf, Row(br) + 3)
                    x(br + 1) = tmpHeader.Substring(Row(br) + 2, Row(br + 1) - Row(br)).Trim
                ElseIf tmpStr = vbTab Then
                    Row(br + 1) = tmpHeader.IndexOf(vbCrLf, Row(br) + 3)
                    x(br + 1) = tmpHeader.Substring(Row(br) + 2, Row(br + 1) - Row(br)).Trim
                    x(br + 1) = x(br + 1).Replace(vbTab, "")
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If

            br = br + 1
            If br > 4 Then
                Exit Do
            End If
        Loop

        getHeaderTo = Ret.Trim
    End Function

    ''' <summary>
    ''' Returns the decoded Reply-To value by the same steps as getHeaderTo. There is no Try, so an
    ''' exception reaches the caller.
    ''' </summary>
    Public Function getHeaderReplyTo() As String
        Dim a As Short
        Dim s1 As Integer
        Dim s2 As Integer
        Dim tmpStr, tmpCode, tmptmp, sjis, Ret As String
        Dim Row(5) As Integer
        Dim x(5) As String
        Dim y(5) As String
        Dim ic, si, br, lengs, kk As Integer

        Dim bytDec() As Byte
        Dim buf As String = "" 'バッファ
        Dim Charset As String = Nothing
        Dim Str As String = Nothing
        Dim cslen As Short

        tmpStr = tmpHeader.ToLower
        ' Only CRLF plus "reply-to:" is accepted. The a of 11 is 2 for the CRLF and 9 for the name
        ' and colon.
        s1 = tmpStr.IndexOf(vbCrLf & "reply-to:")
        a = 11
        If s1 = -1 Then
            getHeaderReplyTo = ""
            Exit Function
        End If
        s1 = s1 + a
        Row(0) = tmpHeader.IndexOf(vbCrLf, s1)
        Dim tmpBKn As Boolean = False
        If Row(0) = -1 Then
            Row(0) = tmpHeader.Length
            tmpBKn = True
        End If
        If Row(0) >= 0 Then
            x(0) = tmpHeader.Substring(s1, Row(0) - s1).Trim
        Else
            x(0) = tmpHeader.Substring(s1).Trim
        End If
        If Row(0) = s1 Then
            Row(0) = tmpHeader.IndexOf(vbCrLf, s1 + 2)
            kk = tmpHeader.IndexOf("=?", s1 + 2)
            x(0) = tmpHeader.Substring(kk, Row(0) - kk).Trim
        Else
            x(0) = tmpHeader.Substring(s1, Row(0) - s1).Trim
            kk = tmpHeader.IndexOf("=?", s1)
        End If

        'iso-2022-jp-2 -> iso-2022-jp
        Dim mscs As Integer = x(0).IndexOf("=?") + 2
        Dim ccode As String = ""
        If mscs >= 2 Then
            ccode = x(0).Substring(mscs, x(0).IndexOf("?", mscs) - mscs)
        End If
        If ccode.ToUpper = "ISO-2022-JP-2" Then
            ccode = "iso-2022-jp"
            Dim ss3 As Integer = x(0).IndexOf("?B?") + 3
            x(0) = "=?ISO-2022-JP?B?" + x(0).Substring(ss3)
        End If

        'コンテントがUTF-8 Q と改行だった
        If x(0).ToLower.StartsWith("=?utf-8?q?=") Then
            If Not x(0).EndsWith("?=" & vbCrLf) Then
                Row(0) = tmpHeader.IndexOf("?=" & vbCrLf, s1) + 2
                x(0) = tmpHeader.Substring(kk, Row(0) - kk).Trim
                x(0) = x(0).Replace(vbCrLf, "")
            End If
        End If

        cslen = (ccode.Length + 5)
        Dim csname As String = ccode.ToUpper
        br = 0
        Do While True
            If ccode.ToUpper = "ISO-2022-JP-2" Then
                Dim ss3 As Integer = x(0).IndexOf("?B?") + 3
                x(0) = "=?ISO-2022-JP?B?" + x(0).Substring(ss3)
            End If
            y(br) = x(br).ToUpper
            ic = y(br).IndexOf("=?" + csname + "?B?")
            lengs = y(br).IndexOf("=?" + csname + "?Q?")
            If ic >= 0 Then
                si = 0
                Do While True
                    If ic >= 0 Then
                        buf += x(br).Substring(si, ic - si).Trim
                    Else
                        buf += x(br).Substring(si).Trim
                    End If
                    If ic >= 0 Then
                        If x(br).IndexOf("?=", ic) = -1 Then
                            ic = -1
                        Else
                            buf += ToSjis_ConvB(Base64Decode(x(br).Substring(ic + cslen, x(br).IndexOf("?=", ic) - (ic + cslen))), ccode)
                        End If
                    End If
                    If ic = -1 Then
                        Exit Do
                    End If
                    si = y(br).IndexOf("?=", ic) + 2
                    ic = y(br).IndexOf("=?" + csname + "?B?", si)
                Loop
                x(br) = buf.Replace(vbCrLf, "")
            ElseIf lengs >= 0 Then
                buf += DecodeQPCharset(x(br).Substring(lengs + cslen, x(br).IndexOf("?=", lengs + cslen) - (lengs + cslen)).Replace("_", " "), ccode)
                x(br) = buf.Replace(vbCrLf, "")
            Else
                'jis対処 2011/07/24
                If x(br).IndexOf(Chr(27) + "$B") = -1 Then
                    buf += x(br)
                Else
                    buf += ToSjis_Conv(x(br), "iso-2022-jp")
                End If
                x(br) = buf.Replace(vbCrLf, "")
            End If
            Ret = x(br)
            If Not tmpBKn Then
                tmpStr = tmpHeader.Substring(Row(br) + 2, 1)
                If tmpStr = " " Then
                    Row(br + 1) = tmpHeader.IndexOf(vbCrLf, Row(br) + 3)
                    x(br + 1) = tmpHeader.Substring(Row(br) + 2, Row(br + 1) - Row(br)).Trim
                ElseIf tmpStr = vbTab Then
                    Row(br + 1) = tmpHeader.IndexOf(vbCrLf, Row(br) + 3)
                    x(br + 1) = tmpHeader.Substring(Row(br) + 2, Row(br + 1) - Row(br)).Trim
                    x(br + 1) = x(br + 1).Replace(vbTab, "")
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If
            br = br + 1
            If br > 4 Then
                Exit Do
            End If
        Loop

        getHeaderReplyTo = Ret.Trim
    End Function

    ''' <summary>
    ''' Returns the Message-ID value from its first line with every "&lt;" and "&gt;" removed. It
    ''' gives "" when the field is absent or on an exception. For CRLF &amp; "Message-ID:
    ''' &lt;abc@host&gt;" &amp; CRLF the result is "abc@host". Folded lines are not read, so a value
    ''' placed on the next line yields "".
    ''' </summary>
    Public Function getHeaderMessageID() As String
        Try


            Dim tmpBKn As Boolean
            Dim i As Integer
            Dim Ret As String

            Dim tmpStr As String = Nothing
            Dim a As Short
            Dim s1 As Integer

            tmpStr = tmpHeader.ToLower
            ' The a of 13 is 2 for the CRLF and 11 for "message-id:".
            s1 = tmpStr.IndexOf(vbCrLf & "message-id:")
            a = 13
            If s1 = -1 Then
                getHeaderMessageID = ""
                Exit Function
            End If
            s1 = s1 + a

            i = tmpHeader.IndexOf(vbCrLf, s1)
            tmpBKn = False
            If i = -1 Then
                i = tmpHeader.Length
                tmpBKn = True
            End If
            If i >= 0 Then
                Ret = tmpHeader.Substring(s1, i - s1).Trim
            Else
                Ret = tmpHeader.Substring(s1).Trim
            End If
            Ret = Ret.Replace("<", "")
            Ret = Ret.Replace(">", "")
            getHeaderMessageID = Ret


        Catch ex As Exception
            getHeaderMessageID = ""
        End Try

    End Function

    ''' <summary>
    ''' Decodes a Base64 string by hand into a String, without an intermediate byte array, and
    ''' returns it as Object. Bytes of 128 or more are paired into double-byte character codes.
    ''' </summary>
    Public Function UnBase64(ByRef srcStr As String)
        On Error GoTo Err_Renamed
        Dim pc As String    '６の倍数のbit値(Base64)
        Dim sj As Integer   '文字コード
        Dim hb1 As Integer  '半角１バイト目
        Dim wLen As Short   '対象文字列数
        Dim j As Integer    'ポインタカウント
        Dim rcv As Integer  '受信データ
        Dim numic As Integer '処理文字数

        pc = "" : j = 0 : wLen = Len(srcStr) : rcv = 0
        ' numic is how many bits the next output byte still needs, and rcv holds the pending bits.
        ' A character read while numic is above 6 is only stored. Otherwise it completes a byte
        ' and its spare bits start the next one, so numic cycles 8, 2, 4, 6, 8 over each four
        ' characters.
        numic = 8

        For j = 1 To wLen
            Select Case Mid(srcStr, j, 1)
                ' "=" padding sets j to the end, so decoding stops at the first "=".
                Case "="
                    j = wLen
                    GoTo Skip1
                Case "A" To "Z"
                    pc = Asc(Mid(srcStr, j, 1)) - 65
                Case "a" To "z"
                    pc = Asc(Mid(srcStr, j, 1)) - 97 + 26
                Case "0" To "9"
                    pc = Asc(Mid(srcStr, j, 1)) - 48 + 52
                Case "+"
                    pc = 62
                Case "/"
                    pc = 63
                ' Any other character, such as a line break, is skipped without using up bits.
                Case Else
                    GoTo Skip1
            End Select

            If numic > 6 Then
                rcv = (rcv * 64) Or pc
                numic = numic - 6
            Else
                ' The pending bits are shifted left by numic, the top numic bits of pc fill the
                ' gap, and And 255 drops the older bits. For "QQ==" both characters are 16. The
                ' first is stored with numic 2, and the second gives (16 * 4) Or (16 \ 16) = 65,
                ' which is "A".
                sj = (rcv * (2 ^ numic) Or (pc \ (2 ^ (6 - numic)))) And 255
                numic = numic + 2
                rcv = pc
                ' A byte of 128 or more is held in hb1 and joined with the next byte into one
                ' double-byte code for Chr, which is appended once both are read.
                If hb1 = 0 Then
                    If sj >= 128 Then
                        hb1 = sj
                    End If
                Else
                    sj = (hb1 * 256) Or sj
                    hb1 = 0
                End If
                ' A lone byte below 128, or a completed pair, is appended here. Chr maps a pair
                ' code through the current ANSI code page.
                If hb1 = 0 Then UnBase64 = UnBase64 & Chr(sj)
            End If
Skip1:
        Next j
        Exit Function

' On an error the message is shown in a box, and the text built so far is returned.
Err_Renamed:
        MsgBox(Err.Description)

    End Function

    ''' <summary>
    ''' Writes inpText into an ADODB text stream as Shift_JIS bytes, rewinds, and reads the same
    ''' bytes back as inpCharset. Shift_JIS writes characters below 128, including ESC, as single
    ''' bytes. With "iso-2022-jp", escape sequences in the text are therefore read back as
    ''' ISO-2022-JP. Any failure returns "".
    ''' </summary>
    Public Function ToSjis_Conv(ByRef inpText As String, ByRef inpCharset As String) As String
        Try
            Dim aStream As New ADODB.Stream
            Dim sjisStr As String

            aStream.Open()
            aStream.Type = ADODB.StreamTypeEnum.adTypeText
            aStream.Charset = "Shift_JIS"
            aStream.WriteText(inpText, ADODB.StreamWriteEnum.adWriteChar)
            ' Position is reset to 0 before Charset changes, since ADODB allows a charset change
            ' only at the start of the stream.
            aStream.Position = 0

            aStream.Type = ADODB.StreamTypeEnum.adTypeText
            aStream.Charset = inpCharset
            sjisStr = aStream.ReadText(ADODB.StreamReadEnum.adReadAll)
            aStream.Close()
            aStream = Nothing

            ToSjis_Conv = sjisStr

        Catch ex As Exception
            ToSjis_Conv = ""
        End Try

    End Function

    ''' <summary>
    ''' Wraps GetString, and any failure gives Nothing.
    ''' </summary>
    Public Function ToSjis_ConvB(ByRef Bin() As Byte, ByRef inpCharset As String) As String
        Try
            ToSjis_ConvB = GetString(Bin, inpCharset)
        Catch ex As Exception
            ToSjis_ConvB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the bytes into an ADODB stream in binary mode and rewinds. It then switches to text
    ''' mode with the given charset name and reads everything back as a String. Any failure returns
    ''' Nothing.
    ''' </summary>
    Public Function GetString(ByRef Bin() As Byte, ByVal encoding As String) As String
        Try
            Dim ADO As New ADODB.StreamClass
            Dim Out As String
            Dim ii As Integer

            ADO.Open()
            ADO.Type = 1 'adTypeBinary
            ADO.Write(Bin)
            ADO.Position = 0

            ADO.Type = 2 'adTypeText
            ADO.Charset = encoding
            Out = ADO.ReadText
            ADO.Close()
            ADO = Nothing

            GetString = Out
        Catch ex As Exception
            GetString = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Decodes standard Base64 with Convert.FromBase64String, which ignores whitespace. A bad
    ''' length or character returns Nothing instead of throwing.
    ''' </summary>
    Public Function Base64Decode(ByVal strData As String) As Byte()
        Try
            Return System.Convert.FromBase64String(strData)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ' ユニコードからQuotedPrintableへ
    Public Function EncodeQP(ByVal s As String)
        Dim m
        m = CreateObject("CDO.Message")
        m.BodyPart.Charset = "UTF-8"
        ' Gmail用に小文字を使用。なくても動作する
        m.BodyPart.ContentTransferEncoding = "quoted-printable"
        Dim strm
        strm = m.GetDecodedContentStream()
        strm.WriteText(s)
        strm.Flush()
        strm = Nothing
        EncodeQP = m.GetEncodedContentStream().ReadText()
        m = Nothing
    End Function

    ' QuotedPrintableからユニコード
    Public Function DecodeQPCharset(ByVal qp As String, ByVal strCharset As String) As Object
        Dim m
        Dim result As String = Nothing

        m = CreateObject("CDO.Message")
        'まずはデフォルトcharset でバイナリ変換
        m.BodyPart.Charset = "ascii"
        m.BodyPart.ContentTransferEncoding = "quoted-printable"
        Dim strm
        strm = m.GetEncodedContentStream()
        strm.WriteText(qp)
        strm.Flush()
        strm = Nothing

        'コード推測してから、ReadTextメソッドで変換
        ' getCodePage gives 0 for an unknown name, and GetEncoding(0) is the system default ANSI
        ' encoding.
        Dim EncodeTarget As Encoding = System.Text.Encoding.GetEncoding(getCodePage(strCharset))
        ' WebName supplies the charset name passed to CDO, for example "shift_jis" for code page
        ' 932.
        m.BodyPart.Charset = EncodeTarget.WebName
        Dim mStream = m.GetDecodedContentStream()
        ' The first character is read alone so that a leading byte order mark (U+FEFF) can be
        ' dropped.
        Dim ss As String = mStream.ReadText(1)
        If ss = ChrW(&HFEFF) Then
            result = mStream.ReadText()
        Else
            result = ss & mStream.ReadText()
        End If

        'コード変換
        strCharset = strCharset.ToUpper
        ' A UTF-8 request returns the text as read. The name was upper-cased first, so "utf-8"
        ' also qualifies.
        If strCharset = "UTF-8" Then
            DecodeQPCharset = result
            Exit Function
        End If

        ' For other charsets the result is converted to the target encoding and decoded with it.
        ' Characters the target cannot hold come back replaced.
        Dim UTF8Encoding As Encoding = System.Text.Encoding.UTF8
        Dim Bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(result)
        Dim Bytes_After_Convert As Byte() = _
            System.Text.Encoding.Convert(UTF8Encoding, EncodeTarget, Bytes)
        Dim ChangedString As String = EncodeTarget.GetString(Bytes_After_Convert)

        DecodeQPCharset = ChangedString

    End Function

    'charset未指定でエンコードしている場合のデコード
    Public Function DecodeQP(ByVal qp As String) As Object
        Dim m
        Dim result As String = Nothing

        m = CreateObject("CDO.Message")
        'まずはデフォルトcharset でバイナリ変換
        m.BodyPart.Charset = "ascii"
        m.BodyPart.ContentTransferEncoding = "quoted-printable"
        Dim strm
        strm = m.GetEncodedContentStream()
        strm.WriteText(qp)
        strm.Flush()
        strm = Nothing

        'コード推測してから、ReadTextメソッドで変換
        m.BodyPart.Charset = "UTF-8"
        Dim mStream = m.GetDecodedContentStream()
        Dim ss As String = mStream.ReadText(2)
        If ss = ChrW(&HFEFF) Then
            result = mStream.ReadText()
        Else
            result = ss & mStream.ReadText()
        End If
        mStream = Nothing
        m = Nothing

        DecodeQP = result
    End Function

    ''' <summary>
    ''' Decodes the same way with a caller-given charset cs, which is set on the body part before
    ''' the decoded stream is read.
    ''' </summary>
    Public Function DecodeQP2(ByVal qp As String, ByVal cs As String) As Object
        Dim m
        Dim result As String = Nothing

        m = CreateObject("CDO.Message")
        'まずはデフォルトcharset でバイナリ変換
        m.BodyPart.Charset = "ascii"
        m.BodyPart.ContentTransferEncoding = "quoted-printable"
        Dim strm
        strm = m.GetEncodedContentStream()
        strm.WriteText(qp)
        strm.Flush()
        strm = Nothing


        'バイナリ処理であらかじめ文字列を作っておく
        ' charsetを指定してしまうと日本語が化けてエラーが出る場合がある
        ' charset未指定にすると不可視文字が化けたままになることもある。
        ' その場合は、Charsetを指定してからデコードする。
        Dim d As Object
        m.BodyPart.Charset = cs
        d = m.GetDecodedContentStream()
        Dim tmp As String = d.ReadText(2)
        If tmp = ChrW(&HFEFF) Then
            result = d.ReadText()
        Else
            result = tmp & d.ReadText()
        End If

        d = Nothing
        m = Nothing

        DecodeQP2 = result

    End Function

    ''' <summary>
    ''' Returns the code page of the installed encoding whose Name equals CharCode, ignoring case,
    ''' or 0 when none matches. For example, "shift_jis" gives 932. Only the names listed by
    ''' Encoding.GetEncodings are compared, so an alias not listed there yields 0.
    ''' </summary>
    Public Function getCodePage(ByVal CharCode As String) As Integer
        ' 文字コードリスト作成
        Dim cpList As System.Text.EncodingInfo() = System.Text.Encoding.GetEncodings()
        Dim cp As System.Text.EncodingInfo
        Dim En As System.Text.Encoding
        Dim i As Integer
        Dim imm As Integer

        For i = 0 To cpList.Length - 1 Step 1
            cp = cpList(i)
            En = cp.GetEncoding()
            If cp.Name.ToLower = CharCode.ToLower Then
                imm = cp.CodePage
                Exit For
            End If
        Next i

        getCodePage = imm

    End Function

    ''' <summary>
    ''' Strips markup from HTML, returning "" on an exception. Script and noscript elements are
    ''' removed with their content, then every tag, then empty lines. For "&lt;p&gt;Hi&lt;/p&gt;"
    ''' &amp; CRLF &amp; "&lt;script&gt;x()&lt;/script&gt;" &amp; CRLF &amp; "Bye" the result is
    ''' "Hi" &amp; CRLF &amp; "Bye".
    ''' </summary>
    Public Function UntaggedText(ByVal strHtml As String) As String
        Try
            UntaggedText = ""

            ' The lazy match runs from "<script" or "<noscript" to the first "script>", across
            ' line breaks and in any letter case.
            Dim rejs As New System.Text.RegularExpressions.Regex("<(no)?script.*?script>", RegularExpressions.RegexOptions.Singleline Or RegularExpressions.RegexOptions.IgnoreCase)
            ' Removes any text from "<" up to the next ">", across line breaks.
            Dim rehtml As New System.Text.RegularExpressions.Regex("<.*?>", RegularExpressions.RegexOptions.Singleline)
            strHtml = rejs.Replace(strHtml, "")
            strHtml = rehtml.Replace(strHtml, "")
            ' Multiline makes ^ match at the start of each line, so each line break that opens an
            ' empty line is removed.
            strHtml = System.Text.RegularExpressions.Regex.Replace(strHtml, "^\r?\n", "", System.Text.RegularExpressions.RegexOptions.Multiline)

            UntaggedText = strHtml
        Catch ex As Exception
            UntaggedText = ""
        End Try

    End Function

    ''' <summary>
    ''' 任意のDataset内のデータテーブルをCSVデータファイルとして出力します。
    ''' </summary>
    ''' <param name="DataSource">同DLLのDataSetを指定します。</param>
    ''' <param name="DataMember">データセット内の出力対象のデータテーブルの名称を指定します。</param>
    ''' <param name="DataTarget">出力するファイルのフルパスを指定します。</param>
    Public Sub ExportCSV(ByVal DataSource As DataSet, ByVal DataMember As String, ByVal DataTarget As String)
        ' Builds the whole CSV in memory and writes it in one step. The header row of column names
        ' comes first, then one line per row, each ending with CRLF.
        Dim Builder As New System.Text.StringBuilder
        ' Tables.Item returns Nothing for an unknown name, and the first use of tblData then
        ' throws.
        Dim tblData As DataTable = DataSource.Tables.Item(DataMember)
        Dim index As Integer
        Dim cindex As Integer
        For index = 0 To tblData.Columns.Count - 1
            Builder.Append(tblData.Columns.Item(index).ColumnName)
            If index < tblData.Columns.Count - 1 Then
                Builder.Append(",")
            End If
        Next
        Builder.Append(vbCrLf)
        For index = 0 To tblData.Rows.Count - 1
            For cindex = 0 To tblData.Columns.Count - 1
                ' Each field is appended as its ToString value, DBNull as empty. A value holding a
                ' comma, a quote or a line break is quoted, its quotes doubled.
                Dim value As String = tblData.Rows(index).Item(cindex).ToString
                If value.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then value = """" & value.Replace("""", """""") & """"
                Builder.Append(value)
                If cindex < tblData.Columns.Count - 1 Then
                    Builder.Append(",")
                End If
            Next
            Builder.Append(vbCrLf)
        Next
        Dim Exporter As System.IO.StreamWriter
        Try
            ' False makes the writer overwrite an existing file, and the text is encoded as
            ' Shift_JIS.
            Exporter = New System.IO.StreamWriter(DataTarget, False, System.Text.Encoding.GetEncoding("shift-jis"))
            Exporter.Write(Builder.ToString)
            Exporter.Flush()
            Exporter.Close()
        Catch ex As Exception
            ' Write errors are passed on to the caller.
            Throw ex
        Finally
            Exporter = Nothing
        End Try
    End Sub

End Module
