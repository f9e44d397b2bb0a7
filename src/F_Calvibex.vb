' Runs the main window's startup, layout and menu handling for a mail-receiving program that
' fetches mail through ExecCalvibex. Form_Initialize_Renamed runs in a fixed order: it claims a
' named mutex, seeds the per-user data files, picks their folder, migrates the stores when the
' version changes, validates the stored serial codes into ModeFlag, and gates the menus by trial
' state. Only when the registry state is usable does it go on to check the files, arm Timer1 and
' purge old receive-log rows. Load restores the window and handles an unattended run. The handlers
' share module-level state such as ModeFlag, autoConnectMode, nextExecTime and the Reg* fields.
Option Compare Text

Partial Class F_Calvibex

    ''' <summary>
    ''' Held for the life of the process and closed only in FormClosed, so a second start fails
    ''' while this instance runs.
    ''' </summary>
    Private objMutex As System.Threading.Mutex

    Private bConnect As Boolean

    Private Declare Function FindExecutableA Lib "shell32" (ByVal lpFile As String, ByVal lpDir As String, ByVal lpResult As String) As Integer

    '  アプリケーションの二重起動を禁止する
    Private Sub Form_Initialize_Renamed()
        ' The mutex is created unowned. The zero-timeout WaitOne below then tries to take it
        ' without blocking.
        objMutex = New System.Threading.Mutex(False, "GarteRen")
        ' WaitOne returns False at once when another process holds the mutex. End then stops the
        ' whole process before any other setup runs.
        If (objMutex.WaitOne(0, False) = False) Then
            MessageBox.Show("CalvibexPROは既に起動しているので二重に起動することはできません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
        End If

        ' When the licensing value is not 1, the licensing dialog is shown modally. Startup then
        ' continues whatever the dialog's result.
        If ClassRegistry.getLicensingValue() <> 1 Then
            DialogLicensing.StartPosition = FormStartPosition.CenterScreen
            DialogLicensing.ShowDialog()
            DialogLicensing.Dispose()
        End If

        Dim intBaseVersion As Integer, intNowVersion As Integer, intRegVersion As Integer
        Dim intCheck As Short
        Dim strOsVersion As String, strVirtualPath As String

        Try
            ' strAppDataPath is the per-user data folder. strVirtualPath is only a preferred copy
            ' source. strCommonAppDataPath is the machine-wide folder used when SysFileType is 1.
            strAppDataPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\Pelvolor\GarteRen"
            strVirtualPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\VisualStore\Program Files\GarteRen"
            strCommonAppDataPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\Pelvolor\" & _AssemblyName
            If Not System.IO.Directory.Exists(strAppDataPath) Then
                ' CreateDirectory also creates any missing parent folders, so a first run on a
                ' clean profile works.
                System.IO.Directory.CreateDirectory(strAppDataPath & "\")
            End If
            ' Each data file is seeded only when absent, so existing user data is never
            ' overwritten. The source is the virtual folder if it has the file, otherwise the
            ' program's startup folder.
            If Not System.IO.File.Exists(strAppDataPath & "\bppRule.nbs") Then
                If System.IO.File.Exists(strVirtualPath & "\bppRule.nbs") Then
                    System.IO.File.Copy(strVirtualPath & "\bppRule.nbs", strAppDataPath & "\bppRule.nbs")
                Else
                    System.IO.File.Copy(Application.StartupPath & "\bppRule.nbs", strAppDataPath & "\bppRule.nbs")
                End If
            End If
            If Not System.IO.File.Exists(strAppDataPath & "\bpReg.nbs") Then
                If System.IO.File.Exists(strVirtualPath & "\bpReg.nbs") Then
                    System.IO.File.Copy(strVirtualPath & "\bpReg.nbs", strAppDataPath & "\bpReg.nbs")
                Else
                    System.IO.File.Copy(Application.StartupPath & "\bpReg.nbs", strAppDataPath & "\bpReg.nbs")
                End If
            End If
            If Not System.IO.File.Exists(strAppDataPath & "\bppLog.nbs") Then
                If System.IO.File.Exists(strVirtualPath & "\bppLog.nbs") Then
                    System.IO.File.Copy(strVirtualPath & "\bppLog.nbs", strAppDataPath & "\bppLog.nbs")
                Else
                    System.IO.File.Copy(Application.StartupPath & "\bppLog.nbs", strAppDataPath & "\bppLog.nbs")
                End If
            End If
        Catch ex As Exception

        End Try

        ' Any failure in the copy block above is swallowed. The FileExists checks further down end
        ' startup if a file is still missing. eventLogFileName and logFileName name the same file
        ' in both modes.
        SysFileType = ClassRegistry.getSysFileType()
        If SysFileType = 1 Then
            defNbitFile = strCommonAppDataPath & "\bppRule.nbs"
            regFileName = strCommonAppDataPath & "\bpReg.nbs"
            eventLogFileName = strCommonAppDataPath & "\bppLog.nbs"
            logFileName = strCommonAppDataPath & "\bppLog.nbs"
        Else
            defNbitFile = strAppDataPath & "\bppRule.nbs"
            regFileName = strAppDataPath & "\bpReg.nbs"
            eventLogFileName = strAppDataPath & "\bppLog.nbs"
            logFileName = strAppDataPath & "\bppLog.nbs"
        End If

        strOsVersion = WindowsCheck.WindowsVesionCheck()
        prgDirName = My.Application.Info.DirectoryPath
        ClassRegistry.setFilePathValue()
        RegVersion = ClassRegistry.getVersionValue()
        If String.IsNullOrEmpty(RegVersion) Then
            intRegVersion = 0
        Else
            ' The stored dotted version loses its dots before parsing, so "3.1.5" becomes 315. A
            ' missing value counts as 0, which is below every base version.
            intRegVersion = Integer.Parse(RegVersion.Replace(".", ""))
        End If
        ' The current version is built the same way by concatenating Major, Minor and Build (3, 2,
        ' 0 gives 320). The base is Major followed by "00" (300).
        intNowVersion = Integer.Parse(My.Application.Info.Version.Major & My.Application.Info.Version.Minor & My.Application.Info.Version.Build)
        intBaseVersion = Integer.Parse(My.Application.Info.Version.Major & "00")
        ' UpdateRegistDB runs only for an older build of the same major version. Stored 315 with
        ' base 300 and current 320 migrates, while stored 299 or a stored 320 does not.
        If intRegVersion >= intBaseVersion And intRegVersion < intNowVersion Then
            UpdateRegistDB()
            ClassRegistry.setVersionValue()
        End If

        ' The 342A flag forces state 1. Without that flag, a first run or a change of major
        ' version resets the state through setPrimaryStateValue.
        If ClassRegistry.get342AValue() = 1 Then
            ClassRegistry.setStateValue(1)
        ElseIf String.IsNullOrEmpty(RegVersion) Then
            ClassRegistry.setPrimaryStateValue()
        ElseIf CDbl(RegVersion.Substring(0, RegVersion.IndexOf("."c))) <> My.Application.Info.Version.Major Then
            ClassRegistry.setPrimaryStateValue()
        End If

        Dim strUserName As String, strServerSerial As String
        Dim dtmLimit As Date
        Dim strDays As String

        ' RegVersion still holds the value read before the version was rewritten above. An upgrade
        ' within the same major version therefore runs both UpdateRegistDB and UpdateLogDB on the
        ' same start.
        If String.IsNullOrEmpty(RegVersion) Then
            ClassRegistry.setVersionValue()
        ElseIf String.CompareOrdinal(RegVersion, My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build) <> 0 Then
            UpdateLogDB()
            ClassRegistry.setVersionValue()
        End If

        ' The checks below read the shared RegUserName, RegGroupName, RegCodeNumber and
        ' RegSerialKey1 to RegSerialKey3 after these calls.
        ClassRegistry.getMasterValue()
        ClassRegistry.getSerialValue(1)
        StateValue = ClassRegistry.getStateValue()
        ClassRegistry.setSerialValueLM(RegSerialKey1, RegSerialKey2, RegSerialKey3)
        ' A result of 1 deletes the registration and warns the user. It then blanks RegSerialKey1,
        ' so the next block treats the copy as unregistered, and sets the trial limit to
        ' yesterday, so the trial check sees it as expired.
        intCheck = Module7.DishonestCheck(RegSerialKey1 & RegSerialKey2 & RegSerialKey3)
        If intCheck = 1 Then
            Module7.RegistDelete()
            strUserName = ClassNetwork.getUserName()
            MessageBox.Show(strUserName & "殿" & vbCrLf & vbCrLf & "入力されたライセンス情報は正規に発行されたものではありません。直ちに使用を中止しプログラムを完全に削除してください。" & vbCrLf & "使用する場合は正規の手続きでライセンスを入手してください。" & vbCrLf & "尚、不正な状態が続く場合は、法的な手続きをとることになります。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            RegSerialKey1 = ""
            ClassRegistry.setTrialLimitYesterday()
        End If

        ' ModeFlag becomes 1 only when the expected type-1 serial matches the three stored key
        ' parts. The serial is built from the group name, or from the user name when no group is
        ' stored. On a Server OS, the type-3 serial must also match keys 4 to 6. Every other path
        ' leaves ModeFlag at 0.
        If Not String.IsNullOrEmpty(RegSerialKey1) Then
            If String.IsNullOrEmpty(RegGroupName) Then
                SerialCode = Module7.Serial_Formation(RegUserName, RegCodeNumber, 1)
            Else
                SerialCode = Module7.Serial_Formation(RegGroupName, RegCodeNumber, 1)
            End If
            If String.CompareOrdinal(SerialCode, RegSerialKey1 & RegSerialKey2 & RegSerialKey3) = 0 Then
                ' A name without "Server" counts as a workstation. There, a matching serial alone
                ' licenses the copy, and the server-key menu is hidden.
                If strOsVersion.IndexOf("Server") = -1 Then
                    mnuRegServerKey.Visible = False
                    mnuRegKey.Enabled = False
                    ModeFlag = 1
                Else
                    mnuRegServerKey.Visible = True
                    ClassRegistry.getSerialValue(3)
                    If Not String.IsNullOrEmpty(RegSerialKey4) Then
                        If String.IsNullOrEmpty(RegGroupName) Then
                            strServerSerial = Module7.Serial_Formation(RegUserName, RegCodeNumber, 3)
                        Else
                            strServerSerial = Module7.Serial_Formation(RegGroupName, RegCodeNumber, 3)
                        End If
                        If String.CompareOrdinal(strServerSerial, RegSerialKey4 & RegSerialKey5 & RegSerialKey6) = 0 Then
                            mnuRegServerKey.Enabled = False
                            ModeFlag = 1
                        Else
                            MessageBox.Show("サーバー用シリアルコードが正しくないため試用モードで起動します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            mnuRegServerKey.Enabled = True
                            ModeFlag = 0
                        End If
                    Else
                        MessageBox.Show("サーバー用シリアルコードが登録されていません。" & vbCrLf & "サーバーでご利用いただくには、通常のライセンスとは別にサーバー用のライセンスが必要です。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' With no stored user name, both license-entry menus are disabled.
                        ' Otherwise both are enabled, so a key can be entered.
                        If String.IsNullOrEmpty(RegUserName) Then
                            mnuRegKey.Enabled = False
                            mnuRegServerKey.Enabled = False
                            ModeFlag = 0
                        Else
                            mnuRegKey.Enabled = True
                            mnuRegServerKey.Enabled = True
                            ModeFlag = 0
                        End If
                    End If
                End If
            Else
                MessageBox.Show("シリアル番号が正しくないため試用モードで起動します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                mnuRegKey.Enabled = True
                mnuRegServerKey.Enabled = True
                ModeFlag = 0
            End If
        ElseIf String.IsNullOrEmpty(RegUserName) Then
            mnuRegKey.Enabled = False
            mnuRegServerKey.Enabled = False
            ModeFlag = 0
        Else
            mnuRegKey.Enabled = True
            mnuRegServerKey.Enabled = True
            ModeFlag = 0
        End If

        ' Re-read because the steps above may have changed the state or the trial limit. A value
        ' of -1 locks everything except the registration menu and skips the rest of startup,
        ' including the file checks, timer and log purge.
        StateValue = ClassRegistry.getStateValue()
        If StateValue = -1 Then
            MessageBox.Show("レジストリに必要な情報がないので正常な処理ができません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            DialogTrialEnd.ShowDialog()
            DialogTrialEnd.Dispose()
            ToolStrip1.Enabled = False
            mnuConnect.Enabled = False
            mnuEstablish.Enabled = False
            mnuHosyu.Enabled = False
            mnuReg.Enabled = True
            mnuFile.Enabled = False
            mnuMailGet.Enabled = False
        Else
            ' Trial checks apply only to an unlicensed copy (ModeFlag 0). State 1 is the trial
            ' path, which depends on the stored limit.
            If ModeFlag = 0 Then
                If StateValue = 1 Then
                    dtmLimit = ClassRegistry.getTrialLimitValue()
                    ' The sentinel date returned by getTrialLimitValue counts as corrupt data and
                    ' locks the working menus.
                    If dtmLimit = CDate("1900/01/01") Then
                        MessageBox.Show("システムが管理している情報が正しくないためライセンス登録モードでプログラムを起動します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        mnuFile.Enabled = False
                        mnuConnect.Enabled = False
                        mnuEstablish.Enabled = False
                        mnuHosyu.Enabled = False
                        ToolStrip1.Enabled = False
                    ElseIf dtmLimit >= Now Then
                        ' Days is the whole number of days left. A limit 45 days ahead exceeds 30,
                        ' so the limit is moved to yesterday and the menus are locked. A limit 10
                        ' days ahead just shows the trial dialog.
                        strDays = CStr(dtmLimit.Subtract(Now).Days)
                        If CDbl(strDays) > 30 Then
                            MessageBox.Show("システムが管理している試用期限の情報が正しくないためライセンス登録モードでプログラムを起動します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            ClassRegistry.setTrialLimitYesterday()
                            mnuFile.Enabled = False
                            mnuConnect.Enabled = False
                            mnuEstablish.Enabled = False
                            mnuHosyu.Enabled = False
                            ToolStrip1.Enabled = False
                        Else
                            DialogTrial.StartPosition = FormStartPosition.CenterScreen
                            DialogTrial.ShowDialog()
                            DialogTrial.Dispose()
                        End If
                    ElseIf dtmLimit < Now Then
                        DialogTrialEnd.StartPosition = FormStartPosition.CenterScreen
                        DialogTrialEnd.ShowDialog()
                        DialogTrialEnd.Dispose()
                        mnuFile.Enabled = False
                        mnuConnect.Enabled = False
                        mnuEstablish.Enabled = False
                        mnuHosyu.Enabled = False
                        ToolStrip1.Enabled = False
                    End If
                ElseIf Module7.CheckLicenseNote() > 0 Then
                    MessageBox.Show("システムが管理している情報が正しくないためライセンス登録モードでプログラムを起動します。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ClassRegistry.setStateValue(1)
                    mnuFile.Enabled = False
                    mnuConnect.Enabled = False
                    mnuEstablish.Enabled = False
                    mnuHosyu.Enabled = False
                    ToolStrip1.Enabled = False
                End If
                If strOsVersion.IndexOf("Server") > 0 Then
                    MessageBox.Show("オペレーティングシステムが、Windows Serverのようです。" & vbCrLf & "Windows Serverに本製品をインストールしてご利用いただくためには、" & vbCrLf & "通常ライセンスの他に別途サーバー用のライセンスが必要となります。" & vbCrLf & "あらかじめご了承ください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

            ' In per-user mode, a missing rule or log file ends the process. Because logFileName
            ' and eventLogFileName are equal, the second log check repeats the first.
            If SysFileType = 0 Then
                If Not Module2.FileExists(defNbitFile) Then
                    MessageBox.Show("bppRule.nbsが存在しないためプログラムを起動できません。(4)", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
                If Not Module2.FileExists(logFileName) Then
                    MessageBox.Show("bppLog.nbsが存在しないためプログラムを起動できません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
                If Not Module2.FileExists(eventLogFileName) Then
                    MessageBox.Show("bppLog.nbsが存在しないためプログラムを起動できません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
            Else
                ' In common-folder mode, the in-memory SysFileType is reset to 0 while the paths
                ' still point to the common folder. A missing file calls setSysFileType before
                ' ending, and the message asks for a restart.
                SysFileType = 0
                If Not Module2.FileExists(defNbitFile) Then
                    ClassRegistry.setSysFileType()
                    MessageBox.Show("システムファイルが存在しないためプログラムを終了します。" & vbCrLf & "再起動してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
                If Not Module2.FileExists(logFileName) Then
                    ClassRegistry.setSysFileType()
                    MessageBox.Show("システムファイルが存在しないためプログラムを終了します。" & vbCrLf & "再起動してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
                If Not Module2.FileExists(eventLogFileName) Then
                    ClassRegistry.setSysFileType()
                    MessageBox.Show("システムファイルが存在しないためプログラムを終了します。" & vbCrLf & "再起動してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
            End If

            connectInfo = 0
            ' TrialLevel 2 disables the log viewers, the connection and maintenance menus,
            ' conversion, and all four toolbar buttons.
            If TrialLevel = 2 Then
                mnuEventLog.Enabled = False
                mnuLookdb.Enabled = False
                mnuErrLog.Enabled = False
                mnuConnect.Enabled = False
                mnuEstablish.Enabled = False
                mnuHosyu.Enabled = False
                mnuConvert.Enabled = False
                ToolStripButton1.Enabled = False
                ToolStripButton2.Enabled = False
                ToolStripButton3.Enabled = False
                ToolStripButton4.Enabled = False
            End If

            ' getConnectValue supplies autoConnectMode, autoConnectInterval and autoConnectTime.
            ' Timer1_Tick fires a run once the clock reaches nextExecTime.
            ClassRegistry.getConnectValue()
            If autoConnectMode = 0 Then
                lblState.Text = "手動接続モード"
                Timer1.Enabled = False
            ElseIf autoConnectMode = 1 Then
                ' Interval mode counts from now. At 14:10 with a 30-minute interval, the label
                ' reads 14:40.
                nextExecTime = DateTime.Now.AddMinutes(autoConnectInterval)
                lblState.Text = "次回接続時間 : " & nextExecTime.ToString("HH:mm")
                Timer1.Enabled = True
            ElseIf autoConnectMode = 2 Then
                nextExecTime = autoConnectTime
                lblState.Text = "次回接続時間 : " & nextExecTime.ToString("HH:mm")
                Timer1.Enabled = True
            End If

            ProgressBar1.Visible = False
            ' When defaultCheck returns -1, the POP3 port falls back to 110, the standard POP3
            ' port.
            If defaultCheck() = -1 Then
                POP3PortNum = 110
            End If
            DeleteReceiveLog()
        End If
    End Sub

    ''' <summary>
    ''' Removes receiveLog rows whose HeaderDate is more than one calendar month old. DateAdd and
    ''' Now() are evaluated by the database engine, not by .NET. Every error, including a missing or
    ''' locked log store, is ignored.
    ''' </summary>
    Private Sub DeleteReceiveLog()
        Try
            Using LogCon As New OleDb.OleDbConnection(setLogConnectionString())
                LogCon.Open()
                Dim LogCom As OleDb.OleDbCommand
                Dim strSQL As String = "DELETE FROM receiveLog WHERE HeaderDate<DateAdd('m',-1,Now())"
                LogCom = New OleDb.OleDbCommand(strSQL, LogCon)
                LogCom.ExecuteNonQuery()
                LogCom.Dispose()
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Closing the mutex lets a new instance start. The window is saved as state,x,y,width,height
    ''' using the numeric FormWindowState (0 Normal, 1 Minimized, 2 Maximized), the same format that
    ''' Load parses.
    ''' </summary>
    Private Sub F_Calvibex_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        objMutex.Close()
        Call ClassRegistry.setWindowPos(CStr(Me.WindowState) & "," & CStr(Me.Location.X) & "," & CStr(Me.Location.Y) & "," & CStr(Me.Size.Width) & "," & CStr(Me.Size.Height))
    End Sub

    Private Sub F_Calvibex_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        Dim FormWidth As Integer
        Dim FormHeight As Integer

        '画面サイズを取得
        FormWidth = Me.ClientSize.Width
        FormHeight = Me.ClientSize.Height

        ' The list fills the client area below an 80-pixel band. The fixed columns take
        ' 40+72+146+110+64 = 432 pixels, and the rest is split three ways between From, Subject
        ' and To.
        With ReceiveMailList
            .Width = FormWidth
            .Height = FormHeight - 80
            .Location = New System.Drawing.Point(0, 80)
            With .Columns
                .Item(0).Text = "ID"
                .Item(0).Width = 40
                .Item(1).Text = "ErrorCode"
                .Item(1).Width = 72
                .Item(2).Text = "From"
                ' At a client width of 1032, each flexible column gets (1032-432)/3 = 200. At
                ' 1033, CShort rounds 200.33 to 200.
                .Item(2).Width = CShort((FormWidth - 432) / 3)
                .Item(3).Text = "Subject"
                .Item(3).Width = CShort((FormWidth - 432) / 3)
                .Item(4).Text = "Date"
                .Item(4).Width = 146
                .Item(5).Text = "Type"
                .Item(5).Width = 110
                .Item(6).Text = "Size"
                .Item(6).Width = 64
                .Item(7).Text = "To"
                .Item(7).Width = CShort((FormWidth - 432) / 3)
            End With
            On Error GoTo 0
            ReceiveMailList.MultiSelect = False
        End With
    End Sub

    ' ヘルプファイル表示
    Public Sub mnuHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuHelp.Click
        Try
            ' The help file is opened through its shell association. Any failure, such as a
            ' missing file, shows the error message instead.
            System.Diagnostics.Process.Start(My.Application.Info.DirectoryPath & "\calvibexpro.chm")
        Catch ex As Exception
            MessageBox.Show("ヘルプファイルが見つからないため開くことができません。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' ログ閲覧
    Public Sub mnuLookdb_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuLookdb.Click
        ' Each dialog handler disposes the default form instance after ShowDialog, so the next
        ' open gets a fresh instance.
        FLookDbMnu.ShowDialog()
        FLookDbMnu.Dispose()
    End Sub

    ' メールボックス保守
    Public Sub mnuMailDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuMailDel.Click
        FMailDel.ShowDialog()
        FMailDel.Dispose()
    End Sub

    ' ===================================================================
    ' F_Calvibexのオープンイベント
    ' ===================================================================
    Private Sub F_Calvibex_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim mStr As String
        Dim strARGS() As String
        Dim e As Exception
        Dim stTiel() As String
        Try
            strARGS = System.Environment.GetCommandLineArgs
            ' The first argument is the executable path. AutoFlag ends at 1 if any argument starts
            ' with "--auto", because Exit For stops later arguments from resetting it.
            For Each mStr In strARGS
                If mStr.StartsWith("--auto") Then
                    AutoFlag = 1
                    Exit For
                Else
                    AutoFlag = 0
                End If
            Next mStr
        Catch ex As Exception

        End Try

        stTiel = Split(ClassRegistry.getWindowPos, ",", -1, CompareMethod.Binary)

        Try
            Dim param As String = ","
            Dim pSplit() As String

            ' For example, "0,100,50,1024,768" restores a normal window at (100,50) sized
            ' 1024x768. A saved maximized or minimized state applies no bounds. An empty or
            ' malformed value throws when converted, which falls through to the default bounds.
            pSplit = Split(ClassRegistry.getWindowPos, param)

            If pSplit(0) = 2 Then
                Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
            ElseIf pSplit(0) = 1 Then
                Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
            Else
                Me.WindowState = System.Windows.Forms.FormWindowState.Normal
                Me.SetBounds(CInt(pSplit(1)), CInt(pSplit(2)), CInt(pSplit(3)), CInt(pSplit(4)))
            End If
        Catch e
            Me.WindowState = System.Windows.Forms.FormWindowState.Normal
            Me.SetBounds(-4, -4, 1288, 778)
        End Try

        ' An unattended start runs one mail fetch through the menu handler, then End terminates
        ' the process before the window is shown and before LogDelete runs.
        If AutoFlag = 1 Then
            mnuMailGet_Click(mnuMailGet, New System.EventArgs())
            End
        End If

        Call LogDelete()

    End Sub

    ' メール受信中止
    Public Sub mnuCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuCancel.Click
        ' StopFlag is only set here. Nothing else in this class reads it.
        StopFlag = 1
    End Sub

    ' 接続設定
    Public Sub mnuConnectSet_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuConnectSet.Click
        ' The timer is off while the connection settings are edited, so a scheduled run cannot
        ' start mid-edit. It is re-armed from the possibly changed mode, but nextExecTime is not
        ' recomputed here.
        Timer1.Enabled = False
        FConn.ShowDialog()
        FConn.Dispose()
        If autoConnectMode = 0 Then
            Timer1.Enabled = False
        Else
            Timer1.Enabled = True
        End If
    End Sub

    ' エラーログ閲覧
    Public Sub mnuErrLog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuErrLog.Click
        FErrorLog.ShowDialog()
        FErrorLog.Dispose()
    End Sub

    ' イベントログ閲覧
    Public Sub mnuEventLog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEventLog.Click
        FLogData.ShowDialog()
        FLogData.Dispose()
    End Sub

    ' 終了
    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        ' The other default forms are closed before End, which terminates the process without
        ' further events.
        FGrid.Close()
        FLogData.Close()
        FConn.Close()
        FRegist.Close()
        AboutVersion.Close()
        Me.Close()
        End
    End Sub

    ' ===================================================================
    ' メニュー処理
    ' ===================================================================
    Public Sub mnuMailGet_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuMailGet.Click
        ' This local shadows the shared AutoFlag, so a manual receive always passes 0 to
        ' ExecCalvibex.
        Dim AutoFlag As Byte

        ReceiveMailList.Items.Clear()
        ' Settings, maintenance, file and registration menus stay disabled until ExecCalvibex
        ' returns. mnuConnect stays enabled so Cancel remains reachable.
        mnuMailGet.Enabled = False
        mnuFile.Enabled = False
        mnuEstablish.Enabled = False
        mnuHosyu.Enabled = False
        mnuReg.Enabled = False
        ToolStripButton3.Enabled = False
        ToolStripButton4.Enabled = False
        AutoFlag = 0
        Call ExecCalvibex(AutoFlag, "")
        ' These menus and buttons are set to enabled unconditionally, whatever state startup left
        ' them in.
        ToolStripButton3.Enabled = True
        ToolStripButton4.Enabled = True
        mnuEstablish.Enabled = True
        mnuHosyu.Enabled = True
        mnuReg.Enabled = True
        mnuFile.Enabled = True
        mnuMailGet.Enabled = True
    End Sub

    Public Sub mnuMdbFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuMdbFile.Click
        FMdbMake.ShowDialog()
        FMdbMake.Dispose()
    End Sub

    Public Sub mnuMdbSet_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuMdbSet.Click
        FMdbFile.ShowDialog()
        FMdbFile.Dispose()
    End Sub

    Public Sub mnuRegKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuRegKey.Click
        RegLicense.ShowDialog()
        RegLicense.Dispose()
    End Sub

    Public Sub mnuRegUser_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuRegUser.Click
        RegUser.ShowDialog()
        RegUser.Dispose()
    End Sub

    Public Sub mnuServer_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuServer.Click
        With Me
        .Timer1.Enabled = False
        ' Same timer suspend-and-rearm pattern as the connection settings dialog.
        ConnectList.ShowDialog()
        ConnectList.Dispose()
        If autoConnectMode = 0 Then
            .Timer1.Enabled = False
        Else
            .Timer1.Enabled = True
        End If
        End With
    End Sub

    Public Sub mnuVersion_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuVersion.Click
        AboutVersion.ShowDialog()
        AboutVersion.Dispose()
    End Sub

    Public Sub nmuHome_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles nmuHome.Click
        Try
            ' Opens the home page in the default browser. Errors are ignored.
            System.Diagnostics.Process.Start("http://www.pelvolor.example/")
        Catch ex As Exception

        End Try
    End Sub
    Private Sub nmuSupport_Click(sender As Object, e As EventArgs) Handles nmuSupport.Click
        Dim serialKey As String
        Try
            ' The three serial parts are joined with hyphens, so parts A, B and C give A-B-C, and
            ' passed to the support page as a query value.
            serialKey = RegSerialKey1 & "-" & RegSerialKey2 & "-" & RegSerialKey3
            Call System.Diagnostics.Process.Start("http://www.pelvolor.example/software/support.php?serial=" & serialKey)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ReceiveMailList_ColumnClick(ByVal eventSender As Object, ByVal eventArgs As ColumnClickEventArgs) Handles ReceiveMailList.ColumnClick
        Dim clickedCol As ColumnHeader = Me.ReceiveMailList.Columns(eventArgs.Column)

        With ReceiveMailList
            ' The order flips on every click, including a click on a different column than last
            ' time. Setting ListViewItemSorter below re-sorts the list.
            If .Sorting = System.Windows.Forms.SortOrder.Descending Then
                .Sorting = System.Windows.Forms.SortOrder.Ascending
            Else
                .Sorting = System.Windows.Forms.SortOrder.Descending
            End If

            ' ソートのキーとなる列番号を引数にする
            Select Case eventArgs.Column
                ' Column 0 (ID) sorts by hidden column 8, and column 6 (Size) by hidden column 9,
                ' the zero-padded copies.
                Case 0
                    .ListViewItemSorter = New ListViewItemComparer(8)
                Case 6
                    .ListViewItemSorter = New ListViewItemComparer(9)
                Case Else
                    .ListViewItemSorter = New ListViewItemComparer(eventArgs.Column)
            End Select
        End With
    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        Dim intCompare As Integer
        With Me
        ' A nextExecTime equal to or earlier than now gives -1 or 0 here. A later time gives 1 and
        ' the tick does nothing.
        intCompare = DateTime.Compare(nextExecTime, Now)
        ' Fires once nextExecTime is reached or passed. The timer is off during ExecCalvibex so
        ' ticks cannot start a second run.
        If intCompare = -1 Or intCompare = 0 Then
                .Timer1.Enabled = False
                Call ExecCalvibex(0, "")
                If autoConnectMode = 0 Then
                    .Timer1.Enabled = False
                Else
                    .Timer1.Enabled = True
                End If
        End If
        End With
    End Sub

    ''' <summary>
    ''' Each toolbar button calls its menu handler, so both paths share the same enable, disable and
    ''' timer logic.
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        Call mnuMailGet_Click(mnuMailGet, New System.EventArgs())
    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        Call mnuCancel_Click(mnuCancel, New System.EventArgs())

    End Sub

    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        Call mnuServer_Click(mnuServer, New System.EventArgs())

    End Sub

    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs) Handles ToolStripButton4.Click
        Call mnuMailDel_Click(mnuMailDel, New System.EventArgs())

    End Sub

    Private Sub mnuConvert_Click(sender As Object, e As EventArgs) Handles mnuConvert.Click
        ' Shown modeless and not disposed here, unlike the modal dialogs.
        FConvert.Show()
    End Sub

    Private Sub mnuRegServerKey_Click(sender As Object, e As EventArgs) Handles mnuRegServerKey.Click
        RegServerLicense.ShowDialog()
        RegServerLicense.Dispose()
    End Sub

    Private Sub mnuRegClear_Click(sender As Object, e As EventArgs) Handles mnuRegClear.Click
        ' Cancel leaves the registration untouched. Only OK clears it.
        If MessageBox.Show("ユーザー情報ならびにシリアルコードをクリアしてよろしいですか？", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        Try
            ' Clears the stored registration and every in-memory Reg* field. With ModeFlag 0, the
            ' rest of the session runs as trial, and the license menus and this menu are disabled.
            ClassRegistry.delMasterValue()
            RegUserName = ""
            RegGroupName = ""
            RegCodeNumber = ""
            RegSerialKey1 = ""
            RegSerialKey2 = ""
            RegSerialKey3 = ""
            RegSerialKey4 = ""
            RegSerialKey5 = ""
            RegSerialKey6 = ""

            Me.mnuRegKey.Enabled = False
            Me.mnuRegServerKey.Enabled = False
            Me.mnuRegClear.Enabled = False
            ModeFlag = 0


        Catch ex As Exception

        End Try
    End Sub

    Private Sub mnuAddField_Click(sender As Object, e As EventArgs) Handles mnuAddField.Click
        PartOption2.ShowDialog()
        PartOption2.Dispose()
    End Sub

    Private Sub mnuPeriod_Click(sender As Object, e As EventArgs) Handles mnuPeriod.Click
        FPeriod.Show()
    End Sub

    Private Sub mnuReceiveLog_Click(sender As Object, e As EventArgs) Handles mnuReceiveLog.Click
        FReceiveLog.Show()
    End Sub

    ''' <summary>
    ''' Applies three retention settings in days, one each for eventLog, receiveLog and errorLog. A
    ''' value of -1 keeps that table intact. One command is reused, with its parameters cleared
    ''' before each query. Errors are ignored, and the connection is closed in Finally.
    ''' </summary>
    Private Sub LogDelete()
        Dim strSQL As String
        Dim LogCon As New OleDb.OleDbConnection
        Dim LogCom As New OleDb.OleDbCommand
        Dim i As Short, j As Short, k As Short
        Dim Lday As Date
        Dim today As Date = Date.Today

        LogCon.ConnectionString = setLogConnectionString() 'OLEDB接続文字列生成
        LogCom.Connection = LogCon

        Try
            LogCon.Open()
            i = ClassRegistry.getLogSave1()
            If i <> -1 Then
                ' A setting of 30 gives a cutoff of today minus 30 days. Rows dated on or before
                ' that day are deleted through the positional ? parameter.
                Lday = today.AddDays(i * (-1))
                strSQL = "DELETE FROM eventLog WHERE Date<=?"
                LogCom.CommandText = strSQL
                LogCom.Parameters.Clear()
                LogCom.Parameters.Add("@Lday", OleDb.OleDbType.Date).Value = Lday
                LogCom.ExecuteNonQuery()
            End If

            j = ClassRegistry.getLogSave2()
            If j <> -1 Then
                Lday = today.AddDays(j * (-1))
                strSQL = "DELETE FROM receiveLog WHERE HeaderDate<=?"
                LogCom.CommandText = strSQL
                LogCom.Parameters.Clear()
                LogCom.Parameters.Add("@Lday", OleDb.OleDbType.Date).Value = Lday
                LogCom.ExecuteNonQuery()
            End If

            k = ClassRegistry.getLogSave3()
            If k <> -1 Then
                Lday = today.AddDays(k * (-1))
                strSQL = "DELETE FROM errorLog WHERE Date<=?"
                LogCom.CommandText = strSQL
                LogCom.Parameters.Clear()
                LogCom.Parameters.Add("@Lday", OleDb.OleDbType.Date).Value = Lday
                LogCom.ExecuteNonQuery()
            End If
        Catch ex As Exception

        Finally
            LogCon.Close()
        End Try
    End Sub

    Private Sub mnuLogDelete_Click(sender As Object, e As EventArgs) Handles mnuLogDelete.Click
        RegLogDelete.ShowDialog()
        RegLogDelete.Dispose()
    End Sub

    Private Sub mnuSystemFile_Click(sender As Object, e As EventArgs) Handles mnuSystemFile.Click
        ' The dialog is shown modally and disposed, so its next open starts from a fresh instance.
        DialogMode.ShowDialog()
        DialogMode.Dispose()
    End Sub
End Class
