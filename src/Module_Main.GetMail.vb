' Downloads mail from a POP3 mailbox and passes each message to the configured storage or
' collation routine. It first checks the target table and any sub-tables, returning a negative
' code on failure. It then opens either a plain TCP session or a TLS session on port 995 and logs
' in. It reads the UIDL list to resume after the last processed message and uses STAT for the
' total count. For each message it fetches the header with TOP, filters it by date and subject,
' sizes it with LIST, downloads it with RETR, stores it, and optionally deletes it with DELE. All
' protocol replies flow through shared module fields (`_recMsg`, `_stream`, `_sslstream`), and the
' final counts are written as a summary into `rtnInfo(tmpCount)`.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Object
Imports System
Imports VB = Microsoft.VisualBasic
Imports System.Net.Sockets
Imports System.Text
Imports System.Security.Authentication
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Mail
Imports System.Net.Security

Partial Module Module_Main
	
	''' <summary>
	''' Returns 0 when the run completes, because `getMail` is only assigned on early exits.
	''' Positive codes 100 to 107 mean a connection, login or protocol failure, and negative codes
	''' mean a table or definition check failed. `tmpCount` selects the `rtnInfo` slot that receives
	''' the summary, `rid` is passed to the UIDL bookkeeping, and `ConnMode` 1 turns on the
	''' date-range filter.
	''' </summary>
	Public Function getMail(ByRef tmpCount As Integer, ByRef rid As Short, ByRef ConnMode As Byte) As Short
		Dim tmpAuthMeth As Short ' 認証方式（0:USER/PASS、その他:APOP）
		Dim NgCnt As Short ' 処理エラー件数
		Dim NoCount As Long
		Dim lngLastNum As Long
		Dim CnvCnt As Short

		Dim b As String
		Dim piece As Object
		Dim DelFlag As Short
		Dim strNgMessage As String ' NG理由表示用
		Dim SkipFlag As Short ' 処理後の削除対象判定（1:削除対象）
		Dim OkCnt As Short ' 受信成功件数
		Dim DelCnt As Short ' 削除対象件数
		Dim BadCnt As Short ' 処理対象不一致件数
		Dim salut As String
		Dim OldErrMsg As String
		Dim MaxSize As Integer ' メール本文サイズ
		Dim SkipCnt As Short ' 処理対象外件数
		Dim lngMailAllCount As Long
		Dim lngMailCount As Long
		Dim MsgCount As Short

		' One client serves the whole run. Every exit path that has already connected closes it
		' (or the TLS stream over it) before returning.
		Dim tcpclnt As New System.Net.Sockets.TcpClient

		Dim aryAllByte() As Byte = Nothing
		Dim ngFlg As Byte
		Dim rtnCode As Short ' 関数処理結果（戻り値）格納用
		Dim errCode As Short ' 関数処理結果（戻り値）格納用
		Dim rtnByte As Integer
		Dim Cnt As Integer
		Dim errFlg As Short
		Dim StMailNo As Integer

		Dim strText1 As String = ""
		Dim strErrString As String = "" ' エラーメッセージ表示用
		Dim strHtmlFlag As String = "" ' HTML記述部分保持用

		Dim bit7str As String 'ASCIIメール判定文字列
		Dim str7bit As String '7bit判定文字列

		Dim strTimeStamp As String
		Dim chkChar As Byte
		Dim aryHash As Byte()
		Dim aryTimeStamp As Byte()
		Dim objMd5 As MD5CryptoServiceProvider
		Dim strDigest As String
		Dim sbHash As System.Text.StringBuilder

		Dim bdata As Byte()
		Dim bdata2 As Byte()
		Dim lSize As Integer
		Dim lSize2 As Long
		Dim CheckCrLfNum As Integer ' 「IndexOf関数」戻り値用
		Dim intTy As Integer
		Dim tmpTextMessage As String
		Dim dtNow As DateTime

		OldErrMsg = ""

		' Clears any earlier stop request. The loops poll `StopFlag` after `Application.DoEvents`
		' so that the UI can set it mid-run.
		StopFlag = 0
		salut = ""

		Application.DoEvents()

		' Cleared before the field and link lookups. A true value after them makes the function
		' return -110 with a table-not-found result text.
		NothingDBFlg = False
		intAutoNumFlag = 0

		lngLinkNumMax = 0

		' The lookups that follow differ only in their arguments: file-based types (0, 1, 10, 11)
		' use the table file name, while server-based types (20, 21, 30, 40) use server and
		' database names. Any other type skips the link check. A negative link maximum returns
		' -104.
		Call getFieldName(tableName.TrimEnd())

		Select Case dbFileTypeFlag
			Case 0, 1, 10, 11
				lngLinkNumMax = LinkNumMax("", tableFileName.TrimEnd(), tableName.TrimEnd())

				If lngLinkNumMax < 0 Then
					getMail = -104
					Exit Function
				End If

			Case 20, 21, 30, 40
				lngLinkNumMax = LinkNumMax(ServerName.TrimEnd(), DatabaseName.TrimEnd(), tableName.TrimEnd())

				If lngLinkNumMax < 0 Then
					getMail = -104
					Exit Function
				End If

		End Select

		If NothingDBFlg = True Then
			rtnInfo(tmpCount).Result = "テーブルが見つかりませんでした。"
			getMail = -110
			Exit Function
		End If

		' Table mode 2 also needs the Excel field definitions. A -53 result from the loader
		' becomes -111, and any other negative result becomes -112.
		If TableMode = 2 Then
			rtnCode = getExcelFieldName(csvDefFileName)

			If rtnCode < 0 Then
				If rtnCode = -53 Then
					getMail = -111
					Exit Function
				Else
					getMail = -112
					Exit Function
				End If
			End If
		End If

		' The first sub-table repeats the main table checks with the same codes: -104 for a failed
		' link lookup, and -111 or -112 for the Excel definitions.
		If subTableFlag = True Then
			Dim sublinkcount As Long = 0

			' A sub-table named "order" is refused with -113 before any lookup runs. The second
			' sub-table has the same rule.
			If RTrim(subTableName) = "order" Then
				getMail = -113
				Exit Function
			End If

			Call SubTable1.getSubFieldName(RTrim(subTableName))

			Select Case dbFileTypeFlag
				Case 0, 1, 10, 11
					sublinkcount = SubTable1.SubLinkNumMax(RTrim(ServerName), RTrim(tableFileName), RTrim(subTableName))

					If sublinkcount < 0 Then
						getMail = -104
						Exit Function
					End If
				Case 20, 21, 30, 40

					sublinkcount = SubTable1.SubLinkNumMax(RTrim(ServerName), RTrim(DatabaseName), RTrim(subTableName))

					If sublinkcount < 0 Then
						getMail = -104
						Exit Function
					End If
			End Select

			rtnCode = SubTable1.getSubExcelFieldName(subExcelFileName)

			If rtnCode < 0 Then
				If rtnCode = -53 Then
					getMail = -111
					Exit Function
				Else
					getMail = -112
					Exit Function
				End If
			End If

			' The second sub-table is only checked when the first is enabled, because this block
			' sits inside the first sub-table's `If`.
			If subTableFlag2 = True Then
				If RTrim(subTableName2) = "order" Then
					getMail = -113
					Exit Function
				End If

				Select Case dbFileTypeFlag
					Case 0, 1, 10, 11
						If SubTable2.getSubFieldName2(RTrim(ServerName), RTrim(tableFileName), RTrim(subTableName2)) < 0 Then
							getMail = -104
							Exit Function
						End If
					Case 20, 21, 30, 40
						If SubTable2.getSubFieldName2(RTrim(ServerName), _
						RTrim(DatabaseName), RTrim(subTableName2)) < 0 Then
							getMail = -104
							Exit Function
						End If
				End Select

				rtnCode = SubTable2.getSubExcelFieldName2(subExcelFileName2)

				If rtnCode < 0 Then
					If rtnCode = -53 Then
						getMail = -111
						Exit Function
					Else
						getMail = -112
						Exit Function
					End If
				End If
			End If
		End If

		' Per-run tallies that feed the summary text and the `rtnOK`, `rtnNG` and `delNG` fields
		' at the end.
		OkCnt = 0
		DelCnt = 0
		BadCnt = 0
		SkipCnt = 0
		DelFlag = 0
		ngFlg = 0

		strFID = ""

		' With the date filter active and all messages requested, `MsgReceiveFlag` 0 skips the
		' UIDL resume step, so scanning starts from message 1.
		If ConnMode = 1 Then
			If AllMsg = True Then
				MsgReceiveFlag = 0
			End If
		End If

		' The plain branch uses `SendData` and `ReceiveData` with replies read from `_recMsg`. The
		' TLS branch writes bytes to `_sslstream` and reads replies into `salut`. The two branches
		' follow the same command sequence.
		If Not blnSslReceive Then

			Try
				' Any connect or stream failure returns 100 before a single command is sent.
				tcpclnt.Connect(strPOP3ServerName, POP3PortNum)

				'GetStreamは送受信に使われるNetworkStreamオブジェクトを返す。
				_stream = tcpclnt.GetStream()

			Catch ex As Exception
				getMail = 100
				Exit Function
			End Try

			' Reads the server greeting into `_recMsg`. The APOP branch below takes its timestamp
			' from this reply, so this read must come before login.
			ReceiveData()

			' The rule's APOP setting chooses the login.
			tmpAuthMeth = Apop
			' USER/PASS login. A rejected USER or PASS sends QUIT, closes the client and returns
			' 101.
			If tmpAuthMeth = 0 Then
				'USERコマンドとパスワードをサーバーに送信する
				SendData("USER " & strPop3Account & vbCrLf)

				ReceiveData()

				If _recMsg.StartsWith("+OK") Then
					'PASSコマンドとパスワードをサーバーに送信する
					SendData("PASS " & strPop3Password & vbCrLf)
					ReceiveData()

					If Not _recMsg.StartsWith("+OK") Then
						SendData("QUIT" & vbCrLf)
						ReceiveData()
						tcpclnt.Close()
						getMail = 101
						Exit Function
					End If
				Else
					SendData("QUIT" & vbCrLf)
					ReceiveData()
					tcpclnt.Close()
					getMail = 101
					Exit Function
				End If
			Else
				'APOPコマンドでサーバーに認証する
				strTimeStamp = _recMsg.Substring(_recMsg.IndexOf("<"c), _recMsg.IndexOf(">"c) - _recMsg.IndexOf("<"c) + 1)
				' The timestamp is the greeting text from '<' to '>' inclusive. For "+OK ready
				' <1.2@host>", '<' is at index 10 and '>' at 19, so the length is 19-10+1 = 10.
				' The password is then appended before hashing.
				strTimeStamp &= strPop3Password
				objMd5 = New MD5CryptoServiceProvider()
				aryTimeStamp = System.Text.Encoding.Default.GetBytes(strTimeStamp)
				' The MD5 digest of the Default-encoded bytes is written as two lowercase hex
				' digits per byte, giving 32 characters for the 16-byte hash.
				aryHash = objMd5.ComputeHash(aryTimeStamp)
				sbHash = New System.Text.StringBuilder()
				For Each chkChar In aryHash
					sbHash.Append(chkChar.ToString("x2"))
				Next
				strDigest = sbHash.ToString().ToLower()

				SendData("APOP " & strPop3Account & " " & strDigest & vbCrLf)
				ReceiveData()

				If Not _recMsg.StartsWith("+OK") Then
					SendData("QUIT" & vbCrLf)
					ReceiveData()
					tcpclnt.Close()
					getMail = 101
					Exit Function
				End If
			End If

			' UIDL resume: the listing is matched by `LastReadMsgNo` to find the last message
			' already handled, and downloading starts at the next number.
			If MsgReceiveFlag <> 0 Then
				'各メールのＩＤを取得
				SendData("UIDL " & vbCrLf)

				b = ""
				MsgCount = 0

				'P-OP3サーバーからデータを受信する
				Do
					' `New Byte(2048)` gives 2049 elements, because VB takes the upper bound. Each
					' `Read` returns up to that many bytes, and only the bytes actually read are
					' copied into `bdata2`.
					bdata = New Byte(2048) {}
					lSize = -1
					'２０４８バイトずつ受信する
					lSize = _stream.Read(bdata, 0, bdata.Length)

					bdata2 = New Byte(lSize - 1) {}

					Array.Copy(bdata, bdata2, lSize)

					_recMsg = System.Text.Encoding.UTF8.GetString(bdata2)

					' Only the start of each chunk is checked for "-ERR", so an error reply is
					' caught when it arrives as the first bytes of a read.
					If _recMsg.StartsWith("-ERR") Then
						SendData("QUIT" & vbCrLf)
						ReceiveData()
						tcpclnt.Close()
						getMail = 104
						Exit Function
					End If

					' The first chunk starts the buffer. Later chunks grow it by `lSize` and are
					' appended at the old length, so `aryAllByte` always holds every byte received
					' for this command.
					If MsgCount = 0 Then
						aryAllByte = CType(bdata2.Clone(), Byte())
					Else
						lSize2 = aryAllByte.Length
						Array.Resize(aryAllByte, aryAllByte.Length + lSize)
						Array.Copy(bdata2, 0, aryAllByte, lSize2, bdata2.Length)
					End If

					' The whole buffer is re-decoded after each chunk so the terminating CRLF "."
					' CRLF is found even when it is split across two reads. The loop also ends
					' when a read yields no text.
					b = System.Text.Encoding.UTF8.GetString(aryAllByte)

					MsgCount = MsgCount + 1
				Loop Until b.IndexOf(vbCrLf & "." & vbCrLf) + 1 > 0 OrElse _recMsg = ""

				If b.StartsWith("+OK") Then

					Dim salutF As String

					salutF = b
					' An empty UIDL listing ends the session with 102.
					If salutF = OldErrMsg Or salutF = "" Then
						SendData("QUIT" & vbCrLf)
						ReceiveData()
						tcpclnt.Close()
						getMail = 102
						Exit Function
					End If

					tmpUidl = b
					If tmpUidl.StartsWith("+OK") Then
						' Drops the "+OK" status line up to its carriage return and turns the
						' final CRLF "." CRLF into a plain CRLF. This leaves only the listing
						' lines for `LastReadMsgNo`.
						CheckCrLfNum = tmpUidl.IndexOf(vbCrLf)
						tmpUidl = tmpUidl.Substring(CheckCrLfNum + 1)
					End If
					tmpUidl = Replace(tmpUidl, vbCrLf & "." & vbCrLf, vbCrLf)

					' If `LastReadMsgNo` returns 4, for example, `StMailNo` becomes 5 and messages
					' 1 to 4 are not fetched again.
					lngLastNum = LastReadMsgNo(rid, tmpUidl)
					StMailNo = lngLastNum + 1

				Else
					SendData("QUIT" & vbCrLf)
					ReceiveData()
					tcpclnt.Close()
					getMail = 103

					Exit Function
				End If

			Else
				StMailNo = 1
			End If

			'メール全件数を取得
			SendData("STAT" & vbCrLf)
			ReceiveData()

			If _recMsg.StartsWith("+OK") Then
				' STAT replies "+OK count size". For "+OK 5 1200" the last space is at index 5, so
				' `Substring(4, 1)` gives "5". `Option Strict Off` lets the string convert to
				' `Long` implicitly.
				lngMailAllCount = _recMsg.Substring(4, _recMsg.LastIndexOf(" ") - 4)

				If MsgReceiveFlag = 0 Then
					lngMailCount = lngMailAllCount
				Else
					lngMailCount = lngMailAllCount - lngLastNum
				End If

				' An empty mailbox clears the stored UIDL data when resuming is on, then quits
				' with 102.
				If lngMailAllCount = 0 Then
					If MsgReceiveFlag = 1 Then
						Call UidlClear()
					End If

					SendData("QUIT" & vbCrLf)
					ReceiveData()
					tcpclnt.Close()
					getMail = 102

					Exit Function
				End If

				F_Calvibex.ProgressBar1.Visible = True
				F_Calvibex.ProgressBar1.Minimum = 0
				F_Calvibex.ProgressBar1.Maximum = 100
			Else
				SendData("QUIT" & vbCrLf)
				ReceiveData()
				tcpclnt.Close()
				getMail = 103

				Exit Function
			End If

			' When every message was already handled, the session is closed here and the loop
			' below runs no iterations.
			If StMailNo > lngMailAllCount Then
				SendData("QUIT" & vbCrLf)
				ReceiveData()
				tcpclnt.Close()
			End If
			' `lngMailNo` is not declared locally. After the loop it still holds the number
			' reached, which `UidlCopy` uses when a stop was requested.
			For lngMailNo = StMailNo To lngMailAllCount
				If lngMailNo > lngMailAllCount Then
					Exit For
				End If

				Application.DoEvents()
				CheckSubFlag = 0

				' A stop requested through the UI during `DoEvents` ends the session before the
				' next message is fetched.
				If StopFlag = 1 Then
					SendData("QUIT" & vbCrLf)
					ReceiveData()
					tcpclnt.Close()

					Exit For
				End If


				dtNow = Now()
				' The file ID is the current time as 14 digits (yyyyMMddHHmmss) followed by the
				' message number and "_", so message 7 gets the 14 digits then "7_".
				strFID = dtNow.ToString("yyyyMMddHHmmss") & Convert.ToString(lngMailNo) & "_"

				' Percentage of the mailbox reached. For message 3 of 12 this is 3/12*100 = 25.
				F_Calvibex.ProgressBar1.Value = (lngMailNo / lngMailAllCount) * 100

				F_Calvibex.lblState.Text = "メール受信処理中  " & lngMailNo & "/" & lngMailAllCount

				' `TOP n 0` returns only the header lines. The same accumulate-until-terminator
				' loop reads it, and the result becomes `tmpHeader`.
				MsgCount = 0
				'メールTOPを取得
				SendData("TOP " + lngMailNo.ToString + " 0" + vbCrLf)

				b = ""

				'P-OP3サーバーからデータを受信する
				Do
					bdata = New Byte(2048) {}
					lSize = -1
					'２０４８バイトずつ受信する

					Try
						' Only this read is guarded. A failure closes the client and returns 104
						' without sending QUIT.
						lSize = _stream.Read(bdata, 0, bdata.Length)
					Catch ex As Exception
						tcpclnt.Close()
						getMail = 104
						Exit Function
					End Try

					bdata2 = New Byte(lSize - 1) {}

					Array.Copy(bdata, bdata2, lSize)

					_recMsg = System.Text.Encoding.UTF8.GetString(bdata2)

					If _recMsg.StartsWith("-ERR") Then
						SendData("QUIT" & vbCrLf)
						ReceiveData()
						tcpclnt.Close()
						getMail = 104
						Exit Function
					End If

					If MsgCount = 0 Then
						aryAllByte = CType(bdata2.Clone(), Byte())
					Else
						lSize2 = aryAllByte.Length
						Array.Resize(aryAllByte, aryAllByte.Length + lSize)
						Array.Copy(bdata2, 0, aryAllByte, lSize2, bdata2.Length)
					End If

					b = System.Text.Encoding.UTF8.GetString(aryAllByte)

					MsgCount = MsgCount + 1

				Loop Until b.IndexOf(vbCrLf & "." & vbCrLf) + 1 > 0 OrElse _recMsg = ""

				'マルチパート判定に使用
				tmpHeader = Replace(b, vbCrLf & "." & vbCrLf, vbCrLf)

				' Date filter for `ConnMode` 1. A header date before `dtDT1` skips the message
				' (closing the session if it is the last one), and a date after `dtDT2` quits and
				' ends the loop. If the date cannot be parsed, the empty `Catch` lets the message
				' go on to normal processing.
				Try

					If ConnMode = 1 Then
						strHeaderDate = getDate(tmpHeader, tmpHeader.ToLower())
						'受信日時＜開始日時の場合
						If CDate(strHeaderDate) < dtDT1 Then
							Select Case lngMailNo
								Case lngMailAllCount
									SendData("QUIT" & vbCrLf)
									ReceiveData()
									tcpclnt.Close()
							End Select

							GoTo pass_flg
						End If
						'受信日時＞終了日時の場合
						If CDate(strHeaderDate) > dtDT2 Then

							SendData("QUIT" & vbCrLf)
							ReceiveData()
							tcpclnt.Close()
							Exit For
						End If
					End If

				Catch ex As Exception
				End Try

				' The subject is read from shared header state rather than from an argument, so it
				' must follow the assignment of `tmpHeader`.
				strHeaderSubject = getHeaderSubject()

				tmpTextMessage = tmpHeader

				If _recMsg.StartsWith("-ERR") Then
					SendData("QUIT" & vbCrLf)
					ReceiveData()
					tcpclnt.Close()
					getMail = 104
					Exit Function
				End If

				errCode = 0

				' -1 means the subject does not select this message. It is skipped without LIST or
				' RETR, and the session is closed if it is the last message.
				CheckSubFlag = checkSubject(strHeaderSubject)

				Select Case CheckSubFlag
					Case -1
						Select Case lngMailNo
							Case lngMailAllCount
								SendData("QUIT" & vbCrLf)
								ReceiveData()
								tcpclnt.Close()
						End Select
					Case Else

						piece = 0
						SkipFlag = 0

						'メールサイズを取得
						SendData("LIST " + lngMailNo.ToString + vbCrLf)
						ReceiveData()

						If _recMsg.StartsWith("+OK") Then
							MaxSize = 0

							' LIST replies "+OK n size". `Str` adds a leading space, so for
							' message 3, `Str(3)` is " 3" and the start is 2+5 = 7. `Mid` from
							' position 7 of "+OK 3 1500" gives "1500", which `Val` reads as 1500.
							MaxSize = CInt(Val(Mid(_recMsg, Str(lngMailNo).Length + 5)))
						Else
							SendData("QUIT" & vbCrLf)
							ReceiveData()
							tcpclnt.Close()
							' A failed LIST closes the session but jumps to the loop's end instead
							' of returning, so the next iteration sends on a closed connection.
							GoTo pass_flg
						End If


						MsgCount = 0

						'メール全体を取得
						SendData("RETR " + lngMailNo.ToString + vbCrLf)

						b = ""

						'P-OP3サーバーからデータを受信する
						Do
							' RETR uses the same chunk loop, which also stops when a read returns
							' 0 bytes or the stream stops being readable. An error reply returns
							' 107.
							bdata = New Byte(2048) {}
							lSize = -1
							'２０４８バイトずつ受信する
							lSize = _stream.Read(bdata, 0, bdata.Length)

							bdata2 = New Byte(lSize - 1) {}

							Array.Copy(bdata, bdata2, lSize)

							_recMsg = System.Text.Encoding.UTF8.GetString(bdata2)

							If _recMsg.StartsWith("-ERR") Then
								SendData("QUIT" & vbCrLf)
								ReceiveData()
								tcpclnt.Close()
								getMail = 107
								Exit Function
							End If
							If MsgCount = 0 Then
								aryAllByte = CType(bdata2.Clone(), Byte())
							Else
								lSize2 = aryAllByte.Length
								Array.Resize(aryAllByte, aryAllByte.Length + lSize)
								Array.Copy(bdata2, 0, aryAllByte, lSize2, bdata2.Length)
							End If

							b = System.Text.Encoding.UTF8.GetString(aryAllByte)
							MsgCount = MsgCount + 1
						Loop Until b.IndexOf(vbCrLf & "." & vbCrLf) + 1 > 0 _
							OrElse lSize = 0 OrElse Not _stream.CanRead

						If _recMsg.StartsWith("-ERR") Then
							SendData("QUIT" & vbCrLf)
							ReceiveData()
							tcpclnt.Close()
							getMail = -105
							Exit Function
						End If


						'iso-2022-jp(cp932)以外であれば変換。
						Dim strCodeTmp As String = CheckCharset(b).ToLower

						' The buffer was decoded as UTF-8. When the declared charset is cp932,
						' shift_jis or none, the same raw bytes are decoded again with code page
						' 932. Any other charset keeps the UTF-8 text.
						If strCodeTmp = "cp932" Or strCodeTmp = "shift_jis" Or strCodeTmp = "" Then
							b = System.Text.Encoding.GetEncoding(932).GetString(aryAllByte)
						End If

						strText1 = b
						strText1 = Replace(strText1, vbCrLf & "." & vbCrLf, vbCrLf)
						' The terminator is reduced to a CRLF before `AsciiMailSplit` runs. An
						' empty result counts the message as out of scope (`SkipCnt`), and it is
						' not stored.
						strText1 = AsciiMailSplit(strText1, 0)

						'Top 判定用メール情報退避
						TmpMessage = strText1

						' The header getters read the shared `TmpMessage` set just above, so this
						' assignment must come first.
						If TmpMessage <> "" Then
							strHeaderFrom = getHeaderFrom()

							strHeaderTo = getHeaderTo()

							strHeaderReplyTo = getHeaderReplyTo()
							strHeaderMessageID = getHeaderMessageID()

							' Without the date filter, the date is not yet known, so it is taken
							' from the TOP header here.
							If ConnMode = 0 Then
								strHeaderDate = getDate(tmpHeader, tmpHeader.ToLower())
							End If

							SkipFlag = 0

							' Modes 1 and 2 store the full message and then the sub-table rows.
							' Mode 3 stores only the TOP header text. Mode 4 collates, choosing
							' the routine by `CollateType`. Each mode counts a zero result as
							' success and marks it for deletion, and logs any other result.
							Select Case TableMode
								Case 1, 2
									setTextData(TmpMessage)
									errCode = addNewData()
									' Sub-table data is only written after the main row succeeded,
									' and its result replaces `errCode`.
									If subTableFlag = True And errCode = 0 Then
										errCode = SubTable1.setSubTableData()
									End If

									If ngFlg = 1 Then
										errCode = -100
										ngFlg = 0
									End If

									If errCode = 0 Then
										SkipFlag = 1
										OkCnt = OkCnt + 1
									Else
										Call addMailLog(errCode)

										If SendErrFlag = True Then
											Call setErrMail(errCode)
										End If

										NgCnt = NgCnt + 1
									End If
								Case 3
									setTextData(tmpTextMessage)
									errCode = AddNewMsgData()

									If ngFlg = 1 Then
										errCode = -100
										ngFlg = 0
									End If

									If errCode = 0 Then
										SkipFlag = 1
										OkCnt = OkCnt + 1
									Else
										Call addMailLog(errCode)

										If SendErrFlag = True Then
											Call setErrMail(errCode)
										End If

										NgCnt = NgCnt + 1
									End If
								Case 4
									If CollateType < 2 Then
										errCode = CollateMailData()
									Else
										errCode = CollateMailData2()
									End If
									If ngFlg = 1 Then
										errCode = -100
										ngFlg = 0
									End If

									If errCode = 0 Then
										SkipFlag = 1
										OkCnt = OkCnt + 1
									Else
										Call addMailLog(errCode)

										If SendErrFlag = True Then
											Call setErrMail(errCode)
										End If

										NgCnt = NgCnt + 1
									End If
							End Select

							' An empty error code means success in the list row and the shared
							' `strErrorCode`.
							If errCode = 0 Then
								strErrorCode = ""
							Else
								strErrorCode = errCode.ToString()
							End If

							' Adds one list row per stored message. The number and size also
							' appear zero-padded (8 and 10 digits), so as text they compare in
							' numeric order, for example "00000009" before "00000010".
							Dim strData() As String = {lngMailNo, strErrorCode, strHeaderFrom, strHeaderSubject, strHeaderDate, strHeaderType, MaxSize, strHeaderTo, lngMailNo.ToString().PadLeft(8, "0"c), MaxSize.ToString().PadLeft(10, "0"c)}
							F_Calvibex.ReceiveMailList.Items.Add(New ListViewItem(strData))
							Dim iCount As Integer = F_Calvibex.ReceiveMailList.Items.Count - 1
							F_Calvibex.ReceiveMailList.EnsureVisible(iCount)
						Else
							errFlg = 1
							SkipCnt = SkipCnt + 1
						End If

						' With `delMale` 0 nothing is deleted, and the session just closes after
						' the last message. With 1, only messages whose processing succeeded
						' (`SkipFlag` 1) get DELE.
						Select Case delMale
							Case 0
								If lngMailNo = lngMailAllCount Then
									SendData("QUIT" & vbCrLf)
									ReceiveData()
									tcpclnt.Close()
								End If
							Case 1

								If SkipFlag = 1 Then
									' POP3 removes messages marked by DELE when the session ends
									' with QUIT. A refused DELE quits and returns 103.
									SendData("DELE " + lngMailNo.ToString + vbCrLf)
									ReceiveData()
									If _recMsg.StartsWith("-ERR") Then
										SendData("QUIT" & vbCrLf)
										ReceiveData()
										tcpclnt.Close()
										getMail = 103

										Exit Function
									End If
									DelCnt = DelCnt + 1

									If lngMailNo = lngMailAllCount Then
										SendData("QUIT" & vbCrLf)
										ReceiveData()
										tcpclnt.Close()
									End If
								End If

								' After the last message, the timer is stopped and the progress
								' display reset. The status text depends on `TableMode` and
								' `NoCount`.
								If lngMailNo = lngMailAllCount Then
									SendData("QUIT" & vbCrLf)
									ReceiveData()
									tcpclnt.Close()

									F_Calvibex.Timer1.Enabled = False
									F_Calvibex.ProgressBar1.Value = 0
									F_Calvibex.ProgressBar1.Visible = False
									If TableMode = 4 And NoCount > 0 Then
										F_Calvibex.lblState.Text = "照合処理待機中"
									Else
										F_Calvibex.lblState.Text = "処理終了"
									End If
								End If

						End Select

						strText1 = ""

						' A stop noticed after a message has been processed ends the session here.
						' The log entry for that message is then not written.
						If StopFlag = 1 Then
							SendData("QUIT" & vbCrLf)
							ReceiveData()
							tcpclnt.Close()

							Exit For
						End If

						' Records the received message with its LIST size once per processed
						' message.
						Cnt = addReceiveMailLog(MaxSize)
				End Select

pass_flg:
			Next

			' With resuming on, `UidlCopy` gets 0 after a full run. After a stop it gets the
			' number before the message at which the loop ended.
			If MsgReceiveFlag = 1 Then
				If StopFlag = 0 Then
					rtnByte = UidlCopy(rid, 0)
				Else
					rtnByte = UidlCopy(rid, lngMailNo - 1)
				End If
			End If

			' An accumulated error text is only shown in a dialog when not running in automatic
			' mode.
			If strErrString <> "" And autoConnectMode = False Then
				MessageBox.Show(strErrString, _AssemblyName, _
					MessageBoxButtons.OK, MessageBoxIcon.Error)
			End If

			If StopFlag = 1 Then
				MessageBox.Show("受信処理を中止しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
				F_Calvibex.ProgressBar1.Minimum = 0
				F_Calvibex.ProgressBar1.Value = 0
				F_Calvibex.ProgressBar1.Visible = False
				F_Calvibex.lblState.Text = "処理を中止しました。"
			End If

		Else

			Try
				' The TLS branch only supports port 995. Any other port returns 100 without
				' connecting.
				If POP3PortNum = 995 Then
					tcpclnt.Connect(strPOP3ServerName, POP3PortNum)

					'GetStreamは送受信に使われるNetworkStreamオブジェクトを返す。
					_stream = tcpclnt.GetStream()

					' Wraps the network stream in TLS, with `ValidateServerCertificate` deciding
					' whether the server certificate is accepted during `AuthenticateAsClient`.
					_sslstream = New SslStream(_stream, False, AddressOf ValidateServerCertificate, Nothing)

					'サーバーの認証を行う
					_sslstream.AuthenticateAsClient(strPOP3ServerName)
				Else
					getMail = 100
					Exit Function
				End If

			Catch ex As Exception
				' Connection or handshake failure closes the client and returns 100.
				tcpclnt.Close()
				getMail = 100
				Exit Function
			End Try

			salut = ReadMessage(_sslstream)

			'USERコマンドとパスワードをサーバーに送信する
			Dim sendBytes As Byte()

			' This branch always logs in with USER/PASS, and the APOP setting is not consulted.
			' Failures quit, close both streams and return 101.
			sendBytes = System.Text.Encoding.UTF8.GetBytes("USER " + strPop3Account + vbCrLf)
			_sslstream.Write(sendBytes)
			_sslstream.Flush()

			salut = ReadMessage(_sslstream)

			If salut.StartsWith("+OK") Then
				'PASSコマンドとパスワードをサーバーに送信する
				sendBytes = System.Text.Encoding.UTF8.GetBytes("PASS " + strPop3Password + vbCrLf)
				_sslstream.Write(sendBytes)
				_sslstream.Flush()

				salut = ReadMessage(_sslstream)

				If Not salut.StartsWith("+OK") Then
					'QUITコマンドをサーバーに送信する
					sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
					_sslstream.Write(sendBytes)
					_sslstream.Flush()

					salut = ReadMessage(_sslstream)

					_sslstream.Close()
					tcpclnt.Close()
					getMail = 101
					Exit Function
				End If
			Else
				'QUITコマンドをサーバーに送信する
				sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
				_sslstream.Write(sendBytes)
				_sslstream.Flush()

				salut = ReadMessage(_sslstream)

				_sslstream.Close()
				tcpclnt.Close()
				getMail = 101
				Exit Function
			End If

			' Same UIDL resume as the plain branch, reading chunks from the TLS stream into
			' `salut`.
			If MsgReceiveFlag <> 0 Then
				sendBytes = System.Text.Encoding.UTF8.GetBytes("UIDL " & vbCrLf)

				_sslstream.Write(sendBytes)
				_sslstream.Flush()

				b = ""
				MsgCount = 0

				'P-OP3サーバーからデータを受信する
				Do
					bdata = New Byte(2048) {}
					lSize = -1
					'２０４８バイトずつ受信する
					lSize = _sslstream.Read(bdata, 0, bdata.Length)

					bdata2 = New Byte(lSize - 1) {}

					Array.Copy(bdata, bdata2, lSize)
					salut = System.Text.Encoding.UTF8.GetString(bdata2)

					If salut.StartsWith("-ERR") Then
						sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
						_sslstream.Write(sendBytes)
						_sslstream.Flush()

						salut = ReadMessage(_sslstream)

						_sslstream.Close()
						tcpclnt.Close()
						getMail = 104
						Exit Function
					End If

					If MsgCount = 0 Then
						aryAllByte = CType(bdata2.Clone(), Byte())
					Else
						lSize2 = aryAllByte.Length
						Array.Resize(aryAllByte, aryAllByte.Length + lSize)
						Array.Copy(bdata2, 0, aryAllByte, lSize2, bdata2.Length)
					End If

					b = System.Text.Encoding.UTF8.GetString(aryAllByte)

					MsgCount = MsgCount + 1
				Loop Until b.IndexOf(vbCrLf & "." & vbCrLf) + 1 > 0 OrElse salut = ""

				If b.StartsWith("+OK") Then

					Dim salutF As String

					salutF = b
					If salutF = OldErrMsg Or salutF = "" Then
						sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
						_sslstream.Write(sendBytes)
						_sslstream.Flush()

						salut = ReadMessage(_sslstream)

						_sslstream.Close()
						tcpclnt.Close()
						getMail = 102
						Exit Function
					End If

					' The status line is removed and the terminator normalised as in the plain
					' branch before `LastReadMsgNo` picks the resume point.
					tmpUidl = b
					If tmpUidl.StartsWith("+OK") Then
						intTy = tmpUidl.IndexOf(vbCrLf)
						tmpUidl = tmpUidl.Substring(intTy + 1)
					End If
					tmpUidl = Replace(tmpUidl, vbCrLf & "." & vbCrLf, vbCrLf)

					lngLastNum = LastReadMsgNo(rid, tmpUidl)
					StMailNo = lngLastNum + 1
				Else
					sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
					_sslstream.Write(sendBytes)
					_sslstream.Flush()
					salut = ReadMessage(_sslstream)
					_sslstream.Close()
					tcpclnt.Close()
					getMail = 103
					Exit Function
				End If
			Else
				StMailNo = 1
			End If

			'メール全件数を取得
			sendBytes = System.Text.Encoding.UTF8.GetBytes("STAT" & vbCrLf)

			_sslstream.Write(sendBytes)
			_sslstream.Flush()

			salut = ReadMessage(_sslstream)

			If salut.StartsWith("+OK") Then
				' Same STAT parsing as the plain branch. Here the reply comes from `ReadMessage`
				' instead of `_recMsg`.
				lngMailAllCount = salut.Substring(4, salut.LastIndexOf(" ") - 4)

				If MsgReceiveFlag = 0 Then
					lngMailCount = lngMailAllCount
				Else
					lngMailCount = lngMailAllCount - lngLastNum
				End If


				If lngMailAllCount = 0 Then
					If MsgReceiveFlag = 1 Then
						Call UidlClear()
					End If

					sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
					_sslstream.Write(sendBytes)
					_sslstream.Flush()
					salut = ReadMessage(_sslstream)
					_sslstream.Close()
					tcpclnt.Close()
					getMail = 102
					Exit Function
				End If

				F_Calvibex.ProgressBar1.Visible = True
				F_Calvibex.ProgressBar1.Minimum = 0
				F_Calvibex.ProgressBar1.Maximum = 100
			Else
				sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
				_sslstream.Write(sendBytes)
				_sslstream.Flush()
				salut = ReadMessage(_sslstream)
				_sslstream.Close()
				tcpclnt.Close()
				getMail = 103
				Exit Function
			End If

			' When nothing new remains, the TLS session closes and the loop below runs no
			' iterations.
			If StMailNo > lngMailAllCount Then
				sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
				_sslstream.Write(sendBytes)
				_sslstream.Flush()
				salut = ReadMessage(_sslstream)
				_sslstream.Close()
				tcpclnt.Close()
			End If
			' Each iteration mirrors the plain loop: stop check, TOP, date filter, subject check,
			' LIST, RETR, store, optional DELE. Only the transport and the reply variable differ.
			For lngMailNo = StMailNo To lngMailAllCount
				Application.DoEvents()
				CheckSubFlag = 0

				If StopFlag = 1 Then
					sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
					_sslstream.Write(sendBytes)
					_sslstream.Flush()
					salut = ReadMessage(_sslstream)
					_sslstream.Close()
					tcpclnt.Close()
					Exit For
				End If

				dtNow = Now()
				strFID = dtNow.ToString("yyyyMMddHHmmss") & Convert.ToString(lngMailNo) & "_"

				F_Calvibex.ProgressBar1.Value = (lngMailNo / lngMailAllCount) * 100
				F_Calvibex.lblState.Text = "メール受信処理中  " & lngMailNo & "/" & lngMailAllCount
				'メールTOPを取得
				sendBytes = System.Text.Encoding.UTF8.GetBytes("TOP " + lngMailNo.ToString + " 0" + vbCrLf)
				_sslstream.Write(sendBytes)
				_sslstream.Flush()

				b = ""
				MsgCount = 0

				'P-OP3サーバーからデータを受信する
				Do
					bdata = New Byte(2048) {}
					lSize = -1
					'２０４８バイトずつ受信する
					lSize = _sslstream.Read(bdata, 0, bdata.Length)

					bdata2 = New Byte(lSize - 1) {}

					Array.Copy(bdata, bdata2, lSize)
					salut = System.Text.Encoding.UTF8.GetString(bdata2)

					If salut.StartsWith("-ERR") Then
						sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
						_sslstream.Write(sendBytes)
						_sslstream.Flush()
						salut = ReadMessage(_sslstream)
						_sslstream.Close()
						tcpclnt.Close()
						getMail = 104
						Exit Function
					End If

					If MsgCount = 0 Then
						aryAllByte = CType(bdata2.Clone(), Byte())
					Else
						lSize2 = aryAllByte.Length
						Array.Resize(aryAllByte, aryAllByte.Length + lSize)
						Array.Copy(bdata2, 0, aryAllByte, lSize2, bdata2.Length)
					End If

					b = System.Text.Encoding.UTF8.GetString(aryAllByte)

					MsgCount = MsgCount + 1
				Loop Until b.IndexOf(vbCrLf & "." & vbCrLf) + 1 > 0 OrElse salut = ""

				' The TOP text with its terminator turned into a CRLF, used for date, subject and
				' mode 3 storage.
				tmpHeader = Replace(b, vbCrLf & "." & vbCrLf, vbCrLf)

				Try

					' Same date window as the plain branch. A message before `dtDT1` jumps to
					' `pass_end`, and one after `dtDT2` ends the session and the loop.
					If ConnMode = 1 Then
						strHeaderDate = getDate(tmpHeader, tmpHeader.ToLower())
						'受信日時＜開始日時の場合
						If CDate(strHeaderDate) < dtDT1 Then
							Select Case lngMailNo
								Case lngMailAllCount
									sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
									_sslstream.Write(sendBytes)
									_sslstream.Flush()

									salut = ReadMessage(_sslstream)

									_sslstream.Close()
									tcpclnt.Close()
							End Select

							GoTo pass_end
						End If
						'受信日時＞終了日時の場合
						If CDate(strHeaderDate) > dtDT2 Then

							sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
							_sslstream.Write(sendBytes)
							_sslstream.Flush()

							salut = ReadMessage(_sslstream)

							_sslstream.Close()
							tcpclnt.Close()
							Exit For
						End If
					End If

				Catch ex As Exception
				End Try
				strHeaderSubject = getHeaderSubject()

				tmpTextMessage = tmpHeader

				If salut.StartsWith("-ERR") Then
					sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
					_sslstream.Write(sendBytes)
					_sslstream.Flush()
					salut = ReadMessage(_sslstream)
					_sslstream.Close()
					tcpclnt.Close()
					getMail = 104
					Exit Function
				End If

				errCode = 0

				CheckSubFlag = checkSubject(strHeaderSubject)

				Select Case CheckSubFlag
					Case -1
						Select Case lngMailNo
							Case lngMailAllCount
								sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
								_sslstream.Write(sendBytes)
								_sslstream.Flush()
								salut = ReadMessage(_sslstream)
								_sslstream.Close()
								tcpclnt.Close()
						End Select
					Case Else

						piece = 0
						SkipFlag = 0

						'メールサイズを取得
						sendBytes = System.Text.Encoding.UTF8.GetBytes("LIST " + lngMailNo.ToString + vbCrLf)
						_sslstream.Write(sendBytes)
						_sslstream.Flush()

						salut = ReadMessage(_sslstream)

						If salut.StartsWith("+OK") Then
							MaxSize = 0

							' Same LIST size parsing as the plain branch, applied to `salut`.
							MaxSize = CInt(Val(Mid(salut, Str(lngMailNo).Length + 5)))

						Else
							sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
							_sslstream.Write(sendBytes)
							_sslstream.Flush()
							salut = ReadMessage(_sslstream)
							_sslstream.Close()
							tcpclnt.Close()
							GoTo pass_end
						End If

						'メール全体を取得
						'サーバに送信する
						sendBytes = System.Text.Encoding.UTF8.GetBytes("RETR " + lngMailNo.ToString + vbCrLf)
						_sslstream.Write(sendBytes)
						_sslstream.Flush()

						b = ""
						MsgCount = 0

						'P-OP3サーバーからデータを受信する
						Do
							bdata = New Byte(2048) {}
							lSize = -1
							'２０４８バイトずつ受信する
							lSize = _sslstream.Read(bdata, 0, bdata.Length)

							' The loop's end test checks `CanRead` on the underlying network
							' stream `_stream`, not on `_sslstream`.
							bdata2 = New Byte(lSize - 1) {}

							Array.Copy(bdata, bdata2, lSize)
							salut = System.Text.Encoding.UTF8.GetString(bdata2)

							If salut.StartsWith("-ERR") Then
								sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
								_sslstream.Write(sendBytes)
								_sslstream.Flush()
								salut = ReadMessage(_sslstream)
								_sslstream.Close()
								tcpclnt.Close()
								getMail = 107
								Exit Function
							End If

							If MsgCount = 0 Then
								aryAllByte = CType(bdata2.Clone(), Byte())
							Else
								lSize2 = aryAllByte.Length
								Array.Resize(aryAllByte, aryAllByte.Length + lSize)
								Array.Copy(bdata2, 0, aryAllByte, lSize2, bdata2.Length)
							End If

							b = System.Text.Encoding.UTF8.GetString(aryAllByte)

							MsgCount = MsgCount + 1
						Loop Until b.IndexOf(vbCrLf & "." & vbCrLf) + 1 > 0 OrElse lSize = 0 OrElse Not _stream.CanRead

						If salut.StartsWith("-ERR") Then
							sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
							_sslstream.Write(sendBytes)
							_sslstream.Flush()
							salut = ReadMessage(_sslstream)
							_sslstream.Close()
							tcpclnt.Close()
							getMail = -105
							Exit Function
						End If

						' Same charset rule: cp932, shift_jis or no charset causes the raw bytes
						' to be decoded again with code page 932.
						Dim strCodeTmp As String = CheckCharset(b).ToLower
						'iso-2022-jp(cp932)以外であれば変換。
						If strCodeTmp = "cp932" Or strCodeTmp = "shift_jis" Or strCodeTmp = "" Then
							b = System.Text.Encoding.GetEncoding(932).GetString(aryAllByte)
						End If

						strText1 = b
						strText1 = Replace(strText1, vbCrLf & "." & vbCrLf, vbCrLf)
						strText1 = AsciiMailSplit(strText1, 0)

						'Top 判定用メール情報退避
						TmpMessage = strText1

						If TmpMessage <> "" Then
							strHeaderFrom = getHeaderFrom()

							strHeaderTo = getHeaderTo()

							strHeaderReplyTo = getHeaderReplyTo()
							strHeaderMessageID = getHeaderMessageID()

							If ConnMode = 0 Then
								strHeaderDate = getDate(tmpHeader, tmpHeader.ToLower())
							End If

							SkipFlag = 0

							Select Case TableMode
								Case 1, 2
									setTextData(TmpMessage)
									errCode = addNewData()

									If subTableFlag = True And errCode = 0 Then
										errCode = SubTable1.setSubTableData()
									End If

									If ngFlg = 1 Then
										errCode = -100
										ngFlg = 0
									End If

									If errCode = 0 Then
										SkipFlag = 1
										OkCnt = OkCnt + 1
									Else
										Call addMailLog(errCode)

										If SendErrFlag = True Then
											Call setErrMail(errCode)
										End If

										NgCnt = NgCnt + 1
									End If
								Case 3
									setTextData(tmpTextMessage)
									errCode = AddNewMsgData()

									If ngFlg = 1 Then
										errCode = -100
										ngFlg = 0
									End If

									If errCode = 0 Then
										SkipFlag = 1
										OkCnt = OkCnt + 1
									Else
										Call addMailLog(errCode)

										If SendErrFlag = True Then
											Call setErrMail(errCode)
										End If

										NgCnt = NgCnt + 1
									End If
								Case 4
									If CollateType < 2 Then
										errCode = CollateMailData()
									Else
										errCode = CollateMailData2()
									End If

									If ngFlg = 1 Then
										errCode = -100
										ngFlg = 0
									End If

									If errCode = 0 Then
										SkipFlag = 1
										OkCnt = OkCnt + 1
									Else
										Call addMailLog(errCode)

										If SendErrFlag = True Then
											Call setErrMail(errCode)
										End If

										NgCnt = NgCnt + 1
									End If
							End Select

							If errCode = 0 Then
								strErrorCode = ""
							Else
								strErrorCode = errCode.ToString()
							End If

							' Same ten-column row as the plain branch, with zero-padded number and
							' size copies.
							Dim strData() As String = {lngMailNo, strErrorCode, strHeaderFrom, strHeaderSubject, strHeaderDate, strHeaderType, MaxSize, strHeaderTo, lngMailNo.ToString().PadLeft(8, "0"c), MaxSize.ToString().PadLeft(10, "0"c)}
							F_Calvibex.ReceiveMailList.Items.Add(New ListViewItem(strData))


						Else
							errFlg = 1
							SkipCnt = SkipCnt + 1
						End If

						Select Case delMale
							Case 0
								If lngMailNo = lngMailAllCount Then
									sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
									_sslstream.Write(sendBytes)
									_sslstream.Flush()
									salut = ReadMessage(_sslstream)
									_sslstream.Close()
									tcpclnt.Close()
								End If
							Case 1

								' A successful message is marked with DELE. A refused DELE quits
								' and returns 103, and a successful one increments `DelCnt`.
								If SkipFlag = 1 Then
									sendBytes = System.Text.Encoding.UTF8.GetBytes("DELE " + lngMailNo.ToString + vbCrLf)
									_sslstream.Write(sendBytes)
									_sslstream.Flush()
									salut = ReadMessage(_sslstream)
									If salut.StartsWith("-ERR") Then
										sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
										_sslstream.Write(sendBytes)
										_sslstream.Flush()
										salut = ReadMessage(_sslstream)
										_sslstream.Close()
										tcpclnt.Close()
										getMail = 103
										Exit Function
									End If
									DelCnt = DelCnt + 1

								End If

								If lngMailNo = lngMailAllCount Then
									sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
									_sslstream.Write(sendBytes)
									_sslstream.Flush()
									salut = ReadMessage(_sslstream)
									_sslstream.Close()
									tcpclnt.Close()

									F_Calvibex.Timer1.Enabled = False
									F_Calvibex.ProgressBar1.Value = 0
									F_Calvibex.ProgressBar1.Visible = False
									If TableMode = 4 And NoCount > 0 Then
										F_Calvibex.lblState.Text = "照合処理待機中"
									Else
										F_Calvibex.lblState.Text = "処理終了"
									End If
								End If

						End Select

						strText1 = ""

						If StopFlag = 1 Then
							sendBytes = System.Text.Encoding.UTF8.GetBytes("QUIT" & vbCrLf)
							_sslstream.Write(sendBytes)
							_sslstream.Flush()
							salut = ReadMessage(_sslstream)
							_sslstream.Close()
							tcpclnt.Close()

							Exit For
						End If

						Cnt = addReceiveMailLog(MaxSize)
				End Select

pass_end:
			Next

			' Same UIDL bookkeeping as the plain branch after the TLS loop ends.
			If MsgReceiveFlag = 1 Then
				If StopFlag = 0 Then
					rtnByte = UidlCopy(rid, 0)
				Else
					rtnByte = UidlCopy(rid, lngMailNo - 1)
				End If
			End If

			If strErrString <> "" And autoConnectMode = False Then
				MessageBox.Show(strErrString, "CalvibexPRO", _
					MessageBoxButtons.OK, MessageBoxIcon.Error)
			End If

			If StopFlag = 1 Then
				MessageBox.Show("受信処理を中止しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				F_Calvibex.ProgressBar1.Minimum = 0
				F_Calvibex.ProgressBar1.Value = 0
				F_Calvibex.ProgressBar1.Visible = False
				F_Calvibex.lblState.Text = "処理を中止しました。"
			End If

		End If

		' The summary below is built from the tallies. `strNgMessage` collects the out-of-scope
		' and mismatch parts and is appended to the result text.
		strNgMessage = ""

		If BadCnt > 0 Then
			strNgMessage = CShort(BadCnt) & "通Subject不一致。"
		End If

		If SkipCnt > 0 Then
			strNgMessage = CShort(SkipCnt) & "通処理対象外。" & strNgMessage
		End If

		' The counts are joined in the order processed, errors, deleted. For example, OkCnt 3,
		' NgCnt 1 and DelCnt 3 give "3通正常処理。1通エラー。3通削除。".
		If DelCnt > 0 Then
			If OkCnt > 0 Then
				If NgCnt = 0 Then
					rtnInfo(tmpCount).Result = CShort(OkCnt) & "通正常処理。" & CShort(DelCnt) & "通削除。"
				Else
					rtnInfo(tmpCount).Result = CShort(OkCnt) & "通正常処理。" & CShort(NgCnt) & "通エラー。" & CShort(DelCnt) & "通削除。"
				End If

			Else
				If NgCnt = 0 Then
					rtnInfo(tmpCount).Result = CShort(DelCnt) & "通削除。"
				Else
					rtnInfo(tmpCount).Result = CShort(NgCnt) & "通エラー。" & CShort(DelCnt) & "通削除。"
				End If
			End If

		Else
			' Without deletions, success and error counts are reported alone. If neither exists
			' the result stays empty, so the fallback below can apply.
			If DelCnt = 0 Then
				If OkCnt > 0 Then
					If CnvCnt > 0 Then
						rtnInfo(tmpCount).Result = CShort(CnvCnt) & "通正常処理。"
					Else
						If NgCnt = 0 Then
							rtnInfo(tmpCount).Result = CShort(OkCnt) & "通正常処理。"
						Else
							rtnInfo(tmpCount).Result = CShort(OkCnt) & "通正常処理。" & CShort(NgCnt) & "通エラー。"
						End If
					End If
				Else
					If CnvCnt > 0 Then
						rtnInfo(tmpCount).Result = CShort(CnvCnt) & "通正常処理。"
					Else
						If NgCnt = 0 Then
							rtnInfo(tmpCount).Result = ""
						Else
							rtnInfo(tmpCount).Result = CShort(NgCnt) & "通エラー。"
						End If
					End If
				End If
			End If

		End If

		' When nothing was reported, the text explains why. An empty mailbox and a mailbox with
		' only already-read messages get different texts, and a collected error text takes
		' precedence over both.
		If RTrim(rtnInfo(tmpCount).Result) = "" And strNgMessage = "" Then

			If strErrString = "" Then
				If lngMailAllCount = 0 Then
					rtnInfo(tmpCount).Result = "メールボックスにメールがありません。"
				Else
					rtnInfo(tmpCount).Result = "メールボックスに未読メールがありません。"
				End If
			Else
				rtnInfo(tmpCount).Result = strErrString
			End If
		Else
			rtnInfo(tmpCount).Result = RTrim(rtnInfo(tmpCount).Result) & strNgMessage
		End If

		' The numeric counters are stored next to the text so callers can act on them without
		' parsing the summary.
		rtnInfo(tmpCount).rtnOK = OkCnt

		rtnInfo(tmpCount).rtnNG = NgCnt

		rtnInfo(tmpCount).delNG = DelCnt


		' Any failed message marks the slot with -1 and, when error mail is enabled, triggers the
		' notification once for the whole run.
		If NgCnt > 0 Then
			rtnInfo(tmpCount).rtnCode = -1

			If SendErrFlag = True Then
				Call ErrorNotification()
			End If
		End If

		' In mode 0, a run with at least one success counts toward the trial limit when
		' `TrialLevel` is 0.
		If ModeFlag = 0 And OkCnt > 0 Then
			If TrialLevel = 0 Then
				Call ClassRegistry.setStateValue(1) 'トライアル版用処理回数加算
				If ClassRegistry.setTrialLimitValue() = 0 Then
					Call setLicenseNote() '回数/日数制限処理
				End If
			End If
		End If

		' The progress display is reset on every path that reaches this point, whether the run
		' finished or was stopped.
		F_Calvibex.ProgressBar1.Value = 0
		F_Calvibex.ProgressBar1.Visible = False

		If StopFlag = 0 Then
			F_Calvibex.lblState.Text = "正常終了"
		Else
			F_Calvibex.lblState.Text = "受信処理を中止しました。"
		End If
		' `getMail` was never assigned on this path, so this returns 0.
		Return getMail

	End Function

End Module
