' Matches one text line against the configured database field names and fills in the matching
' field's entry in fieldData. The line is searched for the separator chosen by Separator. The name
' before it, or between the brackets for the bracket styles, is compared with each DBField name in
' turn, and the first match decides the value. Subject, From, To, Reply-To and Date can come from
' the strHeader strings held in module state, and when PickOutFlag is nonzero they can be reduced
' by AddressPickOut or ConvertHeaderDate. Other fields are read through getMailStr in mode 2,
' which is passed the next field's name, or an empty string for the last slot.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Data.SqlClient
Partial Module Module_Main

    Public Function setTextStr(ByRef tmpStr As String, ByRef tmpStr2 As String) As Short
        '-------------------------------------------------------------------------------
        ' テキストよりレコード部分を読み込む
        '   Input :
        '       tmpStr = 元の行
        '       tmpStr2 = 書き込み先行
        '   Output :
        '       setTextStr = 0 : 項目設定あり、-1 : 該当項目なし
        '-------------------------------------------------------------------------------
        Try

            ' Starts as 0, so every path that leaves through Exit Function after a name match
            ' reports success, even if getMailStr then returns nonzero and fieldData(i) is left
            ' unchanged.
            setTextStr = 0


            Dim tmpStr3 As String
            ' Buffer handed to getMailStr, filled with spaces to the length of tmpStr2. Nothing
            ' else here uses tmpStr2.
            tmpStr3 = New String(" "c, (tmpStr2.Length))

            Dim m, p As Integer
            Dim settingString1, settingString2 As String

            Dim settingString3, settingString4 As String

            Dim i As Integer

            Dim a As Short
            Dim tmpStr_s() As String
            Dim tmpStr_r As String

            Dim setOK As Short
            Dim s As String
            For i = 1 To fieldNum
                ' Fields are tried in DBField order from index 1, and the first empty name ends
                ' the search, so names after it are never tested.
                If String.IsNullOrEmpty(DBField(i).name) = True Then Exit For
                ' tmpStr is ByRef, so the caller's line also loses its leading whitespace.
                ' Repeating this on each pass changes nothing after the first.
                tmpStr = tmpStr.TrimStart()

                ' Codes 1 to 5 pick half-width marks, 11 to 15 their full-width forms and 21 a
                ' lenticular closing bracket; any other code falls back to a colon.
                If Separator = 1 Then
                    p = tmpStr.IndexOf(":")
                ElseIf Separator = 2 Then
                    p = tmpStr.IndexOf(";")
                ElseIf Separator = 3 Then
                    p = tmpStr.IndexOf("=")
                ElseIf Separator = 4 Then
                    p = tmpStr.IndexOf("-")
                ElseIf Separator = 5 Then
                    p = tmpStr.IndexOf("]")
                    ' a marks the bracket styles (5, 15, 21), where the name sits between an
                    ' opening character and the closing bracket. It starts at 0, and nothing in
                    ' the loop sets it back.
                    a = 1
                ElseIf Separator = 11 Then
                    p = tmpStr.IndexOf("：")
                ElseIf Separator = 12 Then
                    p = tmpStr.IndexOf("；")
                ElseIf Separator = 13 Then
                    p = tmpStr.IndexOf("＝")
                ElseIf Separator = 14 Then
                    p = tmpStr.IndexOf("－")
                ElseIf Separator = 15 Then
                    p = tmpStr.IndexOf("］")
                    a = 1
                ElseIf Separator = 21 Then
                    p = tmpStr.IndexOf("】")
                    a = 1

                Else
                    p = tmpStr.IndexOf(":")
                End If
                ' The last valid index is DBFieldMax - 1, and the checks against it keep DBField(i
                ' + 1) from being read past the end of the array.
                Dim DBFieldMax As Integer = DBField.Length

                ' p = -1 (no separator) and p = 0 (the line starts with the separator, so there is
                ' no name) both skip this field.
                If p > 0 Then
                    If a = 0 Then 'セパレータが１文字の判断
                        settingString1 = DBField(i).name.Trim
                        ' Example: with Separator 1, "Reply-To: a@b" gives p = 8 and the name
                        ' "Reply-To".
                        settingString2 = tmpStr.Substring(0, p).TrimEnd()
                        ' A field matches the name as written, with a leading underscore, or with
                        ' its hyphens turned into underscores, so fields named "_Reply-To" or
                        ' "Reply_To" both match "Reply-To".
                        If settingString1 = settingString2 Or
                           settingString1 = "_" & settingString2 Or
                           settingString1 = Replace(settingString2, "-", "_") Then
                            If PickOutFlag = 0 Then '取り出しフラグが0の場合
                                ' This Select tests the untrimmed field name, while the match
                                ' above used the trimmed one, so a name with surrounding spaces
                                ' misses these header cases. With PickOutFlag 0, Return-Path goes
                                ' to Case Else and Date uses strHeaderDate without conversion.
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
                                        ' The last array slot has no following field, so an empty
                                        ' string takes the place of the next field's name.
                                        If i = DBFieldMax - 1 Then
                                            setOK = getMailStr(DBField(i).name,
                                                                DBField(i).Type,
                                                                DBField(i).Size,
                                                                2, tmpStr3, "")
                                            If setOK = 0 Then
                                                ' Removes both half-width and full-width spaces.
                                                ' Under Option Strict Off, the one-character string
                                                ' converts to a Char.
                                                fieldData(i) = tmpStr3.Trim(" "c, "　")
                                            End If

                                        Else
                                            setOK = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, tmpStr3, DBField(i + 1).name)

                                            If setOK = 0 Then
                                                fieldData(i) = tmpStr3.Trim(" "c, "　")
                                            End If
                                        End If
                                End Select


                            Else 'PickOutFlag = 1
                                ' Any nonzero PickOutFlag lands here. Address headers go through
                                ' AddressPickOut, and Date is read by getMailStr and passed
                                ' through ConvertHeaderDate, while Subject still uses
                                ' strHeaderSubject.
                                If i = DBFieldMax - 1 Then
                                    Select Case DBField(i).name
                                        Case "Subject", "subject", "_subject"
                                            fieldData(i) = strHeaderSubject
                                        Case "From", "from", "_from"
                                            fieldData(i) = AddressPickOut(strHeaderFrom)

                                        Case "To", "to", "_to"
                                            fieldData(i) = AddressPickOut(strHeaderTo)
                                        Case "Reply-To", "reply-to", "_reply-to"
                                            fieldData(i) = AddressPickOut(strHeaderReplyTo)
                                        ' Return-Path is matched in both hyphen and underscore
                                        ' spellings and has no stored header string, so its value
                                        ' is read through getMailStr.
                                        Case "Return-Path", "Return-path", "return-path", "Return_Path", "Return_path", "return_path"
                                            setOK = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, tmpStr3, "")
                                            If setOK = 0 Then
                                                fieldData(i) = AddressPickOut(tmpStr3)
                                            End If

                                        Case "Date", "date", "_date"
                                            setOK = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, tmpStr3, "")
                                            If setOK = 0 Then
                                                fieldData(i) = ConvertHeaderDate(tmpStr3).ToString()
                                            End If
                                        Case Else
                                            setOK = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, tmpStr3, "")
                                            If setOK = 0 Then
                                                fieldData(i) = tmpStr3.Trim(" "c, "　")
                                            End If
                                    End Select
                                Else
                                    ' Same cases as the last-slot branch, except that getMailStr
                                    ' is given DBField(i + 1).name.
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
                                            setOK = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, tmpStr3, DBField(i + 1).name)
                                            If setOK = 0 Then
                                                fieldData(i) = AddressPickOut(tmpStr3)
                                            End If

                                        Case "Date", "date", "_date"
                                            setOK = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, tmpStr3, DBField(i + 1).name)
                                            If setOK = 0 Then
                                                fieldData(i) = ConvertHeaderDate(tmpStr3).ToString()
                                            End If
                                        Case Else
                                            setOK = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, tmpStr3, DBField(i + 1).name)
                                            If setOK = 0 Then
                                                fieldData(i) = tmpStr3.Trim(" "c, "　")
                                            End If
                                    End Select
                                End If
                            End If
                            ' Only the first matching field is handled per call, and the function
                            ' returns the 0 set at the start.
                            Exit Function
                        End If

                    ElseIf a = 1 Then
                        settingString3 = DBField(i).name.Trim
                        ' Mid is 1-based, so starting at 2 skips the opening character, and p - 1
                        ' characters end just before the bracket. Example: "[Name] x" gives p = 5
                        ' and Mid(..., 2, 4) = "Name".
                        settingString4 = RTrim(Mid(LTrim(tmpStr), 2, p - 1))
                        If settingString3 = settingString4 Or
                         settingString3 = "_" & settingString4 Or
                         settingString3 = Replace(settingString4, "-", "_") Then
                            ' The bracket styles ignore PickOutFlag and the header strings, so
                            ' every matching field here is read through getMailStr.
                            If i = DBFieldMax - 1 Then
                                setOK = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, tmpStr3, "")
                                If setOK = 0 Then
                                    fieldData(i) = tmpStr3.Trim(" "c, "　")
                                End If

                            Else
                                setOK = getMailStr(DBField(i).name, DBField(i).Type, DBField(i).Size, 2, tmpStr3, DBField(i + 1).name)
                                If setOK = 0 Then
                                    fieldData(i) = tmpStr3.Trim(" "c, "　")
                                End If

                            End If
                            Exit Function
                        End If

                    End If

                End If

            Next i
            ' Reached when no field name matched the line, or when the loop stopped at an empty
            ' name.
            setTextStr = -1


        Catch ex As Exception

            ' After an error the message is shown, and the return value is -1 because no
            ' field was set.
            setTextStr = -1
            ' The caption is _AssemblyName. The caller cannot tell this -1 apart from a line that
            ' matched no name.
            MessageBox.Show("setTextStrの処理でエラーが発生しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

End Module
