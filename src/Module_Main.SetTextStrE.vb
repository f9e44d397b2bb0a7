' Fills the module's fieldData slots from one label-and-value text line, matching the line's label
' against the DBField definitions. setTextStrEH takes the label as the text before the first colon
' and compares it with DBField names. setTextStrE searches the line for the labels listed in
' ExcelField and maps each one to a DBField through its DBName. Both hand the value extraction to
' getMailStr or getMailStrE, passing the following field's name or an empty string. Depending on
' the field and on PickOutFlag, the stored value then comes from the strHeader variables,
' AddressPickOut, ConvertHeaderDate or the extracted text, and each call stores at most one field
' before returning.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports ADODB
Partial Module Module_Main
	
	'グローバル変数の定義
	'------------------------------------------------------------------------------
	
    '------------------------------------------------------------------
    '--- ピックアウトフラグ

    '----- 20081031 見積書で使用。欄数が違う場合がある。

	'----- 20110322 エクセル項目設定
	
	'自分のアセンブリ名称の格納
	
    Public Function setTextStrEH(ByRef tmpStr As String, ByRef tmpStr2 As String) As Short
        Try
            Dim i As Integer
            Dim rtn As Short
            ' Returns 0 once one field is filled and -1 when no label matches. After an exception
            ' the error box shows and -1 is returned.
            setTextStrEH = 0
            Dim pos As Integer, cnt As Integer
            Dim str1, str2 As String
            Dim DBFieldUBound As Integer
            Dim silentStr As String
            ' silentStr starts as one space per character of tmpStr2 and is given to getMailStr in
            ' every branch below; its content reaches fieldData only after a 0 result.
            silentStr = New [String](" "c, tmpStr2.Length)

            cnt = 0
            ' Walks DBField from index 1, and the first empty name ends the list, so no field
            ' after a gap is examined even when fieldNum is larger.
            For i = 1 To fieldNum
                If String.IsNullOrEmpty(DBField(i).name) Then
                    Exit For
                End If
                ' tmpStr is ByRef, so the caller's string also loses its leading whitespace;
                ' repeating the trim on later passes changes nothing.
                tmpStr = tmpStr.TrimStart()
                pos = tmpStr.IndexOf(":") 'Excelの時は「：」だけど、こっちは「：」にはならない。

                '20140902 座標2Kの場合だけかもしれない

                DBFieldUBound = DBField.Length

                ' pos > 0 requires at least one character before the colon, so ':abc' (pos 0) and
                ' a line with no colon (pos -1) match no field and the function ends with -1.
                If pos > 0 Then
                    If cnt = 0 Then
                        str1 = DBField(i).name.Trim()
                        str2 = tmpStr.Substring(0, pos).TrimEnd()
                        ' A label matches in three spellings: the exact field name, the field name
                        ' with a leading underscore, or the label with hyphens turned into
                        ' underscores. For example, the label 'Reply-To' matches a field named
                        ' 'Reply-To', '_Reply-To' or 'Reply_To'. The match uses the trimmed name,
                        ' but the Select Case below uses the untrimmed one, so a padded name falls
                        ' to Case Else.
                        If str1 = str2 Or str1 = "_" & str2 Or str1 = Replace(str2, "-", "_") Then

                            ' With PickOutFlag 0, the five listed headers are copied raw from the
                            ' strHeader variables without calling getMailStr. Return-Path is not
                            ' listed here, so it is read through Case Else like any other label.
                            If PickOutFlag = 0 Then
                                Select Case DBField(i).name
                                    Case "Subject", "subject", "_subject"
                                        fieldData(i) = strHeaderSubject
                                    Case "From", "from", "_from"
                                        fieldData(i) = strHeaderFrom
                                    Case "To", "to", "_to"
                                        fieldData(i) = strHeaderTo
                                    Case "Reply-To", "reply-to", "_reply-to"
                                        fieldData(i) = strHeaderReplyTo
                                    Case "Date", "date", "_date"
                                        fieldData(i) = strHeaderDate
                                    Case Else
                                        ' DBFieldUBound - 1 is the highest index of DBField, so
                                        ' the last field gets an empty string as the final
                                        ' argument. Every other field gets the following field's
                                        ' name, and reading DBField(i + 1) stays in range only
                                        ' because i is below that index.
                                        If i = (DBFieldUBound - 1) Then
                                            '20140902 なんか、「From:　」の部分のピックアウトができていなくて、
                                            'Fromの後ろ全部が送信者になっている。これはなんだろう？
                                            'DBFieldの下から2行目に
                                            '日付（Date）　送信者（From）　件名（subject）　 宛先（To）　返信先（Reply-To）
                                            'といった形式で定義しているのがある。（例：xxbankとか）。
                                            'ここをピックアウトしないといけない。
                                            '後で再度検討。
                                            rtn = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, silentStr, "")

                                            If rtn = 0 Then
                                                ' Both ASCII spaces and full-width spaces are
                                                ' stripped from the extracted value before it is
                                                ' stored.
                                                fieldData(i) = silentStr.Trim(" "c, "　"c)
                                            End If
                                        Else
                                            rtn = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, silentStr, DBField(i + 1).name)
                                            '次の項目名が表示されているはず。

                                            If rtn = 0 Then
                                                fieldData(i) = silentStr.Trim(" "c, "　"c)
                                            End If
                                        End If
                                End Select
                                '20140902 fieldData(i)に当該項目名の右側の値をセット

                            Else
                                ' With PickOutFlag set, From, To and Reply-To are reduced by
                                ' AddressPickOut, while Return-Path, Date and other labels are
                                ' read with getMailStr. This branch and the one below differ only
                                ' in whether the following field's name is passed.
                                If i = (DBFieldUBound - 1) Then
                                    '20140902 なんか、「From:　」の部分のピックアウトができていなくて、
                                    'Fromの後ろ全部が送信者になっている。これはなんだろう？
                                    'DBFieldの下から2行目に
                                    '日付（Date）　送信者（From）　件名（subject）　 宛先（To）　返信先（Reply-To）
                                    'といった形式で定義しているのがある。（例：xxbankとか）。
                                    'ここをピックアウトしないといけない。
                                    '後で再度検討。
                                    Select Case DBField(i).name
                                        Case "Subject", "subject", "_subject"
                                            fieldData(i) = strHeaderSubject
                                        Case "From", "from", "_from"
                                            fieldData(i) = AddressPickOut(strHeaderFrom)
                                        Case "To", "to", "_to"
                                            fieldData(i) = AddressPickOut(strHeaderTo)
                                        Case "Reply-To", "reply-to", "_reply-to"
                                            fieldData(i) = AddressPickOut(strHeaderReplyTo)
                                        ' Six spellings are listed because the match above lets a
                                        ' 'Return-Path' label reach a field named with either a
                                        ' hyphen or an underscore.
                                        Case "Return-Path", "Return-path", "return-path", "Return_Path", "Return_path", "return_path"

                                            rtn = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, silentStr, "")

                                            If rtn = 0 Then
                                                fieldData(i) = AddressPickOut(silentStr)
                                            End If

                                        Case "Date", "date", "_date"

                                            rtn = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, silentStr, "")

                                            If rtn = 0 Then
                                                'この日付はたぶん使っていない
                                                'setTextStrEの後で定義される。（10.3.2.0）
                                                'その時には一緒に必ず表示している。（10.2.7.4)
                                                fieldData(i) = ConvertHeaderDate(silentStr).ToString()

                                            End If

                                        Case Else
                                            rtn = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, silentStr, "")

                                            If rtn = 0 Then
                                                fieldData(i) = silentStr.Trim(" "c, "　"c)
                                            End If
                                    End Select

                                Else
                                    'フィールドがピックアウトなしの場合
                                    Select Case DBField(i).name
                                        Case "Subject", "subject", "_subject"
                                            fieldData(i) = strHeaderSubject
                                        Case "From", "from", "_from"
                                            fieldData(i) = AddressPickOut(strHeaderFrom)
                                        Case "To", "to", "_to"
                                            fieldData(i) = AddressPickOut(strHeaderTo)
                                        Case "Reply-To", "reply-to", "_reply-to"
                                            fieldData(i) = AddressPickOut(strHeaderReplyTo)
                                        Case "Return-Path", "Return-path", "return-path", "Return_Path", "Return_path", "return_path"

                                            ' A Return-Path value also goes through
                                            ' AddressPickOut, but only when getMailStr returned 0;
                                            ' otherwise the slot keeps its previous content.
                                            rtn = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, silentStr, DBField(i + 1).name)

                                            If rtn = 0 Then
                                                fieldData(i) = AddressPickOut(silentStr)
                                            End If

                                        Case "Date", "date", "_date"

                                            rtn = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, silentStr, DBField(i + 1).name)

                                            If rtn = 0 Then
                                                'この日付はたぶん使っていない
                                                'setTextStrEの後で定義される。（10.3.2.0）
                                                'その時には一緒に必ず表示している。（10.2.7.4)
                                                fieldData(i) = ConvertHeaderDate(silentStr).ToString()

                                            End If

                                        Case Else
                                            rtn = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, silentStr, DBField(i + 1).name)

                                            If rtn = 0 Then
                                                fieldData(i) = silentStr.Trim(" "c, "　"c)
                                            End If
                                    End Select
                                End If

                            End If
                            '抽出したからって、すぐに処理をとめるなんてとんでもない
                            '抽出できても次の項目があるかもしれないのに
                            Exit Function
                        End If
                    ElseIf cnt = 1 Then
                        '20140902 criticalだけど、Subjectはこの上のcntが0の時だけに処理されていて、cnt=1（2行目）の時は
                        'Subjectを取得できない。
                        str1 = DBField(i).name.Trim()
                        str2 = RTrim(VB.Mid(VB.LTrim(tmpStr), 2, pos - 1))
                        ' 2013/07/25 追加
                        If str1 = str2 Or str1 = "_" & str2 Or str1 = Replace(str2, "-", "_") Then
                            If i = (DBFieldUBound - 1) Then
                                rtn = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, silentStr, "")

                                If rtn = 0 Then
                                    fieldData(i) = silentStr.Trim(" "c, "　"c)
                                End If
                            Else
                                rtn = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, silentStr, DBField(i + 1).name)

                                If rtn = 0 Then
                                    fieldData(i) = silentStr.Trim(" "c, "　"c)
                                End If

                            End If

                            Exit Function

                        End If
                    End If

                End If

            Next

            ' Reached when the field list ends or no label matched, so -1 tells the caller that
            ' this line filled no field.
            setTextStrEH = -1
            Exit Function

        Catch ex As Exception
            ' An exception also yields -1, the same value as no match, after the error box has
            ' been shown.
            MessageBox.Show("setTextStrの処理でエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            setTextStrEH = -1
        End Try

    End Function

    ''' <summary>
    ''' Returns the ExcelField index to resume from: i + 1 once a label matched, or ExcelCount
    ''' unchanged when nothing matched. startNo and each matched ExcelName are passed to getMailStrE
    ''' as they stand.
    ''' </summary>
    Public Function setTextStrE(ByRef startNo As Integer, ByRef tmpStr As String, ByRef tmpStr2 As String, ByRef ExcelCount As Integer) As Short
        Try
            Dim i, j As Integer
            Dim silentStr As String
            Dim pos As Integer
            Dim DBFieldUBound As Integer
            Dim rtn As Short

            silentStr = New [String](" "c, tmpStr2.Length)
            ' The default result lets the caller search the same ExcelField range again on its
            ' next line when this line matches nothing.
            setTextStrE = CShort(ExcelCount)
            DBFieldUBound = DBField.Length

            ' Scans ExcelField from ExcelCount up to ExcelFieldNum, so labels before ExcelCount
            ' are never looked for on this line.
            For i = ExcelCount To ExcelFieldNum
                pos = tmpStr.IndexOf(ExcelField(i).ExcelName.ToString())
                ' The label must begin within its own length from the start of the line, which
                ' allows some leading padding. For example, 'From:' (5 characters) found at
                ' position 3 in '   From: a' is accepted, but found at position 5 it is rejected.
                If pos >= 0 And pos < ExcelField(i).ExcelName.Length Then
                    ' Maps the label to a field by comparing trimmed DBName with trimmed DBField
                    ' names. The first empty name ends the search, and an ExcelField with no
                    ' matching field is skipped in favour of the next one.
                    For j = 1 To fieldNum
                        If String.IsNullOrEmpty(DBField(j).name) Then
                            Exit For
                        End If
                        If DBField(j).name.Trim() = ExcelField(i).DBName.Trim() Then
                            ' As in setTextStrEH, the field at the highest index gets an empty
                            ' final argument, and any other field gets the following field's name.
                            If j = (DBFieldUBound - 1) Then
                                rtn = getMailStrE(startNo, ExcelField(i).ExcelName, DBField(j).Type, DBField(j).Size, silentStr, "")

                                If rtn = 0 Then
                                    ' Header labels take the stored strHeader strings even though
                                    ' getMailStrE has already filled silentStr, and they are set
                                    ' only when it returned 0. ExcelName is trimmed at the end
                                    ' only, so a label such as 'Subject :' matches no case and
                                    ' stores the extracted text.
                                    If PickOutFlag = 0 Then
                                        Select Case ExcelField(i).ExcelName.TrimEnd()
                                            Case "Subject:"
                                                fieldData(j) = strHeaderSubject
                                            Case "From:"
                                                fieldData(j) = strHeaderFrom
                                            Case "To:"
                                                fieldData(j) = strHeaderTo
                                            Case "Reply-To:"
                                                fieldData(j) = strHeaderReplyTo
                                            Case Else
                                                fieldData(j) = silentStr.Trim(" "c, "　"c)
                                        End Select
                                    Else
                                        ' Return-Path and Date are special only when PickOutFlag
                                        ' is set; with PickOutFlag 0 they fall into Case Else and
                                        ' store the trimmed extracted text.
                                        Select Case ExcelField(i).ExcelName.TrimEnd()
                                            Case "Subject:"
                                                fieldData(j) = strHeaderSubject
                                            Case "From:"
                                                fieldData(j) = AddressPickOut(strHeaderFrom)
                                            Case "To:"
                                                fieldData(j) = AddressPickOut(strHeaderTo)
                                            Case "Reply-To:"
                                                fieldData(j) = AddressPickOut(strHeaderReplyTo)
                                            Case "Return-Path:"
                                                fieldData(j) = AddressPickOut(silentStr)
                                            Case "Date:"
                                                ' The Date value is stored as the ToString text of
                                                ' ConvertHeaderDate's result, so the stored format
                                                ' follows that result rather than the header text.
                                                fieldData(j) = ConvertHeaderDate(silentStr).ToString()
                                            Case Else
                                                fieldData(j) = silentStr.Trim(" "c, "　"c)
                                        End Select
                                    End If
                                End If
                            Else
                                rtn = getMailStrE(startNo, ExcelField(i).ExcelName, DBField(j).Type, DBField(j).Size, silentStr, DBField(j + 1).name)

                                If rtn = 0 Then
                                    If PickOutFlag = 0 Then
                                        Select Case ExcelField(i).ExcelName.TrimEnd()
                                            Case "Subject:"
                                                fieldData(j) = strHeaderSubject
                                            Case "From:"
                                                fieldData(j) = strHeaderFrom
                                            Case "To:"
                                                fieldData(j) = strHeaderTo
                                            Case "Reply-To:"
                                                fieldData(j) = strHeaderReplyTo
                                            Case Else
                                                fieldData(j) = silentStr.Trim(" "c, "　"c)
                                        End Select
                                    Else
                                        Select Case ExcelField(i).ExcelName.TrimEnd()
                                            Case "Subject:"
                                                fieldData(j) = strHeaderSubject
                                            Case "From:"
                                                fieldData(j) = AddressPickOut(strHeaderFrom)
                                            Case "To:"
                                                fieldData(j) = AddressPickOut(strHeaderTo)
                                            Case "Reply-To:"
                                                fieldData(j) = AddressPickOut(strHeaderReplyTo)
                                            Case "Return-Path:"
                                                fieldData(j) = AddressPickOut(silentStr)
                                            Case "Date:"
                                                fieldData(j) = ConvertHeaderDate(silentStr).ToString()
                                            Case Else
                                                fieldData(j) = silentStr.Trim(" "c, "　"c)
                                        End Select
                                    End If
                                End If
                            End If

                            ' The result moves past this ExcelField as soon as a field matched,
                            ' whether or not getMailStrE returned 0. The caller's next search
                            ' therefore starts with the following label.
                            setTextStrE = CShort(i + 1)
                            ' The memo offset reuses pos, which was found in tmpStr, to index
                            ' tmpStr2, so both strings must hold the label at the same position.
                            If fieldMemoNo = i Then
                                ' The memo is cut from tmpStr2, skipping the label position and length
                                ' plus one character. Label "Note:" and "Note: abc" give Substring(6),
                                ' which is "abc". A label with no value gives an empty memo.
                                fieldMemo = VB.Mid(tmpStr2, pos + ExcelField(i).ExcelName.Length + 2)
                            End If
                            Exit Function
                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            ' After an exception, the result keeps whatever was last assigned to it, normally
            ' ExcelCount or i + 1, so the caller receives no separate error code.
            MessageBox.Show("setTextStrEの処理でエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function
End Module
