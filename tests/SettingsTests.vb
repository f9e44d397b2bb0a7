Imports Microsoft.Win32

' Settings, registration, licence and trial dialogs, version, links and exit, through the
' forms' own handlers (their buttons pressed on the shown form) and the main window's start.
Public Class SettingsTests
    ''' <summary>
    ''' Every key these tests read or write sits under the current user's hive, so the trial,
    ''' registration, licence and window state a test leaves behind is the state the next start in
    ''' the same user account finds.
    ''' </summary>
    Private Shared ReadOnly Reg As RegistryKey = Registry.CurrentUser

    ' The trial state the start reads: none (Nothing), or an end date written as
    ' setTrialLimitValue writes it (hex yyyyMMdd under Common, the parts in base 2).
    Private Shared Sub Trial(limit As Date?)
        ' CreateSubKey opens each key or makes it when it is missing, so the deletes and writes
        ' below never meet a missing key, even on a registry nothing has touched yet.
        Dim common = Reg.CreateSubKey("Software\Pelvolor\Common"), app = Reg.CreateSubKey("Software\Pelvolor\GarteRen")
        If limit Is Nothing Then
            ' With False, DeleteValue does not throw when the value is already gone, so clearing
            ' an already cleared trial is harmless and can be repeated in Finally blocks.
            common.DeleteValue("342A", False)
            Reg.CreateSubKey("Software\Pelvolor\Serial").DeleteValue("Note", False)
            ' State 0 with no end value and no note is the state the other tests start from when
            ' they want no trial to have begun.
            ClassRegistry.setStateValue(0)
            Return
        End If
        Dim d As Date = limit.Value
        ' The date is formatted as eight decimal digits (year, month, day), parsed as one Integer
        ' and written as lowercase hex digits, so the stored text is the hex form of that
        ' eight-digit number.
        common.SetValue("342A", Convert.ToString(Integer.Parse(d.ToString("yyyyMMdd")), 16))
        ' Each part is also stored as a base-2 digit string under the application key: month 12
        ' becomes "1100" and day 5 becomes "101".
        app.SetValue("100", Convert.ToString(d.Year, 2))
        app.SetValue("010", Convert.ToString(d.Month, 2))
        app.SetValue("001", Convert.ToString(d.Day, 2))
        ' State 1 says a trial has begun. With an end date in the past this gives the trial-end
        ' dialog at start; with one more than 30 days away it gives registration mode.
        ClassRegistry.setStateValue(1)
    End Sub

    ' What a user has once the agreement is accepted: the system files in the user's folder.
    Private Shared Sub Accepted()
        ' Path.Combine keeps the forward slash as it is, which works as a folder separator on the
        ' Mono platform these tests run on.
        Dim dir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Pelvolor/GarteRen")
        Directory.CreateDirectory(dir)
        ' A file is copied only when it is missing, so later calls in the same process keep any
        ' rules or logs that earlier tests wrote into these files.
        For Each name As String In {"bppRule.nbs", "bppLog.nbs", "bpReg.nbs"}
            If Not File.Exists(Path.Combine(dir, name)) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(dir, name))
        Next
        ' This registry value is the other half of the accepted state next to the copied files.
        ' Without the acceptance, a start first shows the agreement, as the separate start test
        ' sees in a new home folder.
        ClassRegistry.setLicensingValue()
    End Sub

    ' The start (F_Calvibex's constructor), each trial dialog closed with OK; seen gets the
    ' dialogs (with DialogTrial's labels) and the message boxes' texts.
    Private Shared Function Start(Optional seen As List(Of String) = Nothing) As F_Calvibex
        Accepted()
        If seen Is Nothing Then seen = New List(Of String)
        ' This is a WinForms timer, so it ticks on the UI thread, and only while a modal dialog or
        ' message box is pumping messages. That lets it press OK inside the constructor's own
        ' dialogs.
        Dim closer As New Timer With {.Interval = 50}
        AddHandler closer.Tick, Sub()
                                    ' The forms are copied into a list first, because pressing OK
                                    ' closes forms and so changes OpenForms while the loop is
                                    ' still walking it.
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        If f.Visible AndAlso TypeOf f Is DialogTrial Then
                                            With CType(f, DialogTrial)
                                                ' The entry is the dialog's name, its limit label
                                                ' and its days label joined by spaces, which is the
                                                ' exact string TrialDialogAtStartWhileTheTrialRuns
                                                ' compares.
                                                seen.Add(.Name & " " & .LimitLabel.Text & " " & .DaysLabel.Text)
                                                .OK_Button.PerformClick()
                                            End With
                                        End If
                                        If f.Visible AndAlso TypeOf f Is DialogTrialEnd Then seen.Add(f.Name) : CType(f, DialogTrialEnd).OK_Button.PerformClick()
                                    Next
                                End Sub
        Dim main As F_Calvibex = Nothing
        closer.Start()
        ' The dialog entries are added while the constructor runs. The texts of the message boxes
        ' that Answering collected are appended after them in one batch.
        seen.AddRange(Answering(Sub() main = New F_Calvibex()))
        ' The timer is stopped so that it cannot press buttons on dialogs that later tests open.
        closer.Stop()
        Return main
    End Function

    ' The main window's default instance (the one the dialogs enable menus on), made before the
    ' profile since its start points the globals at the user's folder.
    Private Shared Function MainWindow() As F_Calvibex
        ' The trial state is cleared first because MainWindow has no closer timer: a trial dialog
        ' at start would block until the test times out.
        Trial(Nothing)
        Accepted()
        ' Reading the My.Forms property creates the default instance on first use. Any message
        ' boxes its start shows are answered, and Refresh is only there to touch it.
        Answering(Sub() GarteRen.My.MyProject.Forms.F_Calvibex.Refresh())
        NewProfile()
        ' The same default instance is returned on each call in a process until something disposes
        ' it, so menu states set by one test can still be there in the next.
        Return GarteRen.My.MyProject.Forms.F_Calvibex
    End Function

    ' Shows the form and presses the button, answering the message boxes; returns their texts.
    Private Shared Function Press(f As Form, b As Button, Optional answer As DialogResult = DialogResult.OK) As List(Of String)
        ' PerformClick only clicks a button that can be selected, and that needs its form to be
        ' visible.
        If Not f.Visible Then f.Show()
        ' The same answer is given to every message box that the click shows, in order.
        Return Answering(Sub() b.PerformClick(), answer)
    End Function

    ' The given column of each row of a query.
    Private Shared Function Rows(file As String, query As String, Optional column As Integer = 0) As List(Of String)
        Return Sql(file, query).Select(Function(r) r(column).ToString()).ToList()
    End Function

    <Fact>
    Public Sub SystemFileChoiceIsSavedForTheNextStartAndTheSharedFolderGetsTheFiles()
        ' Both globals point at new folders, so the shared folder starts out empty and the
        ' File.Exists checks below can only pass if the dialog copied the files.
        strAppDataPath = NewProfile()
        strCommonAppDataPath = Path.Combine(NewProfile(), "shared")
        ' The current choice is kept so that the test can show that pressing OK saves the new
        ' choice for the next start without changing the running value.
        Dim keep As Short = SysFileType
        Try
            Dim dialog As New DialogMode
            dialog.Show()
            ' The radio button is set after Show, so the Load handler's reading of the saved
            ' choice cannot overwrite it.
            dialog.CommonMode.Checked = True
            Press(dialog, dialog.OK_Button)
            Assert.Equal(1S, ClassRegistry.getSysFileType())
            Assert.Equal(keep, SysFileType)
            For Each name As String In {"bppRule.nbs", "bppLog.nbs", "bpReg.nbs"}
                Assert.True(File.Exists(Path.Combine(strCommonAppDataPath, name)), name)
            Next
            ' A new dialog reads the saved choice, which is why CommonMode is already checked here
            ' before the test switches it back.
            dialog = New DialogMode
            dialog.Show()
            Assert.True(dialog.CommonMode.Checked)
            dialog.UserMode.Checked = True
            Press(dialog, dialog.OK_Button)
            Assert.Equal(0S, ClassRegistry.getSysFileType())
        Finally
            ' Shared files here would end every later start in this process.
            Reg.CreateSubKey("Software\Pelvolor\GarteRen\Setting").SetValue("SystemFile", 0)
        End Try
    End Sub

    <Fact>
    Public Sub NewAccessFileIsMadeAndAnExistingNameRefused()
        ' NewProfile gives a new folder, so on the first press new.mdb does not exist yet.
        Dim file As String = Path.Combine(NewProfile(), "new.mdb")
        Dim make As New FMdbMake
        make.Show()
        make.MdbFile.Text = file
        Assert.Equal({"ACCESSファイルを作成しました。"}, Press(make, make.Make_Button))
        Assert.True(IO.File.Exists(file))
        ' The file that was just made becomes the current database file.
        Assert.Equal(file, MdbFileName)
        make = New FMdbMake
        make.Show()
        make.MdbFile.Text = file
        ' The same path a second time is refused with a message instead of overwriting the file.
        Assert.Equal({"同じ名前のファイルが既に存在します。"}, Press(make, make.Make_Button))
        make.Dispose()
    End Sub

    <Fact>
    Public Sub AccessFileAndTableAreChosenAndChecked()
        Dim dir As String = NewProfile(), file As String = Path.Combine(dir, "mails.mdb"), other As String = Path.Combine(dir, "other.mdb")
        ' Both files are made here, but only file has the mails table, so choosing other with
        ' mails selected has to fail.
        Sql(file, "CREATE TABLE mails (ID INTEGER PRIMARY KEY AUTOINCREMENT, Subject TEXT(255))")
        Sql(other, "CREATE TABLE others (ID INTEGER PRIMARY KEY AUTOINCREMENT)")
        Dim choose As New FMdbFile
        choose.Show()
        ' The first pass, with other, is the refused case; the form stays open for the second
        ' pass, which names file and succeeds.
        For Each f As String In {other, file}
            ' The table is picked from the file's list, then the file changed to one without it.
            choose.MdbFile.Text = file
            ' Opening and closing the drop-down is what lists the tables of the file named at that
            ' moment, so that mails can be selected.
            choose.MdbTable.DroppedDown = True
            choose.MdbTable.DroppedDown = False
            choose.MdbTable.SelectedItem = "mails"
            choose.MdbFile.Text = f
            Dim seen = Press(choose, choose.OK_Button)
            If f = other Then Assert.Equal({"テーブルが見つかりません。"}, seen) Else Assert.Empty(seen)
        Next
        Assert.False(choose.Visible)
        ' On success, both the file and the table become the current globals, and the form hides
        ' itself, as checked above.
        Assert.Equal(file, MdbFileName)
        Assert.Equal("mails", tableName)
    End Sub

    <Fact>
    Public Sub FieldsOfTheDefinitionFileAreAddedToTheTableOnce()
        Dim dir As String = NewProfile(), file As String = Path.Combine(dir, "mails.mdb"), def As String = Path.Combine(dir, "def.csv")
        Sql(file, "CREATE TABLE mails (ID INTEGER PRIMARY KEY AUTOINCREMENT, 件名 TEXT(255))")
        ' Each line holds a name pair. 件名 is already in the table, so only 差出人 and 本文 are new.
        IO.File.WriteAllText(def, "件名,件名" & vbCrLf & "差出人,差出人" & vbCrLf & "本文,本文" & vbCrLf, Text.Encoding.UTF8)
        ' These are the globals the form works on, since no file dialog picks the target here.
        MdbFileName = file : tableFileName = file : tableName = "mails" : MdbPwd = ""
        Dim part As New PartOption2
        part.Show()
        part.DefFile.Text = def
        ' The message lists the fields that were added, one per line, in the order of the file.
        Assert.Equal({"次のフィールドを追加しました。" & vbCrLf & "差出人" & vbCrLf & "本文"}, Press(part, part.Make_Button))
        ' The new columns come after the existing ID and 件名 columns, in the order of the
        ' definition file.
        Assert.Equal({"ID", "件名", "差出人", "本文"}, Rows(file, "PRAGMA table_info(mails)", 1))
        ' A second press finds every field already present, so it adds none and says so.
        Assert.Equal({"追加したフィールドはありません。"}, Press(part, part.Make_Button))
        part.Dispose()
    End Sub

    <Fact>
    Public Sub UserInformationIsSavedAndEnablesTheLicenceMenus()
        Dim main = MainWindow()
        ' The menu is disabled first, so that the final check proves it was the dialog that
        ' enabled it.
        main.mnuRegKey.Enabled = False
        Dim user As New RegUser
        user.Show()
        user.UserName.Text = ""
        Assert.Equal({"ユーザー名を入力してください。"}, Press(user, user.OK_Button))
        Assert.False(main.mnuRegKey.Enabled)
        user.UserName.Text = "山田 太郎" : user.GroupName.Text = "見本株式会社" : user.CodeNumber.Text = "A-1001"
        Press(user, user.OK_Button)
        ' The globals are blanked and read back from the registry, so the check covers the saved
        ' values and not what stayed in memory.
        RegUserName = "" : RegGroupName = "" : RegCodeNumber = ""
        ClassRegistry.getMasterValue()
        Assert.Equal({"山田 太郎", "見本株式会社", "A-1001"}, {RegUserName, RegGroupName, RegCodeNumber})
        ' The code is read back as typed, but it is not stored as typed.
        Assert.NotEqual("A-1001", Reg.OpenSubKey("Software\Pelvolor\GarteRen\Master").GetValue("Code"))
        Assert.True(main.mnuRegKey.Enabled AndAlso main.mnuRegServerKey.Enabled AndAlso main.mnuRegClear.Enabled)
    End Sub

    ' Behind the check: keys that are not the serial of the registered user are refused.
    <Fact>
    Public Sub WrongKeysAreRefusedAndNothingIsSaved()
        MainWindow()
        ClassRegistry.setMasterValue("山田 太郎", "", "A-1001")
        ClassRegistry.getMasterValue()
        ' The mode flag starts at 0, so a 0 at the end shows that neither refused key changed the
        ' mode.
        ModeFlag = 0
        Dim licence As New RegLicense
        licence.Show()
        licence.Key1.Text = "AAAAAAAA" : licence.Key2.Text = "BBBBBBBB" : licence.Key3.Text = "CCCCCCCC"
        Assert.Equal({"シリアルコードが正しくありません。" & vbCrLf & "ユーザー情報とシリアルコードを確認してください。"}, Press(licence, licence.OK_Button))
        licence.Dispose()
        Dim server As New RegServerLicense
        server.Show()
        server.Key1.Text = "AAAAAAAA" : server.Key2.Text = "BBBBBBBB" : server.Key3.Text = "CCCCCCCC"
        Assert.Equal({"サーバー用シリアルコードが正しくありません。" & vbCrLf & "ユーザー情報とシリアルコードを確認してください。"}, Press(server, server.OK_Button))
        server.Dispose()
        Dim master = Reg.OpenSubKey("Software\Pelvolor\GarteRen\Master")
        Assert.Null(master.GetValue("Key1"))
        Assert.Null(master.GetValue("Key4"))
        Assert.Equal(0, ModeFlag)
    End Sub

    <Fact>
    Public Sub ClearingTheRegistrationReturnsToTrialMode()
        Dim main = MainWindow()
        ClassRegistry.setMasterValue("山田 太郎", "", "A-1001")
        ClassRegistry.getMasterValue()
        ' PerformClick does nothing on a disabled menu item, and an earlier test may have left
        ' this one disabled.
        main.mnuRegClear.Enabled = True
        ' Cancel keeps the registration, so the user value is still there afterwards.
        Assert.Equal({"ユーザー情報ならびにシリアルコードをクリアしてよろしいですか？"}, Answering(Sub() main.mnuRegClear.PerformClick(), DialogResult.Cancel))
        Assert.Equal("山田 太郎", Reg.OpenSubKey("Software\Pelvolor\GarteRen\Master").GetValue("User"))
        Answering(Sub() main.mnuRegClear.PerformClick())
        Assert.Null(Reg.OpenSubKey("Software\Pelvolor\GarteRen\Master").GetValue("User"))
        Assert.Equal("", RegUserName)
        Assert.False(main.mnuRegKey.Enabled Or main.mnuRegServerKey.Enabled Or main.mnuRegClear.Enabled)
        ' The next start finds no registration: trial mode, the licence menus off.
        Dim seen As New List(Of String)
        ' Start still presses any dialog. An empty list shows there was neither a trial dialog nor
        ' a message box.
        main = Start(seen)
        Assert.Empty(seen)
        Assert.Equal(0, ModeFlag)
        Assert.False(main.mnuRegKey.Enabled)
    End Sub

    <Fact>
    Public Sub TrialDialogAtStartWhileTheTrialRuns()
        Trial(Nothing)
        ' The trial end is written as the program writes it: today plus 30 days, as the receive
        ' test below also checks.
        ClassRegistry.setTrialLimitValue()
        ClassRegistry.setStateValue(1)
        Try
            Dim seen As New List(Of String)
            Dim main = Start(seen)
            ' With the end at today plus 30 days, the dialog shows that date and 29 remaining
            ' days.
            Assert.Equal({"DialogTrial 試用期限：" & Date.Today.AddDays(30).ToString("yyyy/MM/dd") & " 残り日数：29 日"}, seen)
            Assert.True(main.mnuFile.Enabled And main.mnuConnect.Enabled And main.ToolStrip1.Enabled)
        Finally
            Trial(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub TrialEndDialogAtStartOnceTheTrialHasRunOutAndTheMenusDisabled()
        ' An end date of yesterday with state 1 is a trial that has already run out.
        Trial(Date.Today.AddDays(-1))
        Try
            Dim seen As New List(Of String)
            Dim main = Start(seen)
            Assert.Equal({"DialogTrialEnd"}, seen)
            ' Everything that works on mail is off, and only the registration menu stays on, so a
            ' licence can still be entered.
            Assert.False(main.mnuFile.Enabled Or main.mnuConnect.Enabled Or main.mnuEstablish.Enabled Or main.mnuHosyu.Enabled Or main.ToolStrip1.Enabled)
            Assert.True(main.mnuReg.Enabled)
        Finally
            Trial(Nothing)
        End Try
    End Sub

    ' A trial end more than 30 days away, or a trial note while the state says none began, starts
    ' in licence registration mode.
    <Fact>
    Public Sub InconsistentTrialStateStartsInRegistrationMode()
        Try
            ' The first case writes an end date 40 days away, beyond the 30-day trial. The second
            ' adds only a note, while Trial(Nothing) has left the state at 0.
            For Each setState As Action In {Sub() Trial(Date.Today.AddDays(40)),
                                            Sub()
                                                Reg.CreateSubKey("Software\Pelvolor\Serial").SetValue("Note", "20260101")
                                            End Sub}
                ' The state is cleared before each case, so that the note or end date from one
                ' case does not carry into the other.
                Trial(Nothing)
                setState()
                Dim seen As New List(Of String)
                Dim main = Start(seen)
                Assert.Single(seen)
                Assert.Contains("ライセンス登録モードでプログラムを起動します。", seen(0))
                Assert.False(main.mnuFile.Enabled Or main.mnuConnect.Enabled Or main.ToolStrip1.Enabled)
            Next
        Finally
            Trial(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub TrialStartsAfterTheFirstReceiveThatStoresMail()
        MainWindow()
        Dim dir As String = NewProfile(), target As String = Path.Combine(dir, "recv.mdb"), eml As String = Path.Combine(dir, "eml")
        Sql(target, "CREATE TABLE mails (ID INTEGER PRIMARY KEY AUTOINCREMENT, [Subject] TEXT(255), [From] TEXT(255), [Body] MEMO)")
        Directory.CreateDirectory(eml)
        IO.File.WriteAllText(Path.Combine(eml, "1.eml"), "From: a@example.com" & vbCrLf & "Subject: hello" & vbCrLf & "Message-ID: <1@example.com>" & vbCrLf & vbCrLf & "body" & vbCrLf)
        ' The rule reads the eml folder into target's mails table, with the message text going
        ' into Body. The two ? parameters are bound in order, eml and then target.
        Sql(defNbitFile, "INSERT INTO ConnectRule (SettingName, MailSubject, ReceiveMethod, ConvertFolder, Validity, TableMode, MessageFld, FileName, TableName, dbFileType, SubjectMode, Separator, POP3Port) VALUES ('folder', '', 1, ?, 1, 3, 'Body', ?, 'mails', 0, 0, 1, 110)", eml, target)
        ModeFlag = 0
        Try
            ' A 0 before the receive shows that no trial has begun yet.
            Assert.Equal(0S, ClassRegistry.get342AValue())
            Answering(Sub() ExecCalvibex(0, ""))
            Assert.Equal({"hello"}, Rows(target, "SELECT Subject FROM mails"))
            ' After the first receive that stored a mail, the state becomes 1, the end is today
            ' plus 30 days and the note is written.
            Assert.Equal(1S, ClassRegistry.getStateValue())
            Assert.Equal(Date.Today.AddDays(30), ClassRegistry.getTrialLimitValue())
            Assert.NotNull(Reg.OpenSubKey("Software\Pelvolor\Serial").GetValue("Note"))
        Finally
            Trial(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub VersionDialogShowsTheVersionAndTheRegisteredUser()
        RegUserName = "山田 太郎" : RegGroupName = "見本株式会社"
        Dim about As New AboutVersion
        about.Show()
        ' Only Major.Minor.Build is shown, and the revision number is left out.
        With GetType(F_Calvibex).Assembly.GetName().Version
            Assert.Equal("バージョン " & .Major & "." & .Minor & "." & .Build, about.VersionLabel.Text)
        End With
        Assert.Equal("ユーザー名：山田 太郎", about.UserLabel.Text)
        Assert.Equal("グループ名：見本株式会社", about.GroupLabel.Text)
        about.OK_Button.PerformClick()
        Assert.False(about.Visible)
    End Sub

    ' Help opens calvibexpro.chm beside the program, missing here; ホーム and サポートフォーム
    ' hand their addresses to the system and show nothing whether or not a browser opens.
    <Fact>
    Public Sub MissingHelpFileShowsItsMessageAndTheLinksShowNone()
        Dim main = MainWindow()
        Assert.Equal({"ヘルプファイルが見つからないため開くことができません。"}, Answering(Sub() main.mnuHelp.PerformClick()))
        Assert.Empty(Answering(Sub() main.nmuHome.PerformClick()))
        Assert.Empty(Answering(Sub() main.nmuSupport.PerformClick()))
    End Sub

    ' Closing the main window (what ファイル → 終了 does before End) keeps its place for the
    ' next start's Load.
    <Fact>
    Public Sub WindowPositionIsKeptForTheNextStart()
        Trial(Nothing)
        ' The last four numbers are left, top, width and height, which the first start shows as
        ' Rectangle(120, 90, 700, 480).
        ClassRegistry.setWindowPos("0,120,90,700,480")
        Dim main = Start()
        main.Show()
        Assert.Equal(New Drawing.Rectangle(120, 90, 700, 480), main.Bounds)
        main.Bounds = New Drawing.Rectangle(150, 100, 640, 400)
        ' Closing writes the current bounds back, so 150, 100, 640 and 400 become
        ' "0,150,100,640,400".
        main.Close()
        Assert.Equal("0,150,100,640,400", ClassRegistry.getWindowPos())
        ' A second start reads that value back in its Load, which shows the window was kept where
        ' it was closed.
        main = Start()
        main.Show()
        Assert.Equal(New Drawing.Rectangle(150, 100, 640, 400), main.Bounds)
        main.Close()
    End Sub
End Class
