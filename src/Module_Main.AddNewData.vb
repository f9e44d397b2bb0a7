' Turns one record of parsed text fields into a new row of MainTableName by issuing a
' parameterised INSERT. For each column in the module's schema table, it finds the field entry
' with the same name in DBField/fieldData and converts that text to a type chosen from the
' column's ProviderType and dbFileTypeFlag. It then appends the column name and a "?" placeholder
' to the INSERT, and the value to a positional parameter list. It opens an OleDb or ODBC
' connection according to dbFileTypeFlag and runs the INSERT. When subTableFlag is -1, it also
' reads back the largest link value into mainLinkVal for the related sub-table rows. Per-field
' conversion failures do not stop the insert; they only change the returned code to -103 after the
' row has been written.
Imports System.io
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.sql
Imports system.data
Imports System.DirectoryServices
Imports System.Reflection
Imports System.Collections.Generic
Partial Module Module_Main
    ''******************************************************************************
    ''*  名称    : addNewData
    ''*  機能    : 読込んだフィールドデータを新規レコードとしてテーブルに追加する
    ''*  返り    : 0:正常, -103:データ変換エラー有, -104:処理中の例外, -105:追加項目なし,
    ''*            -108:リンク項目のMAX値読込失敗, -200:Cut255設定時, -202:追加処理失敗
    ''*
    ''*  機能説明: フィールドの型に合わせてデータを変換し、INSERT文を作成して実行する
    ''******************************************************************************
    Public Function addNewData() As Short

        ' Set by any failing per-column conversion; the loop keeps going and the INSERT still
        ' runs, so the flag only selects the -103 result at the end.
        Dim completeJobFlag As Boolean
        Dim queryStr As String
        ' secondQueryStr collects the "?" placeholders and thirdQueryStr the column names; both
        ' grow in step, so the Nth name always lines up with the Nth placeholder.
        Dim secondQueryStr As String
        Dim thirdQueryStr As String
        Dim linkWhereStr As String = Nothing
        ' Holds parameter values in the same order the placeholders are appended, because OleDb
        ' and ODBC bind "?" parameters by position, not by name.
        Dim paramValues As New List(Of Object)

        Dim DBFieldName As String
        Dim DBFieldtypeFlag As Short

        Try
            completeJobFlag = False
            queryStr = ""
            secondQueryStr = ""
            thirdQueryStr = ""

            Dim tblRow As DataRow
            Dim recCount As Integer
            ' Each schema row describes one destination column; ProviderType is an OleDbType code
            ' (or a driver-specific number) that decides both the text conversion and how the
            ' column name is quoted.
            For Each tblRow In schema.Rows
                DBFieldName = tblRow("ColumnName")
                DBFieldtypeFlag = tblRow("ProviderType")
                ' The loop variable is reassigned to a fresh row of tbl, while the enumeration of
                ' schema.Rows continues. Each column therefore gets its own new DataRow that holds
                ' only that column's value, plus the attachment fields below.
                tblRow = tbl.NewRow()

                ''---------------------------------------------------------------------
                '' 処理：サブテーブル連携時は、リンク番号を加算
                ''---------------------------------------------------------------------
                If subTableFlag = -1 And intAutoNumFlag = 0 Then
                    ' Names are compared after trimming both sides, so padded names in the
                    ' configuration still match the link column.
                    If DBFieldName.Trim = subLinkName.ToString.Trim Then    ' The sub-table name

                        ' Each matching column advances the shared link counter before the row is
                        ' built. For example, lngLinkNumMax 41 becomes 42 and the text "WHERE
                        ' LinkNo = 42" is produced when the column is named LinkNo.
                        lngLinkNumMax = lngLinkNumMax + 1
                        linkWhereStr = "WHERE " & DBFieldName.Trim & " = " & lngLinkNumMax

                    End If
                End If

                ''---------------------------------------------------------------------
                '' 処理：DBのフィールド数分、該当のデータを取得
                ''---------------------------------------------------------------------
                For i As Integer = 1 To fieldNum
                    ' If a fieldData entry is empty, the column gets no value and stays DBNull, so
                    ' it is left out of the INSERT. If several DBField entries share the name, the
                    ' last non-empty one wins. A Nothing entry throws on .Length and ends in the
                    ' -104 path.
                    If DBField(i).name = DBFieldName And fieldData(i).Length > 0 Then   '' DBのフィールド名と設定フィールド名称が
                        '同じ、かつ、フィールドデータが空でない場合
                        '' (フィールド名称は大文字／小文字を区別する)
                        Select Case DBFieldtypeFlag
                            ''---------------------------------------------------------------------
                            '' 処理：VarChar型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.VarChar

                                '' 設定データの先頭に改行文字があれば、その改行を削除して設定する
                                Try
                                    ' Strips a leading line feed, or a two-character lead-in such
                                    ' as CR LF. For example, vbCrLf & "ABC" has the Lf at index 1,
                                    ' so Substring(2) gives "ABC". A line feed found later in the
                                    ' text leaves the value untouched.
                                    If fieldData(i).IndexOf(ControlChars.Lf) = 0 Then 'IF Chr(10) is first character, trim it
                                        tblRow(DBFieldName) = fieldData(i).Substring(1).ToString
                                    ElseIf fieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                        tblRow(DBFieldName) = fieldData(i).Substring(2).ToString
                                    Else
                                        tblRow(DBFieldName) = fieldData(i).ToString
                                    End If
                                    ' recCount is incremented on each successful assignment; the
                                    ' return code is decided by completeJobFlag, not by this
                                    ' counter.
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try

                            ''---------------------------------------------------------------------
                            '' 処理：VarWChar型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.VarWChar
                                Try
                                    ' Same leading line-feed handling as the VarChar case, applied
                                    ' to wide-character variable-length columns.
                                    If fieldData(i).IndexOf(ControlChars.Lf) = 0 Then 'IF Chr(10) is first character, trim it
                                        tblRow(DBFieldName) = fieldData(i).Substring(1).ToString
                                    ElseIf fieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                        tblRow(DBFieldName) = fieldData(i).Substring(2).ToString
                                    Else
                                        tblRow(DBFieldName) = fieldData(i).ToString
                                    End If
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try

                            ''---------------------------------------------------------------------
                            '' 処理：LongVarChar型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.LongVarChar
                                Try
                                    ' Same line-feed trimming for long ANSI text columns; a value
                                    ' like Lf & "memo" is stored as "memo".
                                    If fieldData(i).IndexOf(ControlChars.Lf) = 0 Then 'IF Chr(10) is first character, trim it
                                        tblRow(DBFieldName) = fieldData(i).Substring(1).ToString
                                    ElseIf fieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                        tblRow(DBFieldName) = fieldData(i).Substring(2).ToString
                                    Else
                                        tblRow(DBFieldName) = fieldData(i).ToString
                                    End If
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try

                            ''---------------------------------------------------------------------
                            '' 処理：MEMO型(LongVarWChar)の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.LongVarWChar
                                Try
                                    ' Memo columns get the same trimming, but unlike the other
                                    ' text cases this branch does not add to recCount.
                                    If fieldData(i).IndexOf(ControlChars.Lf) = 0 Then 'IF Chr(10) is first character, trim it
                                        tblRow(DBFieldName) = fieldData(i).Substring(1).ToString
                                    ElseIf fieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                        tblRow(DBFieldName) = fieldData(i).Substring(2).ToString
                                    Else
                                        tblRow(DBFieldName) = fieldData(i).ToString
                                    End If
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try

                            ''---------------------------------------------------------------------
                            '' 処理：BigInt型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.BigInt
                                Try
                                    ' CLng rounds text that has a fraction instead of rejecting
                                    ' it, so "7.6" is stored as 8. Non-numeric text or a value
                                    ' beyond the Long range lands in the Catch.
                                    tblRow(DBFieldName) = CLng(fieldData(i))
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try

                            ''---------------------------------------------------------------------
                            '' 処理：Binary型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.Binary

                            ''---------------------------------------------------------------------
                            '' 処理：Boolean型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.Boolean
                                ' For dbFileTypeFlag 40, boolean columns receive the trimmed text
                                ' itself; other database types go through the yes/no mapping and
                                ' CBool below.
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        If fieldData(i).IndexOf(ControlChars.Lf) = 0 Then 'IF Chr(10) is first character, trim it
                                            tblRow(DBFieldName) = fieldData(i).Substring(1).ToString
                                        ElseIf fieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                            tblRow(DBFieldName) = fieldData(i).Substring(2).ToString
                                        Else
                                            tblRow(DBFieldName) = fieldData(i).ToString
                                        End If
                                        recCount = recCount + 1
                                    Catch ex As Exception
                                        completeJobFlag = True
                                    End Try
                                Else
                                    Try
                                        ' "Yes"/"NO" in any case are written back into the shared
                                        ' fieldData array as "True"/"False". Later readers of
                                        ' fieldData therefore see the rewritten text.
                                        Select Case fieldData(i).ToLower
                                            Case "yes"
                                                fieldData(i) = True
                                            Case "no"
                                                fieldData(i) = False
                                        End Select
                                        ' CBool accepts "True"/"False" and numeric text such as
                                        ' "0" (False) or "5" (True). Anything else, for example
                                        ' "maybe", throws and sets completeJobFlag.
                                        tblRow(DBFieldName) = CBool(fieldData(i))
                                        recCount = recCount + 1
                                    Catch ex As Exception
                                        completeJobFlag = True
                                    End Try
                                End If

                            ''---------------------------------------------------------------------
                            '' 処理：CHAR型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.Char
                                Try
                                    ' Fixed-length Char columns take the text unchanged, with no
                                    ' line-feed trimming.
                                    tblRow(DBFieldName) = fieldData(i)
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try
                            ''---------------------------------------------------------------------
                            '' 処理：Currency型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.Currency
                                ' With dbFileTypeFlag 40, currency text is parsed with CDec; other
                                ' types use getCurrency.
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        tblRow(DBFieldName) = CDec(fieldData(i))
                                        recCount = recCount + 1
                                    Catch ex As Exception
                                        completeJobFlag = True
                                    End Try
                                Else
                                    Try
                                        ' A failure in this branch is swallowed without setting
                                        ' completeJobFlag. The column stays DBNull and is silently
                                        ' omitted, and the result can still be 0.
                                        tblRow(DBFieldName) = getCurrency(fieldData(i))
                                        recCount = recCount + 1
                                    Catch ex As Exception
                                    End Try
                                End If
                            ''---------------------------------------------------------------------
                            '' 処理：(アクセスは、日付型)の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.Date
                                Try
                                    ' CDate parses according to the current culture, so the same
                                    ' text can give different dates or fail on machines with
                                    ' different regional settings.
                                    tblRow(DBFieldName) = CDate(fieldData(i))
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try
                            ''---------------------------------------------------------------------
                            '' 処理：DBTimeStamp型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.DBTimeStamp
                                Try
                                    tblRow(DBFieldName) = CDate(fieldData(i))
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try
                            ''---------------------------------------------------------------------
                            '' 処理：Decimal型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.Decimal
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        ' For dbFileTypeFlag 40, Decimal columns receive a Double;
                                        ' for other types they receive a Decimal.
                                        tblRow(DBFieldName) = CDbl(fieldData(i))
                                        recCount = recCount + 1
                                    Catch ex As Exception
                                        completeJobFlag = True
                                    End Try
                                Else
                                    Try
                                        tblRow(DBFieldName) = CDec(fieldData(i))
                                        recCount = recCount + 1
                                    Catch ex As Exception
                                        completeJobFlag = True
                                    End Try
                                End If
                            ''---------------------------------------------------------------------
                            '' 処理：(アクセスは、Number(Double))の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.Double
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        tblRow(DBFieldName) = CDate(fieldData(i))
                                        recCount = recCount + 1
                                    Catch ex As Exception
                                        completeJobFlag = True
                                    End Try
                                Else
                                    Try
                                        tblRow(DBFieldName) = CDbl(fieldData(i))
                                        recCount = recCount + 1
                                    Catch ex As Exception
                                        completeJobFlag = True
                                    End Try
                                End If
                            ''---------------------------------------------------------------------
                            '' 処理：GUID型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.Guid
                                Try
                                    ' GUID columns are passed as their text form; no parsing into
                                    ' a Guid happens here.
                                    tblRow(DBFieldName) = fieldData(i).ToString
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try

                            ''---------------------------------------------------------------------
                            '' 処理：Integer型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.Integer
                                Try
                                    ' CInt fails for text outside the Integer range, e.g.
                                    ' "3000000000", which sets completeJobFlag and leaves the
                                    ' column DBNull.
                                    tblRow(DBFieldName) = CInt(fieldData(i))
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try
                            ''---------------------------------------------------------------------
                            '' 処理：LongVarBinary型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.LongVarBinary

                            ''---------------------------------------------------------------------
                            '' 処理：Numeric型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.Numeric
                                Try
                                    ' Numeric columns use Decimal conversion, which keeps exact
                                    ' digits instead of rounding through a Double.
                                    tblRow(DBFieldName) = CDec(fieldData(i))
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try
                            ''---------------------------------------------------------------------
                            '' 処理：Single型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.Single
                                Try
                                    ' Single keeps only about seven significant digits, so long
                                    ' numeric text is rounded on conversion.
                                    tblRow(DBFieldName) = CSng(fieldData(i))
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try

                            ''---------------------------------------------------------------------
                            '' 処理：SmallInt型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.SmallInt
                                Try
                                    ' CShort accepts -32768 to 32767; "40000" overflows and the
                                    ' column is omitted.
                                    tblRow(DBFieldName) = CShort(fieldData(i))
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try
                            ''---------------------------------------------------------------------
                            '' 処理：UnsignedTinyInt型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.UnsignedTinyInt
                                Try
                                    ' CByte accepts 0 to 255; "-1" or "256" fails and sets
                                    ' completeJobFlag.
                                    tblRow(DBFieldName) = CByte(fieldData(i))
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try
                            ''---------------------------------------------------------------------
                            '' 処理：VarBinary型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.VarBinary

                            ''---------------------------------------------------------------------
                            '' 処理：Variant型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.Variant
                                ' Both branches here do the same line-feed trimming, so Variant
                                ' columns are stored as trimmed text whatever dbFileTypeFlag is.
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        If fieldData(i).IndexOf(ControlChars.Lf) = 0 Then 'IF Chr(10) is first character, trim it
                                            tblRow(DBFieldName) = fieldData(i).Substring(1).ToString
                                        ElseIf fieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                            tblRow(DBFieldName) = fieldData(i).Substring(2).ToString
                                        Else
                                            tblRow(DBFieldName) = fieldData(i).ToString
                                        End If
                                        recCount = recCount + 1
                                    Catch ex As Exception
                                        completeJobFlag = True
                                    End Try
                                Else
                                    Try
                                        If fieldData(i).IndexOf(ControlChars.Lf) = 0 Then 'IF Chr(10) is first character, trim it
                                            tblRow(DBFieldName) = fieldData(i).Substring(1).ToString
                                        ElseIf fieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                            tblRow(DBFieldName) = fieldData(i).Substring(2).ToString
                                        Else
                                            tblRow(DBFieldName) = fieldData(i).ToString
                                        End If
                                        recCount = recCount + 1
                                    Catch ex As Exception
                                        completeJobFlag = True
                                    End Try
                                End If

                            ''---------------------------------------------------------------------
                            '' 処理：WChar型の場合
                            ''---------------------------------------------------------------------
                            Case OleDb.OleDbType.WChar
                                Try
                                    ' Fixed-length wide-character columns take the raw text, like
                                    ' the Char case, without trimming.
                                    tblRow(DBFieldName) = fieldData(i)
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try

                            ' Provider type 230 takes the text unchanged, without the line-feed
                            ' trimming used for the other text types.
                            Case 230
                                Try
                                    tblRow(DBFieldName) = fieldData(i).ToString
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try

                            ' 22 and 18 are ODBC VarChar and Text, as MariaDB's and the ANSI MySQL
                            ' drivers give text columns.
                            Case OleDb.OleDbType.IUnknown, 22, 18
                                ' These three codes share the standard line-feed trimming, so text
                                ' from those drivers is stored like VarChar data.
                                Try
                                    If fieldData(i).IndexOf(ControlChars.Lf) = 0 Then 'IF Chr(10) is first character, trim it
                                        tblRow(DBFieldName) = fieldData(i).Substring(1).ToString
                                    ElseIf fieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                        tblRow(DBFieldName) = fieldData(i).Substring(2).ToString
                                    Else
                                        tblRow(DBFieldName) = fieldData(i).ToString
                                    End If
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try

                            Case 1
                                Try
                                    ' Provider type 1 is filled with a Long conversion, with the
                                    ' same rounding and range rules as the BigInt case.
                                    tblRow(DBFieldName) = CLng(fieldData(i))
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try

                            Case OleDb.OleDbType.BSTR
                                Try
                                    ' BSTR-typed columns receive a Double conversion here, so only
                                    ' numeric text succeeds for them.
                                    tblRow(DBFieldName) = CDbl(fieldData(i))
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try

                            Case OleDb.OleDbType.Error
                                Try
                                    ' Columns reported as type Error receive an Integer
                                    ' conversion; non-numeric text sets completeJobFlag.
                                    tblRow(DBFieldName) = CInt(fieldData(i))
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try

                            Case 23
                                Try
                                    ' Codes 23 and 24 both get a culture-dependent CDate
                                    ' conversion, like the Date and DBTimeStamp cases.
                                    tblRow(DBFieldName) = CDate(fieldData(i))
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try

                            Case 24
                                Try
                                    tblRow(DBFieldName) = CDate(fieldData(i))
                                    recCount = recCount + 1
                                Catch ex As Exception
                                    completeJobFlag = True
                                End Try
                        End Select
                    End If
                Next

                '
                '#######################################################################
                ''                  画像情報格納アドレス追加処理
                '''                2009/12/15 
                '########################################################################
                If Not String.IsNullOrEmpty(strAttachFolder) = True Then

                    ' Runs for every column's row when an attachment folder is set. Each of the
                    ' five configured attachment fields receives the matching AttachFilePath
                    ' entry. A Nothing entry compares equal to "" in VB, so it is stored as an
                    ' empty string rather than DBNull.
                    Try
                        If AttachFilePath(0) = "" Then
                            ' Any failure, such as a missing attachment column or fewer than five
                            ' paths, is swallowed. The assignments after the failing one are
                            ' skipped, and the row continues without them.
                            tblRow(strAttachField1) = ""
                        Else
                            tblRow(strAttachField1) = AttachFilePath(0)
                        End If
                        If AttachFilePath(1) = "" Then
                            tblRow(strAttachField2) = ""
                        Else
                            tblRow(strAttachField2) = AttachFilePath(1)
                        End If

                        If AttachFilePath(2) = "" Then
                            tblRow(strAttachField3) = ""
                        Else
                            tblRow(strAttachField3) = AttachFilePath(2)
                        End If

                        If AttachFilePath(3) = "" Then
                            tblRow(strAttachField4) = ""
                        Else
                            tblRow(strAttachField4) = AttachFilePath(3)
                        End If

                        If AttachFilePath(4) = "" Then
                            tblRow(strAttachField5) = ""
                        Else
                            tblRow(strAttachField5) = AttachFilePath(4)
                        End If
                    Catch ex As Exception

                    End Try
                End If

                ' The row is added to the module's tbl, so tbl gains one row per schema column on
                ' every call.
                tbl.Rows.Add(tblRow)
                ' Only columns that ended up with a value reach the INSERT. Columns with no
                ' matching field, empty data, a failed conversion or a binary type stay DBNull and
                ' are skipped here.
                If IsDBNull(tblRow(DBFieldName)) = False Then
                    recCount = recCount + 1
                Else
                    Continue For
                End If
                ' Chooses whether the column name goes in bare or in square brackets. The
                ' placeholder is always a plain "?".
                Select Case DBFieldtypeFlag
                    '文字列の場合の列名指定
                    Case OleDb.OleDbType.VarChar, OleDb.OleDbType.LongVarChar,
                        OleDb.OleDbType.VarWChar, OleDb.OleDbType.LongVarWChar

                        'sqlServer 2005, sql express
                        If (dbFileTypeFlag = 30) Then
                            If thirdQueryStr = "" Then
                                thirdQueryStr = DBFieldName
                                secondQueryStr = "?"
                            Else
                                thirdQueryStr = thirdQueryStr & "," & DBFieldName
                                secondQueryStr = secondQueryStr & ",?"
                            End If
                        Else
                            If thirdQueryStr = "" Then
                                ' Other database types bracket the name, so a text column named
                                ' "Item No" becomes "[Item No]" and still parses as one
                                ' identifier.
                                thirdQueryStr = "[" & DBFieldName & "]"
                                secondQueryStr = "?"
                            Else
                                thirdQueryStr = thirdQueryStr & ",[" & DBFieldName & "]"
                                secondQueryStr = secondQueryStr & ",?"
                            End If
                        End If

                    'sqlServerでは型によって括り方が異なる
                    Case OleDb.OleDbType.Date, OleDb.OleDbType.DBTimeStamp
                        ' Date and timestamp columns follow the same rule as text columns: bare
                        ' names for flag 30 and bracketed names otherwise.
                        If (dbFileTypeFlag = 30) Then
                            If thirdQueryStr = "" Then
                                thirdQueryStr = DBFieldName
                                secondQueryStr = "?"
                            Else
                                thirdQueryStr = thirdQueryStr & "," & DBFieldName
                                secondQueryStr = secondQueryStr & ",?"
                            End If
                        Else
                            If thirdQueryStr = "" Then
                                thirdQueryStr = "[" & DBFieldName & "]"
                                secondQueryStr = "?"
                            Else
                                thirdQueryStr = thirdQueryStr & ",[" & DBFieldName & "]"
                                secondQueryStr = secondQueryStr & ",?"
                            End If
                        End If

                    Case OleDb.OleDbType.Variant
                        ' For Variant columns, flags 40 and 30 get bare names, and all other types
                        ' get brackets.
                        If (dbFileTypeFlag = 40 Or dbFileTypeFlag = 30) Then
                            If thirdQueryStr = "" Then
                                thirdQueryStr = DBFieldName
                                secondQueryStr = "?"
                            Else
                                thirdQueryStr = thirdQueryStr & "," & DBFieldName
                                secondQueryStr = secondQueryStr & ",?"
                            End If
                        Else
                            If thirdQueryStr = "" Then
                                thirdQueryStr = "[" & DBFieldName & "]"
                                secondQueryStr = "?"
                            Else
                                thirdQueryStr = thirdQueryStr & ",[" & DBFieldName & "]"
                                secondQueryStr = secondQueryStr & ",?"
                            End If
                        End If
                    Case OleDb.OleDbType.Double, OleDb.OleDbType.IUnknown
                        ' Double and IUnknown columns are always listed by bare name, whatever
                        ' dbFileTypeFlag is. A name containing spaces would not be bracketed for
                        ' them.
                        If thirdQueryStr = "" Then
                            thirdQueryStr = DBFieldName
                            secondQueryStr = "?"
                        Else
                            thirdQueryStr = thirdQueryStr & "," & DBFieldName
                            secondQueryStr = secondQueryStr & ",?"
                        End If

                    Case Else
                        ' All remaining types use bare names for flags 40 and 30, and brackets
                        ' otherwise. For example, Qty and Price under flag 0 give "[Qty],[Price]".
                        If (dbFileTypeFlag = 40 Or dbFileTypeFlag = 30) Then
                            If thirdQueryStr = "" Then
                                thirdQueryStr = DBFieldName
                                secondQueryStr = "?"
                            Else
                                thirdQueryStr = thirdQueryStr & "," & DBFieldName
                                secondQueryStr = secondQueryStr & ",?"
                            End If
                        Else
                            If thirdQueryStr = "" Then
                                thirdQueryStr = "[" & DBFieldName & "]"
                                secondQueryStr = "?"
                            Else
                                thirdQueryStr = thirdQueryStr & ",[" & DBFieldName & "]"
                                secondQueryStr = secondQueryStr & ",?"
                            End If
                        End If

                End Select
                ' The value is appended right after its name and placeholder, which keeps the
                ' positional binding aligned. Columns skipped by Continue For add neither a name
                ' nor a value.
                paramValues.Add(tblRow(DBFieldName))
            Next

            ''---------------------------------------------------------------------
            '' 処理：新規データー追加用のSQL文作成
            ''---------------------------------------------------------------------

            If thirdQueryStr.Length > 0 And secondQueryStr.Length > 0 Then
                ' Produces, for example, "INSERT INTO Orders ([Name],[Qty]) VALUES (?,?)" with two
                ' entries in paramValues. The table name is inserted as is, without brackets.
                queryStr = "INSERT INTO " & MainTableName & " (" & thirdQueryStr & ")" & " VALUES (" & secondQueryStr & ")"


                ''---------------------------------------------------------------------
                'データベース毎の処理
                ''---------------------------------------------------------------------
                Select Case dbFileTypeFlag
                    ' Only the listed dbFileTypeFlag values run an INSERT. Any other value runs
                    ' none of these cases and leaves the function's result at its default 0.
                    Case 0, 1, 20, 21, 30

                        ' Opening the connection is outside the inner Try, so a connection failure
                        ' goes to the outer Catch and returns -104 after showing messages.
                        Dim conn As New OleDbConnection(setConnectionString)
                        Dim cmd As OleDbCommand
                        conn.Open()
                        cmd = New OleDbCommand(queryStr, conn)
                        For Each paramValue As Object In paramValues
                            ' The "?" name is ignored by OleDb, which binds by position.
                            ' AddWithValue infers each parameter's type from the converted value's
                            ' .NET type.
                            cmd.Parameters.AddWithValue("?", paramValue)
                        Next
                        Try
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            ' A failed INSERT returns -202 before any link lookup, so mainLinkVal
                            ' keeps its previous value.
                            addNewData = -202
                            conn.Close()
                            Exit Function
                        End Try
                        If subTableFlag = -1 Then
                            ' Reads the largest link value now in the main table, which includes
                            ' the row just inserted, so that sub-table rows can refer to it.
                            queryStr = "SELECT MAX(" & Trim(subLinkName) & ") FROM " & MainTableName
                            cmd = New OleDbCommand(queryStr, conn)
                            Try
                                Dim rst As OleDbDataReader = cmd.ExecuteReader
                                Do While rst.Read
                                    ' GetInt32 throws if MAX returns NULL or the column is not a
                                    ' 32-bit integer. That gives -108 even though the INSERT has
                                    ' already succeeded.
                                    mainLinkVal = rst.GetInt32(0)
                                Loop
                                rst.Close()
                            Catch ex As Exception
                                addNewData = -108
                                conn.Close()
                                Exit Function
                            End Try
                        End If
                        conn.Close()
                        ' -103 is returned after the row has been written, so the caller gets a
                        ' partial record in the table along with the conversion-error code.
                        If completeJobFlag Then
                            addNewData = -103
                        Else
                            addNewData = 0
                            Exit Select
                        End If
                        ' Exit Select and Exit Try both leave the function with the code already
                        ' set.
                        Exit Try

                    ' These types run the same OleDb insert and link lookup, with one extra result
                    ' code for the Cut255 setting.
                    Case 10, 11
                        Dim conn As New OleDbConnection(setConnectionString)
                        Dim cmd As OleDbCommand
                        conn.Open()
                        cmd = New OleDbCommand(queryStr, conn)
                        For Each paramValue As Object In paramValues
                            cmd.Parameters.AddWithValue("?", paramValue)
                        Next
                        Try
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            addNewData = -202
                            conn.Close()
                            Exit Function
                        End Try
                        If subTableFlag = -1 Then
                            queryStr = "SELECT MAX(" & Trim(subLinkName) & ") FROM " & MainTableName
                            cmd = New OleDbCommand(queryStr, conn)
                            Try
                                Dim rst As OleDbDataReader = cmd.ExecuteReader
                                Do While rst.Read
                                    mainLinkVal = rst.GetInt32(0)
                                Loop
                                rst.Close()
                            Catch ex As Exception
                                addNewData = -108
                                conn.Close()
                                Exit Function
                            End Try
                        End If
                        conn.Close()
                        If completeJobFlag Then
                            addNewData = -103
                        ElseIf Cut255 = 1 Then
                            ' Returned after a successful insert when Cut255 is 1, which signals
                            ' that condition to the caller.
                            addNewData = -200
                        Else
                            addNewData = 0
                            Exit Select
                        End If
                        Exit Try
                    Case 40, 50

                        ' Types 40 and 50 go through ODBC, where "?" placeholders are also bound
                        ' strictly by position, so the paramValues order matters just as much.
                        Dim conn As New Odbc.OdbcConnection(setConnectionString)
                        Dim cmd As Odbc.OdbcCommand

                        conn.Open()
                        cmd = New Odbc.OdbcCommand(queryStr, conn)
                        For Each paramValue As Object In paramValues
                            cmd.Parameters.AddWithValue("?", paramValue)
                        Next

                        Try
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            addNewData = -202
                            conn.Close()
                            Exit Function
                        End Try
                        If subTableFlag = -1 Then
                            queryStr = "SELECT MAX(" & Trim(subLinkName) & ") FROM " & MainTableName
                            cmd = New Odbc.OdbcCommand(queryStr, conn)
                            Try
                                Dim rst As Odbc.OdbcDataReader = cmd.ExecuteReader
                                Do While rst.Read
                                    ' As in the OleDb paths, a NULL or non-Int32 MAX value raises
                                    ' an error here and the result is -108.
                                    mainLinkVal = rst.GetInt32(0)
                                Loop
                                rst.Close()
                            Catch ex As Exception
                                addNewData = -108
                                conn.Close()
                                Exit Function
                            End Try
                        End If
                        conn.Close()
                        ' Same outcome rule as the first OleDb branch: -103 if any conversion
                        ' failed, otherwise 0.
                        If completeJobFlag Then
                            addNewData = -103
                        Else
                            addNewData = 0
                            Exit Select
                        End If

                End Select
            Else
                ' No column received a value, for example when no DBField names matched the schema
                ' or every field was empty. No statement is sent.
                addNewData = -105
                Exit Try
            End If

        Catch ex As Exception
            ' The full exception text is shown first, followed by a fixed error dialog titled with
            ' _AssemblyName; the caller then receives -104.
            MessageBox.Show(ex.ToString)
            MessageBox.Show("データの追加処理でエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            addNewData = -104
        End Try
    End Function

End Module
