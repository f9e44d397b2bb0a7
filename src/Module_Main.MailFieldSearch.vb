' Pulls the value of a named field out of a mail body and maps mail field names to field numbers
' in the DB or Excel definitions. The mail is held in module-level arrays: mailText(1..mailTextNo)
' holds the lines and mailNo gives each line a list number. A field's continuation lines are the
' lines right after it that share its list number. getMailStrE and getMailStrH match a field name
' and join continuation lines by the file format in dbFileTypeFlag and by the field's type and
' size. getMailStrE reports its resume position back through startNo, so callers can walk the mail
' in order.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Module Module_Main

    ''' <summary>
    ''' Scans from startNo for the first line that begins with tmpStr and takes the rest of that
    ''' line as the value. Only formats 0, 1, 10, 11, 20, 21, 30 and 40 stop at the first match.
    ''' Under any other flag the loop runs to the end, so the last matching line wins and no
    ''' continuation lines are joined.
    ''' </summary>
    Function getMailStrE(ByRef startNo As Integer, ByRef tmpStr As String, ByRef tmpType As Integer, ByRef tmpSize As Integer, ByRef rtnStr As Object, ByVal NextKey As String) As Short
		'********************************************************************************
		'*  機能：指定したメール本文からフィールド内容を抽出（EXCELフォーマット用）     *
		'*  戻り：ステータスコード   0:ok                                               *
		'********************************************************************************
		Dim iCnt, i As Integer
		Dim tmpPos As String
		Dim tmpListNo As Integer
		Dim rtnValue As String
		Dim tmpValue As String
		
		rtnValue = "" ''//最初のブランクを取る
		'''  書き込みためのフィールドスペース確保
		
		
		Try
			
			' startNo is ByRef. Each branch below writes back where the next call should start
			' scanning.
			For iCnt = startNo To mailTextNo
				'''Mailデータの中のブランクを取る
				If tmpStr.Length - Trim(tmpStr).Length > 0 Then
					tmpValue = mailText(iCnt)
				Else
					tmpValue = mailText(iCnt).Trim
				End If
				' A line shorter than the name cannot match, and this also keeps Substring from
				' throwing.
				If tmpValue.Length < tmpStr.Length Then
					tmpPos = ""
				Else
					Try
						tmpPos = tmpValue.Substring(0, tmpStr.Length)
					Catch ex As Exception
						tmpPos = ""
					End Try
				End If
				If tmpPos = tmpStr Then
					' The list number identifies which following lines belong to this field.
					tmpListNo = mailNo(iCnt)
					'''  一行の処理
					rtnValue = tmpValue.Substring(tmpStr.Length, tmpValue.Length - tmpStr.Length) '
					
					'''  連続行の処理
					
					Select Case dbFileTypeFlag '// ファイルフォーマットフラグ
						Case 0, 1, 20, 21, 30 : 
							If tmpType = 201 Or tmpType = 203 Then
								'''  10: char(256)～; 11: varchar(256)～; 12: blob sub type text; 13:clob のフィールドの処理
								For i = iCnt + 1 To mailTextNo
									If mailNo(i) = tmpListNo Then
										rtnValue = rtnValue & vbLf & mailText(i)
									Else
										' At the first line with another list number, iCnt is set
										' to the last line of the run and i is set to the end so
										' the loop stops. The next call then starts scanning at
										' that line.
										iCnt = i - 1
										i = mailTextNo
									End If
								Next 
								startNo = iCnt
							ElseIf tmpType = 200 Or tmpType = 202 Then 
								If tmpSize > 255 Then
									For i = iCnt + 1 To mailTextNo
										If mailNo(i) = tmpListNo Then
											rtnValue = rtnValue & vbLf & mailText(i)
										Else
											iCnt = i - 1
											i = mailTextNo
										End If
									Next 
									startNo = iCnt
								End If
							Else
								' A single-line field moves the resume point past the matched
								' line.
								startNo = iCnt + 1
							End If
							Exit For
							
						Case 10, 11 : 
							'''  FDBフォーマットはCRまで一行
							
							If rtnValue.IndexOf(Chr(13)) > 0 Then
								' If a CR appears after the first character, the last character is
								' dropped. For example, "abc" followed by CR becomes "abc".
								rtnValue = rtnValue.Substring(0, rtnValue.Length - 1) ''' CR&LF 分を取る
							End If
							For i = iCnt + 1 To mailTextNo
								If mailNo(i) = tmpListNo Then
									' With no NextKey, every line of the run is appended with its
									' last character removed.
									If NextKey = "" Then
										If rtnValue <> "" Then
											rtnValue = rtnValue & vbLf & mailText(i).Substring(0, mailText(i).Length - 1) '''40/08/25
										Else
											rtnValue = mailText(i).Substring(0, mailText(i).Length - 1) '''40/08/25
										End If
									Else
										If mailText(i).IndexOf(NextKey) = -1 Then
											If rtnValue <> "" Then
												rtnValue = rtnValue & vbLf & mailText(i).Substring(0, mailText(i).Length - 1)
											Else
												rtnValue = mailText(i).Substring(0, mailText(i).Length - 1)
											End If
										Else
											' Leaving here skips the iCnt update, so startNo stays
											' on the matched line.
											Exit For ''' 次の項目を発見したので処理を抜ける
										End If
									End If
								Else
									iCnt = i - 1
									i = mailTextNo
								End If
							Next 
							startNo = iCnt
							Exit For
						' Format 40 joins the run for types 12 and 18. Types 13 and 22 join it
						' only above 255 in size, and other types stay single-line.
						Case 40 : 
							'''  10: char(256)～; 11: varchar(256)～; 12: blob sub type text; 13:clob のフィールドの処理

                            If tmpType = 12 Or tmpType = 18 Then
                                For i = iCnt + 1 To mailTextNo
                                    If mailNo(i) = tmpListNo Then
                                        rtnValue = rtnValue & vbLf & mailText(i)
                                    Else
                                        iCnt = i - 1
                                        i = mailTextNo
                                    End If
                                Next i
                                startNo = iCnt
                            ElseIf tmpType = 13 Or tmpType = 22 Then
                                If tmpSize > 255 Then
                                    For i = iCnt + 1 To mailTextNo
                                        If mailNo(i) = tmpListNo Then
                                            rtnValue = rtnValue & vbLf & mailText(i)
                                        Else
                                            iCnt = i - 1
                                            i = mailTextNo
                                        End If
                                    Next i
                                    startNo = iCnt
                                End If
                            Else
                                startNo = iCnt + 1
                            End If
                            Exit For
					End Select
				End If
			Next 
			' Values in formats 10 and 11 are cut to 255 characters, and Cut255 is raised so the
			' cut can be detected later. A 300-character value keeps its first 255.
			If (dbFileTypeFlag = 10 Or dbFileTypeFlag = 11) AndAlso rtnValue.Length > 255 Then
				rtnValue = rtnValue.Substring(0, 255) '要注意
				Cut255 = 1
			End If
			' Only trailing blanks are removed. With tmpStr "Name:" and the line "Name: Taro", the
			' result is " Taro".
			rtnStr = rtnValue.TrimEnd()
            getMailStrE = 0
			Exit Function
		Catch ex As Exception
			MessageBox.Show("getMailStrEの処理でエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			' -1 marks failure after the user has seen the error box.
			getMailStrE = -1
			Exit Function
		End Try
	End Function
	
	''' <summary>
	''' 指定したメール本文からフィールド内容を抜き取る
	''' </summary>
	''' <param name="tmpStr">② 問合せデータフィールド名称</param>
	''' <param name="tmpType">③ 問合せデータフィールドのタイプ</param>
	''' <param name="tmpSize">④ 問合せデータフィールドのサイズ</param>
	''' <param name="tmpOfs">⑤ plusシステムと開発データフィールドでマッチングする</param>
	''' <param name="rtnStr">引当てたデータ内容(結果データ)を戻す</param>
	''' <returns>ステータスコード   0:ok </returns>
	''' <remarks></remarks>
	Function getMailStrH(ByRef tmpStr As String, ByRef tmpType As Integer, ByRef tmpSize As Integer, ByRef tmpOfs As Short, ByRef rtnStr As Object) As Short
		Dim start, pos As Short
		Dim iCnt, i As Integer
		Dim tmpListNo As Integer
		Dim rtnValue As String
		Dim tmpItemName As String
		Dim tmpMailStr As String
		
		''//plusシステムフィールドのコラムと一致するメールのアイテム特定
		''//特定にはメールテキストの７パターン（（）（－）これらの組み合わせ７パターン）でチェックする
		'''  書き込みためのフィールドスペース確保
		rtnValue = ""
		
		''//チェック文字の用意
		tmpItemName = VB.LCase(tmpStr)
		
		''''60/02/22メール本文にタグ付けの場合：頭の"<>"をとる,コロントその以前をとる
		'''    検索文字組み合わせ12種類の検索パターン
		'       ①＜英字＞－（数字）、－（英字）：例：＜name＞，－（name）",-（name）,- name
		'        （英字）、_（数字）、_（英字）：例：＜name>，_（name）",_（name）,_ name
		'       "- ,_ "のスペースが無くても合わせる（abc)：フィールド名になかにもブランクがある場合があり。
		'     ②英字<＞＜/英字＞<name></name> <name></name>,'A'はVB.LCaseで小文字に変換済み
        '//メールテキストフィールドのパターン 
        '//   (        )
        '//1. (英字-数字)
        '//2. (-英字-) 
        '//3. (英字_数字)
        '//4. (_英字_)
        '//5. <英字>
        '//6. <英字></英字>
        '//7. <英字><英字>

        For iCnt = 1 To mailTextNo
            ' The left-trimmed line is searched, so leading blanks do not hide the colon. A colon
            ' at position 0 leaves no name and is skipped.
            pos = mailText(iCnt).TrimStart().IndexOf(":") '//コロンの位置チェック
            If pos > 0 Then
                tmpMailStr = LCase(RTrim(Left(mailText(iCnt).TrimStart(), pos)))
                ' The name is lower-cased and right-trimmed before comparing. For example,
                ' "User-ID: 5" gives "user-id", which matches the field "user_id" through the
                ' hyphen replacement.
                If tmpMailStr = tmpItemName Or Replace(tmpMailStr, "-", "_") = tmpItemName Or "_" & tmpMailStr = tmpItemName Then
                    tmpListNo = mailNo(iCnt)
                    '''  一行の処理  ファイルの種類によってホーを違う



                    rtnValue = Mid(mailText(iCnt).TrimStart(), pos + 2, mailText(iCnt).Length) '
                    '''  10: char(256)～; 11: varchar(256)～; 12: blob sub type text; 13:clob のフィールドの処理
                    '***********2010-7-21  **********
                    If tmpType = 203 Or tmpType = 201 Then
                        ' Types 201 and 203 take every following line with the same list number.
                        For i = iCnt + 1 To mailTextNo
                            If mailNo(i) = tmpListNo Then
                                rtnValue = rtnValue & vbLf & mailText(i)
                            Else
                                iCnt = i - 1
                                i = mailTextNo
                            End If
                        Next

                    ElseIf dbFileTypeFlag = 10 Or dbFileTypeFlag = 11 Then
                        ' For formats 10 and 11, a value with a CR after its first character loses
                        ' its last character.
                        If InStr(rtnValue, vbCr) > 1 Then
                            rtnValue = Left(rtnValue, rtnValue.Length - 1)   ''' CR&LF 分を取る
                        End If
                        For i = iCnt + 1 To mailTextNo
                            If mailNo(i) = tmpListNo Then
                                ' Run lines without a CR past the first character are skipped. The
                                ' others are appended with their last character cut.
                                If InStr(mailText(i), vbCr) > 1 Then
                                    If rtnValue <> "" Then
                                        rtnValue = rtnValue & vbLf & Left(mailText(i), mailText(i).Length - 1)
                                    Else
                                        rtnValue = Left(mailText(i), mailText(i).Length - 1)
                                    End If
                                End If

                            Else                    
                                iCnt = i - 1
                                i = mailTextNo
                            End If
                        Next
                    Else

                        ' Type 202 joins continuation lines only when its size is over 255.
                        If tmpType = 202 Then
                            If tmpSize > 255 Then
                                For i = iCnt + 1 To mailTextNo
                                    If mailNo(i) = tmpListNo Then
                                        rtnValue = rtnValue & vbLf & mailText(i)
                                    Else
                                        iCnt = i - 1
                                        i = mailTextNo
                                    End If
                                Next
                            End If
                        End If
                    End If


                    ' *************start***************
                    If tmpType = 12 And dbFileTypeFlag = 40 Then
                        ' Format 40 joins the run for type 12 unconditionally and for type 13 only
                        ' above 255 in size.
                        For i = iCnt + 1 To mailTextNo
                            If mailNo(i) = tmpListNo Then
                                rtnValue = rtnValue & vbLf & mailText(i)
                            Else
                                iCnt = i - 1
                                i = mailTextNo
                            End If
                        Next
                    End If

                    If tmpType = 13 And dbFileTypeFlag = 40 Then
                        If tmpSize > 255 Then
                            For i = iCnt + 1 To mailTextNo
                                If mailNo(i) = tmpListNo Then
                                    rtnValue = rtnValue & vbLf & mailText(i)
                                Else
                                    iCnt = i - 1
                                    i = mailTextNo
                                End If
                            Next
                        End If
                    End If

                    ' The first matching line ends the search.
                    Exit For
                    '*********************end********************
                End If
            End If


        Next

        ' RTrim removes spaces only, so a trailing CR survives it and is stripped here.
        If VB.Right(VB.RTrim(rtnValue), 1) = vbCr Then '' '辞書へ戻す（データベース側で改行コードがCR単独のため） 余計なものを取る
            rtnStr = VB.Left(VB.RTrim(rtnValue), VB.RTrim(rtnValue).Length - 1)
        Else
            rtnStr = VB.RTrim(rtnValue)
        End If

        ' The result is 0 whether or not a field was found. An unmatched name yields an empty
        ' rtnStr.
        getMailStrH = 0


    End Function

	''' <summary>
	''' Returns the 1-based index of the first DBField whose name matches the name part of tmpStr,
	''' or 0 when none matches.
	''' </summary>
	Function serchFieldName(ByRef tmpStr As String) As Short
		'********************************************************************************
		'*  機能：指定したメール本文のフィールド名に対応するDB設計書のフィールド番号を返す *
		'*  戻り：ステータスコード   0:ok                     　                          *
		'********************************************************************************
		Dim cnt As Short
		Dim i As Short
		Dim pos As Short
		Dim dbName As String
		Dim tmpName As String
		
		'''  DB設計書に対応する項目の特定
		'''は　タグの処理　該当区域が<区域名>############</区域名>
		'''  者別はタグのなかにある情報②-1改行可,②-2最後に復帰あり
		dbName = ""
		tmpName = ""
		serchFieldName = 0
		cnt = 0
		
		Dim rnt As Short
		Try
			' The separator named by Separator is located anew on each pass, but it yields the
			' same position every time.
			For i = 1 To fieldNum
				If Separator = 1 Then
					pos = tmpStr.IndexOf(":")
				ElseIf Separator = 2 Then 
					pos = tmpStr.IndexOf(";")
				ElseIf Separator = 3 Then 
					pos = tmpStr.IndexOf("=")
				ElseIf Separator = 4 Then 
					pos = tmpStr.IndexOf("-")
                ElseIf Separator = 5 Then
                    ' Bracket separators (5, 15 and 21) set rnt = 1. The name then starts after
                    ' the opening character.
                    pos = tmpStr.IndexOf("]") : rnt = 1                       '//Judge Key word
                ElseIf Separator = 11 Then
                    pos = tmpStr.IndexOf("：")
                ElseIf Separator = 12 Then
                    pos = tmpStr.IndexOf("；")
                ElseIf Separator = 13 Then
                    pos = tmpStr.IndexOf("＝")
                ElseIf Separator = 14 Then
                    pos = tmpStr.IndexOf("－")
                ElseIf Separator = 15 Then
                    pos = tmpStr.IndexOf("］") : rnt = 1                       '//Judge Key word
                ElseIf Separator = 21 Then
                    pos = tmpStr.IndexOf("】") : rnt = 1 
				Else
					' Any other Separator value falls back to the colon.
					pos = tmpStr.IndexOf(":")
				End If
				'''フィールド名の@も判断する　:for col-name  _for col_name
				If pos > 0 Then
					If rnt = 0 Then
                        dbName = DBField(i).name.Trim()
                        tmpName = tmpStr.Substring(0, pos).TrimEnd()
                        ' The comparison is case-sensitive. It accepts the exact name, the name
                        ' with a leading underscore, or the name with hyphens turned into
                        ' underscores.
                        If dbName = tmpName Or dbName = "_" & tmpName Or dbName = Replace(tmpName, "-", "_") Then
                            '''2019-07-03
                            cnt = i
                            Exit For
                        End If
                    ElseIf rnt = 1 Then
                        dbName = DBField(i).name.Trim()
                        ' For "[Name]Taro", pos is 5 and the name is "Name".
                        tmpName = tmpStr.Substring(1, pos - 1).TrimEnd()
                        If dbName = tmpName Or dbName = "_" & tmpName Or dbName = Replace(tmpName, "-", "_") Then
                            '''2019-07-03
                            cnt = i
                            Exit For
                        End If
                    End If
				End If
            Next
		Catch ex As Exception
		End Try
		' cnt is still 0 if nothing matched or if an exception was swallowed.
		serchFieldName = cnt
	End Function
	
	''' <summary>
	''' Returns the first Excel field index from ExcelCount on whose ExcelName begins tmpStr.
	''' Because the search starts at ExcelCount, earlier entries are never matched.
	''' </summary>
	Function serchFieldNameE(ByRef tmpStr As String, ByRef ExcelCount As Short) As Short
		'********************************************************************************
		'*  機能：指定したメール本文のフィールド名に対応するExcel設計書のフィールド番号を返す *
		'*  戻り：ステータスコード   0:ok                     　                          *
		'********************************************************************************
		Dim i As Short
		
		Try
			' When the loop finds nothing, the function returns the default value 0.
			For i = ExcelCount To ExcelFieldNum
				
				'''フィールド名の@も判断する　:for col-name  _for col_name
				If tmpStr.StartsWith(ExcelField(i).ExcelName) Then
					'''2019-07-03
					serchFieldNameE = i
					Exit For
				End If
			Next 
		Catch ex As Exception
			' An exception also yields 0, the same as no match.
			serchFieldNameE = 0
		End Try
	End Function

End Module
