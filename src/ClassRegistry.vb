''' <summary>
''' Stores and restores the program's settings in the current user's registry hive: user, group and
''' an encrypted code, serial key parts, auto-connect options, version, license state, log flags,
''' window position and system file type. Several readers copy what they find into shared
''' module-level variables such as RegUserName, RegSerialKey1, autoConnectMode or StateValue instead
''' of returning it, so callers read those variables after the call. Each method opens or creates
''' its subkey, reads or writes, closes it and mostly swallows failures, leaving the previous shared
''' values or a fixed fallback such as -1, 0, an empty string or a sentinel date. The trial limit is
''' kept twice: as a hexadecimal yyyyMMdd number under the common key, and as binary year, month and
''' day under the program root. A limit is accepted only when both copies agree.
''' </summary>
Module ClassRegistry

#Region "レジストリキー"
    ''' <summary>
    ''' Program root subkey under HKEY_CURRENT_USER; setTrialLimitValue writes, and
    ''' getTrialLimitValue reads, the binary year, month and day values "100", "010" and "001"
    ''' directly under it.
    ''' </summary>
    Private Const conRegKey As String = "Software\Pelvolor\GarteRen"

    ''' <summary>
    ''' Holds User, Group, the encrypted Code and the serial parts Key1 to Key6; the MSI helpers
    ''' delete values from this subkey.
    ''' </summary>
    Private Const conRegKeyMaster As String = "Software\Pelvolor\GarteRen\Master"
    Private Const conRegKeyFilePath As String = "Software\Pelvolor\GarteRen\FilePath"
    ''' <summary>
    ''' Holds the auto-connect values AutoMode, Interval and Time.
    ''' </summary>
    Private Const conRegKeyConnect As String = "Software\Pelvolor\GarteRen\Connect"
    ''' <summary>
    ''' Holds Version, State, Licensing, LogSave1 to LogSave3, WindowPos and SystemFile.
    ''' </summary>
    Private Const conRegKeySetting As String = "Software\Pelvolor\GarteRen\Setting"
    ''' <summary>
    ''' Sits outside the program root and holds the hexadecimal trial limit "342A"; a non-zero value
    ''' there means a trial limit has been set.
    ''' </summary>
    Private Const conRegKeyCommon As String = "Software\Pelvolor\Common"
    ''' <summary>
    ''' Holds the joined serial "bmp7" and copies of Key1 to Key3; getRemoteRegistryValue reads this
    ''' same path from another machine's LocalMachine hive.
    ''' </summary>
    Private Const conRegKeySerial As String = "Software\Pelvolor\Serial"
#End Region

#Region "レジストリへの書き込み"


    '----------------------------------------------------------------------
    '機能：レジストリへの書き込み
    '関数名：setMasterValue
    '----------------------------------------------------------------------
    Public Sub setMasterValue(ByRef InputUser As String, ByRef InputGroupName As String, ByRef InputCode As String)
        ' CreateSubKey opens the key for writing and creates it if absent, so this works on a
        ' first run; any failure is swallowed, and values after the failing call stay unwritten.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeyMaster
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            regKey.SetValue("User", InputUser)
            regKey.SetValue("Group", InputGroupName)

            ' CryptFlag is set before Encrypt runs, and CryptCode is read only after Encrypt
            ' returns, so the stored Code is whatever that shared field holds at that moment
            ' rather than InputCode itself.
            CryptFlag = "Code"
            Cryptogram.Encrypt(InputCode)
            regKey.SetValue("Code", CryptCode)
            regKey.Close()
        Catch ex As Exception

        End Try
    End Sub

    '----------------------------------------------------------------------
    '機能：レジストリからの読み込み
    '関数名：getMasterValue
    '----------------------------------------------------------------------
    Public Sub getMasterValue()
        ' Fills RegUserName, RegGroupName and CryptCode from the Master key, then decrypts so that
        ' RegCodeNumber ends up holding OrgCode.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeyMaster
        Try
            ' OpenSubKey returns Nothing when the key is absent, so the next GetValue throws
            ' NullReferenceException; the handler only creates an empty key and leaves the shared
            ' variables as they were. Other exception types reach the caller.
            regKey = My.Computer.Registry.CurrentUser.OpenSubKey(strKey)
            RegUserName = regKey.GetValue("User")
            RegGroupName = regKey.GetValue("Group")
            CryptCode = regKey.GetValue("Code")
            regKey.Close()

        Catch ex As System.NullReferenceException
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
        End Try

        ' Runs whether or not the read succeeded, so on a first run it decrypts whatever CryptCode
        ' already held.
        CryptFlag = "Code"
        Cryptogram.Decrypt(CryptCode)
        RegCodeNumber = (OrgCode)
    End Sub

    '----------------------------------------------------------------------
    '機能：接続に関するレジストリの読み込み
    '関数名：getConnectValue
    '----------------------------------------------------------------------
    Public Sub getConnectValue()
        ' Fills the shared autoConnectMode, autoConnectInterval and autoConnectTime from the
        ' Connect key.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeyConnect

        Try
            regKey = My.Computer.Registry.CurrentUser.OpenSubKey(strKey)
            autoConnectMode = regKey.GetValue("AutoMode")
            autoConnectInterval = regKey.GetValue("Interval")
            ' A missing Time falls back to today at midnight. A present Time must be text that
            ' Date.Parse accepts; otherwise a FormatException reaches the caller, because only
            ' NullReferenceException is handled.
            If regKey.GetValue("Time") Is Nothing Then
                autoConnectTime = Date.Today
            Else
                autoConnectTime = Date.Parse(regKey.GetValue("Time").ToString)
            End If

            regKey.Close()
        Catch ex As System.NullReferenceException
            ' Reached when the Connect key is absent: the key is created empty and the three
            ' shared connect variables keep their previous values.
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
        End Try

    End Sub

    '----------------------------------------------------------------------
    '機能：接続に関するレジストリの書き込み
    '関数名：setConnectValue
    '----------------------------------------------------------------------
    Public Sub setConnectValue(ByVal AutoMode As Integer, ByVal Interval As Integer, ByVal Time As String)
        ' AutoMode and Interval are written as integers and Time as the caller's string;
        ' getConnectValue reads Time back with Date.Parse, so it must be in a form Date.Parse
        ' reads.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeyConnect
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            regKey.SetValue("AutoMode", AutoMode)
            regKey.SetValue("Interval", Interval)
            regKey.SetValue("Time", Time)

            regKey.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rewrites only Time under the Connect key and leaves AutoMode and Interval as they are.
    ''' </summary>
    Public Sub setConnectTimeValue(ByVal Time As String)
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeyConnect
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            regKey.SetValue("Time", Time)

            regKey.Close()
        Catch ex As Exception

        End Try

    End Sub

    '----------------------------------------------------------------------
    '機能：シリアルナンバーをレジストリに保存
    '関数名：setSerialValue
    '----------------------------------------------------------------------
    Public Sub setSerialValue(ByRef SerialKey1 As String, ByRef SerialKey2 As String, ByRef SerialKey3 As String, ByVal wType As Short)
        ' wType picks the target triple: 1 writes Key1 to Key3, 3 writes Key4 to Key6, and any
        ' other value creates the key and writes nothing. The parts go under Master, not under the
        ' Serial key.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeyMaster
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            If wType = 1 Then
                regKey.SetValue("Key1", SerialKey1)
                regKey.SetValue("Key2", SerialKey2)
                regKey.SetValue("Key3", SerialKey3)
            ElseIf wType = 3 Then
                regKey.SetValue("Key4", SerialKey1)
                regKey.SetValue("Key5", SerialKey2)
                regKey.SetValue("Key6", SerialKey3)
            End If

            regKey.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Joins the three parts with no separator, for example "AB", "CD" and "EF" become "ABCDEF",
    ''' and stores the result as "bmp7" under the Serial key in the current user hive.
    ''' </summary>
    Public Sub setSerialValueLM(ByRef SerialKey1 As String, ByRef SerialKey2 As String, ByRef SerialKey3 As String)
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim s As String

        strKey = conRegKeySerial
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)

            s = SerialKey1 + SerialKey2 + SerialKey3
            regKey.SetValue("bmp7", s)
            regKey.Close()
        Catch ex As Exception

        End Try
    End Sub

    '----------------------------------------------------------------------
    '機能：シリアルキーをレジストリから読み込み
    '関数名：getSerialValue
    '----------------------------------------------------------------------
    Public Sub getSerialValue(ByVal wType As Short)
        ' Mirrors setSerialValue: wType 1 fills RegSerialKey1 to 3, wType 3 fills RegSerialKey4 to
        ' 6, and any other value reads nothing. A missing key is created, and the shared variables
        ' stay unchanged.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeyMaster
        Try
            regKey = My.Computer.Registry.CurrentUser.OpenSubKey(strKey)
            If wType = 1 Then
                RegSerialKey1 = regKey.GetValue("Key1")
                RegSerialKey2 = regKey.GetValue("Key2")
                RegSerialKey3 = regKey.GetValue("Key3")
            ElseIf wType = 3 Then
                RegSerialKey4 = regKey.GetValue("Key4")
                RegSerialKey5 = regKey.GetValue("Key5")
                RegSerialKey6 = regKey.GetValue("Key6")
            End If

            regKey.Close()
        Catch ex As System.NullReferenceException

            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)

        End Try
    End Sub

#Region "MSIに使用するメソドット"
    '******************************************
    '機能　　：ユーザー・グループ・コードを削除
    '戻り値　　：なし
    'メモ　　：MSI用
    '******************************************
    Public Sub delMasterValue()
        ' DeleteValue throws when a name does not exist, so the first missing value stops the
        ' sequence and the later ones remain; the exception is swallowed. Key4 to Key6 are never
        ' removed here.
        Dim regkey As Microsoft.Win32.RegistryKey

        Try
            regkey = My.Computer.Registry.CurrentUser
            regkey = regkey.OpenSubKey(conRegKeyMaster, True)
            regkey.DeleteValue("User")
            regkey.DeleteValue("Group")
            regkey.DeleteValue("Code")
            regkey.DeleteValue("Key1")
            regkey.DeleteValue("Key2")
            regkey.DeleteValue("Key3")
        Catch ex As Exception

        End Try
    End Sub

    '******************************************
    '機能　　：シリアルキーを削除
    '戻り値　　：なし
    'メモ　　：MSI用
    '******************************************
    Public Sub delSerialValue()
        ' There is no Try here. A missing Master key, where OpenSubKey returns Nothing, or a
        ' missing Key value raises an exception in the caller.
        Dim regkey As Microsoft.Win32.RegistryKey

        regkey = My.Computer.Registry.CurrentUser
        ' The key is opened with writable True because DeleteValue needs a writable handle.
        regkey = regkey.OpenSubKey(conRegKeyMaster, True)
        regkey.DeleteValue("Key1")
        regkey.DeleteValue("Key2")
        regkey.DeleteValue("Key3")

    End Sub
#End Region

    '----------------------------------------------------------------------
    '機能：experimental
    '関数名：setFilePathValue
    '----------------------------------------------------------------------
    Public Sub setFilePathValue()

        ' Records the executable's full path, built by appending a fixed file name to the
        ' application directory, as "Program" under the FilePath key.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim strPath As String

        strKey = conRegKeyFilePath
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            'Get File Path
            strPath = My.Application.Info.DirectoryPath + "\GarteRen.exe"

            regKey.SetValue("Program", strPath)
            regKey.Close()
        Catch ex As Exception

        End Try
    End Sub


    '----------------------------------------------------------------------
    '機能：バージョンの書き込み
    '関数名：setVersionValue
    '----------------------------------------------------------------------
    Public Sub setVersionValue()

        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey


        strKey = conRegKeySetting
        RegVersion = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build

        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            regKey.SetValue("Version", RegVersion)
            regKey.Close()
        Catch ex As Exception

        End Try
    End Sub

    '----------------------------------------------------------------------
    '関数名：setStateValue
    '----------------------------------------------------------------------
    Public Sub setStateValue(ByVal val As Short)
        ' Writes the caller's state as "State"; getStateValue and chkStateValue read it back
        ' through Short.Parse.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeySetting
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            regKey.SetValue("State", val)
            regKey.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Resets State to 0 under the Setting key.
    ''' </summary>
    Public Sub setPrimaryStateValue()
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeySetting
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            regKey.SetValue("State", 0)
            regKey.Close()
        Catch ex As Exception

        End Try
    End Sub

    '----------------------------------------------------------------------
    '機能：トライアルの開始時間を設定
    '関数名：setTrialLimitValue
    '戻り値：既に設定:-1, 成功 or 失敗:0
    '----------------------------------------------------------------------
    Public Function setTrialLimitValue() As Short
        ' Returns -1 when "342A" is already non-zero and 0 after writing a new limit. It also
        ' returns 0 when any exception occurs, because the result is then never assigned.
        Dim strKey As String
        Dim strKey2 As String
        Dim trialLimit As DateTime
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim regKey2 As Microsoft.Win32.RegistryKey
        strKey = conRegKeyCommon
        strKey2 = conRegKey
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            ' A missing "342A" converts to 0, so a first call takes the Else branch. Text that is
            ' not valid hexadecimal throws, and the function returns 0 without writing anything.
            If Convert.ToInt32(regKey.GetValue("342A"), 16) > 0 Then
                setTrialLimitValue = -1
            Else
                ' The limit is 30 days after the current moment. Its yyyyMMdd text is parsed as a
                ' decimal integer and written in base 16, so getTrialLimitValue can reverse it
                ' with Convert.ToInt32 in base 16.
                trialLimit = DateTime.Now
                trialLimit = trialLimit.AddDays(30)
                Dim value As String = Convert.ToString(Integer.Parse(trialLimit.ToString("yyyyMMdd")), 16)
                regKey.SetValue("342A", value)
                regKey.Close()

                ' The same limit is also written under the program root as base-2 text of year,
                ' month and day: a month of 12 becomes "1100" and a day of 5 becomes "101".
                ' getTrialLimitValue rejects the limit unless both copies match.
                regKey2 = My.Computer.Registry.CurrentUser.CreateSubKey(strKey2)
                regKey2.SetValue("100", Convert.ToString(Integer.Parse(trialLimit.ToString("yyyy")), 2))
                regKey2.SetValue("010", Convert.ToString(Integer.Parse(trialLimit.ToString("MM")), 2))
                regKey2.SetValue("001", Convert.ToString(Integer.Parse(trialLimit.ToString("dd")), 2))

                regKey2.Close()
                setTrialLimitValue = 0
            End If

        Catch ex As Exception

        End Try

    End Function

    '----------------------------------------------------------------------
    '機能：トライアル期間を昨日に設定（デバッグ用）
    '関数名：setTrialLimitYesterday
    '----------------------------------------------------------------------
    Public Sub setTrialLimitYesterday()
        ' Writes a limit of one day before now in both encodings: hexadecimal under two value
        ' names of the common key, and binary parts under two other subkeys. Each pair sits in its
        ' own Try, so a failure in the first still lets the second run.
        Dim strKey As String
        Dim strKey2 As String
        Dim trialLimit As DateTime
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim regKey2 As Microsoft.Win32.RegistryKey
        strKey = conRegKeyCommon

        trialLimit = DateTime.Now
        trialLimit = trialLimit.AddDays(-1)

        Try

            'Set Biplus9
            strKey2 = "SOFTWARE\Pelvolor\BPP9"
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)

            Dim value = Convert.ToString(Integer.Parse(trialLimit.ToString("yyyyMMdd")), 16)
            regKey.SetValue("3377", value)
            regKey.Close()

            regKey2 = My.Computer.Registry.CurrentUser.CreateSubKey(strKey2)
            regKey2.SetValue("100", Convert.ToString(Integer.Parse(trialLimit.ToString("yyyy")), 2))
            regKey2.SetValue("010", Convert.ToString(Integer.Parse(trialLimit.ToString("MM")), 2))
            regKey2.SetValue("001", Convert.ToString(Integer.Parse(trialLimit.ToString("dd")), 2))
            regKey2.Close()

        Catch ex As Exception

        End Try

        ' Repeats the first block with a different value name and a different subkey for the
        ' binary parts.
        Try
            'Set Biplus8
            strKey2 = "SOFTWARE\Pelvolor\BPP8"
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)

            Dim value = Convert.ToString(Integer.Parse(trialLimit.ToString("yyyyMMdd")), 16)
            regKey.SetValue("3376", value)
            regKey.Close()

            regKey2 = My.Computer.Registry.CurrentUser.CreateSubKey(strKey2)
            regKey2.SetValue("100", Convert.ToString(Integer.Parse(trialLimit.ToString("yyyy")), 2))
            regKey2.SetValue("010", Convert.ToString(Integer.Parse(trialLimit.ToString("MM")), 2))
            regKey2.SetValue("001", Convert.ToString(Integer.Parse(trialLimit.ToString("dd")), 2))
            regKey2.Close()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Stores the three values as text, each through its own handle to the same subkey. getLogSave1
    ''' to 3 return them only if Short.Parse accepts them, so "1" reads back as 1 and "on" as -1.
    ''' </summary>
    Public Sub setLogSave(ByVal d1 As String, ByVal d2 As String, ByVal d3 As String)
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim regKey2 As Microsoft.Win32.RegistryKey
        Dim regKey3 As Microsoft.Win32.RegistryKey

        strKey = conRegKeySetting
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            regKey2 = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            regKey3 = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            regKey.SetValue("LogSave1", d1)
            regKey2.SetValue("LogSave2", d2)
            regKey3.SetValue("LogSave3", d3)
            regKey.Close()
            regKey2.Close()
            regKey3.Close()
        Catch ex As Exception

        End Try
    End Sub

    '******************************************
    '機能　　：バージョンを取得する
    'パラメータ：なし
    '戻り値　　：String（バージョン）
    'メモ　　：バージョン名がレジストリに存在しないあるいはレジストリがない場合""を返す
    '******************************************
    Public Function getVersionValue() As String
        ' Returns "" when the Setting key or its Version value is missing. Either case raises
        ' NullReferenceException, from the Nothing key or from ToString on a Nothing value, and
        ' the handler creates the key before returning.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeySetting
        Try
            regKey = My.Computer.Registry.CurrentUser.OpenSubKey(strKey)
            getVersionValue = regKey.GetValue("Version").ToString
            regKey.Close()
        Catch ex As System.NullReferenceException
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            Return ""
        End Try
    End Function

    '******************************************
    'パラメータ：なし
    '******************************************
    Public Function getStateValue() As Short
        ' CreateSubKey is used even for reading, so the Setting key is created if absent. The
        ' parsed State is also stored in the shared StateValue. A missing or non-numeric State
        ' makes Short.Parse throw, the function returns -1, and StateValue keeps its old value.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeySetting
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            StateValue = Short.Parse(regKey.GetValue("State"))
            regKey.Close()

            Return StateValue
        Catch ex As Exception
            Return -1
        End Try
    End Function

    '******************************************
    '機能　　：ライセンス認証の状態を取得する
    'パラメータ：なし
    '******************************************
    Public Function chkStateValue() As Short
        ' Takes the same steps and gives the same results as getStateValue, including the -1
        ' fallback and the update of StateValue.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeySetting
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            StateValue = Short.Parse(regKey.GetValue("State"))
            regKey.Close()

            Return StateValue
        Catch ex As Exception
            Return -1
        End Try
    End Function

    '******************************************
    '機能　　：トライアル開始、終了の状態を取得する
    'パラメータ：なし
    'メモ　　：トライアル開始後は1を返す
    '******************************************
    Public Function get342AValue() As Short
        ' Returns 1 when "342A" holds a non-zero hex number and 0 otherwise. A zero or missing
        ' value falls through with the default result 0, and a missing key or bad hex reaches the
        ' handler, which sets 0.
        Dim strKey As String
        Dim regkey As Microsoft.Win32.RegistryKey


        strKey = conRegKeyCommon
        Try
            regkey = My.Computer.Registry.CurrentUser.OpenSubKey(strKey)

            Dim Value As String

            ' The Int32 result is held as decimal text and compared with 0 through late-bound
            ' conversion, so hex "A" becomes "10", which is greater than 0.
            Value = Convert.ToInt32(regkey.GetValue("342A"), 16)

            If Value > 0 Then
                get342AValue = 1
                Exit Function
            End If

            regkey.Close()
        Catch ex As Exception
            get342AValue = 0
        End Try
    End Function

    '----------------------------------------------------------------------
    '機能：トライアルの終了時間を判定
    '関数名：getTrialLimitValue
    '戻り値：方式一致：Dateの値, それ以外:Date("1900/01/01")
    '----------------------------------------------------------------------
    Public Function getTrialLimitValue() As DateTime

        Dim strKey As String
        Dim strKey2 As String

        Dim trialLimit As DateTime
        Dim trialEnd As DateTime
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim regKey2 As Microsoft.Win32.RegistryKey

        Dim value As String
        Dim Year As String
        Dim Month As String
        Dim Day As String

        strKey = conRegKeyCommon
        strKey2 = conRegKey

        Try

            regKey = My.Computer.Registry.CurrentUser.OpenSubKey(strKey)
            ' The hex text is turned back into the integer and held as decimal text. Writing eight
            ' yyyyMMdd digits in base 16 and reading them back returns the same eight digits, so
            ' the substrings at 0 (length 4), 4 (length 2) and 6 (length 2) give year, month and
            ' day. A missing value gives 0.
            value = Convert.ToInt32(regKey.GetValue("342A"), 16)
            regKey.Close()

            ' Zero means no limit was ever written, which is reported as the sentinel date.
            If value = 0 Then
                getTrialLimitValue = CDate("1900/01/01")
                Exit Function
            End If

            trialLimit = New Date(value.Substring(0, 4), value.Substring(4, 2), value.Substring(6, 2))

            regKey2 = My.Computer.Registry.CurrentUser.OpenSubKey(strKey2)
            ' Each binary part is converted back to decimal text, so "1100" gives "12"; a missing
            ' part reads as 0.
            Year = Convert.ToInt32(regKey2.GetValue("100"), 2).ToString()
            Month = Convert.ToInt32(regKey2.GetValue("010"), 2).ToString()
            Day = Convert.ToInt32(regKey2.GetValue("001"), 2).ToString()
            ' If any part is zero, trialEnd keeps its default DateTime.MinValue, which cannot
            ' equal a stored limit, so the comparison below yields the sentinel.
            If (Year <> 0) And (Month <> 0) And (Day <> 0) Then
                trialEnd = New Date(Year, Month, Day)
            End If
            regKey2.Close()

            ' The limit is returned only when the hexadecimal copy and the binary copy agree;
            ' editing only one of them gives the sentinel date.
            If trialLimit = trialEnd Then
                getTrialLimitValue = trialLimit
            Else
                getTrialLimitValue = CDate("1900/01/01")
            End If
        Catch ex As System.NullReferenceException
            ' Only NullReferenceException from a missing key is handled. Stored parts that form an
            ' impossible date raise ArgumentOutOfRangeException to the caller.
            getTrialLimitValue = CDate("1900/01/01")
        End Try


    End Function

    '----------------------------------------------------------------------
    '機能：レジストリへのライセンス認証方式の書き込み
    '関数名：setLicensingValue
    '----------------------------------------------------------------------
    Public Sub setLicensingValue()
        ' Writes a fixed Licensing value of 1 under the Setting key.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeySetting
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            regKey.SetValue("Licensing", 1)
            regKey.Close()
        Catch ex As Exception

        End Try
    End Sub

    '----------------------------------------------------------------------
    '関数名：getLicensingValue
    '戻り値：ライセンス認証方式, 失敗:0
    '----------------------------------------------------------------------
    Public Function getLicensingValue() As Short
        ' Stores the parsed Licensing value in the shared StateValue, the same variable the State
        ' readers fill, so calling this replaces a previously read state. On any failure the
        ' unassigned result comes back as 0.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeySetting
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            StateValue = Short.Parse(regKey.GetValue("Licensing"))
            regKey.Close()
            Return StateValue
        Catch ex As Exception

        End Try
    End Function

    '----------------------------------------------------------------------
    '関数名：getRemoteName
    '----------------------------------------------------------------------
    Public Sub getRemoteName()
        Dim s As String
        s = System.Net.Dns.GetHostName
        System.Net.Dns.GetHostEntry(s).AddressList(0).ToString()
    End Sub

    '----------------------------------------------------------------------
    '関数名：setWindowPos
    '----------------------------------------------------------------------
    Public Function setWindowPos(ByVal strWinPos As String) As Integer
        ' Stores the caller's text unchanged as WindowPos. The result is never assigned, so the
        ' Integer returned is 0.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeySetting
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            regKey.SetValue("WindowPos", strWinPos)
            regKey.Close()
        Catch ex As Exception

        End Try

    End Function

    '----------------------------------------------------------------------
    '関数名：getWindowPos
    '----------------------------------------------------------------------
    Public Function getWindowPos() As String
        ' Returns the stored WindowPos text. When the key or the value is missing it returns a
        ' fixed default string, after creating the key if needed.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeySetting
        Try
            regKey = My.Computer.Registry.CurrentUser.OpenSubKey(strKey)
            getWindowPos = regKey.GetValue("WindowPos").ToString
            regKey.Close()
        Catch ex As System.NullReferenceException
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            getWindowPos = "2,-4,-4,1288,778"
        End Try

    End Function

    '----------------------------------------------------------------------
    '機能：レジストリに記録するライセンスコードを更新
    '関数名：setSerialCode
    '----------------------------------------------------------------------
    Public Sub setSerialCode()
        ' Writes the shared RegSerialKey1 to 3, which getSerialValue(1) fills from the Master key,
        ' into Key1 to Key3 under the Serial key. A part that is Nothing makes SetValue throw, and
        ' the remaining parts are skipped.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeySerial
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            regKey.SetValue("Key1", RegSerialKey1)
            regKey.SetValue("Key2", RegSerialKey2)
            regKey.SetValue("Key3", RegSerialKey3)
            regKey.Close()
        Catch ex As Exception

        End Try

    End Sub

    Public Function getRemoteRegistryValue(ByVal remoteComputerName As String) As String
        Dim regKeyRemote As Microsoft.Win32.RegistryKey
        Dim regKeyRemoteMachine As Microsoft.Win32.RegistryKey
        Dim str As String

        Dim regKey As Microsoft.Win32.RegistryKey
        Dim strSerial As String
        Dim ret As String


        ' The result starts as "", so any failure returns an empty string: an unreachable machine,
        ' denied access, or a missing key or "bmp7". The value is read from the remote
        ' LocalMachine hive, while setSerialValueLM writes the same path under the local current
        ' user hive.
        getRemoteRegistryValue = ""

        Try
            strSerial = conRegKeySerial
            regKeyRemote = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, remoteComputerName)
            regKeyRemoteMachine = regKeyRemote.OpenSubKey(strSerial)
            str = regKeyRemoteMachine.GetValue("bmp7").ToString
            regKeyRemoteMachine.Close()
            Return str
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Returns LogSave1 parsed as a Short, or -1 when it is missing or not a Short; the Setting key
    ''' is created if absent.
    ''' </summary>
    Public Function getLogSave1() As Short
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim St As Short

        strKey = conRegKeySetting
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            St = Short.Parse(regKey.GetValue("LogSave1"))
            regKey.Close()

            Return St
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Returns LogSave2 by the same steps as getLogSave1, with -1 on failure.
    ''' </summary>
    Public Function getLogSave2() As Short
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim St As Short

        strKey = conRegKeySetting
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            St = Short.Parse(regKey.GetValue("LogSave2"))
            regKey.Close()

            Return St
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Returns LogSave3 by the same steps as getLogSave1, with -1 on failure.
    ''' </summary>
    Public Function getLogSave3() As Short
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim St As Short

        strKey = conRegKeySetting
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            St = Short.Parse(regKey.GetValue("LogSave3"))
            regKey.Close()

            Return St
        Catch ex As Exception
            Return -1
        End Try
    End Function

    '*****************************************************************************
    Public Sub setSysFileType()
        ' Writes the shared SysFileType as "SystemFile" under the Setting key.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeySetting
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            regKey.SetValue("SystemFile", SysFileType)
            regKey.Close()
        Catch ex As Exception

        End Try
    End Sub

    '*****************************************************************************
    Public Function getSysFileType() As Short
        ' A missing key is created and gives 0. A missing value also gives 0, because the Nothing
        ' from GetValue converts to 0 when assigned to a Short. Text that cannot convert to Short
        ' raises InvalidCastException to the caller.
        Dim strKey As String
        Dim regKey As Microsoft.Win32.RegistryKey

        strKey = conRegKeySetting

        Try
            regKey = My.Computer.Registry.CurrentUser.OpenSubKey(strKey)
            getSysFileType = regKey.GetValue("SystemFile")
            regKey.Close()
        Catch ex As System.NullReferenceException
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(strKey)
            getSysFileType = 0
        End Try

    End Function
#End Region


End Module
