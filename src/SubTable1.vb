' Splits an incoming mail text into records and inserts each record as a row of a sub table.
' setSubTableData cuts the text into blocks, each opening with the first mapped label at a line
' start. For each block, setSubTextData clears the field buffers, analysisSubMailStr splits the
' block into tagged lines, and setSubTextStrE with getSubMailStrE reads the values. addSubNewData
' then converts each value by column type and inserts it with the main link value. getSubFieldName
' must fill subDBField before getSubExcelFieldName runs, and all state is shared through
' module-level arrays.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Data
Imports System.Data.OleDb
Imports System.IO

Module SubTable1
    ''' <summary>
    ''' Returns the result of the last block processed, so an earlier failure is overwritten by a
    ''' later success, and a failing block does not stop the loop. It returns -106 when no label
    ''' occurrence sits at a line start, and -104 on any exception.
    ''' </summary>
    Public Function setSubTableData() As Short
        setSubTableData = 0
        Dim i As Integer
        Dim j, DataCnt As Integer
        Dim retParam As Integer
        Dim tmpStr As String
        Dim FromPos As Integer
        tmpStr = ""
        Try
            ' A line break ends the text: the last block stops one character short of the end,
            ' which would be its last character in a body that came trimmed (8bit). SubTable2
            ' reads the same text.
            tmpStr = StripTerminator(TmpMessage) & vbCrLf
            FromPos = 0
            FromPos = InStr(FromPos + 1, tmpStr, subExcelField(1).ExcelName)
            ' i marks where the current block ends: where the next label begins, or the text end.
            ' Example: labels at 10, 50 and 80 in 100 characters give blocks 10-49, 50-79 and
            ' 80-99.
            i = InStr(FromPos + 1, tmpStr, subExcelField(1).ExcelName)
            If i = 0 Then i = Len(tmpStr)
            Do While FromPos > 0
                ' sub2StartPos and sub2EndPos are module-level and are set for every occurrence,
                ' including ones that do not open a block; sub2EndPos is found the same way as i.
                sub2StartPos = FromPos
                sub2EndPos = InStr(sub2StartPos + 1, tmpStr, subExcelField(1).ExcelName)
                If sub2EndPos = 0 Then
                    sub2EndPos = Len(tmpStr)
                End If
                ' Only a label at the start of a line, right after CR LF or at the text start, opens
                ' a block. The same text inside a line is passed over.
                If Mid(vbCrLf & tmpStr, FromPos, 2) = vbCrLf Then
                    Dim tmpParam As String
                    ' When the next label starts a line, the block keeps the CR LF before it, so
                    ' the block ends with a line break.
                    tmpParam = Mid(tmpStr, FromPos, i - FromPos)
                    setSubTextData(tmpParam)
                    retParam = addSubNewData()
                    DataCnt = DataCnt + 1
                    ' setSubTableData2 runs only when subTableFlag2 is set and the insert returned
                    ' 0, and its result then replaces retParam.
                    If subTableFlag2 = True And retParam = 0 Then
                        retParam = setSubTableData2()
                    End If
                End If
                ' When i is the text end no later label exists, so this InStr returns 0 and the
                ' loop ends; otherwise the next occurrence becomes the new start.
                If i = Len(tmpStr) Then
                    FromPos = InStr(FromPos + 1, tmpStr, subExcelField(1).ExcelName)
                Else
                    FromPos = i
                End If
                ' i is the next occurrence anywhere, even inside a line, so such text ends the
                ' current block although the line-start check above will not open a new block
                ' there.
                i = InStr(FromPos + 1, tmpStr, subExcelField(1).ExcelName)
                If i = 0 Then
                    i = Len(tmpStr)
                End If
            Loop
            ' DataCnt counts blocks handed to addSubNewData, whether or not their insert
            ' succeeded.
            If DataCnt = 0 Then
                setSubTableData = -106
                Exit Function
            End If
            setSubTableData = retParam
        Catch ex As System.Exception
            setSubTableData = -104
        End Try

    End Function

    ' 機能 : 取得したデータを項目ごとに分けセットする
    ' 返却 :
    ' 機能説明 : 取得したデータを項目ごとに分けセットする
    ' 備考 :

    '  -0.3      11/02/17    メール内に『=』が含まれている場合に不当な項目セットを回避
    Public Function setSubTextData(ByRef tmpData As String) As Short
        Dim workPos As Integer
        Dim startNo As Integer
        Dim i As Integer
        Dim startPos As Integer
        Dim fieldNo As Integer
        Dim seekStr As String
        Dim MidStr As String
        Dim LeftStr As String
        ' The function always returns 0: this value is never changed, and the Catch only stops
        ' parsing the block.
        setSubTextData = 0
        Try
            ' fieldNo is the 1-based index into subMailText of the line to read next; it travels
            ' ByRef through setSubTextStrE into getSubMailStrE, which moves it past consumed
            ' lines. startPos is the first mapping index still searched; setSubTextStrE returns
            ' the index after the label it read, so labels must appear in mapping-file order, and
            ' a label placed after a later one is not found.
            fieldNo = 1

            ' データセット項目No初期化
            For i = 1 To subfieldNum
                ' Clearing matters because addSubNewData skips empty values: a field missing from
                ' this block is left out of the insert instead of repeating the previous block's
                ' value.
                subfieldData(i) = ""
            Next
            ' 備考No初期化
            subfieldMemo = ""

            seekStr = vbCr
            ' メールのフィールド名を探す
            analysisSubMailStr(tmpData)
            i = 1
            startNo = 1
            startPos = 1
            ' Each pass reads one line. workPos, found by FinedString for the CR, is taken as the
            ' line end. LeftStr is the line itself, and MidStr is the rest of the block from this
            ' line on, without the appended CR. Adding 2 steps over a CR LF pair. The loop stops
            ' once startNo reaches the final appended CR.
            Do While startNo < Len(tmpData)
                workPos = FinedString(startNo, tmpData, seekStr)
                LeftStr = Mid(tmpData, startNo, workPos - startNo)
                MidStr = Mid(tmpData, startNo, Len(tmpData) - startNo)
                startPos = setSubTextStrE(fieldNo, LeftStr, MidStr, startPos)
                startNo = workPos + 2
            Loop
        Catch ex As System.Exception
            ' エラー処理
        End Try
    End Function

    ' 機能 : メールを解析する
    ' 返却 :
    ' 機能説明 :
    ' 備考 :
    '  -0.1      30/01/17    解析部分を分離
    Public Function analysisSubMailStr(ByRef mailStr As String) As Short
        ' Appending a CR ensures that the last line ends with one and that at least one line is
        ' counted, so subMailNo(1) further down always exists. Because the argument is ByRef, the
        ' caller's string changes too.
        mailStr = mailStr & vbCr
        Dim startPos, workPos As Integer
        Dim i As Integer
        Dim tmpLen As Integer
        startPos = 1
        subMailTextNo = 0
        ' The first pass only counts CRs to size subMailText and subMailNo. Both arrays are
        ' 1-based, and index 0 stays unused.
        workPos = InStr(startPos, mailStr, vbCr)
        Do While workPos > 0
            subMailTextNo = subMailTextNo + 1
            startPos = workPos + 1
            workPos = InStr(startPos, mailStr, vbCr)
        Loop
        ReDim subMailText(subMailTextNo)
        ReDim subMailNo(subMailTextNo)
        startPos = 1
        subMailTextNo = 0
        workPos = InStr(startPos, mailStr, vbCr)
        ' Example: "A" CR LF "B" CR LF plus the appended CR gives three lines: "A", then "B" CR,
        ' then a lone CR. After the first line, workPos is moved one past each CR, so every later
        ' line keeps its trailing CR; getSubMailStrE strips it from values.
        Do While workPos > 0
            subMailTextNo = subMailTextNo + 1
            tmpLen = workPos - startPos
            subMailText(subMailTextNo) = Mid(mailStr, startPos, tmpLen)
            startPos = workPos + 1
            ' This test skips an LF only for the first line. For later lines, workPos already sits
            ' one past the CR, so startPos lands after the LF and this test looks at the next
            ' line's first character.
            If Mid(mailStr, startPos, 1) = vbLf Then
                startPos = startPos + 1
            End If
            workPos = InStr(startPos, mailStr, vbCr)
            If workPos > 0 Then
                workPos = workPos + 1
            End If
        Loop
        Dim tmpNo As Short
        ' tmpNo makes each search start at the last label found, so labels are matched in mapping
        ' order. Example: mapping Name, Note, Tel and lines "Name: A", "Note: x", "more", "Tel: 1"
        ' give 1, 2, 0, 3.
        tmpNo = 1
        For i = 1 To subMailTextNo
            subMailNo(i) = serchSubFieldNameE(subMailText(i), tmpNo)
            If subMailNo(i) > 0 Then
                tmpNo = subMailNo(i)
            End If
        Next
        ' Lines without a label inherit the number of the nearest labelled line above them, so the
        ' example becomes 1, 2, 2, 3. Lines before the first labelled line keep 0 and belong to no
        ' field.
        startPos = subMailNo(1)
        For i = 1 To subMailTextNo
            If startPos > 0 And subMailNo(i) = 0 Then
                subMailNo(i) = startPos
            Else
                startPos = subMailNo(i)
            End If
        Next
    End Function
    ''' <summary>
    ''' Returns the first mapping index from ExcelCount on whose trimmed label occurs within the
    ''' first Len(label) characters of the line, or 0 if there is none. Example: label "Tel:"
    ''' (length 4) matches "  Tel: 5" at position 3 but not "Home Tel: 5" at position 6. ExcelCount
    ''' is only read.
    ''' </summary>
    Public Function serchSubFieldNameE(ByRef tmpStr As String, ByRef ExcelCount As Short) As Short
        Dim workPos As Integer
        Dim tmpFieldNo As Short
        serchSubFieldNameE = 0
        For tmpFieldNo = ExcelCount To subExcelFieldNum
            workPos = InStr(1, tmpStr, Trim(subExcelField(tmpFieldNo).ExcelName))
            If workPos <= Len(subExcelField(tmpFieldNo).ExcelName) And workPos > 0 Then
                serchSubFieldNameE = tmpFieldNo
                Exit For
            End If
        Next
    End Function
    ' 機能 : 取得したデータをセットする
    ' 返却 :
    ' 機能説明 :
    ' 備考 :


    '  -0.2      19/07/17    備考欄がNULLになるケースに対応

    Public Function setSubTextStrE(ByRef startNo As Integer, ByRef tmpStr As String, ByRef tmpStr2 As String, ByRef ExcelCount As Integer) As Short
        Dim i, j As Integer
        Dim virtualStr As String
        ' virtualStr is only a buffer; getSubMailStrE replaces it through its ByRef rtnStr
        ' argument.
        virtualStr = New String(CChar(" "), Len(tmpStr2))
        ' Returning ExcelCount unchanged when no label on this line matches makes the caller
        ' search from the same mapping entry on the next line.
        setSubTextStrE = ExcelCount
        For j = ExcelCount To subExcelFieldNum
            Dim workPos As Integer
            ' Here the untrimmed label is searched, and it must begin within its own length from
            ' the line start.
            workPos = InStr(1, tmpStr, subExcelField(j).ExcelName)
            If workPos > 0 And workPos <= (CType(subExcelField(j).ExcelName, String)).Length Then
                For i = 1 To subfieldNum
                    ' The entry's DBName must equal a schema column name, both trimmed. An entry
                    ' with no such column is passed over, and the next entry is tried.
                    If Trim(subDBField(i).name) = Trim(subExcelField(j).DBName) Then
                        ' getSubMailStrE always returns 0, so the field is overwritten, with ""
                        ' when no line from startNo on begins with the label.
                        If getSubMailStrE(startNo, subExcelField(j).ExcelName, subDBField(i).Type, subDBField(i).Size, virtualStr) = 0 Then
                            subfieldData(i) = virtualStr
                        End If
                        ' Returning j + 1 makes the next line search from the following entry, so
                        ' each entry is read at most once per block.
                        setSubTextStrE = j + 1
                        ' subfieldMemo takes everything from here to the block end, not only this
                        ' line: MidStr starts at this line, and Mid skips as many characters as
                        ' the label is long.
                        If subfieldMemoNo = j Then
                            subfieldMemo = Mid(tmpStr2, Len(subExcelField(j).ExcelName) + 1)
                        End If
                        Exit Function
                    End If
                Next
            End If
        Next
    End Function
    ''' <summary>
    ''' Joins, without separators, consecutive lines whose subMailNo equals tmpI. The initial 0
    ''' becomes the string "0" under Option Strict Off, and that stays the result when no line
    ''' carries tmpI.
    ''' </summary>
    Public Function getSubMailNo(ByRef tmpI As Integer) As String
        Dim i, j As Integer
        getSubMailNo = 0
        For i = 1 To subMailTextNo
            If tmpI = subMailNo(i) Then
                getSubMailNo = subMailText(i)
                For j = i + 1 To subMailTextNo
                    If subMailNo(j) = tmpI Then
                        getSubMailNo = getSubMailNo + subMailText(j)
                    Else
                        ' Setting i back to j - 1 and j to the end stops the inner loop at the
                        ' first line with another tag; the outer Next then resumes from that line.
                        i = j - 1
                        j = subMailTextNo
                    End If
                Next
            End If
        Next
    End Function
    Public Function getSubMailStrE(ByRef startNo As Integer, ByRef tmpStr As String, ByRef tmpType As Integer, ByRef tmpSize As Integer, ByRef rtnStr As Object) As Short
        Dim i, j As Integer
        Dim k As Integer
        Dim tmpRecPos As String
        Dim workStr As String
        Dim tmpRec As Integer
        Dim workRec As String
        Dim mailFieldStr As String
        ' With no matching line, tmpRecPos stays "" and rtnStr becomes "".
        tmpRecPos = ""
        '例200文字を超える項目を取得する
        For i = startNo To subMailTextNo
            ' A label with leading or trailing spaces is compared with the raw line; otherwise the
            ' line is trimmed first, so indented lines still match. Trim removes only spaces, so a
            ' trailing CR stays.
            If Len(tmpStr) - Len(Trim(tmpStr)) > 0 Then
                mailFieldStr = subMailText(i)
            Else
                mailFieldStr = Trim(subMailText(i))
            End If
            Try
                ' Substring throws when the line is shorter than the label, and the Catch treats
                ' that as no match.
                workStr = mailFieldStr.Substring(0, tmpStr.Length)
            Catch ex As Exception
                workStr = ""
            End Try
            If workStr = tmpStr Then
                tmpRec = subMailNo(i)
                ' The value is the rest of the line after the label, possibly with a leading space
                ' and, from the second line on, a trailing CR.
                tmpRecPos = mailFieldStr.Substring(tmpStr.Length, mailFieldStr.Length - tmpStr.Length)
                ' -0.1 -S
                If tmpType = 203 Or tmpType = 201 Then
                    For j = i + 1 To subMailTextNo
                        If subMailNo(j) = tmpRec Then
                            tmpRecPos = tmpRecPos & vbLf & subMailText(j)
                        Else
                            i = j - 1
                            j = subMailTextNo
                        End If
                    Next j
                    ' startNo is left on the last line consumed, not the one after it, and it
                    ' flows back into the caller's fieldNo.
                    startNo = i
                ElseIf tmpType = 202 Then
                    If tmpSize > 255 Then
                        For j = i + 1 To subMailTextNo
                            If subMailNo(j) = tmpRec Then
                                tmpRecPos = tmpRecPos & vbLf & subMailText(j)
                            Else
                                i = j - 1
                                j = subMailTextNo
                            End If
                        Next j
                        startNo = i
                    End If
                    ' -0.1 -E
                ElseIf tmpType = 12 And dbFileTypeFlag = 40 Then
                    For j = i + 1 To subMailTextNo
                        If subMailNo(j) = tmpRec Then
                            tmpRecPos = tmpRecPos & vbLf & subMailText(j)
                        Else
                            i = j - 1
                            j = subMailTextNo
                        End If
                    Next j
                    startNo = i
                ElseIf tmpType = 13 Then
                    If tmpSize > 255 Then
                        For j = i + 1 To subMailTextNo
                            If subMailNo(j) = tmpRec Then
                                tmpRecPos = tmpRecPos & vbLf & subMailText(j)
                            Else
                                i = j - 1
                                j = subMailTextNo
                            End If
                        Next j
                        startNo = i
                    End If
                Else
                    ' Other types take only the label line, and startNo moves to the next line.
                    startNo = i + 1
                End If
                Exit For
            End If
        Next
        ' Trailing spaces are removed first, then one trailing CR left over from the line split.
        If Right(RTrim(tmpRecPos), 1) = vbCr Then
            rtnStr = Left(RTrim(tmpRecPos), Len(RTrim(tmpRecPos)) - 1)
        Else
            rtnStr = RTrim(tmpRecPos)
        End If
        ' The result is always 0, so callers cannot tell a missing label from an empty value.
        getSubMailStrE = 0
    End Function

    '返却 : 0:OK 以外:エラー
    ' 機能説明 : Excel側のフィールド名を取得する
    ' 備考 :
    Public Function getSubExcelFieldName(ByRef tmpFileName As String) As Short
        ' Reads the mapping file as a flat list of label and column-name pairs, using Input on
        ' file number 1. The function returns 0 when done, or the negated Err.Number on failure.
        getSubExcelFieldName = -1
        Dim typeStr As String
        Dim tmpName, fieldStr As String
        Dim i As Short
        tmpName = ""
        typeStr = ""
        fieldStr = ""
        ' カウント
        Err.Clear()
        On Error GoTo getSubExcelFieldName_err
        FileOpen(1, Trim(tmpFileName), OpenMode.Input)
        i = 0
        ' The first pass only counts pairs. An odd item count makes the second Input hit end of
        ' file, which jumps to the error handler.
        Do Until EOF(1)
            Input(1, tmpName)
            Input(1, fieldStr)
            i = i + 1
        Loop
        ' フィールド数のセットと配列のカウント調整
        subExcelFieldNum = i

        ' The array is 1-based, and entry 1's label is the one setSubTableData uses to find record
        ' starts.
        ReDim subExcelField(subExcelFieldNum)
        FileClose(1)
        ' フィールド数、名がセットされた配列を作成
        FileOpen(1, Trim(tmpFileName), OpenMode.Input)
        ' Size and Type come from getSubDBInfo, so subDBField must already be filled by
        ' getSubFieldName. A DBName that names no column leaves both at 0, and the -1 from
        ' getSubDBInfo is ignored.
        For i = 1 To subExcelFieldNum
            Input(1, tmpName)
            Input(1, fieldStr)

            ' Excel側項目名
            If Trim(tmpName) = "" Then
                subExcelField(i).ExcelName = ""
            Else
                subExcelField(i).ExcelName = tmpName
            End If

            If Trim(fieldStr) = "" Then
                subExcelField(i).DBName = ""
            Else
                subExcelField(i).DBName = fieldStr
            End If
            ' -0.2 -S
            'データの属性を設定
            getSubDBInfo(Trim(subExcelField(i).DBName), subExcelField(i).Size, subExcelField(i).Type)
            ' -0.2 -E
        Next
        FileClose(1)
        getSubExcelFieldName = 0
' On success the code falls through to this label with Err.Number 0, so the 0 result stands.
getSubExcelFieldName_err:
        If Err.Number > 0 Then
            getSubExcelFieldName = 0 - Err.Number
            FileClose(1)
        End If
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Scans every column without stopping, so with duplicate names the last match wins. Returns 0
    ''' when found, or -1 with size and type left at 0.
    ''' </summary>
    Public Function getSubDBInfo(ByRef FieldName As String, ByRef tmpSize As Integer, ByRef tmpType As Integer) As Short
        getSubDBInfo = -1
        tmpSize = 0
        tmpType = 0
        Dim i As Short
        For i = 1 To subfieldNum
            ' -0.1 -S
            If Trim(subDBField(i).name) = Trim(FieldName) Then
                ' -0.1 -E
                tmpSize = subDBField(i).Size
                tmpType = subDBField(i).Type
                getSubDBInfo = 0
            End If
        Next
    End Function
    Public Sub getSubFieldName(ByRef tmpTableName As String)
        ' 機能 : フィールド項目の情報を取得する
        ' 返却 : なし
        ' 機能説明 : フィールド項目の情報を取得する
        ' 備考 :
        ' -0.1      30/03/12    Changed     Get the field information from schema temporary table that contains the synchronized information of columns 
        '                                   rather than the original columns in database file

        Dim i As Integer
        Dim workRow As DataRow
        Try
            ' Both arrays are 1-based to match subfieldNum. subfieldNum is set before the loop, so
            ' a row that fails part way still leaves the full count, with the remaining entries
            ' empty.
            ReDim subDBField(schema1.Rows.Count)
            ReDim subfieldData(schema1.Rows.Count)
            subfieldNum = schema1.Rows.Count
            i = 1
            ' subDBField follows schema1's row order. ColumnName, ColumnSize and ProviderType are
            ' columns of a provider schema table, and ProviderType supplies the type codes that
            ' addSubNewData and getSubMailStrE branch on.
            For Each workRow In schema1.Rows
                ' 配列にフィールド名を取得する
                ' -0.1 -S
                subDBField(i).name = workRow("ColumnName")
                ' -0.1 -E
                ' -0.1 -S
                subDBField(i).Size = workRow("ColumnSize")
                subDBField(i).Type = workRow("ProviderType")
                ' -0.1 -E
                ' 次のデータへ
                i = i + 1
            Next
        Catch ex As System.Exception
            ' エラー処理
        End Try
    End Sub

    ''' <summary>
    ''' Returns the largest subTable2LinkName value in tmpTableName. It returns 0 when the table
    ''' name is empty, when the file check fails, and on any error. That includes an empty table
    ''' whose MAX is DBNull, or a value outside the Short range, because the conversion then throws
    ''' into the Catch.
    ''' </summary>
    Public Function SubLinkNumMax(ByRef tmpServerName As String, ByRef tmpFileName As String, ByRef tmpTableName As String) As Short
        ' サブテーブルのリンク項目の最大値を取得する
        If Len(tmpTableName) = 0 Then
        Else
            '### 0.1 ADD -S ###
            Select Case dbFileTypeFlag
                Case 0, 1, 10, 11
                    Dim fileFullName As String     'アクセスのファイルパス 
                    ' Only flags 0, 1, 10 and 11 check that tmpFileName exists; a missing file
                    ' shows a message box and returns 0.
                    If File.Exists(tmpFileName) = True Then
                    Else
                        MessageBox.Show("ファイルは存在しません")
                        Exit Function
                    End If
            End Select
            '### 0.1 ADD -E ###
            Dim retParam As Integer
            'オブジェクト変数を宣言します
            Dim cnn As System.Data.Common.DbConnection = Nothing  '### 0.1 ADD ###
            Dim rs2 As System.Data.Common.DbDataReader
            Dim cmd As System.Data.Common.DbCommand
            'ConnectionStringとConnectionTimeoutを設定します
            Dim cnstr As String
            cnstr = setConnectionString()
            '### 0.1 ADD -S ###
            If dbFileTypeFlag = "40" Or dbFileTypeFlag = "50" Then
                cnn = New System.Data.Odbc.OdbcConnection(cnstr)
                cmd = New System.Data.Odbc.OdbcCommand()
            Else
                '### 0.1 ADD -E ###
                cnn = New System.Data.OleDb.OleDbConnection(cnstr)  '### 0.1 ADD ###
                cmd = New System.Data.OleDb.OleDbCommand()
            End If
            Try
                '## 0.1 ADD -S
                cmd.Connection = cnn
                cnn.Open()
                Dim sql As String
                ' Column and table names are joined directly into the SQL text.
                sql = "SELECT MAX(" & Trim(subTable2LinkName) & ") FROM " & tmpTableName
                cmd.CommandText = sql
                rs2 = cmd.ExecuteReader()
                '## 0.1 ADD -E
                If rs2.Read() Then
                    ' GetValue is converted to Short implicitly here.
                    SubLinkNumMax = rs2.GetValue(0)
                End If
            Catch ex As Exception
                ' エラー処理
            Finally
                ' Finally closes the connection on every path once it was created.
                If Not cnn Is Nothing Then
                    cnn.Close()
                End If
            End Try
        End If
    End Function
    ''' <summary>
    ''' Builds one parameterised INSERT into SubTable1Name from the schema1 columns that received a
    ''' value, adds the main link column, and runs it. Returns 0 on success, -109 when the
    ''' follow-up MAX read fails and -104 when the insert fails. A dbFileTypeFlag value outside the listed cases inserts nothing.
    ''' </summary>
    Public Function addSubNewData() As Short
        Dim sqlStr As String
        Dim i As Integer
        Dim fieldName, fieldStr As String
        Dim fieldType As Short
        ' 0.1 ADD S
        Dim errFlag As Boolean
        ' 0.1 ADD E
        ' 0.2 ADD S
        Dim insertData, insertStr As String
        ' 0.2 ADD E
        Dim insertParams As New List(Of Object)
        Dim tmpRow As DataRow
        addSubNewData = 0
        Try
            ' 0.1 ADD S
            errFlag = False
            ' 0.1 ADD E
            ' 0.2 ADD S
            sqlStr = ""
            insertData = ""
            insertStr = ""
            ' 0.2 ADD E
            ' フィールド名、データを繰返しセットする
            For Each tmpRow In schema1.Rows
                ' -0.1 -S
                fieldName = tmpRow("ColumnName")
                fieldType = tmpRow("ProviderType")
                ' -0.1 -E
                ' newレコード新規追加
                Dim workRow As DataRow
                ' Each schema1 column gets its own new tbl1 row, and only that column's cell is
                ' set. The typed column does the conversion, and the row is added to tbl1 below.
                workRow = tbl1.NewRow
                ' フィールド内容をセット
                For i = 1 To subfieldNum
                    ' Names match exactly here, without trimming. An empty value skips the column,
                    ' so it is left out of the insert.
                    If subDBField(i).name = fieldName And subfieldData(i).Length > 0 Then
                        ' The codes match OleDbType values such as 200 VarChar, 203 LongVarWChar,
                        ' 7 Date and 135 DBTimeStamp. Under dbFileTypeFlag 40, several branches
                        ' follow OdbcType values instead, for example 11 NChar, 5 DateTime and 14
                        ' Real.
                        Select Case fieldType
                            Case 200
                                Try
                                    ' Drops a leading LF, or the first two characters when an LF
                                    ' is second. These come from joining continuation lines after
                                    ' a label line with no value: "Note:" then "abc" gives LF
                                    ' "abc", which is stored as "abc".
                                    If subfieldData(i).IndexOf(ControlChars.Lf) = 0 Then
                                        workRow.Item(fieldName) = subfieldData(i).Substring(1).ToString
                                    Else
                                        If subfieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                            workRow.Item(fieldName) = subfieldData(i).Substring(2).ToString
                                        Else
                                            workRow.Item(fieldName) = subfieldData(i).ToString
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' A failed conversion only sets errFlag and leaves the cell
                                    ' unset, so the row is still inserted without that column.
                                    errFlag = True
                                End Try
                            Case 202
                                Try
                                    If subfieldData(i).IndexOf(ControlChars.Lf) = 0 Then
                                        workRow.Item(fieldName) = subfieldData(i).Substring(1).ToString
                                    Else
                                        If subfieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                            workRow.Item(fieldName) = subfieldData(i).Substring(2).ToString
                                        Else
                                            workRow.Item(fieldName) = subfieldData(i).ToString
                                        End If
                                    End If
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 201   ' Memo
                                Try
                                    If subfieldData(i).IndexOf(ControlChars.Lf) = 0 Then
                                        workRow.Item(fieldName) = subfieldData(i).Substring(1).ToString
                                    Else
                                        If subfieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                            workRow.Item(fieldName) = subfieldData(i).Substring(2).ToString
                                        Else
                                            workRow.Item(fieldName) = subfieldData(i).ToString
                                        End If
                                    End If
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 203
                                Try
                                    If subfieldData(i).IndexOf(ControlChars.Lf) = 0 Then
                                        workRow.Item(fieldName) = subfieldData(i).Substring(1).ToString
                                    Else
                                        If subfieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                            workRow.Item(fieldName) = subfieldData(i).Substring(2).ToString
                                        Else
                                            workRow.Item(fieldName) = subfieldData(i).ToString
                                        End If
                                    End If
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 20   ' 整数(64Bit)
                                Try
                                    workRow.Item(fieldName) = CLng(subfieldData(i))
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            ' Codes 128, 205 and 204 are given no value here.
                            Case 128   ' バイナリ
                            Case 11   ' YesNo
                                ' With flag 40, code 11 is stored as text; otherwise it is
                                ' converted to a Boolean.
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        If subfieldData(i).IndexOf(ControlChars.Lf) = 0 Then
                                            workRow.Item(fieldName) = subfieldData(i).Substring(1).ToString
                                        Else
                                            If subfieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                                workRow.Item(fieldName) = subfieldData(i).Substring(2).ToString
                                            Else
                                                workRow.Item(fieldName) = subfieldData(i).ToString
                                            End If
                                        End If
                                    Catch ex As Exception
                                        errFlag = True
                                    End Try
                                Else
                                    Try
                                        ' "yes" and "no" in any letter case are rewritten in
                                        ' subfieldData as True and False; any other text goes to
                                        ' CBool as it stands.
                                        Select Case subfieldData(i).ToLower
                                            Case "yes"
                                                subfieldData(i) = True
                                            Case "no"
                                                subfieldData(i) = False
                                        End Select
                                        workRow.Item(fieldName) = CBool(subfieldData(i))
                                    Catch ex As Exception
                                        errFlag = True
                                    End Try
                                End If
                            Case 129   ' 文字
                                Try
                                    workRow.Item(fieldName) = subfieldData(i)
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 6   ' 通貨
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        workRow.Item(fieldName) = CDec(subfieldData(i))
                                    Catch ex As Exception
                                        errFlag = True
                                    End Try
                                Else
                                    ' Here a getCurrency failure is ignored without setting
                                    ' errFlag.
                                    Try
                                        workRow.Item(fieldName) = getCurrency(subfieldData(i))
                                    Catch ex As Exception
                                    End Try
                                End If
                            Case 7   ' 日付
                                Try
                                    workRow.Item(fieldName) = CDate(subfieldData(i))
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 135   ' 日付
                                Try
                                    workRow.Item(fieldName) = CDate(subfieldData(i))
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 14
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        workRow.Item(fieldName) = CDbl(subfieldData(i))
                                    Catch ex As Exception
                                        errFlag = True
                                    End Try
                                Else
                                    Try
                                        workRow.Item(fieldName) = CDec(subfieldData(i))
                                    Catch ex As Exception
                                        errFlag = True
                                    End Try
                                End If
                            Case 5
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        workRow.Item(fieldName) = CDate(subfieldData(i))
                                    Catch ex As Exception
                                        errFlag = True
                                    End Try
                                Else
                                    Try
                                        workRow.Item(fieldName) = CDbl(subfieldData(i))
                                    Catch ex As Exception
                                        errFlag = True
                                    End Try
                                End If
                            Case 72
                                Try
                                    workRow.Item(fieldName) = subfieldData(i).ToString
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 3
                                Try
                                    workRow.Item(fieldName) = CInt(subfieldData(i))
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 205
                            Case 131
                                Try
                                    workRow.Item(fieldName) = CDec(subfieldData(i))
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 4   ' Real型
                                Try
                                    workRow.Item(fieldName) = CSng(subfieldData(i))
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 2   ' Integer型(2Byte)
                                Try
                                    workRow.Item(fieldName) = CShort(subfieldData(i))
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 17
                                Try
                                    workRow.Item(fieldName) = CByte(subfieldData(i))
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 204
                            Case 12
                                If dbFileTypeFlag = 40 Then
                                    Try
                                        If subfieldData(i).IndexOf(ControlChars.Lf) = 0 Then
                                            workRow.Item(fieldName) = subfieldData(i).Substring(1).ToString
                                        Else
                                            If subfieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                                workRow.Item(fieldName) = subfieldData(i).Substring(2).ToString
                                            Else
                                                workRow.Item(fieldName) = subfieldData(i).ToString
                                            End If
                                        End If
                                    Catch ex As Exception
                                        errFlag = True
                                    End Try
                                Else
                                    Try
                                        If subfieldData(i).IndexOf(ControlChars.Lf) = 0 Then
                                            workRow.Item(fieldName) = subfieldData(i).Substring(1).ToString
                                        Else
                                            If subfieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                                workRow.Item(fieldName) = subfieldData(i).Substring(2).ToString
                                            Else
                                                workRow.Item(fieldName) = subfieldData(i).ToString
                                            End If
                                        End If
                                    Catch ex As Exception
                                        errFlag = True
                                    End Try
                                End If
                            Case 130
                                Try
                                    workRow.Item(fieldName) = subfieldData(i)
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 230
                                Try
                                    workRow.Item(fieldName) = subfieldData(i).ToString
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 13, 22, 18 ' 22, 18: ODBC VarChar, Text
                                Try
                                    If subfieldData(i).IndexOf(ControlChars.Lf) = 0 Then
                                        workRow.Item(fieldName) = subfieldData(i).Substring(1).ToString
                                    Else
                                        If subfieldData(i).IndexOf(ControlChars.Lf) = 1 Then
                                            workRow.Item(fieldName) = subfieldData(i).Substring(2).ToString
                                        Else
                                            workRow.Item(fieldName) = subfieldData(i).ToString
                                        End If
                                    End If
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 1
                                Try
                                    workRow.Item(fieldName) = CLng(subfieldData(i))
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 5
                                Try
                                    workRow.Item(fieldName) = CDate(subfieldData(i))
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 8  ''浮動小数点数
                                Try
                                    workRow.Item(fieldName) = CDbl(subfieldData(i))
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 10
                                Try
                                    workRow.Item(fieldName) = CInt(subfieldData(i))
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 23
                                Try
                                    workRow.Item(fieldName) = CDate(subfieldData(i))
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                            Case 24
                                Try
                                    workRow.Item(fieldName) = CDate(subfieldData(i))
                                Catch ex As Exception
                                    errFlag = True
                                End Try
                        End Select
                    End If
                Next
                ' Only a cell that holds a value at this point is added to the insert.
                tbl1.Rows.Add(workRow)
                If IsDBNull(workRow.Item(fieldName)) Then
                Else
                    ' Column names are bare for flag 30 and bracketed otherwise. Code 12 and the
                    ' Else branch are also bare for flag 40, and code 13 is always bare.
                    Select Case fieldType
                        ' テキスト
                        Case 200, 201, 202, 203
                            If dbFileTypeFlag = 30 Then
                                If insertData = "" Then
                                    insertData = fieldName
                                    insertStr = "?"
                                Else
                                    insertData = insertData & "," & fieldName
                                    insertStr = insertStr & ",?"
                                End If
                            Else
                                If insertData = "" Then
                                    insertData = "[" & fieldName & "]"
                                    insertStr = "?"
                                Else
                                    insertData = insertData & ",[" & fieldName & "]"
                                    insertStr = insertStr & ",?"
                                End If
                            End If
                            insertParams.Add(workRow.Item(fieldName))
                        Case 7, 135  ' 日付
                            If dbFileTypeFlag = 30 Then
                                If insertData = "" Then
                                    insertData = fieldName
                                    insertStr = "?"
                                Else
                                    insertData = insertData & "," & fieldName
                                    insertStr = insertStr & ",?"
                                End If
                            Else
                                If insertData = "" Then
                                    insertData = "[" & fieldName & "]"
                                    insertStr = "?"
                                Else
                                    insertData = insertData & ",[" & fieldName & "]"
                                    insertStr = insertStr & ",?"
                                End If
                            End If
                            insertParams.Add(workRow.Item(fieldName))
                        Case 12
                            ' -0.1 -S
                            If dbFileTypeFlag = 40 Or dbFileTypeFlag = 30 Then
                                If insertData = "" Then
                                    insertData = fieldName
                                    insertStr = "?"
                                Else
                                    insertData = insertData & "," & fieldName
                                    insertStr = insertStr & ",?"
                                End If
                            Else
                                If insertData = "" Then
                                    insertData = "[" & fieldName & "]"
                                    insertStr = "?"
                                Else
                                    insertData = insertData & ",[" & fieldName & "]"
                                    insertStr = insertStr & ",?"
                                End If
                            End If
                            insertParams.Add(workRow.Item(fieldName))
                            ' -0.1 -E
                        Case 13
                            If insertData = "" Then
                                insertData = fieldName
                                insertStr = "?"
                            Else
                                insertData = insertData & "," & fieldName
                                insertStr = insertStr & ",?"
                            End If
                            insertParams.Add(workRow.Item(fieldName))
                        Case Else
                            ' -0.1 -S
                            If dbFileTypeFlag = 40 Or dbFileTypeFlag = 30 Then
                                If insertData = "" Then
                                    insertData = fieldName
                                    insertStr = "?"
                                Else
                                    insertData = insertData & "," & fieldName
                                    insertStr = insertStr & ",?"
                                End If
                            Else
                                If insertData = "" Then
                                    insertData = "[" & fieldName & "]"
                                    insertStr = "?"
                                Else
                                    insertData = insertData & ",[" & fieldName & "]"
                                    insertStr = insertStr & ",?"
                                End If
                            End If
                            insertParams.Add(workRow.Item(fieldName))
                            ' -0.1 -E
                    End Select
                End If
            Next
            ' When no column got a value, nothing is inserted and 0 is returned, yet
            ' setSubTableData still counts the block.
            If Not String.IsNullOrEmpty(insertStr) Then
                If insertData.Length > 0 And insertStr.Length > 0 Then
                    Select Case dbFileTypeFlag
                        Case 0, 1, 10, 11, 20, 21, 30
                            ' The main link column goes last, always in brackets on the OLE DB
                            ' path, even for flag 30.
                            insertData = insertData & ",[" & mainLinkName.Trim() & "]"
                            insertStr = insertStr & ",?"
                            insertParams.Add(mainLinkVal)

                            sqlStr = "INSERT INTO " & SubTable1Name & " (" & insertData & ") VALUES (" & insertStr & ")"
                            Dim adoDBsub As New OleDb.OleDbConnection(setConnectionString)
                            adoDBsub.Open()
                            Dim adoCommand As New OleDbCommand(sqlStr, adoDBsub)
                            ' Only the order of the parameters counts, not the "?" names given to
                            ' them.
                            For Each insertParam As Object In insertParams
                                adoCommand.Parameters.AddWithValue("?", insertParam)
                            Next
                            adoCommand.ExecuteNonQuery()
                            If subTableFlag2 = True Then
                                Try
                                    ' The MAX is taken over the whole table, not just the new row,
                                    ' and GetInt32 needs an Int32 result.
                                    sqlStr = "SELECT MAX(" & subTable2LinkName.Trim() & ") FROM " _
            & SubTable1Name
                                    ' -0.1 -S
                                    adoCommand = New OleDbCommand(sqlStr, adoDBsub)
                                    Dim readedData As OleDbDataReader = adoCommand.ExecuteReader()
                                    Do While readedData.Read()
                                        subLinkVal = readedData.GetInt32(0)
                                    Loop
                                    readedData.Close()
                                    ' -0.1 -E
                                Catch ex As Exception
                                    addSubNewData = -109
                                    Exit Function
                                End Try
                            End If
                            adoDBsub.Close()
                            addSubNewData = 0
                            Exit Function
                        Case 40, 50
                            ' On the ODBC path the link column is added without brackets.
                            insertData = insertData & "," & mainLinkName.Trim()
                            insertStr = insertStr & ",?"
                            insertParams.Add(mainLinkVal)
                            sqlStr = "INSERT INTO " & SubTable1Name & " (" & insertData & ") VALUES (" & insertStr & ")"
                            Dim adoDBsub As New System.Data.Odbc.OdbcConnection(setConnectionString)
                            adoDBsub.Open()
                            Dim adoCommand As New System.Data.Odbc.OdbcCommand(sqlStr, adoDBsub)
                            For Each insertParam As Object In insertParams
                                adoCommand.Parameters.AddWithValue("?", insertParam)
                            Next
                            adoCommand.ExecuteNonQuery()
                            If subTableFlag2 = True Then
                                Try
                                    sqlStr = "SELECT MAX(" & subTable2LinkName.Trim() & ") FROM " _
            & SubTable1Name
                                    ' -0.1 -S
                                    adoCommand = New System.Data.Odbc.OdbcCommand(sqlStr, adoDBsub)
                                    Dim readedData As System.Data.Odbc.OdbcDataReader = adoCommand.ExecuteReader()
                                    Do While readedData.Read()
                                        subLinkVal = readedData.GetInt32(0)
                                    Loop
                                    readedData.Close()
                                    ' -0.1 -E
                                Catch ex As Exception
                                    addSubNewData = -109
                                    Exit Function
                                End Try
                            End If
                            adoDBsub.Close()
                            addSubNewData = 0
                            Exit Function
                    End Select
                Else
                    addSubNewData = -106
                    Exit Function
                End If
            End If
        Catch ex As Exception
            ' エラー処理
            addSubNewData = -104
        End Try
    End Function
End Module
