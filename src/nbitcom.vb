''' <summary>
''' Declares Win32 entry points for the open-file dialog, shell launching and system directory
''' lookup, plus string helpers for API buffers, paths and dates. Buffers filled by kernel32 calls
''' are cut back by the returned length, as in getSystemDir, or at a null by oTrim. splitPath uses
''' lastCharacter to find the final backslash and dot. convDate rewrites its ByRef argument in
''' place.
''' </summary>
Module nbitcom
    Public Const SW_SHOWNORMAL As Short = 1

    Public Structure OPENFILENAME
        Dim lStructSize As Integer
        Dim hwndOwner As Integer
        Dim hInstance As Integer
        Dim lpstrFilter As String
        Dim lpstrCustomFilter As String
        Dim nMaxCustFilter As Integer
        Dim nFilterIndex As Integer
        Dim lpstrFile As String
        Dim nMaxFile As Integer
        Dim lpstrFileTitle As String
        Dim nMaxFileTitle As Integer
        Dim lpstrInitialDir As String
        Dim lpstrTitle As String
        Dim Flags As Integer
        Dim nFileOffset As Short
        Dim nFileExtension As Short
        Dim lpstrDefExt As String
        Dim lCustData As Integer
        Dim lpfnHook As Integer
        Dim lpTemplateName As String
    End Structure

    Public Const MAX_PATH As Short = 256
    Public Const OFN_FILEMUSTEXIST As Short = &H1000
    Public Const OFN_NOVALIDATE As Short = &H100

    Declare Function GetOpenFileName Lib "comdlg32.dll" Alias "GetOpenFileNameA" (ByRef pOpenfilename As OPENFILENAME) As Integer
    Declare Function CommDlgExtendedError Lib "comdlg32.dll" () As Integer
    Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Declare Function GetSystemDirectory Lib "kernel32" Alias "GetSystemDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    Declare Function MoveFile Lib "kernel32" Alias "MoveFileA" (ByVal lpExistingFileName As String, ByVal lpNewFileName As String) As Integer
    Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer

    ''' <summary>
    ''' Returns the text before the first occurrence of the trimmed gStr; e.g. "abc;def" with ";"
    ''' gives InStr 4, tmpInt 3, result "abc". If gStr is absent (tmpInt -1) or starts the string
    ''' (tmpInt 0), the whole string comes back.
    ''' </summary>
    Public Function mTrim(ByRef tmpStr As String, ByRef gStr As String) As String
        Dim tmpInt As Short

        tmpInt = InStr(1, tmpStr, Trim(gStr)) - 1
        If (tmpInt > 0) Then
            mTrim = Left(tmpStr, tmpInt)
        Else
            mTrim = tmpStr
        End If
        Exit Function

    End Function

    ''' <summary>
    ''' Cuts a null-padded buffer at its first Chr(0); with no null, or a null in position 1, the
    ''' input is returned unchanged.
    ''' </summary>
    Public Function oTrim(ByRef tmpStr As String) As String
        Dim tmpInt As Short

        tmpInt = InStr(1, tmpStr, Chr(0)) - 1
        If (tmpInt > 0) Then
            oTrim = Left(tmpStr, tmpInt)
        Else
            oTrim = tmpStr
        End If
        Exit Function

    End Function

    ''' <summary>
    ''' Same cut as oTrim, but yields "" when no null is found or the buffer begins with one.
    ''' </summary>
    Public Function oTrim2(ByRef tmpStr As String) As String

        Dim tmpInt As Short

        tmpInt = InStr(1, tmpStr, Chr(0)) - 1
        If (tmpInt > 0) Then
            oTrim2 = Left(tmpStr, tmpInt)
        Else
            oTrim2 = ""
        End If

    End Function
    ''' <summary>
    ''' Compares a slice of string2's length at each 1-based position from startPos to
    ''' string1.Length - 1, trimming both sides so surrounding blanks do not matter. Returns the
    ''' first match, or string1.Length when none matches.
    ''' </summary>
    Public Function FinedString(ByRef startPos As Integer, ByRef string1 As String, ByRef string2 As String) As Integer
        Dim bytDat As String
        Dim i As Integer

        FinedString = string1.Length
        For i = startPos To string1.Length - 1
            bytDat = Mid(string1, i, string2.Length())
            If Trim(string2) = Trim(bytDat) Then
                FinedString = i
                Exit For
            End If
        Next i

    End Function

    Public Function StripTerminator(ByVal strString As String) As String
        Dim intZeroPos As Short

        intZeroPos = InStr(strString, Chr(0))
        If intZeroPos > 0 Then
            ' Removes every Chr(0), including embedded ones, not just a trailing terminator.
            StripTerminator = Replace(strString, Chr(0), "")
        Else
            StripTerminator = strString
        End If

    End Function
    Public Function StripTerminator2(ByVal strString As String) As String
        Dim intZeroPos As Short

        intZeroPos = InStr(strString, Chr(8))
        If intZeroPos > 0 Then
            StripTerminator2 = Left(strString, intZeroPos - 1)
        Else
            StripTerminator2 = strString
        End If

    End Function

    ''' <summary>
    ''' Keeps only the count of characters the API reports; a count of 0 gives -1, otherwise 0 with
    ''' tmpSystemPath set.
    ''' </summary>
    Public Function getSystemDir(ByRef tmpSystemPath As String) As Short
        Dim tmpBuffer As String
        Dim tmpLong As Integer
        Dim nSize As Integer

        nSize = 255
        tmpBuffer = Space(nSize)
        tmpLong = GetSystemDirectory(tmpBuffer, nSize)
        If tmpLong = 0 Then
            getSystemDir = -1
        Else
            getSystemDir = 0
            tmpSystemPath = Left(tmpBuffer, tmpLong)
        End If

    End Function

    ''' <summary>
    ''' Assumes a three-character drive prefix. For "C:\dir\sub\file.txt" (length 19): k = 11, last
    ''' dot at 16 so m = 3; subDirs = "dir\sub", and since 3 &lt; 19 - 11 the dot lies in the file
    ''' part, giving "file" and suffix "txt" without the dot.
    ''' </summary>
    Public Function splitPath(ByRef path As String, ByRef drive As String, ByRef subDirs As String, ByRef fileName As String, ByRef suffix As String) As Short

        Dim k As Integer
        Dim m As Integer

        drive = Left(path, 3)

        k = lastCharacter(path, "\")
        ' With no dot lastCharacter returns 0, so m equals the full length and the Else branch
        ' runs.
        m = Len(path) - lastCharacter(path, ".")

        ' Math.Max stops the length going negative when no backslash follows the drive.
        subDirs = Mid(path, 4, Math.Max(k - 4, 0))

        If m < Len(path) - k Then
            fileName = Mid(path, k + 1, Len(path) - k - m - 1)

            suffix = Right(path, m)
        Else
            fileName = Mid(path, k + 1)

            suffix = ""
        End If

    End Function

    ''' <summary>
    ''' Restarts InStr one past each hit and returns the last hit, or 0 if none.
    ''' </summary>
    Public Function lastCharacter(ByRef serchStr As Object, ByRef serchFor As Object) As Integer

        Dim tmpt As Short
        Dim lst As Short

        lst = 0
TryAgain:
        tmpt = lst
        lst = InStr(tmpt + 1, serchStr, serchFor)
        If lst <> 0 Then GoTo TryAgain

        lastCharacter = tmpt

    End Function

    ''' <summary>
    ''' Expects single-space fields shaped "&lt;word&gt; YYYY Mon DD hh:mm:ss &lt;more&gt;" and
    ''' rewrites tmpDate as D/M/YYYY plus time, unpadded. Returns -1, tmpDate untouched, for an
    ''' unknown month abbreviation; otherwise the result stays at its default 0.
    ''' </summary>
    Public Function convDate(ByRef tmpDate As String) As Short

        Dim strMM As String
        Dim intMM As Short
        Dim intDD As Short
        Dim intYYYY As Short
        Dim strRemind_Time As String

        Dim pointD As Short
        Dim pointY As Short

        'xác định vị trí dấu cách thứ nhất
        pointD = 0
        ' pointY is still 0, so the search starts at position 1 and the leading field is skipped.
        pointD = InStr(pointY + 1, LTrim(tmpDate), " ") 'khoang cach giua date trong file goc la 1 dau cach

        'xác định vị trí dấu cách thứ hai của Year
        pointY = pointD
        pointD = InStr(pointY + 1, LTrim(tmpDate), " ")

        ' Mid starts on the space itself; Val ignores that leading blank.
        intYYYY = Val(Mid(LTrim(tmpDate), pointY, pointD - pointY))

        'xác định vị trí dấu cách của Month
        pointY = pointD
        pointD = InStr(pointY + 1, LTrim(tmpDate), " ")

        strMM = Trim(Mid(LTrim(tmpDate), pointY, (pointD - pointY)))

        'chuyển đổi Month thành giá trị số Month
        Select Case strMM
            Case "Jan"
                intMM = 1
            Case "Feb"
                intMM = 2
            Case "Mar"
                intMM = 3
            Case "Apr"
                intMM = 4
            Case "May"
                intMM = 5
            Case "Jun"
                intMM = 6
            Case "Jul"
                intMM = 7
            Case "Aug"
                intMM = 8
            Case "Sep"
                intMM = 9
            Case "Oct"
                intMM = 10
            Case "Nov"
                intMM = 11
            Case "Dec"
                intMM = 12
            Case Else
                convDate = -1
                Exit Function
        End Select

        'xác định vị trí dấu cách của Date
        pointY = pointD
        pointD = InStr(pointY + 1, LTrim(tmpDate), " ")

        intDD = Val(Mid(LTrim(tmpDate), pointY, pointD - pointY))

        'xác định vị trí dấu cách của Time
        pointY = pointD
        ' The time field ends at the next space, so the input must have a space after it.
        pointD = InStr(pointY + 1, LTrim(tmpDate), " ")

        strRemind_Time = Trim(Mid(LTrim(tmpDate), pointY, pointD - pointY))

        pointY = pointD

        'Kết quả chuyển đổi theo DD/MM/YYYY và Time
        tmpDate = CStr(intDD) + "/" + CStr(intMM) + "/" + CStr(intYYYY) + " " + strRemind_Time


    End Function


End Module
