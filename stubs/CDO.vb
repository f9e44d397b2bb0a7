' Stand-in for the COM class CDO.Message (Collaboration Data Objects), which does not exist off
' Windows; CreateObject("CDO.Message") finds it by its ProgId. Only the message's own body part:
' Charset, ContentTransferEncoding and the decoded/encoded content streams (ADODB stand-in
' Streams whose Flush writes back). "quoted-printable" is encoded and decoded; other transfer
' encodings pass the bytes as they are.
Imports System.Runtime.InteropServices

Namespace Global.CDO

    <ComVisible(True), ProgId("CDO.Message")>
    Public Class Message
        Public Property Charset As String = "us-ascii"
        Public Property ContentTransferEncoding As String = "7bit"
        Private _data As Byte() = {}

        Public ReadOnly Property BodyPart As Message
            Get
                Return Me
            End Get
        End Property

        Public Function GetDecodedContentStream() As ADODB.Stream
            Dim s As New ADODB.Stream
            s.Load(_data, Charset)
            s.Flushed = Sub(b) _data = b
            Return s
        End Function

        Public Function GetEncodedContentStream() As ADODB.Stream
            Dim s As New ADODB.Stream
            s.Load(If(IsQP, EncodeQP(_data), _data), Charset)
            s.Flushed = Sub(b) _data = If(IsQP, DecodeQP(b), b)
            Return s
        End Function

        Private ReadOnly Property IsQP As Boolean
            Get
                Return String.Equals(ContentTransferEncoding, "quoted-printable", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        ' RFC 2045 6.7: =XX for bytes outside 33-126 and "=", CRLF kept as a line break, space
        ' and tab encoded at a line end, soft breaks ("=" CRLF) keep lines within 76 characters.
        Private Shared Function EncodeQP(ByVal data As Byte()) As Byte()
            Dim sb As New System.Text.StringBuilder, line As Integer = 0
            For i As Integer = 0 To data.Length - 1
                Dim c As Byte = data(i)
                If c = 13 AndAlso i + 1 < data.Length AndAlso data(i + 1) = 10 Then
                    sb.Append(vbCrLf) : line = 0 : i += 1 : Continue For
                End If
                Dim atEnd As Boolean = i + 1 = data.Length OrElse data(i + 1) = 13
                Dim t As String = If((c >= 33 AndAlso c <= 126 AndAlso c <> 61) OrElse ((c = 32 OrElse c = 9) AndAlso Not atEnd), ChrW(c), "=" & c.ToString("X2"))
                If line + t.Length > 75 Then sb.Append("=" & vbCrLf) : line = 0
                sb.Append(t) : line += t.Length
            Next
            Return System.Text.Encoding.ASCII.GetBytes(sb.ToString())
        End Function

        ' =XX gives the byte, "=" before a line break is a soft break, anything else stays.
        Private Shared Function DecodeQP(ByVal data As Byte()) As Byte()
            Dim o As New List(Of Byte), hex As String = "0123456789ABCDEFabcdef"
            Dim i As Integer = 0
            While i < data.Length
                If data(i) = 61 AndAlso i + 2 < data.Length AndAlso data(i + 1) = 13 AndAlso data(i + 2) = 10 Then
                    i += 3
                ElseIf data(i) = 61 AndAlso i + 1 < data.Length AndAlso data(i + 1) = 10 Then
                    i += 2
                ElseIf data(i) = 61 AndAlso i + 2 < data.Length AndAlso hex.IndexOf(ChrW(data(i + 1))) >= 0 AndAlso hex.IndexOf(ChrW(data(i + 2))) >= 0 Then
                    o.Add(Convert.ToByte(ChrW(data(i + 1)) & ChrW(data(i + 2)), 16)) : i += 3
                Else
                    o.Add(data(i)) : i += 1
                End If
            End While
            Return o.ToArray()
        End Function
    End Class

End Namespace
