Imports System.Reflection

' The viewers. ファイル -> データベース出力閲覧 (FLookDbMnu and the FLookDb, FDupliData and
' FTrueData it opens modally) over an Access and an Excel target (SQLite files through the OleDb
' stand-in) and the ODBC DSNs garteren_mysql and garteren_pg; イベントログ (FLogData), エラーメール
' ログ (FErrorLog), 受信メールログ (FReceiveLog) over bppLog.nbs; ログ削除ルール設定 (RegLogDelete)
' and the deletions the start makes. Buttons and menu items are pressed with PerformClick, each
' message box is answered, a modal viewer is worked from a timer, a save dialog is filled in.
Public Class ViewerTests
    Implements IDisposable

    ''' <summary>
    ''' These name ODBC data sources that have to exist on the test machine. The rules below refer
    ''' to the same DSN names, and the user and password match.
    ''' </summary>
    Private Const MyDsn As String = "DSN=garteren_mysql;UID=garteren;PWD=secret;"
    Private Const PgDsn As String = "DSN=garteren_pg;UID=garteren;PWD=secret;"
    ''' <summary>
    ''' xUnit makes a new instance for each test, so the constructor's folder and rows are new every
    ''' time, and Dispose runs after each test.
    ''' </summary>
    Private ReadOnly dir, target, book As String

    Public Sub New()
        Main()
        ' A new folder for each test holds target and book, so rows that one test deletes or trims
        ' are never missing in another.
        dir = NewProfile()
        target = Path.Combine(dir, "target.mdb")
        book = Path.Combine(dir, "book.xls")
        Sql(target, "CREATE TABLE Orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, Name TEXT(50), Mail TEXT(50), Done BIT NOT NULL DEFAULT 0)")
        Sql(target, "INSERT INTO Orders (Name, Mail, Done) VALUES ('  山田  ', 'y@example.jp', 1), ('佐藤', 's@example.jp', 0), ('鈴木 ', 'y@example.jp', 1), ('伊藤', 'i@example.jp', 0)")
        ' Flags has no ID column. The test where a delete fails relies on this.
        Sql(target, "CREATE TABLE Flags (Code TEXT(10), Flag BIT NOT NULL DEFAULT 0)")
        Sql(target, "INSERT INTO Flags VALUES ('A', 1), ('B', 1)")
        ' The sheet is named [Sheet1$], which is how Excel's OLE DB provider names a worksheet
        ' table.
        Sql(book, "CREATE TABLE [Sheet1$] (Name TEXT(50), Mail TEXT(50))")
        Sql(book, "INSERT INTO [Sheet1$] VALUES (' 高橋 ', 't@example.jp')")
        ' Encrypt runs on the DSN password before CryptPasswd is read in the loop. The ODBC rules
        ' store that value, and FLookDbMnu shows it back as secret.
        CryptFlag = "Pass"
        Cryptogram.Encrypt("secret")
        ' The four rules use types 0, 10, 40 and 50. Only the two DSN rules get a user and
        ' password; the file rules get empty ones.
        For Each r In {({"Access注文", "0", target, "", "Orders", "Flags"}), ({"Excel注文", "10", book, "", "Sheet1", ""}),
                       ({"MySQL注文", "40", "", "garteren_mysql", "vt_orders", ""}), ({"PostgreSQL注文", "50", "", "garteren_pg", "vt_orders", ""})}
            Sql(defNbitFile, "INSERT INTO ConnectRule (SettingName, dbFileType, FileName, ServerName, TableName, subTableName, subTableName2, dbUserID, dbPassword, Separator) VALUES (?, ?, ?, ?, ?, '', ?, ?, ?, 1)",
                r(0), r(1), r(2), r(3), r(4), r(5), If(r(3) = "", "", "garteren"), If(r(3) = "", "", CryptPasswd))
        Next
        ' The escaped slashes are literal, so the date separator stays "/" whatever the culture.
        ' old is 40 days back, which is beyond the 30-day delete rule used below.
        Dim now As String = Date.Now.ToString("yyyy\/MM\/dd HH:mm:ss"), old As String = Date.Now.AddDays(-40).ToString("yyyy\/MM\/dd HH:mm:ss")
        ' The event log gets one row from 40 days ago and one from now. The viewer lists the newer
        ' one first.
        Sql(eventLogFileName, "INSERT INTO eventLog ([DATE], account, Result, subject, rtnOK, rtnNG, delOK, delNG) VALUES (?, 'a@127.0.0.1', '受信処理を開始しました。', '注文', 0, 0, 0, 0), (?, 'a@127.0.0.1', '2件のメールを取り込みました。', '注文', 2, 0, 0, 0)", old, now)
        ' The old error row's body holds quotes, a comma and a line break, which the CSV export
        ' test needs to see written as one quoted field.
        Sql(logFileName, "INSERT INTO errorLog (ErrorCode, [Date], Subject, [From], [To], Header, Body) VALUES (-104, ?, '古い注文', 'a@example.jp', 'shop@example.jp', 'Subject: 古い注文', ?), (-111, ?, '問合せ', 'c@example.jp', 'shop@example.jp', 'Subject: 問合せ', '本文です')", old, "古い""本文""" & vbCrLf & "2行目, 終わり", now)
        ' HeaderDate as a receive writes it: the date in the current culture's text.
        Sql(logFileName, "INSERT INTO receiveLog (MailNo, ErrorCode, HeaderFrom, HeaderSubject, HeaderDate, MailSize) VALUES (1, '0', 'a@example.jp', '古い注文', ?, 100), (2, '0', 'b@example.jp', '注文', ?, 200), (3, '-201', 'c@example.jp', '新しい注文', ?, 300)",
            CStr(Date.Now.AddDays(-40)), CStr(Date.Now.AddDays(-10)), CStr(Date.Now))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Assigning Nothing to a My.Forms default instance disposes it, so the next test's Menu
        ' call gets a new FLookDbMnu.
        GarteRen.My.MyProject.Forms.FLookDbMnu = Nothing
    End Sub

    ' FLookDbMnu shown, with a rule, its table and a field chosen as a user chooses them.
    Private Shared Function Menu(setting As String, table As String, field As String) As FLookDbMnu
        ' Every call in a test returns the same default instance. A second Menu call therefore
        ' changes the rule on the form that an earlier m already refers to.
        Dim m As FLookDbMnu = GarteRen.My.MyProject.Forms.FLookDbMnu
        m.Show()
        ' The rule is chosen before the table, because choosing it is what fills the table list
        ' that RuleChoiceListsTablesFieldsAndTheTarget checks.
        m.TargetSetting.SelectedItem = setting
        m.TargetTable.Text = table
        m.TargetField.Text = field
        Return m
    End Function

    ' Presses button (which shows a T modally), runs inside on the shown T, then closes it.
    Private Shared Sub Modal(Of T As Form)(button As Button, inside As Action(Of T))
        Modal(Of T)(AddressOf button.PerformClick, inside)
    End Sub

    Private Shared Sub Modal(Of T As Form)(open As Action, inside As Action(Of T))
        Dim failure As Exception = Nothing
        ' This is a UI-thread timer, so it ticks only while open's modal loop pumps messages.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim f As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
                                   ' Before the dialog appears nothing is found, and the next tick
                                   ' tries again.
                                   If f Is Nothing Then Return
                                   ' The timer stops before inside runs, because the message boxes
                                   ' in inside pump messages and a further tick would otherwise
                                   ' run inside a second time.
                                   timer.Stop()
                                   Try
                                       inside(f)
                                   Catch ex As Exception
                                       ' An exception thrown inside a tick would not reach the
                                       ' test, so it is kept and rethrown once open returns.
                                       failure = ex
                                   End Try
                                   ' Closing the form ends its ShowDialog, which is what lets open
                                   ' return.
                                   f.Close()
                               End Sub
        timer.Start()
        open()
        timer.Stop()
        ' If no T ever appears, inside never runs and nothing is thrown; the missing-field test
        ' relies on this.
        If failure IsNot Nothing Then Throw New Exception("in " & GetType(T).Name, failure)
    End Sub

    ' Runs job; the save dialog it shows gets file and Save. Mono's dialog is left 3 s first: its
    ' thumbnail thread deadlocks with a close before it ends.
    Private Shared Sub Saving(file As String, job As Action)
        ' Date.MaxValue means the dialog has not been seen yet.
        Dim seen As Date = Date.MaxValue
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   Dim f As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso x.GetType().Name = "DialogForm")
                                   If f Is Nothing Then Return
                                   ' The first tick that finds the dialog records the time; ticks
                                   ' before the 3 seconds are up return early.
                                   If seen = Date.MaxValue Then seen = Date.Now
                                   If Date.Now < seen.AddSeconds(3) Then Return
                                   timer.Stop()
                                   Dim all As New List(Of Control)
                                   ' The walk is recursive because the file name box and the Save
                                   ' button sit inside nested panels.
                                   Dim walk As Action(Of Control) = Sub(c)
                                                                        all.Add(c)
                                                                        For Each x As Control In c.Controls
                                                                            walk(x)
                                                                        Next
                                                                    End Sub
                                   walk(f)
                                   ' The file box is the combo box holding the suggested .csv
                                   ' name. The full path replaces that name.
                                   all.OfType(Of ComboBox)().First(Function(c) c.Text.EndsWith(".csv")).Text = file
                                   all.OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
                               End Sub
        timer.Start()
        job()
        timer.Stop()
    End Sub

    Private Shared Sub Pick(grid As DataGridView, row As Integer)
        ' Making a cell in the row current is how the row becomes the one the delete handlers act
        ' on.
        grid.CurrentCell = grid.Rows(row).Cells(0)
    End Sub

    ' The end of a user's resize of the window.
    Private Shared Sub ResizeEnd(f As Form)
        ' OnResizeEnd is protected, so it is called through reflection. This raises the form's
        ' ResizeEnd handlers as the end of a drag would.
        GetType(Form).GetMethod("OnResizeEnd", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {EventArgs.Empty})
    End Sub

    Private Shared Function Column(grid As DataGridView, name As String) As String()
        ' The grid's new-row placeholder is left out, so only data rows are counted and compared.
        Return grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(name).Value)).ToArray()
    End Function

    <Fact>
    Public Sub RuleChoiceListsTablesFieldsAndTheTarget()
        Dim m As FLookDbMnu = Menu("Access注文", "Orders", "")
        Assert.Equal({"Access注文", "Excel注文", "MySQL注文", "PostgreSQL注文"}, m.TargetSetting.Items.Cast(Of String)())
        Assert.Equal({"Orders", "Flags"}, m.TargetTable.Items.Cast(Of String)())
        Assert.Equal(target, m.info1.Text)
        ' Each drop-down lists the table's fields once.
        Dim dropDown As MethodInfo = GetType(FLookDbMnu).GetMethod("TargetField_DropDown", BindingFlags.NonPublic Or BindingFlags.Instance)
        dropDown.Invoke(m, {m.TargetField, EventArgs.Empty})
        dropDown.Invoke(m, {m.TargetField, EventArgs.Empty})
        Assert.Equal({"ID", "Name", "Mail", "Done"}, m.TargetField.Items.Cast(Of String)())
        ' A PostgreSQL rule (type 50) names its DSN as MySQL's (40) does.
        m.TargetSetting.SelectedItem = "PostgreSQL注文"
        Assert.Equal("garteren_pg", m.info1.Text)
        ' tmpPass shows the password that was stored in its encrypted form in the constructor.
        Assert.Equal("secret", m.tmpPass.Text)
    End Sub

    <Fact>
    Public Sub AllDataViewDeletesTheChosenRowOrAllAndOpensAgain()
        Dim m As FLookDbMnu = Menu("Access注文", "Orders", "")
        Modal(Of FLookDb)(m.LookDb, Sub(f)
                                        Assert.Equal({"  山田  ", "佐藤", "鈴木 ", "伊藤"}, Column(f.DataGridView1, "Name"))
                                        ' Row 1 is 佐藤 (ID 2), so the IDs that should remain
                                        ' afterwards are 1, 3 and 4.
                                        Pick(f.DataGridView1, 1)
                                        Assert.Equal({"選択した行を削除してよろしいですか？"}, Answering(Sub() f.mnuDelete.PerformClick(), DialogResult.Cancel))
                                        Assert.Equal(4, Sql(target, "SELECT * FROM Orders").Count)
                                        Answering(Sub() f.mnuDelete.PerformClick())
                                        Assert.Equal({"  山田  ", "鈴木 ", "伊藤"}, Column(f.DataGridView1, "Name"))
                                        ' SQLite returns integers as Long, so the expected IDs are
                                        ' written as 1L, 3L and 4L.
                                        Assert.Equal({1L, 3L, 4L}, Sql(target, "SELECT ID FROM Orders").Select(Function(r) r(0)))
                                    End Sub)
        ' A second opening (Mono's grid failed to bind again in the form shown before).
        Modal(Of FLookDb)(m.LookDb, Sub(f)
                                        Assert.Equal(3, Column(f.DataGridView1, "Name").Length)
                                        ' The first text is the confirmation and the second the
                                        ' notice that follows it after OK.
                                        Assert.Equal({"全てのデータを削除しますがよろしいですか？", "全てのデータを削除しました。"}, Answering(Sub() f.mnuAllDel.PerformClick()))
                                    End Sub)
        Assert.Empty(Sql(target, "SELECT * FROM Orders"))
    End Sub

    <Fact>
    Public Sub DuplicateViewShowsRepeatedValuesAndDeletesThem()
        Sql(target, "INSERT INTO Orders (Name, Mail) VALUES ('加藤', 'k@example.jp'), ('吉田', 'k@example.jp')")
        Dim m As FLookDbMnu = Menu("Access注文", "Orders", "Mail")
        Modal(Of FDupliData)(m.DupliRecord, Sub(f)
                                                Assert.Equal({"k@example.jp", "k@example.jp", "y@example.jp", "y@example.jp"}, Column(f.DataGridView1, "Mail"))
                                                Pick(f.DataGridView1, 3)
                                                Answering(Sub() f.mnuDel.PerformClick())
                                                Assert.Equal({"加藤", "吉田", "  山田  "}, Column(f.DataGridView1, "Name"))
                                                ' The grid still lists 山田, but the final query shows
                                                ' that all-delete leaves that row in the table.
                                                Answering(Sub() f.mnuAllDel.PerformClick())
                                            End Sub)
        ' 山田 is no longer repeated once 鈴木 is gone.
        Assert.Equal({"  山田  ", "佐藤", "伊藤"}, Sql(target, "SELECT Name FROM Orders ORDER BY ID").Select(Function(r) r(0)))
    End Sub

    <Fact>
    Public Sub TrueViewShowsTheYesRowsAndDeletesThem()
        Dim m As FLookDbMnu = Menu("Access注文", "Orders", "Done")
        ' Only 山田 and 鈴木 have Done 1, so only they are shown.
        Modal(Of FTrueData)(m.TrueRecord, Sub(f)
                                              Assert.Equal({"  山田  ", "鈴木 "}, Column(f.DataGridView1, "Name"))
                                              ' The last row, then the rest (Mono's grid kept a broken current cell).
                                              Pick(f.DataGridView1, 1)
                                              Assert.Equal({"選択した行を削除してよろしいですか？"}, Answering(Sub() f.mnuDel.PerformClick()))
                                              Assert.Equal({"  山田  "}, Column(f.DataGridView1, "Name"))
                                              Assert.Equal({"全てのデータを削除しますがよろしいですか？", "全てのデータを削除しました。"}, Answering(Sub() f.mnuAllDel.PerformClick()))
                                          End Sub)
        Assert.Equal({"佐藤", "伊藤"}, Sql(target, "SELECT Name FROM Orders ORDER BY ID").Select(Function(r) r(0)))
        ' A field the table does not have opens no view.
        Dim opened As Boolean
        ' Without a view opening the timer finds nothing, so Modal returns after the click and
        ' opened stays False.
        Modal(Of FTrueData)(Menu("Access注文", "Orders", "Gone").TrueRecord, Sub(f) opened = True)
        Assert.False(opened)
    End Sub

    <Fact>
    Public Sub TrueViewKeepsTheRowWhenItsDeleteFails()
        ' Both Flags rows have Flag 1, so the view shows both of them.
        Dim m As FLookDbMnu = Menu("Access注文", "Flags", "Flag")
        Modal(Of FTrueData)(m.TrueRecord, Sub(f)
                                              Pick(f.DataGridView1, 0)
                                              ' The table has no ID column.
                                              Assert.Equal({"選択した行を削除してよろしいですか？", "削除の際に何らかのエラーが発生しました。"}, Answering(Sub() f.mnuDel.PerformClick()))
                                              Assert.Equal({"A", "B"}, Column(f.DataGridView1, "Code"))
                                          End Sub)
    End Sub

    <Fact>
    Public Sub TrimRemovesTheBlanksOfAFieldInAccessAndExcel()
        Dim m As FLookDbMnu = Menu("Access注文", "Orders", "Name")
        ' The Name field's blanks go at both ends: "  山田  " becomes "山田", and 佐藤 is left
        ' unchanged.
        Assert.Equal({"空白を除去しデータベースを更新しました。"}, Answering(Sub() m.DataTrim.PerformClick()))
        Assert.Equal({"山田", "佐藤", "鈴木", "伊藤"}, Sql(target, "SELECT Name FROM Orders ORDER BY ID").Select(Function(r) r(0)))
        ' Because this is the same default instance, pressing m.DataTrim now works on the Excel
        ' rule's sheet.
        Menu("Excel注文", "Sheet1", "Name")
        Answering(Sub() m.DataTrim.PerformClick())
        Assert.Equal("高橋", Sql(book, "SELECT Name FROM [Sheet1$]").Single()(0))
    End Sub

    <Fact>
    Public Sub CsvExportWritesTheTableInShiftJis()
        Dim file As String = Path.Combine(dir, "orders.csv")
        Sql(book, "INSERT INTO [Sheet1$] VALUES ('渡辺, 次郎', 'w@example.jp')")
        Dim m As FLookDbMnu = Menu("Excel注文", "Sheet1", "")
        Assert.Equal({"エクスポートが終了しました。"}, Answering(Sub() Saving(file, Sub() m.CsvExport.PerformClick())))
        ' Values are written as stored, so the blanks around 高橋 stay. The value with a comma is
        ' quoted, and every line ends with CRLF.
        Assert.Equal("Name,Mail" & vbCrLf & " 高橋 ,t@example.jp" & vbCrLf & """渡辺, 次郎"",w@example.jp" & vbCrLf, IO.File.ReadAllText(file, Text.Encoding.GetEncoding("shift_jis")))
    End Sub

    <Theory>
    <InlineData("MySQL注文", MyDsn, "Done BIT(1) NOT NULL DEFAULT 0", "b'1'")>
    <InlineData("PostgreSQL注文", PgDsn, "Done BOOLEAN NOT NULL DEFAULT false", "true")>
    Public Sub OdbcRulesViewTrimAndDelete(setting As String, dsn As String, yesNo As String, yes As String)
        Odbc(dsn, "DROP TABLE IF EXISTS vt_orders;CREATE TABLE vt_orders (ID INT PRIMARY KEY, Name VARCHAR(50), Mail VARCHAR(50), " & yesNo & ");" &
             "INSERT INTO vt_orders (ID, Name, Mail, Done) VALUES (1, ' 中村 ', 'n@example.jp', " & yes & "), (2, '小川', 'o@example.jp', " & yes & "), (3, '松本', 'n@example.jp', " & If(yes = "true", "false", "b'0'") & ")")
        Dim m As FLookDbMnu = Menu(setting, "vt_orders", "Name")
        Answering(Sub() m.DataTrim.PerformClick())
        Modal(Of FLookDb)(m.LookDb, Sub(f) Assert.Equal({"中村", "小川", "松本"}, Column(f.DataGridView1, "Name")))
        m.TargetField.Text = "Mail"
        Modal(Of FDupliData)(m.DupliRecord, Sub(f) Assert.Equal({"全てのデータを削除しますがよろしいですか？", "全てのデータを削除しました。"}, Answering(Sub() f.mnuAllDel.PerformClick())))
        Assert.Equal({"小川"}, Odbc(dsn, "SELECT Name FROM vt_orders").Select(Function(r) r(0)))
        ' The Yes/No rows of the table, without FLookDbMnu's type check: psqlODBC gives booleans as
        ' text unless its DSN says BoolsAsChar=0.
        m.TargetField.Text = "Done"
        ' The form is made directly instead of through TrueRecord. It filters on the Done field
        ' just put in m.TargetField.
        Using f As New FTrueData
            f.Show()
            Assert.Equal({"小川"}, Column(f.DataGridView1, "Name"))
            ' Last() takes the completion notice, which comes after the confirmation text.
            Assert.Equal("全てのデータを削除しました。", Answering(Sub() f.mnuAllDel.PerformClick()).Last())
        End Using
        Assert.Empty(Odbc(dsn, "SELECT * FROM vt_orders"))
    End Sub

    <Fact>
    Public Sub EventLogViewerHidesCountsAndDeletesOnlyWhenConfirmed()
        Using f As New FLogData
            f.Show()
            ' The count columns are hidden and Result is shown, newest first.
            Assert.False(f.DataGridView1.Columns("rtnOK").Visible)
            Assert.Equal({"2件のメールを取り込みました。", "受信処理を開始しました。"}, Column(f.DataGridView1, "Result"))
            Pick(f.DataGridView1, 0)
            Answering(Sub() f.mnuDelete.PerformClick(), DialogResult.Cancel)
            ' The grid's Delete key asks the same, and a cancel keeps the row (Mono's grid never raises
            ' UserDeletingRow: the handler is called as Windows' grid calls it).
            Dim e As New DataGridViewRowCancelEventArgs(f.DataGridView1.Rows(0))
            Answering(Sub() GetType(FLogData).GetMethod("DataGridView1_UserDeletingRow", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f.DataGridView1, e}), DialogResult.Cancel)
            Assert.True(e.Cancel)
            Assert.Equal(2, Column(f.DataGridView1, "Result").Length)
            Assert.Equal(2, Sql(eventLogFileName, "SELECT ID FROM eventLog").Count)
            ' With OK, row 0 (the newer row) is deleted, which leaves the row from 40 days ago.
            Answering(Sub() f.mnuDelete.PerformClick())
            Assert.Equal({"受信処理を開始しました。"}, Column(f.DataGridView1, "Result"))
            Assert.Equal({"イベントログを全て削除しますがよろしいですか？", "イベントログを全て削除しました。"}, Answering(Sub() f.mnuAllDel.PerformClick()))
            ' The resize-end handling runs on the emptied grid. If it throws, the test fails.
            ResizeEnd(f)
        End Using
        Assert.Empty(Sql(eventLogFileName, "SELECT ID FROM eventLog"))
    End Sub

    <Fact>
    Public Sub ErrorLogViewerShowsTheMailAndGuideAndDeletes()
        Using f As New FErrorLog
            f.Show()
            ' The body is hidden in the grid. The cell click shows it in MailBody instead.
            Assert.False(f.DataGridView1.Columns("Body").Visible)
            Pick(f.DataGridView1, 0)
            ' Row 0 is 問合せ, the newer error. The handler fills the body, header and guide boxes
            ' for it.
            GetType(FErrorLog).GetMethod("DataGridView1_CellClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f.DataGridView1, New DataGridViewCellEventArgs(0, 0)})
            Assert.Equal({"本文です", "Subject: 問合せ", "定義ファイルが見つかりません。"}, {f.MailBody.Text, f.MailHeader.Text, f.ErrorGuide.Text})
            Answering(Sub() f.mnuDelete.PerformClick(), DialogResult.Cancel)
            Assert.Equal({"問合せ", "古い注文"}, Column(f.DataGridView1, "Subject"))
            ' OK deletes 問合せ from both the grid and the file, and only 古い注文 is left.
            Answering(Sub() f.mnuDelete.PerformClick())
            Assert.Equal({"古い注文"}, Column(f.DataGridView1, "Subject"))
            Assert.Equal({"古い注文"}, Sql(logFileName, "SELECT Subject FROM errorLog").Select(Function(r) r(0)))
            Answering(Sub() f.mnuAllDel.PerformClick())
            ResizeEnd(f)
        End Using
        Assert.Empty(Sql(logFileName, "SELECT ID FROM errorLog"))
    End Sub

    <Fact>
    Public Sub ReceiveLogViewerShowsAndDeletes()
        Using f As New FReceiveLog
            ' Load shows any failure in a message box.
            Assert.Empty(Answering(Sub() f.Show()))
            Assert.Equal({"新しい注文", "注文", "古い注文"}, Column(f.DataGridView1, "HeaderSubject"))
            Pick(f.DataGridView1, 0)
            ' The handler is called through reflection with no sender. Cancel keeps all three
            ' rows.
            Answering(Sub() GetType(FReceiveLog).GetMethod("mnuDelete_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {Nothing, EventArgs.Empty}), DialogResult.Cancel)
            Assert.Equal(3, Column(f.DataGridView1, "HeaderSubject").Length)
            Assert.Equal({"受信メールログを全て削除しますがよろしいですか？", "受信メールログを全て削除しました。"}, Answering(Sub() f.mnuAllDel.PerformClick()))
        End Using
        Assert.Empty(Sql(logFileName, "SELECT MailNo FROM receiveLog"))
    End Sub

    <Fact>
    Public Sub EventAndErrorLogsShowTheirRowsEachTimeTheMainMenuOpensThem()
        ' Three rounds show that each opening from the main menu loads the rows again, not only
        ' the first.
        For i As Integer = 1 To 3
            Modal(Of FLogData)(Sub() Main().mnuEventLog_Click(Nothing, EventArgs.Empty), Sub(f) Assert.Equal({"2件のメールを取り込みました。", "受信処理を開始しました。"}, Column(f.DataGridView1, "Result")))
            Modal(Of FErrorLog)(Sub() Main().mnuErrLog_Click(Nothing, EventArgs.Empty), Sub(f) Assert.Equal({"問合せ", "古い注文"}, Column(f.DataGridView1, "Subject")))
        Next
    End Sub

    <Fact>
    Public Sub LogCsvExportsWriteEachLog()
        ' Each entry gives the form, the name of its export item property (spelled as each form
        ' spells it), the file and the start of the header.
        Dim exports As (Form, String, String, String)() = {(New FLogData, "mnuCsvEXport", "eventlog.csv", "ID,DATE,account,Result,subject,rtnOK"),
                       (New FErrorLog, "mnuCsvExport", "errorlog.csv", "ID,ErrorCode,Date,Subject,From,To,Header,Body"),
                       (New FReceiveLog, "mnuCsvEXport", "receivelog.csv", "MailNo,ErrorCode,HeaderFrom,HeaderSubject,HeaderDate")}
        For Each e In exports
            Using f As Form = e.Item1
                f.Show()
                ' The grid keeps its rows after the export (Mono's grid showed none).
                Dim grid As DataGridView = f.Controls.Find("DataGridView1", False).Single()
                Dim shown As String() = Column(grid, grid.Columns(0).Name)
                ' The item is looked up by name among both public and non-public properties, since
                ' VB exposes WithEvents fields as properties.
                Dim item As ToolStripItem = CType(f.GetType().GetProperty(e.Item2, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(f), ToolStripItem)
                Dim file As String = Path.Combine(dir, e.Item3)
                Assert.EndsWith("のエクスポートが終了しました。", Answering(Sub() Saving(file, Sub() item.PerformClick())).Last())
                Dim lines As String() = IO.File.ReadAllLines(file, Text.Encoding.GetEncoding("shift_jis"))
                Assert.StartsWith(e.Item4, lines(0))
                ' Some line has to carry a row that is known to be in that log.
                Assert.Contains(lines, Function(l) l.Contains("古い注文") Or l.Contains("受信処理を開始しました。"))
                ' The grid shows the same first column after the export as it did before.
                Assert.Equal(shown, Column(grid, grid.Columns(0).Name))
                Assert.NotEmpty(shown)
            End Using
        Next
        ' A value with quotes, a comma and a line break is one quoted field.
        Assert.Contains(",""古い""""本文""""" & vbCrLf & "2行目, 終わり""" & vbCrLf, IO.File.ReadAllText(Path.Combine(dir, "errorlog.csv"), Text.Encoding.GetEncoding("shift_jis")))
    End Sub

    <Fact>
    Public Sub LogDeleteRulesAreSavedAndAppliedAtTheNextStart()
        Using f As New RegLogDelete
            f.Show()
            ' The settings are 30 days for the first rule, 5 days for the second, and the third is
            ' off.
            f.LogCheck1.Checked = True
            f.LogDays1.Value = 30
            f.LogCheck2.Checked = True
            f.LogDays2.Value = 5
            f.LogCheck3.Checked = False
            f.OK_Button.PerformClick()
        End Using
        ' The values are saved as Short, and the rule that is off is saved as -1.
        Assert.Equal({30S, 5S, -1S}, {ClassRegistry.getLogSave1(), ClassRegistry.getLogSave2(), ClassRegistry.getLogSave3()})
        ' What the start runs (F_Calvibex's Load), on a form whose constructor is not run: it only
        ' owns the methods. First the receive log's month rule, then the retention rules.
        Dim main As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(F_Calvibex))
        ' No constructor ran, so the finalizer is suppressed and never runs on the uninitialized
        ' form.
        GC.SuppressFinalize(main)
        Try
            ' The receive log's 40-day row, 古い注文, goes; the 10-day row and today's row stay.
            GetType(F_Calvibex).GetMethod("DeleteReceiveLog", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main, Nothing)
            Assert.Equal({"注文", "新しい注文"}, Sql(logFileName, "SELECT HeaderSubject FROM receiveLog").Select(Function(r) r(0)))
            ' With 30 days the 40-day event row goes, and with 5 days the 10-day receive row goes.
            ' The third rule is off, so both error rows stay.
            GetType(F_Calvibex).GetMethod("LogDelete", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main, Nothing)
        Finally
            ' All three rules go back to -1, so later starts in this process delete nothing.
            ClassRegistry.setLogSave("-1", "-1", "-1")
        End Try
        Assert.Equal({"2件のメールを取り込みました。"}, Sql(eventLogFileName, "SELECT Result FROM eventLog").Select(Function(r) r(0)))
        Assert.Equal({"新しい注文"}, Sql(logFileName, "SELECT HeaderSubject FROM receiveLog").Select(Function(r) r(0)))
        Assert.Equal(2, Sql(logFileName, "SELECT ID FROM errorLog").Count)
    End Sub
End Class
