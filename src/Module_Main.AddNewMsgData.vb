' Builds and runs one parameterized INSERT that stores a received message in the main table. The
' header text and body are split out of TmpMessage. Each column listed in schema is filled from
' the parsed field values and attachment paths, and the body is added as the last column. For
' every schema column a new DataRow of tbl is typed by its ProviderType code and added to tbl.
' Only columns whose value ends up non-null join the column list and the parameter list, so the
' two stay in step. dbFileTypeFlag picks the bracket style for column names and whether OleDb or
' ODBC runs the statement.
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.Odbc


Partial Module Module_Main


    ''' <summary>
    ''' Returns 0 when it finishes without an uncaught exception, because the function name is only
    ''' assigned in the Catch. That includes the case where dbFileTypeFlag matches neither branch
    ''' and nothing is inserted. Returns -115 after showing the exception text.
    ''' </summary>
    Public Function AddNewMsgData() As Short
        Dim fldx As Integer
        ' Counts values that were converted into rows; it is incremented but never used to decide
        ' anything in this method.
        Dim RowNum As Integer
        Dim fldName As String
        Dim fldType As Short
        Dim blReadError As Boolean

        ' MessageDate ends up holding the header text before the blank line, and MessageContent
        ' holds everything after it.
        Dim MessageContent As String
        Dim MessageDate As String
        ' strSQLStat1 collects the column list and strSQLStat2 the matching "?" placeholders;
        ' strSQLStat becomes the finished INSERT text.
        Dim strSQLStat, strSQLStat1, strSQLStat2 As String
        Dim tmppos As Integer

        Dim nrow As System.Data.DataRow
        Dim row As System.Data.DataRow

        Dim ndx As Integer
        ' Holds the parameter values in the same order their columns are appended to strSQLStat1,
        ' since both OleDb and ODBC bind "?" placeholders by position, not by name.
        Dim paramValues As New System.Collections.Generic.List(Of Object)

      Try
            blReadError = False
            strSQLStat = ""
            strSQLStat1 = ""
            strSQLStat2 = ""

            'get header part
            tmppos = TmpMessage.IndexOf(vbCrLf & vbCrLf)

            ' For multipart bodies the first blank line only ends the outer header. The split
            ' point is moved to the blank line after the next "Content-Type" so the first part's
            ' own header stays with MessageDate.
            If strHeaderType = "multipart/alternative" Or strHeaderType = "multipart/mixed" Then

                ' If no outer blank line was found, tmppos is -1 and this search starts at index
                ' 0.
                ndx = TmpMessage.IndexOf("Content-Type", tmppos + 1)

                ' A "Content-Type" found at index 0 or not found (-1) leaves the outer split point
                ' unchanged.
                If ndx > 0 Then
                    tmppos = TmpMessage.IndexOf(vbCrLf & vbCrLf, ndx)
                End If
            End If

            ' With no blank line at all, the whole message is treated as header text and the body
            ' is empty.
            If tmppos = -1 Then
                MessageDate = TmpMessage
                MessageContent = ""
            Else
                MessageDate = TmpMessage.Substring(0, tmppos)
                ' Skips the 4 characters of CR LF CR LF. Example: "A: b" & vbCrLf & vbCrLf &
                ' "body" gives tmppos 4, MessageDate "A: b" and MessageContent "body".
                MessageContent = TmpMessage.Substring(tmppos + 4)
            End If

            'make strsqlstat1
            For Each row In schema.Rows
                ' Each schema row describes one column of the target table, giving its name and
                ' its numeric provider type code.
                fldName = row.Item("ColumnName")
                fldType = row.Item("ProviderType")

                ' A new DataRow is made for each schema column, and only this one column of it is
                ' read back below. Columns of nrow that are never assigned stay DBNull.
                nrow = tbl.NewRow
                ' DBField and fieldData are read from index 1 to fieldNum, so element 0 is never
                ' used here.
                For fldx = 1 To fieldNum
                    ' Empty values are skipped, so the column stays DBNull and is left out of the
                    ' INSERT. If two DBField entries share the name, the later one overwrites the
                    ' earlier.
                    If DBField(fldx).name = fldName And fieldData(fldx).Length > 0 Then
                        ' Each branch converts the text to the type the code expects. A failed
                        ' conversion is caught, sets blReadError, and leaves the column DBNull, so
                        ' it drops out of the INSERT without stopping the message.
                        Select Case fldType
                            Case 200 '.OleDb.OleDbType.VarChar
                                Try
                                    ' Drops one leading line break from text values. An LF at
                                    ' index 0 removes one character, and an LF at index 1, as
                                    ' after a CR, removes two. Example: vbCrLf & "abc" becomes
                                    ' "abc"; an LF further in is kept.
                                    If fieldData(fldx).IndexOf(Chr(10)) = 0 Then
                                        nrow.Item(fldName) = fieldData(fldx).Substring(1).ToString
                                    ElseIf fieldData(fldx).IndexOf(Chr(10)) = 1 Then
                                        nrow.Item(fldName) = fieldData(fldx).Substring(2).ToString
                                    Else
                                        nrow.Item(fldName) = fieldData(fldx).ToString
                                    End If
                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try
                            Case 202  'VarWChar
                                Try
                                    If fieldData(fldx).IndexOf(Chr(10)) = 0 Then
                                        nrow.Item(fldName) = fieldData(fldx).Substring(1).ToString
                                    ElseIf fieldData(fldx).IndexOf(Chr(10)) = 1 Then
                                        nrow.Item(fldName) = fieldData(fldx).Substring(2).ToString
                                    Else
                                        nrow.Item(fldName) = fieldData(fldx).ToString
                                    End If


                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try

                            Case 201 'LongVarChar
                                Try
                                    If fieldData(fldx).IndexOf(Chr(10)) = 0 Then
                                        nrow.Item(fldName) = fieldData(fldx).Substring(1).ToString
                                    ElseIf fieldData(fldx).IndexOf(Chr(10)) = 1 Then
                                        nrow.Item(fldName) = fieldData(fldx).Substring(2).ToString
                                    Else
                                        nrow.Item(fldName) = fieldData(fldx).ToString
                                    End If


                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try

                            Case 203 'LongVarWChar
                                Try
                                    If fieldData(fldx).IndexOf(Chr(10)) = 0 Then
                                        nrow.Item(fldName) = fieldData(fldx).Substring(1).ToString
                                    ElseIf fieldData(fldx).IndexOf(Chr(10)) = 1 Then
                                        nrow.Item(fldName) = fieldData(fldx).Substring(2).ToString
                                    Else
                                        nrow.Item(fldName) = fieldData(fldx).ToString
                                    End If


                                Catch ex As Exception
                                    blReadError = True
                                End Try

                            ' CLng accepts numeric text such as "42"; text that is not a number
                            ' throws and is caught below.
                            Case 20 '.OleDb.OleDbType.BigInt, 'arguable, could be byte
                                Try
                                    nrow.Item(fldName) = CLng(fieldData(fldx))

                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try
                            ' No branch here and for codes 205 and 204, so such columns always
                            ' stay DBNull and are never inserted.
                            Case 128 '.OleDb.OleDbType.Binary
                            'do nothing: no binary field for MS Access database
                            Case 11 '.OleDb.OleDbType.Boolean
                                ' When dbFileTypeFlag is 40 the value is stored as text with the
                                ' leading line break stripped, not converted to Boolean.
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        If fieldData(fldx).IndexOf(Chr(10)) = 0 Then
                                            nrow.Item(fldName) = fieldData(fldx).Substring(1).ToString
                                        ElseIf fieldData(fldx).IndexOf(Chr(10)) = 1 Then
                                            nrow.Item(fldName) = fieldData(fldx).Substring(2).ToString
                                        Else
                                            nrow.Item(fldName) = fieldData(fldx).ToString
                                        End If


                                        RowNum = RowNum + 1
                                    Catch ex As Exception
                                        blReadError = True
                                    End Try
                                Else
                                    Try
                                        ' "yes" and "no" are matched case-insensitively and
                                        ' written back into fieldData before conversion, so "YES"
                                        ' becomes True. Any other text goes straight to CType and
                                        ' throws if it is not a Boolean form.
                                        Select Case fieldData(fldx).ToLower
                                            Case "yes"
                                                fieldData(fldx) = True
                                            Case "no"
                                                fieldData(fldx) = False
                                        End Select
                                        nrow.Item(fldName) = CType(fieldData(fldx), Boolean)


                                        RowNum = RowNum + 1
                                    Catch ex As Exception
                                        blReadError = True
                                    End Try
                                End If
                            Case 129 '.OleDb.OleDbType.Char
                                Try
                                    nrow.Item(fldName) = fieldData(fldx)


                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try
                            ' With dbFileTypeFlag 40 the text is converted directly to Decimal;
                            ' otherwise getCurrency produces the value.
                            Case 6 '.OleDb.OleDbType.Currency 'arguable
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        nrow.Item(fldName) = CType(fieldData(fldx), Decimal)


                                        RowNum = RowNum + 1
                                    Catch ex As Exception
                                        blReadError = True
                                    End Try
                                Else
                                    Try
                                        ' A failure here is swallowed without setting blReadError,
                                        ' and the column stays DBNull.
                                        nrow.Item(fldName) = getCurrency(fieldData(fldx))

                                        RowNum = RowNum + 1
                                    Catch ex As Exception
                                    End Try
                                End If

                            ' Codes 7 and 135 both take the DateTime conversion; text that cannot
                            ' be read as a date leaves the column DBNull.
                            Case 7, 135 '.OleDb.OleDbType.Date
                                Try
                                    nrow.Item(fldName) = CType(fieldData(fldx), DateTime)


                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try
                            ' The target numeric type depends on dbFileTypeFlag: Double when it is
                            ' 40, Decimal otherwise.
                            Case 14 '.OleDb.OleDbType.Decimal 'arguable, DBF double, but has decimal in the system file
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        nrow.Item(fldName) = CType(fieldData(fldx), Double)


                                        RowNum = RowNum + 1
                                    Catch ex As Exception
                                        blReadError = True
                                    End Try
                                Else
                                    Try
                                        nrow.Item(fldName) = CType(fieldData(fldx), Decimal)


                                        RowNum = RowNum + 1
                                    Catch ex As Exception
                                        blReadError = True
                                    End Try
                                End If
                            ' When dbFileTypeFlag is 40, code 5 is converted to Date; otherwise it
                            ' is converted to Double.
                            Case 5 '.OleDb.OleDbType.Double
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        nrow.Item(fldName) = CType(fieldData(fldx), Date)


                                        RowNum = RowNum + 1
                                    Catch ex As Exception
                                        blReadError = True
                                    End Try
                                Else
                                    Try
                                        nrow.Item(fldName) = CType(fieldData(fldx), Double)


                                        RowNum = RowNum + 1
                                    Catch ex As Exception
                                        blReadError = True
                                    End Try
                                End If

                            ' Stored as plain text with no conversion or line break stripping.
                            Case 72 '.OleDb.OleDbType.Guid 'arguable, could be char, varchar, baniary
                                Try
                                    nrow.Item(fldName) = fieldData(fldx).ToString


                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try
                            ' CType to Integer rounds fractional text and throws on values outside
                            ' the Integer range.
                            Case 3 '.OleDb.OleDbType.Integer
                                Try
                                    nrow.Item(fldName) = CType(fieldData(fldx), Integer)


                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try
                            Case 205 '.OleDb.OleDbType.LongVarBinary
                            'do nothing: no longVarBinary for MS Access database
                            Case 131 '.OleDb.OleDbType.Numeric
                                Try
                                    nrow.Item(fldName) = CType(fieldData(fldx), Decimal)


                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try
                            Case 4 '.OleDb.OleDbType.Single
                                Try
                                    nrow.Item(fldName) = CType(fieldData(fldx), Single)


                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try
                            Case 2 '.OleDb.OleDbType.SmallInt
                                Try
                                    ' Values outside the Short range (-32768 to 32767) throw and
                                    ' leave the column DBNull.
                                    nrow.Item(fldName) = CType(fieldData(fldx), Short)


                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try
                            Case 17 '.OleDb.OleDbType.UnsignedTinyInt
                                Try
                                    ' Only 0 to 255 fit in a Byte; "300" throws and the column is
                                    ' skipped.
                                    nrow.Item(fldName) = CType(fieldData(fldx), Byte)


                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try
                            Case 204 '.OleDb.OleDbType.VarBinary
                            'do nothing, no varbinary for MS Access database
                            Case 12 '.OleDb.OleDbType.Variant
                                ' Both branches strip a leading line break and store text, so
                                ' dbFileTypeFlag does not change the stored value here.
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        If fieldData(fldx).IndexOf(Chr(10)) = 0 Then
                                            nrow.Item(fldName) = fieldData(fldx).Substring(1).ToString
                                        ElseIf fieldData(fldx).IndexOf(Chr(10)) = 1 Then
                                            nrow.Item(fldName) = fieldData(fldx).Substring(2).ToString
                                        Else
                                            nrow.Item(fldName) = fieldData(fldx).ToString
                                        End If


                                        RowNum = RowNum + 1
                                    Catch ex As Exception
                                        blReadError = True
                                    End Try
                                Else
                                    Try
                                        If fieldData(fldx).IndexOf(Chr(10)) = 0 Then
                                            nrow.Item(fldName) = fieldData(fldx).Substring(1).ToString
                                        ElseIf fieldData(fldx).IndexOf(Chr(10)) = 1 Then
                                            nrow.Item(fldName) = fieldData(fldx).Substring(2).ToString
                                        Else
                                            nrow.Item(fldName) = fieldData(fldx).ToString
                                        End If


                                        RowNum = RowNum + 1
                                    Catch ex As Exception
                                        blReadError = True
                                    End Try
                                End If
                            Case 130 '.OleDb.OleDbType.WChar 'no WChar for MS Access Database
                                Try
                                    nrow.Item(fldName) = fieldData(fldx)


                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try
                            ' Stored as text exactly as received, without line break stripping.
                            Case 230 'no variant for MS Access Database
                                Try
                                    nrow.Item(fldName) = fieldData(fldx).ToString


                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try
                            ' Codes 13, 22 and 18 are handled like the other text types, including
                            ' the leading line break strip.
                            Case 13, 22, 18 ' 22, 18: ODBC VarChar, Text
                                Try
                                    If fieldData(fldx).IndexOf(Chr(10)) = 0 Then
                                        nrow.Item(fldName) = fieldData(fldx).Substring(1).ToString
                                    ElseIf fieldData(fldx).IndexOf(Chr(10)) = 1 Then
                                        nrow.Item(fldName) = fieldData(fldx).Substring(2).ToString
                                    Else
                                        nrow.Item(fldName) = fieldData(fldx).ToString
                                    End If


                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try
                            ' Code 1 is converted with CLng like code 20.
                            Case 1
                                Try
                                    nrow.Item(fldName) = CLng(fieldData(fldx))

                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try

                            Case 5 'Date
                                Try
                                    nrow.Item(fldName) = CType(fieldData(fldx), Date)


                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try

                            ' Code 8 is converted to Double.
                            Case 8 'Real, Arguable, could be double
                                Try
                                    nrow.Item(fldName) = CType(fieldData(fldx), Double)


                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try


                            ' Code 10 is converted to a 32-bit Integer.
                            Case 10 'Integer, reverse for Byte, 
                                Try
                                    nrow.Item(fldName) = CType(fieldData(fldx), Integer)
                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try


                            ' Codes 23 and 24 are both converted to Date.
                            Case 23 'Date Time
                                Try
                                    nrow.Item(fldName) = CType(fieldData(fldx), Date)
                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try

                            Case 24
                                Try
                                    nrow.Item(fldName) = CType(fieldData(fldx), Date)
                                    RowNum = RowNum + 1
                                Catch ex As Exception
                                    blReadError = True
                                End Try
                        End Select
                    End If

                Next fldx

                ' The five attachment paths are written into their named columns of every new row.
                ' They reach the INSERT only when the schema loop is on the column with that name,
                ' where they override any value set from fieldData above.
                If Not String.IsNullOrEmpty(strAttachFolder) Then
                    Try
                        ' An empty path is stored as an empty string, which is not DBNull, so an
                        ' attachment column is still inserted with "" when there is no file.
                        If AttachFilePath(0) = "" Then
                            nrow(strAttachField1) = ""
                        Else
                            nrow(strAttachField1) = AttachFilePath(0)
                        End If
                        ' If a column name is missing from tbl or AttachFilePath has fewer than
                        ' five entries, the exception is swallowed. The remaining slots after the
                        ' failing one are not set.
                        If AttachFilePath(1) = "" Then
                            nrow(strAttachField2) = ""
                        Else
                            nrow(strAttachField2) = AttachFilePath(1)
                        End If
                        If AttachFilePath(2) = "" Then
                            nrow(strAttachField3) = ""
                        Else
                            nrow(strAttachField3) = AttachFilePath(2)
                        End If
                        If AttachFilePath(3) = "" Then
                            nrow(strAttachField4) = ""
                        Else
                            nrow(strAttachField4) = AttachFilePath(3)
                        End If
                        If AttachFilePath(4) = "" Then
                            nrow(strAttachField5) = ""
                        Else
                            nrow(strAttachField5) = AttachFilePath(4)
                        End If
                    Catch ex As Exception
                    End Try
                End If

                ' The row is kept in tbl, so tbl gains one row per schema column for each call.
                tbl.Rows.Add(nrow)

                ' Only a non-null value for the current column adds it to the INSERT. Columns with
                ' no data, a failed conversion or an unhandled type code are left out, and the
                ' table's default or null applies.
                If IsDBNull(nrow.Item(fldName)) Then

                Else
                    RowNum = RowNum + 1
                    nrow.Item(fldName) = nrow.Item(fldName)
                    Select Case fldType
                        ' Text column names are written bare when dbFileTypeFlag is 30 and in
                        ' square brackets otherwise. Example: Subject becomes "Subject" or
                        ' "[Subject]", and the placeholder list grows by one "?".
                        Case 200, 201, 202, 203  'adVarChar, adLongVarChar, adVarWChar, adLongVarWChar
                            If dbFileTypeFlag = 30 Then
                                If strSQLStat1 = "" Then
                                    strSQLStat1 = fldName
                                    strSQLStat2 = "?"
                                Else
                                    strSQLStat1 = strSQLStat1 & "," & fldName
                                    strSQLStat2 = strSQLStat2 & ",?"
                                End If
                            Else
                                If strSQLStat1 = "" Then
                                    strSQLStat1 = "[" & fldName & "]"
                                    strSQLStat2 = "?"
                                Else
                                    strSQLStat1 = strSQLStat1 & ",[" & fldName & "]"
                                    strSQLStat2 = strSQLStat2 & ",?"
                                End If
                            End If
                        ' Date columns follow the same rule as text: bare for dbFileTypeFlag 30,
                        ' bracketed otherwise.
                        Case 7, 135
                            If dbFileTypeFlag = 30 Then
                                If strSQLStat1 = "" Then
                                    strSQLStat1 = fldName
                                    strSQLStat2 = "?"
                                Else
                                    strSQLStat1 = strSQLStat1 & "," & fldName
                                    strSQLStat2 = strSQLStat2 & ",?"
                                End If
                            Else
                                If strSQLStat1 = "" Then
                                    strSQLStat1 = "[" & fldName & "]"
                                    strSQLStat2 = "?"
                                Else
                                    strSQLStat1 = strSQLStat1 & ",[" & fldName & "]"
                                    strSQLStat2 = strSQLStat2 & ",?"
                                End If
                            End If
                        ' For this code and for the Case Else branch the bare-name case is
                        ' dbFileTypeFlag 40 instead of 30.
                        Case 12  'adVariant

                            If dbFileTypeFlag = 40 Then
                                If strSQLStat1 = "" Then
                                    strSQLStat1 = fldName
                                    strSQLStat2 = "?"
                                Else
                                    strSQLStat1 = strSQLStat1 & "," & fldName
                                    strSQLStat2 = strSQLStat2 & ",?"
                                End If
                            Else
                                If strSQLStat1 = "" Then
                                    strSQLStat1 = "[" & fldName & "]"
                                    strSQLStat2 = "?"
                                Else
                                    strSQLStat1 = strSQLStat1 & ",[" & fldName & "]"
                                    strSQLStat2 = strSQLStat2 & ",?"
                                End If

                            End If

                        ' Codes 5 and 13 are always written without brackets, whatever
                        ' dbFileTypeFlag is.
                        Case 5, 13
                            If strSQLStat1 = "" Then
                                strSQLStat1 = fldName
                                strSQLStat2 = "?"
                            Else
                                strSQLStat1 = strSQLStat1 & "," & fldName
                                strSQLStat2 = strSQLStat2 & ",?"
                            End If
                        Case Else
                            If dbFileTypeFlag = 40 Then
                                If strSQLStat1 = "" Then
                                    strSQLStat1 = fldName
                                    strSQLStat2 = "?"
                                Else
                                    strSQLStat1 = strSQLStat1 & "," & fldName
                                    strSQLStat2 = strSQLStat2 & ",?"
                                End If
                            Else
                                If strSQLStat1 = "" Then
                                    strSQLStat1 = "[" & fldName & "]"
                                    strSQLStat2 = "?"
                                Else
                                    strSQLStat1 = strSQLStat1 & ",[" & fldName & "]"
                                    strSQLStat2 = strSQLStat2 & ",?"
                                End If

                            End If
                    End Select
                    ' Added right after its column name, which keeps the value list aligned with
                    ' the placeholders.
                    paramValues.Add(nrow.Item(fldName))
                End If
            Next


            'get mesage part
            MessageContent = MessageContent.Replace(vbNullChar, "")
            ' The OleDb flag values always bracket the message column name, so names with spaces
            ' still work.
            If dbFileTypeFlag = 0 Or dbFileTypeFlag = 1 Or dbFileTypeFlag = 10 Or dbFileTypeFlag = 11 _
                    Or dbFileTypeFlag = 20 Or dbFileTypeFlag = 21 Or dbFileTypeFlag = 30 Then
                If strSQLStat1 = "" Then
                    strSQLStat1 = "[" & MessageFldName & "]"
                    strSQLStat2 = "?"
                Else
                    strSQLStat1 = strSQLStat1 & ",[" & MessageFldName & "]"
                    strSQLStat2 = strSQLStat2 & ",?"
                End If
                ' The body goes last, matching its column, which is always the final one in the
                ' list.
                paramValues.Add(MessageContent)

                ' Table and column names are joined into the SQL text; only the values travel as
                ' parameters.
                strSQLStat = "INSERT INTO " & MainTableName & " (" & strSQLStat1 & ") VALUES (" & strSQLStat2 & ")"
                ' The Using block closes the connection even when ExecuteNonQuery throws; the
                ' exception then reaches the outer Catch.
                Using cn As New OleDbConnection(setConnectionString)
                    cn.Open()
                    Dim cms As New OleDbCommand(strSQLStat, cn)
                    For Each paramValue As Object In paramValues
                        ' The name "?" is only a label; values bind in the order they are added.
                        ' That is the same order as the column list.
                        cms.Parameters.AddWithValue("?", paramValue)
                    Next
                    cms.ExecuteNonQuery()
                End Using
            ElseIf dbFileTypeFlag = 40 Or dbFileTypeFlag = 50 Then
                ' ODBC flag values write the message column name without brackets.
                If strSQLStat1 = "" Then
                    strSQLStat1 = MessageFldName
                    strSQLStat2 = "?"
                Else
                    strSQLStat1 = strSQLStat1 & "," & MessageFldName
                    strSQLStat2 = strSQLStat2 & ",?"
                End If
                paramValues.Add(MessageContent)

                ' Same statement shape as the OleDb branch, with bare column names.
                strSQLStat = "INSERT INTO " & MainTableName & " (" & strSQLStat1 & ") VALUES (" & strSQLStat2 & ")"
                Using cn As New OdbcConnection(setConnectionString)
                    cn.Open()
                    Dim cms As New OdbcCommand(strSQLStat, cn)
                    For Each paramValue As Object In paramValues
                        ' Parameters bind positionally to the "?" markers, as in the OleDb branch.
                        cms.Parameters.AddWithValue("?", paramValue)
                    Next
                    cms.ExecuteNonQuery()
                End Using
            End If


        Catch ex As Exception
            ' Any failure not caught by an inner Try, such as opening the connection or running
            ' the INSERT, is shown to the user with its full stack text.
            MessageBox.Show(ex.ToString)
            ' -115 tells the caller the message was not stored, so the caller can tell a failed
            ' insert from the normal 0 result.
            AddNewMsgData = -115

            Exit Function
        End Try
    End Function

End Module
