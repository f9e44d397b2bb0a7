Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Licence checks. A serial is the MD5 digest of the registered name, code number and kind, as
''' upper-case hex cut to three parts of SerialPartLength characters (the key fields of RegLicense
''' and RegServerLicense). Nothing here makes a serial pass that does not match.
''' </summary>
Module Module7

    ' The length of each of the three key fields.
    Public Const SerialPartLength As Integer = 8

    ' The registry key where setSerialValueLM (bmp7) and setSerialCode (Key1-3) keep their values,
    ' and where the trial note is kept apart from the trial state.
    Private Const conRegKeySerial As String = "Software\Pelvolor\Serial"

    '----------------------------------------------------------------------
    '機能：登録名・コード番号・種別（1:通常 3:サーバー）からシリアルを生成
    '関数名：Serial_Formation
    '----------------------------------------------------------------------
    Public Function Serial_Formation(ByVal strName As String, ByVal strCode As String, ByVal intKind As Short) As String
        Dim b As Byte()
        Dim sb As New StringBuilder

        Using md As MD5 = MD5.Create()
            ' The fields are joined with tabs before hashing, so name "AB" with code "C" and name
            ' "A" with code "BC" hash differently. The kind is part of the input, so kind 1 and
            ' kind 3 give unrelated serials for the same name and code.
            b = md.ComputeHash(Encoding.UTF8.GetBytes("GarteRen" & vbTab & strName & vbTab & strCode & vbTab & CStr(intKind)))
        End Using
        For Each x As Byte In b
            ' X2 gives two upper-case hex digits per byte, so the 16-byte MD5 digest becomes 32
            ' characters.
            sb.Append(x.ToString("X2"))
        Next
        ' Only the first 24 characters (8 × 3) are kept. Key1 to Key3 or Key4 to Key6 joined
        ' together must equal this string.
        Return sb.ToString().Substring(0, SerialPartLength * 3)
    End Function

    '----------------------------------------------------------------------
    '機能：登録されている名前（グループ名、なければユーザー名）とコード番号によるシリアル
    '関数名：RegisteredSerial
    '----------------------------------------------------------------------
    Public Function RegisteredSerial(ByVal intKind As Short) As String
        ' The group name wins whenever it is set. The user name is used only when the group name
        ' is empty or Nothing.
        If String.IsNullOrEmpty(RegGroupName) Then
            Return Serial_Formation(RegUserName, RegCodeNumber, intKind)
        End If
        Return Serial_Formation(RegGroupName, RegCodeNumber, intKind)
    End Function

    '----------------------------------------------------------------------
    '機能：ライセンス登録後、起動時と同じ判定で ModeFlag とメニューを設定
    '関数名：setLicenseMode
    'メモ：RegLicense / RegServerLicense から呼ぶ。サーバーOSではサーバー用シリアルも必要。
    '----------------------------------------------------------------------
    Public Sub setLicenseMode()
        Dim blnNormal As Boolean
        Dim blnServer As Boolean

        ' Key1 must be non-empty, and the three keys joined must match the kind-1 serial
        ' ordinally. The serial is upper-case, so keys typed in lower case fail.
        blnNormal = Not String.IsNullOrEmpty(RegSerialKey1) AndAlso String.CompareOrdinal(RegisteredSerial(1), RegSerialKey1 & RegSerialKey2 & RegSerialKey3) = 0
        With F_Calvibex
            .mnuRegKey.Enabled = Not blnNormal
            ' If the version text has no "Server", no server serial is needed. blnServer is set
            ' True, and the server-key menu shows only while the normal licence is missing.
            If WindowsCheck.WindowsVesionCheck().IndexOf("Server") = -1 Then
                .mnuRegServerKey.Visible = Not blnNormal
                blnServer = True
            Else
                ' Key4 to Key6 are loaded here before they are compared with the kind-3 serial.
                ClassRegistry.getSerialValue(3)
                blnServer = Not String.IsNullOrEmpty(RegSerialKey4) AndAlso String.CompareOrdinal(RegisteredSerial(3), RegSerialKey4 & RegSerialKey5 & RegSerialKey6) = 0
                .mnuRegServerKey.Visible = True
                .mnuRegServerKey.Enabled = Not blnServer
            End If
            ' Both checks must pass. Otherwise ModeFlag and the menus keep whatever state they
            ' had, because nothing here disables them.
            If blnNormal And blnServer Then
                ModeFlag = 1
                .mnuFile.Enabled = True
                .mnuConnect.Enabled = True
                .mnuEstablish.Enabled = True
                .mnuHosyu.Enabled = True
                .ToolStrip1.Enabled = True
            End If
        End With
    End Sub

    '----------------------------------------------------------------------
    '機能：不正なシリアルか判定
    '関数名：DishonestCheck
    '戻り値：不正:1, それ以外:0
    'メモ：RegLicense は受け付けたシリアルを setSerialCode で Serial\Key1-3 に記録する。
    '　　　記録があるのに使用中のシリアルと異なる場合、シリアルはプログラムの登録を経ていない。
    '----------------------------------------------------------------------
    Public Function DishonestCheck(ByVal strSerial As String) As Short
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim strRecorded As String = ""

        ' An empty serial is never reported as dishonest.
        If String.IsNullOrEmpty(strSerial) Then
            Return 0
        End If
        ' Registry errors are swallowed. strRecorded then stays empty, so the result is 0.
        Try
            regKey = My.Computer.Registry.CurrentUser.OpenSubKey(conRegKeySerial)
            If regKey IsNot Nothing Then
                strRecorded = regKey.GetValue("Key1", "") & regKey.GetValue("Key2", "") & regKey.GetValue("Key3", "")
                regKey.Close()
            End If
        Catch ex As Exception

        End Try

        ' 1 is returned only when a record exists and differs from the serial in use. No record at
        ' all counts as not dishonest.
        If strRecorded <> "" AndAlso String.CompareOrdinal(strRecorded, strSerial) <> 0 Then
            Return 1
        End If
        Return 0
    End Function

    '----------------------------------------------------------------------
    '機能：ユーザー情報・シリアルを削除
    '関数名：RegistDelete
    '----------------------------------------------------------------------
    Public Sub RegistDelete()
        ' This call is not guarded, so an error here ends the sub before the serial values are
        ' touched.
        ClassRegistry.delMasterValue()
        Try
            ClassRegistry.delSerialValue()
        Catch ex As Exception

        End Try
        ' After deletion, the kind-3 serial values are written back blank.
        ClassRegistry.setSerialValue("", "", "", 3)
    End Sub

    '----------------------------------------------------------------------
    '機能：試用開始の記録（試用状態とは別の場所に試用期限を残す）
    '関数名：setLicenseNote
    '----------------------------------------------------------------------
    Public Sub setLicenseNote()
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim dtmLimit As Date = ClassRegistry.getTrialLimitValue()

        ' A limit equal to this fixed date is taken as no trial limit, so no note is written.
        If dtmLimit = CDate("1900/01/01") Then
            Exit Sub
        End If
        Try
            regKey = My.Computer.Registry.CurrentUser.CreateSubKey(conRegKeySerial)
            ' The date is stored as eight digits, yyyyMMdd. CheckLicenseNote tests only whether
            ' the value is non-empty.
            regKey.SetValue("Note", dtmLimit.ToString("yyyyMMdd"))
            regKey.Close()
        Catch ex As Exception

        End Try
    End Sub

    '----------------------------------------------------------------------
    '機能：試用開始の記録があるのに試用状態が未開始か判定
    '関数名：CheckLicenseNote
    '戻り値：不整合:1, それ以外:0
    '----------------------------------------------------------------------
    Public Function CheckLicenseNote() As Short
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim strNote As String = ""

        Try
            regKey = My.Computer.Registry.CurrentUser.OpenSubKey(conRegKeySerial)
            If regKey IsNot Nothing Then
                strNote = regKey.GetValue("Note", "").ToString()
                regKey.Close()
            End If
        Catch ex As Exception

        End Try

        ' A non-empty note together with 0 from get342AValue is reported as the inconsistent case.
        ' A missing key or a read error leaves strNote empty, so the result is 0.
        If strNote <> "" AndAlso ClassRegistry.get342AValue() = 0 Then
            Return 1
        End If
        Return 0
    End Function

End Module
