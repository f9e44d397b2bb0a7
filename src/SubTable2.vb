''' <summary>
''' Turns a block of mail text into rows of a second sub table. Each occurrence of the first
''' subExcelField2 name inside sub2StartPos..sub2EndPos marks a record. The record is split into
''' lines, matched line by line against field names read from a file of name pairs, and inserted
''' through OLE DB or ODBC. getSubFieldName2 must run before getSubExcelFieldName2, because the size
''' and type of each mapped column are looked up in the subDBField2 list that getSubFieldName2
''' builds. For each record, setSubTextData2 fills subfieldData2 and addSubNewData2 then reads that
''' array, so the methods depend on shared module state: subMailText2, subMailNo2, subfieldData2,
''' sub2EndPos and tbl2.
''' </summary>
Module SubTable2
    ''' <summary>
    ''' Walks every occurrence of the first field name in the mail text, parses each one that starts
    ''' a line inside the sub2StartPos..sub2EndPos window, and inserts it as a row, returning the
    ''' codes noted below.
    ''' </summary>
    Public Function setSubTableData2() As Short

        Dim i1, i2, i4 As Integer
        Dim tmp1 As Short
        Dim SubTmpMessage As String = vbCrLf   ' as SubTable1 ends the text
        Dim MailBuf As String = ""
        Dim addResult, addCount As Integer
        Try

            ' The CR LF added here gives the text a final line break, so a record that runs to the
            ' end of the text still ends on a line boundary.
            MailBuf = StripTerminator(TmpMessage) & SubTmpMessage

            'The first data contained in the mail data
            i1 = InStr(i4 + 1, MailBuf, subExcelField2(1).ExcelName, CompareMethod.Binary)
            i4 = i1

            ' i1 holds the next occurrence after i4. Setting it to Len(MailBuf) stands for "not
            ' found yet" and makes the first pass search forward from i4 instead.
            i1 = Len(MailBuf)
            ' Trace with occurrences at 10, 50 and 90 in a 200-character text. Pass one handles
            ' 10, then i4 becomes 50 and i1 becomes 90. Pass two handles 50, then i4 takes i1 = 90
            ' and the next search finds nothing, so i1 is 200. Pass three handles 90, and the
            ' search from 91 gives 0, which ends the loop. Each occurrence is visited once, in
            ' order.
            While i4 > 0

                'It is recognized only by the end position exists to correspond to the start position
                If sub2EndPos > i4 And i4 > sub2StartPos Then

                    ' While sub2EndPos is still the end of the text, the else branch first narrows
                    ' it to the next field of the other table. Once it has been narrowed, segments
                    ' are cut straight to that stored end.
                    If sub2EndPos <> Len(MailBuf) Then
                        ' The name only counts as a record start when the two characters before it
                        ' are CR LF, so the same text appearing mid-line is ignored.
                        If Mid(MailBuf, i4 - 2, 2) = ControlChars.CrLf Then
                            ' The segment runs from the field name up to, but not including,
                            ' sub2EndPos, so it ends where the following section's name begins.
                            Dim subTextData As String = Mid(MailBuf, i4, sub2EndPos - i4)
                            ' setSubTextData2 must run first: addSubNewData2 takes its values from
                            ' the subfieldData2 array that this call fills.
                            setSubTextData2(subTextData)
                            addResult = addSubNewData2()
                            addCount = addCount + 1
                        End If

                    Else

                        ' Searches the names of subExcelField (not subExcelField2) from index 2
                        ' upward. The first one found after i4 becomes the new sub2EndPos. Because
                        ' sub2EndPos is module state, later occurrences and later calls see the
                        ' narrowed end. If no name is found, the end stays at Len(MailBuf).
                        For tmp1 = 2 To subExcelFieldNum
                            i2 = InStr(i4 + 1, MailBuf, subExcelField(tmp1).ExcelName, CompareMethod.Binary)
                            If i2 > 0 Then
                                sub2EndPos = i2
                                Exit For
                            End If
                        Next tmp1
                        If Mid(MailBuf, i4 - 2, 2) = ControlChars.CrLf Then
                            Dim subTmpData As String = Mid(MailBuf, i4, sub2EndPos - i4)
                            setSubTextData2(subTmpData)
                            addResult = addSubNewData2()
                            addCount = addCount + 1
                        End If

                    End If

                End If
                ' i1 = Len(MailBuf) means no later occurrence was known after the previous step,
                ' so search again from i4. Otherwise the occurrence already found in i1 is reused.
                If i1 = Len(MailBuf) Then
                    i4 = InStr(i4 + 1, MailBuf, subExcelField2(1).ExcelName, CompareMethod.Binary)
                Else
                    i4 = i1
                End If

                ' When there is no further occurrence, i1 is reset to the text length so the next
                ' pass uses the search branch above.
                i1 = InStr(i4 + 1, MailBuf, subExcelField2(1).ExcelName, CompareMethod.Binary)
                If i1 = 0 Then
                    i1 = Len(MailBuf)
                End If

            End While

            ' -107 is returned when no segment was taken. Otherwise only the last addSubNewData2
            ' result is returned. An exception anywhere above returns -104.
            If addCount = 0 Then
                setSubTableData2 = -107
            Else
                setSubTableData2 = addResult
            End If
        Catch ex As Exception
            setSubTableData2 = -104
        End Try
    End Function

    ''' <summary>
    ''' Resets the field values, splits the record into numbered lines, then feeds it line by line
    ''' to setSubTextStrE2. The index of the next field to look for is carried between lines, so
    ''' each line can only fill a field at or after the last one filled.
    ''' </summary>
    Public Function setSubTextData2(ByRef tmpData As String) As Short
        Dim tmpI1, tmpI2 As Integer
        Dim tmpStr1 As String
        Dim tmpNo As Integer = 1
        Dim tmpNo2 As Integer = 1

        Dim tmp1, tmp3 As Integer
        Dim tmp4, tmp5 As String


        '----------
        'Initialized field data
        For tmpI1 = tmpNo2 To subfield2Num

            ' Clearing every slot keeps values from the previous record out of the next INSERT,
            ' because addSubNewData2 uses any non-empty slot.
            subfieldData2(tmpI1) = ""
        Next tmpI1
        ' subfieldMemo is shared module state and is blanked for each record.
        subfieldMemo = ""
        'If field data is a memo, handle to change the data
        tmpStr1 = ControlChars.Cr
        ' tmpData is passed ByRef and comes back with a CR appended. The loop below therefore
        ' always finds a final line end, even when the record has no trailing break.
        analysisSubMailStr2(tmpData)

        tmp3 = 1
        tmp1 = 1
        tmpI2 = 1

        ' tmpI1 is used as the end of the current line. tmp4 is the text before it, and the next
        ' line starts two characters later, stepping over a CR LF pair.
        While tmp1 < Len(tmpData)
            tmpI1 = FinedString(tmp1, tmpData, tmpStr1)
            tmp4 = Mid(tmpData, tmp1, tmpI1 - tmp1)
            ' tmp5 is everything from the current line to the end, minus the appended CR.
            ' setSubTextStrE2 uses it when the matched field is the memo field.
            tmp5 = Mid(tmpData, tmp1, Len(tmpData) - tmp1)

            ' tmpNo is passed ByRef down to getSubMailStrE2, which moves it past consumed lines,
            ' so later lookups start further into subMailText2. tmpI2 receives the index of the
            ' field after the one just filled.
            tmpI2 = setSubTextStrE2(tmpNo, tmp4, tmp5, tmpI2)
            tmp1 = tmpI1 + 2
        End While

    End Function

    ''' <summary>
    ''' Splits the text into subMailText2 lines and gives each line a field number in subMailNo2.
    ''' Continuation lines inherit the number of the line above, which lets multi-line values be
    ''' regrouped later.
    ''' </summary>
    Public Function analysisSubMailStr2(ByRef mailStr As String) As Short
        Dim tmpI1, tmpI2, tmpS1 As Integer
        Dim tmpS2 As Short


        ' mailStr is ByRef, so the caller's string also gains this CR. It guarantees at least one
        ' line, so subMailNo2(1) below always exists.
        mailStr = mailStr & ControlChars.Cr


        tmpS1 = 1

        ' First pass only counts CRs, which sizes the arrays. Both are dimensioned 0..count and
        ' used from index 1.
        subMailText2No = 0
        tmpI1 = InStr(tmpS1, mailStr, ControlChars.Cr, CompareMethod.Binary)
        While tmpI1 > 0
            subMailText2No = subMailText2No + 1
            tmpS1 = tmpI1 + 1
            tmpI1 = InStr(tmpS1, mailStr, ControlChars.Cr, CompareMethod.Binary)
        End While

        ReDim subMailText2(subMailText2No)
        ReDim subMailNo2(subMailText2No)


        tmpS1 = 1
        subMailText2No = 0
        tmpI1 = InStr(tmpS1, mailStr, ControlChars.Cr, CompareMethod.Binary)
        While tmpI1 > 0

            subMailText2No = subMailText2No + 1

            ' Trace for "A" CR LF "BB" CR LF "C" CR. The first line is "A". The Lf check moves the
            ' start to 4, and the CR at 6 is bumped to 7, giving "BB" plus its CR. The last line
            ' is "C" plus CR. Only the first line loses its CR.
            tmpI2 = tmpI1 - tmpS1

            subMailText2(subMailText2No) = Mid(mailStr, tmpS1, tmpI2)


            tmpS1 = tmpI1 + 1

            ' Steps over the LF of a CR LF pair so it does not start the next line.
            If Mid(mailStr, tmpS1, 1) = ControlChars.Lf Then
                tmpS1 = tmpS1 + 1
            End If


            tmpI1 = InStr(tmpS1, mailStr, ControlChars.Cr, CompareMethod.Binary)
            If tmpI1 > 0 Then
                ' Adding 1 makes each later line keep its trailing CR, and the next start lands
                ' after the CR. getSubMailStrE2 strips one trailing CR from the values it returns.
                tmpI1 = tmpI1 + 1
            End If
        End While


        ' tmpS2 only moves forward: a line can match a field at or after the last matched one but
        ' never an earlier one, so the field order in the mail must follow the name file.
        tmpS2 = 1
        For tmpI2 = 1 To subMailText2No

            subMailNo2(tmpI2) = serchSubFieldNameE2(subMailText2(tmpI2), tmpS2)
            If subMailNo2(tmpI2) > 0 Then
                tmpS2 = subMailNo2(tmpI2)
            End If
        Next tmpI2

        ' Fill-forward: numbers 0,3,0,0,5,0 become 0,3,3,3,5,5. Lines before the first matched
        ' line stay 0, and unmatched lines join the field above them.
        tmpI2 = subMailNo2(1)
        For tmpI1 = 1 To subMailText2No

            If tmpI2 > 0 And subMailNo2(tmpI1) = 0 Then
                subMailNo2(tmpI1) = tmpI2
            Else
                tmpI2 = subMailNo2(tmpI1)
            End If
        Next tmpI1

    End Function

    ''' <summary>
    ''' Returns the index of the first field, from ExcelCount upward, whose trimmed name appears
    ''' near the start of the line, or 0 when none does. ExcelCount is not changed.
    ''' </summary>
    Public Function serchSubFieldNameE2(ByRef tmpStr As String, ByRef ExcelCount As Short) As Short
        Dim tmpI1 As Integer
        Dim tmpS1 As Short
        Dim tmpI2 As Short

        tmpI2 = 0

        For tmpS1 = ExcelCount To subExcelField2Num

            tmpI1 = InStr(1, tmpStr, Trim(subExcelField2(tmpS1).ExcelName), CompareMethod.Binary)

            ' The position must not exceed the untrimmed name length. For a four-character name, a
            ' hit at position 1 to 4 counts, so up to three leading characters are tolerated.
            If tmpI1 <= Len(subExcelField2(tmpS1).ExcelName) And tmpI1 > 0 Then
                tmpI2 = tmpS1
                Exit For

            End If
        Next tmpS1

        serchSubFieldNameE2 = tmpI2


    End Function

    ''' <summary>
    ''' Fills at most one field per call. It finds the first name-file field, from ExcelCount on,
    ''' whose name starts the line and has a matching database column, stores the value read for it,
    ''' and returns the next field index. When nothing matches, it returns ExcelCount unchanged.
    ''' </summary>
    Public Function setSubTextStrE2(ByRef startNo As Integer, ByRef tmpStr As String, ByRef tmpStr2 As String, ByRef ExcelCount As Integer) As Short
        Dim tmpI1, tmpI2, tmpI3 As Integer
        Dim tmpS1 As Short
        Dim subfieldData1 As String
        ' Only a starting buffer: getSubMailStrE2 replaces it through its ByRef rtnStr argument
        ' before it is stored.
        subfieldData1 = New String(" "c, Len(tmpStr2))

        setSubTextStrE2 = ExcelCount

        For tmpI3 = ExcelCount To subExcelField2Num


            tmpI1 = InStr(1, tmpStr, subExcelField2(tmpI3).ExcelName, CompareMethod.Binary)


            ' Unlike serchSubFieldNameE2, this test uses the untrimmed name and its full length.
            If tmpI1 > 0 And tmpI1 <= subExcelField2(tmpI3).ExcelName.Length Then

                For tmpI2 = 1 To subfield2Num

                    ' Columns are matched by trimmed name. A name-file field with no matching
                    ' column falls through to the next field.
                    If (Trim(subDBField2(tmpI2).name) = Trim(subExcelField2(tmpI3).DBName)) Then

                        tmpS1 = getSubMailStrE2(startNo, subExcelField2(tmpI3).ExcelName, subDBField2(tmpI2).Type, subDBField2(tmpI2).Size, subfieldData1)

                        ' getSubMailStrE2 returns 0 on every path, so the value read is always
                        ' stored.
                        If tmpS1 = 0 Then
                            subfieldData2(tmpI2) = subfieldData1
                        End If

                        ' Returning the next index means the following line starts its search
                        ' after this field, which keeps fields in file order.
                        setSubTextStrE2 = tmpI3 + 1

                        ' For the memo field, the memo gets the whole rest of the record after the
                        ' name, not just the joined lines of this field.
                        If subfieldMemo2No = tmpI3 Then
                            subfieldMemo2 = Mid(tmpStr2, Len(subExcelField2(tmpI3).ExcelName) + 1)
                        End If
                        Exit Function
                    End If
                Next tmpI2

            End If
        Next tmpI3

    End Function

    ''' <summary>
    ''' Returns the concatenated text of the lines numbered tmpI, or an empty string when none match
    ''' or an error occurs.
    ''' </summary>
    Public Function getSubMailNo2(ByRef tmpI As Integer) As String
        Dim tmpI1, tmpI2 As Integer
        Dim tmpStr As String
        Try


            tmpStr = ""


            ' tmpStr is reassigned at each matching start, so the text returned comes from the
            ' last place the outer loop finds the number.
            For tmpI1 = 1 To subMailText2No

                If tmpI = subMailNo2(tmpI1) Then
                    tmpStr = subMailText2(tmpI1)
                    For tmpI2 = tmpI1 + 1 To subMailText2No
                        If subMailNo2(tmpI2) = tmpI Then
                            tmpStr = tmpStr & subMailText2(tmpI2)
                        Else
                            ' Setting tmpI1 to tmpI2 - 1 lets the outer Next resume at the first
                            ' line with another number. Setting tmpI2 to subMailText2No ends the
                            ' inner loop at its Next.
                            tmpI1 = tmpI2 - 1
                            tmpI2 = subMailText2No
                        End If
                    Next tmpI2
                End If
            Next tmpI1

        Catch ex As Exception
            tmpStr = ""
        End Try

        getSubMailNo2 = tmpStr
    End Function
    ''' <summary>
    ''' Looks from line startNo for the first line that begins with tmpStr and returns the text
    ''' after it in rtnStr. Some column types pull in the following lines of the same field, joined
    ''' by LF. startNo is moved on so the next lookup skips consumed lines.
    ''' </summary>
    Public Function getSubMailStrE2(ByRef startNo As Integer, ByRef tmpStr As String, ByRef tmpType As Integer, ByRef tmpSize As Integer, ByRef rtnStr As Object) As Short
        Dim tmpStr1, tmpStr2, tmpStr3 As String

        Dim tmpI1, tmpI2, tmpI3 As Integer
        tmpStr1 = ""
        For tmpI1 = startNo To subMailText2No

            ' Lines are trimmed only when the name has no leading or trailing spaces. A name such
            ' as "Qty:" then matches the line "  Qty: 5", while a padded name must match the
            ' spacing exactly.
            If Len(tmpStr) - Len(Trim(tmpStr)) > 0 Then
                tmpStr2 = subMailText2(tmpI1)
            Else
                tmpStr2 = Trim(subMailText2(tmpI1))
            End If

            ' The length check keeps Substring from reading past a short line.
            If (tmpStr2.Length < tmpStr.Length) Then
                ' This Line's Text is Shorter than Target String
                tmpStr3 = ""
            Else
                Try
                    ' Same Length or Longer than Target String
                    tmpStr3 = tmpStr2.Substring(0, tmpStr.Length)
                Catch ex As Exception
                    tmpStr3 = ""
                End Try
            End If

            ' Only a match at the very start of the line counts here, stricter than the position
            ' test used to number lines.
            If tmpStr3 = tmpStr Then


                tmpI3 = subMailNo2(tmpI1)

                ' The value starts right after the name and may still end in the line's CR, which
                ' is removed at the end.
                tmpStr1 = tmpStr2.Substring(tmpStr.Length, tmpStr2.Length - tmpStr.Length)
                ' Types 203 and 201 always take continuation lines. 202 and 13 take them only when
                ' the size is above 255, and 12 only when dbFileTypeFlag is 40. Other types keep
                ' only the first line.
                If tmpType = 203 Or tmpType = 201 Then

                    For tmpI2 = tmpI1 + 1 To subMailText2No

                        If subMailNo2(tmpI2) = tmpI3 Then
                            tmpStr1 = tmpStr1 & ControlChars.Lf & subMailText2(tmpI2)
                        Else
                            tmpI1 = tmpI2 - 1
                            tmpI2 = subMailText2No
                        End If
                    Next tmpI2

                    ' tmpI1 is moved to the last joined line only when the loop meets a line with
                    ' another number. startNo then points there, not one past it.
                    startNo = tmpI1


                ElseIf tmpType = 202 Then


                    ' With a size of 255 or less, the value keeps only the first line and startNo
                    ' is not moved.
                    If tmpSize > 255 Then
                        For tmpI2 = tmpI1 + 1 To subMailText2No

                            If subMailNo2(tmpI2) = tmpI3 Then
                                tmpStr1 = tmpStr1 & ControlChars.Lf & subMailText2(tmpI2)
                            Else
                                tmpI1 = tmpI2 - 1
                                tmpI2 = subMailText2No
                            End If
                        Next tmpI2

                        startNo = tmpI1
                    End If
                ElseIf tmpType = 12 And dbFileTypeFlag = 40 Then


                    ' Same joining as above, taken for type 12 only when dbFileTypeFlag is 40.
                    For tmpI2 = tmpI1 + 1 To subMailText2No
                        If subMailNo2(tmpI2) = tmpI3 Then

                            tmpStr1 = tmpStr1 & ControlChars.Lf & subMailText2(tmpI2)

                        Else
                            tmpI1 = tmpI2 - 1
                            tmpI2 = subMailText2No
                        End If
                    Next tmpI2

                    startNo = tmpI1
                ElseIf tmpType = 13 Then


                    If tmpSize > 255 Then
                        For tmpI2 = tmpI1 + 1 To subMailText2No
                            If subMailNo2(tmpI2) = tmpI3 Then

                                tmpStr1 = tmpStr1 & ControlChars.Lf & subMailText2(tmpI2)

                            Else
                                tmpI1 = tmpI2 - 1
                                tmpI2 = subMailText2No
                            End If
                        Next tmpI2

                        startNo = tmpI1
                    End If
                Else
                    ' Single-line types move startNo one past the matched line.
                    startNo = tmpI1 + 1
                End If

                Exit For
            End If

        Next tmpI1

        ' RTrim removes spaces only, so one final CR is cut by hand. Example: "Note: a" CR and "b"
        ' CR join to "a" CR LF "b" CR, which is returned as "a" CR LF "b". With no match, rtnStr
        ' is empty.
        If Right$(RTrim(tmpStr1), 1) = ControlChars.Cr Then
            rtnStr = Left$(RTrim(tmpStr1), Len(RTrim(tmpStr1)) - 1)
        Else
            rtnStr = RTrim(tmpStr1)
        End If

        getSubMailStrE2 = 0
    End Function

    ''' <summary>
    ''' Reads the name file as pairs of mail field name and database column name into
    ''' subExcelField2, and looks up each column's size and type. Returns 0 on success or the
    ''' negated error number when the counting pass fails.
    ''' </summary>
    Public Function getSubExcelFieldName2(ByRef tmpFileName As String) As Short
        Dim tmpI1 As Short
        Dim tmpI2 As Short
        Dim buff1, buff2 As String
        buff1 = ""
        buff2 = ""

        getSubExcelFieldName2 = -1
        Err.Clear()
        ' Errors from here to the label jump to the exit block with Err set, which turns them into
        ' a negative return code.
        On Error GoTo getSubExcelFieldName2Exit
        FileOpen(1, Trim(tmpFileName), OpenMode.Input)
        tmpI2 = 0
        ' First pass only counts pairs so the array can be sized. A file with an unpaired last
        ' item fails on the second Input and returns a negative code.
        While Not (EOF(1))


            Input(1, buff1)
            Input(1, buff2)

            tmpI2 = tmpI2 + 1


        End While
        subExcelField2Num = tmpI2
        FileClose(1)

        ' Sized 0..count and filled from index 1, in file order. That order is the order in which
        ' fields are expected in the mail.
        ReDim subExcelField2(subExcelField2Num)

        ' From here on the unstructured handler is off, so an error while reading the file a
        ' second time is raised to the caller instead of becoming a return code.
        On Error GoTo 0

        FileOpen(1, Trim(tmpFileName), OpenMode.Input)

        For tmpI1 = 1 To subExcelField2Num

            Input(1, buff1)
            Input(1, buff2)

            ' Whitespace-only entries are stored as empty strings. Other entries keep their
            ' spaces, which getSubMailStrE2 treats as significant.
            If Trim(buff1) = "" Then
                subExcelField2(tmpI1).ExcelName = ""
            Else
                subExcelField2(tmpI1).ExcelName = buff1
            End If

            If Trim(buff2) = "" Then
                subExcelField2(tmpI1).DBName = ""
            Else
                subExcelField2(tmpI1).DBName = buff2
            End If
            ' Needs subDBField2 filled by getSubFieldName2 beforehand. Otherwise size and type
            ' stay 0.
            getSubDBInfo2(Trim(subExcelField2(tmpI1).DBName), subExcelField2(tmpI1).Size, subExcelField2(tmpI1).Type)

        Next tmpI1
        FileClose(1)

        getSubExcelFieldName2 = 0

getSubExcelFieldName2Exit:
        ' Reached both after success, with Err.Number 0, and from the handler. Only the error path
        ' closes the file and overwrites the 0 result.
        If Err.Number > 0 Then
            getSubExcelFieldName2 = -Err.Number
            FileClose(1)
        End If
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Resets tmpSize and tmpType to 0, then copies them from the database column with the same
    ''' trimmed name. Returns 0 if a column matched, -1 otherwise.
    ''' </summary>
    Public Function getSubDBInfo2(ByRef FieldName As String, ByRef tmpSize As Integer, ByRef tmpType As Integer) As Short
        Dim tmpI1 As Short

        getSubDBInfo2 = -1
        tmpSize = 0
        tmpType = 0

        ' The loop does not stop at a hit, so with duplicate names the last match wins.
        For tmpI1 = 1 To subfield2Num
            If Trim(subDBField2(tmpI1).name) = Trim(FieldName) Then
                tmpSize = subDBField2(tmpI1).Size
                tmpType = subDBField2(tmpI1).Type
                getSubDBInfo2 = 0
            End If
        Next tmpI1

    End Function

    ''' <summary>
    ''' Loads the columns of schema2 into subDBField2 and sizes subfieldData2 to match. With an
    ''' empty table name it returns 0 without touching either array.
    ''' </summary>
    Public Function getSubFieldName2(ByRef tmpServerName As String, ByRef tmpFileName As String, ByRef tmpTableName As String) As Short
        Dim tmpI1 As Integer
        If Len(tmpTableName) = 0 Then
            Exit Function
        End If
        Try

            ' ReDim gives Count + 1 elements. Schema rows are stored from index 1 in row order,
            ' with name, size and type read from the ColumnName, ColumnSize and ProviderType
            ' columns.
            ReDim subDBField2(schema2.Rows.Count)
            ReDim subfieldData2(schema2.Rows.Count)
            subfield2Num = schema2.Rows.Count

            Dim tmpCol As DataRow

            tmpI1 = 1
            ' Any exception while reading the schema is swallowed and the function still returns
            ' 0, leaving the arrays partly filled.
            For Each tmpCol In schema2.Rows
                subDBField2(tmpI1).name = tmpCol("ColumnName")
                subDBField2(tmpI1).Size = tmpCol("ColumnSize")
                subDBField2(tmpI1).Type = tmpCol("ProviderType")
                tmpI1 = tmpI1 + 1
            Next tmpCol

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Builds a parameterized INSERT from the non-empty subfieldData2 values, in schema order, and
    ''' runs it with the link column added. Returns 0 on success, -107 when no value was set, or
    ''' -109 when the insert fails.
    ''' </summary>
    Public Function addSubNewData2() As Short

        Dim tmpI1 As Integer
        Dim isReadOnly As Boolean
        Dim ColName As String
        Dim colType As Short
        Dim sqlFields, sqlValues As String
        Dim sqlInsert As String
        Dim sqlParams As New List(Of Object)
        Dim tmpCol As DataRow
        ' An exception outside the insert block is caught by the outer handler, and the function
        ' then returns 0, the Short default.
        Try

            isReadOnly = False
            sqlInsert = ""
            sqlFields = ""
            sqlValues = ""


            ' The loop variable is reused for a new row below, which does not disturb the
            ' enumeration over schema2.Rows.
            For Each tmpCol In schema2.Rows
                ColName = tmpCol("ColumnName")
                colType = tmpCol("ProviderType")
                ' Each schema column gets its own new tbl2 row, with only that column set, and
                ' every row is added to tbl2. tbl2 grows by one row per column on every call.
                tmpCol = tbl2.NewRow

                'Data of table2

                For tmpI1 = 1 To subfield2Num
                    ' Column names are compared exactly here, without trimming. Empty values are
                    ' skipped, so that column stays DBNull and is left out of the INSERT.
                    If (subDBField2(tmpI1).name = ColName And subfieldData2(tmpI1).Length > 0) Then

                        Select Case colType

                            Case 200

                                Try
                                    ' Drops a leading LF or CR LF left when the value begins on
                                    ' the line after its name. Example: "Note:" CR followed by
                                    ' "abc" CR becomes CR LF "abc", with the LF at index 1, and is
                                    ' stored as "abc".
                                    If subfieldData2(tmpI1).IndexOf(ControlChars.Lf) = 0 Then
                                        tmpCol(ColName) = subfieldData2(tmpI1).Substring(1).ToString()
                                    ElseIf subfieldData2(tmpI1).IndexOf(ControlChars.Lf) = 1 Then
                                        tmpCol(ColName) = subfieldData2(tmpI1).Substring(2).ToString()
                                    Else
                                        tmpCol(ColName) = subfieldData2(tmpI1).ToString()
                                    End If
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 202

                                Try
                                    If subfieldData2(tmpI1).IndexOf(ControlChars.Lf) = 0 Then
                                        tmpCol(ColName) = subfieldData2(tmpI1).Substring(1).ToString()
                                    ElseIf subfieldData2(tmpI1).IndexOf(ControlChars.Lf) = 1 Then
                                        tmpCol(ColName) = subfieldData2(tmpI1).Substring(2).ToString()
                                    Else
                                        tmpCol(ColName) = subfieldData2(tmpI1).ToString()
                                    End If
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try


                            Case 201

                                Try
                                    If subfieldData2(tmpI1).IndexOf(ControlChars.Lf) = 0 Then
                                        tmpCol(ColName) = subfieldData2(tmpI1).Substring(1).ToString()
                                    ElseIf subfieldData2(tmpI1).IndexOf(ControlChars.Lf) = 1 Then
                                        tmpCol(ColName) = subfieldData2(tmpI1).Substring(2).ToString()
                                    Else
                                        tmpCol(ColName) = subfieldData2(tmpI1).ToString()
                                    End If
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 203

                                Try
                                    If subfieldData2(tmpI1).IndexOf(ControlChars.Lf) = 0 Then
                                        tmpCol(ColName) = subfieldData2(tmpI1).Substring(1).ToString()
                                    ElseIf subfieldData2(tmpI1).IndexOf(ControlChars.Lf) = 1 Then
                                        tmpCol(ColName) = subfieldData2(tmpI1).Substring(2).ToString()
                                    Else
                                        tmpCol(ColName) = subfieldData2(tmpI1).ToString()
                                    End If
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            ' When a conversion throws, the column stays DBNull, so the field is
                            ' silently left out of the INSERT.
                            Case 20

                                Try
                                    tmpCol(ColName) = CLng(subfieldData2(tmpI1))
                                Catch ex As Exception
                                    isReadOnly = True

                                End Try

                            ' Types 128, 205 and 204 are never assigned, so such columns never
                            ' appear in the INSERT.
                            Case 128


                            Case 11

                                If dbFileTypeFlag = 40 Then

                                    Try

                                        If subfieldData2(tmpI1).IndexOf(ControlChars.Lf) = 0 Then
                                            tmpCol(ColName) = subfieldData2(tmpI1).Substring(1).ToString()
                                        ElseIf subfieldData2(tmpI1).IndexOf(ControlChars.Lf) = 1 Then
                                            tmpCol(ColName) = subfieldData2(tmpI1).Substring(2).ToString()
                                        Else
                                            tmpCol(ColName) = subfieldData2(tmpI1).ToString()
                                        End If
                                    Catch ex As Exception
                                        isReadOnly = True
                                    End Try


                                Else
                                    Dim TmpStr As String

                                    Try
                                        TmpStr = subfieldData2(tmpI1).ToLower
                                        ' "yes" and "no", in any case, become "True" and "False"
                                        ' before CBool. Other text goes to CBool unchanged.
                                        If TmpStr = "yes" Then
                                            subfieldData2(tmpI1) = True
                                        ElseIf TmpStr = "no" Then
                                            subfieldData2(tmpI1) = False
                                        End If
                                        tmpCol(ColName) = CBool(subfieldData2(tmpI1))
                                    Catch ex As Exception
                                        isReadOnly = True
                                    End Try


                                End If

                            Case 129

                                Try
                                    tmpCol(ColName) = subfieldData2(tmpI1)
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 6

                                If dbFileTypeFlag = 40 Then
                                    Try
                                        tmpCol(ColName) = CDec(subfieldData2(tmpI1))
                                    Catch ex As Exception
                                        isReadOnly = True
                                    End Try

                                Else
                                    Try
                                        ' A failure here leaves the column DBNull, the same as the
                                        ' other failed conversions.
                                        tmpCol(ColName) = getCurrency(subfieldData2(tmpI1))
                                    Catch ex As Exception
                                    End Try
                                End If

                            Case 7

                                Try
                                    tmpCol(ColName) = CDate(subfieldData2(tmpI1))
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 135

                                Try
                                    tmpCol(ColName) = CDate(subfieldData2(tmpI1))
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 14

                                If dbFileTypeFlag = 40 Then

                                    Try
                                        tmpCol(ColName) = CDbl(subfieldData2(tmpI1))
                                    Catch ex As Exception
                                        isReadOnly = True
                                    End Try
                                Else

                                    Try
                                        tmpCol(ColName) = CDec(subfieldData2(tmpI1))
                                    Catch ex As Exception
                                        isReadOnly = True
                                    End Try
                                End If

                            Case 5

                                If dbFileTypeFlag = 40 Then

                                    Try
                                        tmpCol(ColName) = CDate(subfieldData2(tmpI1))
                                    Catch ex As Exception
                                        isReadOnly = True
                                    End Try
                                Else

                                    Try
                                        tmpCol(ColName) = CDbl(subfieldData2(tmpI1))
                                    Catch ex As Exception
                                        isReadOnly = True
                                    End Try
                                End If

                            Case 72

                                Try
                                    tmpCol(ColName) = subfieldData2(tmpI1).ToString()
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 3

                                Try
                                    tmpCol(ColName) = CInt(subfieldData2(tmpI1))
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 205


                            Case 131

                                Try
                                    tmpCol(ColName) = CDec(subfieldData2(tmpI1))
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 4

                                Try
                                    tmpCol(ColName) = CSng(subfieldData2(tmpI1))
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 2

                                Try
                                    tmpCol(ColName) = CShort(subfieldData2(tmpI1))
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 17

                                Try
                                    tmpCol(ColName) = CByte(subfieldData2(tmpI1))
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 204


                            Case 12

                                If dbFileTypeFlag = 40 Then
                                    Try
                                        If subfieldData2(tmpI1).IndexOf(ControlChars.Lf) = 0 Then
                                            tmpCol(ColName) = subfieldData2(tmpI1).Substring(1).ToString()
                                        ElseIf subfieldData2(tmpI1).IndexOf(ControlChars.Lf) = 1 Then
                                            tmpCol(ColName) = subfieldData2(tmpI1).Substring(2).ToString()
                                        Else
                                            tmpCol(ColName) = subfieldData2(tmpI1).ToString()
                                        End If
                                    Catch ex As Exception
                                        isReadOnly = True
                                    End Try
                                Else
                                    Try
                                        If subfieldData2(tmpI1).IndexOf(ControlChars.Lf) = 0 Then
                                            tmpCol(ColName) = subfieldData2(tmpI1).Substring(1).ToString()
                                        ElseIf subfieldData2(tmpI1).IndexOf(ControlChars.Lf) = 1 Then
                                            tmpCol(ColName) = subfieldData2(tmpI1).Substring(2).ToString()
                                        Else
                                            tmpCol(ColName) = subfieldData2(tmpI1).ToString()
                                        End If
                                    Catch ex As Exception
                                        isReadOnly = True
                                    End Try
                                End If

                            Case 130

                                Try
                                    tmpCol(ColName) = subfieldData2(tmpI1)
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 230

                                Try
                                    tmpCol(ColName) = subfieldData2(tmpI1).ToString()
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 13, 22, 18 ' 22, 18: ODBC VarChar, Text

                                Try
                                    If subfieldData2(tmpI1).IndexOf(ControlChars.Lf) = 0 Then
                                        tmpCol(ColName) = subfieldData2(tmpI1).Substring(1).ToString()
                                    ElseIf subfieldData2(tmpI1).IndexOf(ControlChars.Lf) = 1 Then
                                        tmpCol(ColName) = subfieldData2(tmpI1).Substring(2).ToString()
                                    Else
                                        tmpCol(ColName) = subfieldData2(tmpI1).ToString()
                                    End If
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 1

                                Try
                                    tmpCol(ColName) = CLng(subfieldData2(tmpI1))
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 5

                                Try
                                    tmpCol(ColName) = CDate(subfieldData2(tmpI1))
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 8

                                Try
                                    tmpCol(ColName) = CDbl(subfieldData2(tmpI1))
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 10

                                Try
                                    tmpCol(ColName) = CInt(subfieldData2(tmpI1))
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 23

                                Try
                                    tmpCol(ColName) = CDate(subfieldData2(tmpI1))
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try

                            Case 24

                                Try
                                    tmpCol(ColName) = CDate(subfieldData2(tmpI1))
                                Catch ex As Exception
                                    isReadOnly = True
                                End Try


                        End Select

                    End If
                Next tmpI1


                ' The row is added before the check below, so tbl2 also receives rows whose column
                ' stayed DBNull.
                tbl2.Rows.Add(tmpCol)
                'Editing SQL statement

                If IsDBNull(tmpCol(ColName)) Then

                Else
                    ' Values are added in the same iteration that appends the column and its "?",
                    ' which keeps parameter order aligned with the column list.
                    sqlParams.Add(tmpCol(ColName))
                    Select Case colType

                        Case 200, 201, 202, 203

                            ' Flag 30 uses bare column names. Other flags wrap names in square
                            ' brackets.
                            If dbFileTypeFlag = 30 Then
                                If sqlFields = "" Then
                                    sqlFields = ColName
                                    sqlValues = "?"
                                Else
                                    sqlFields = sqlFields & "," & ColName
                                    sqlValues = sqlValues & ",?"
                                End If
                            Else
                                If sqlFields = "" Then
                                    sqlFields = "[" & ColName & "]"
                                    sqlValues = "?"
                                Else
                                    sqlFields = sqlFields & ",[" & ColName & "]"
                                    sqlValues = sqlValues & ",?"
                                End If
                            End If

                        Case 7, 135

                            If dbFileTypeFlag = 30 Then
                                If sqlFields = "" Then
                                    sqlFields = ColName
                                    sqlValues = "?"
                                Else
                                    sqlFields = sqlFields & "," & ColName
                                    sqlValues = sqlValues & ",?"
                                End If
                            Else
                                If sqlFields = "" Then
                                    sqlFields = "[" & ColName & "]"
                                    sqlValues = "?"
                                Else
                                    sqlFields = sqlFields & ",[" & ColName & "]"
                                    sqlValues = sqlValues & ",?"
                                End If
                            End If

                        Case 12

                            If dbFileTypeFlag = 40 Or dbFileTypeFlag = 30 Then

                                If sqlFields = "" Then
                                    sqlFields = ColName
                                    sqlValues = "?"
                                Else
                                    sqlFields = sqlFields & "," & ColName
                                    sqlValues = sqlValues & ",?"
                                End If

                            Else
                                If sqlFields = "" Then
                                    sqlFields = "[" & ColName & "]"
                                    sqlValues = "?"
                                Else
                                    sqlFields = sqlFields & ",[" & ColName & "]"
                                    sqlValues = sqlValues & ",?"
                                End If
                            End If

                        ' Types 5 and 13 always use bare names, whatever the flag.
                        Case 5, 13

                            If sqlFields = "" Then
                                sqlFields = ColName
                                sqlValues = "?"
                            Else
                                sqlFields = sqlFields & "," & ColName
                                sqlValues = sqlValues & ",?"
                            End If
                        Case Else
                            If dbFileTypeFlag = 40 Or dbFileTypeFlag = 30 Then
                                If sqlFields = "" Then
                                    sqlFields = ColName
                                    sqlValues = "?"
                                Else
                                    sqlFields = sqlFields & "," & ColName
                                    sqlValues = sqlValues & ",?"
                                End If
                            Else
                                If sqlFields = "" Then
                                    sqlFields = "[" & ColName & "]"
                                    sqlValues = "?"
                                Else
                                    sqlFields = sqlFields & ",[" & ColName & "]"
                                    sqlValues = sqlValues & ",?"
                                End If
                            End If

                    End Select

                End If

            Next tmpCol

            ' Both lists grow together, so this is true exactly when at least one column got a
            ' value.
            If sqlFields.Length > 0 And sqlValues.Length > 0 Then

                Try
                    ' Flags not listed in either case run no statement, and the function still
                    ' returns 0.
                    Select Case dbFileTypeFlag
                        Case 0, 1, 10, 11, 20, 21, 30

                            ' The link column is bracketed on this path. Its value, subLinkVal, is
                            ' written into the SQL text instead of being passed as a parameter.
                            sqlFields = sqlFields & ",[" & Trim(subTable1LinkName) & "]"
                            sqlValues = sqlValues & "," & subLinkVal

                            sqlInsert = "INSERT INTO " & SubTable2Name & " (" & sqlFields & ") VALUES (" & sqlValues & ")"

                            Dim cn As New OleDb.OleDbConnection(setConnectionString())
                            cn.Open()
                            Dim cmd As New OleDb.OleDbCommand(sqlInsert, cn)
                            ' Both providers bind "?" by position, so the names given here do not
                            ' matter, only the order.
                            For Each sqlParam As Object In sqlParams
                                cmd.Parameters.AddWithValue("?", sqlParam)
                            Next
                            cmd.ExecuteNonQuery()
                            cn.Close()


                        Case 40, 50

                            ' The ODBC path writes the link column name without brackets.
                            sqlFields = sqlFields & "," & Trim(subTable1LinkName)
                            sqlValues = sqlValues & "," & subLinkVal

                            sqlInsert = "INSERT INTO " & SubTable2Name & " (" & sqlFields & ") VALUES (" & sqlValues & ")"

                            Dim cn As New Odbc.OdbcConnection(setConnectionString())
                            cn.Open()
                            Dim cmd As New Odbc.OdbcCommand(sqlInsert, cn)
                            For Each sqlParam As Object In sqlParams
                                cmd.Parameters.AddWithValue("?", sqlParam)
                            Next
                            cmd.ExecuteNonQuery()
                            cn.Close()
                    End Select

                Catch ex As Exception
                    ' Any failure opening, preparing or running the insert returns -109.
                    addSubNewData2 = -109
                    Exit Function

                End Try

                addSubNewData2 = 0

            Else
                ' -107 matches the "nothing taken" code used by setSubTableData2.
                addSubNewData2 = -107
            End If
        Catch ex As Exception

        End Try


    End Function

End Module
