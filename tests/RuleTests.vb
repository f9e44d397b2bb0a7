Imports Mono.Data.Sqlite

' The rule list (ConnectList, 設定 -> 受信メール設定) and the rule editor (FRegist) as the
' program joins them: the list's buttons pressed on the shown list, the editor (modal) filled and
' its OK or キャンセル pressed from a timer. Targets: an Access and an Excel file (SQLite files
' through the OleDb stand-in), the ODBC DSNs garteren_mysql and garteren_pg, dovecot on
' 127.0.0.1:1110/995 (garteren/secret) and the SMTP sink on 2525, as .ci/servers sets them up.
Public Class RuleTests
    Implements IDisposable

    ''' <summary>
    ''' Folder from NewProfile that holds every file the tests make: the Access target, the Excel
    ''' book, the definition CSVs and the empty folder used by the folder picker.
    ''' </summary>
    Private ReadOnly dir As String
    ''' <summary>
    ''' Access target built in the constructor with orders, items and details. Rule() and Fill()
    ''' point their rules at this file, and its column order fixes the field lists the tests assert.
    ''' </summary>
    Private ReadOnly target As String
    ''' <summary>
    ''' Excel book with one sheet of two columns, used as the Excel target for the table and field
    ''' lists and as the wrong-type file for the data file picker.
    ''' </summary>
    Private ReadOnly book As String

    ''' <summary>
    ''' The constructor runs before each test body, so every test's table and field lists come from
    ''' the three tables and the sheet made here. items.order_id and details.item_id are the columns
    ''' that the sub-table link lists show.
    ''' </summary>
    Public Sub New()
        ' FRegist's OK refreshes the main window's list.
        Main().Timer1.Enabled = False
        ' The paths below are combined from this folder, so the target and the book sit beside the
        ' CSVs and folders that later tests create in it.
        dir = NewProfile()
        target = Path.Combine(dir, "target.mdb")
        book = Path.Combine(dir, "book.xls")
        ' The column order here is what the field lists repeat: ID,name,body,mark,attach,qty. The
        ' attach and body boxes are expected to list the same columns without ID and qty.
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, name TEXT(50), body MEMO, mark TEXT(10), attach TEXT(255), qty LONG)")
        Sql(target, "CREATE TABLE items (ID INTEGER PRIMARY KEY AUTOINCREMENT, order_id LONG, item TEXT(50))")
        Sql(target, "CREATE TABLE details (ID INTEGER PRIMARY KEY AUTOINCREMENT, item_id LONG, detail TEXT(50))")
        ' The sheet is created under its OleDb name with "$", while the editor's table list is
        ' expected to show just "Sheet1".
        Sql(book, "CREATE TABLE ""Sheet1$"" (name TEXT(50), mail TEXT(50))")
    End Sub

    ''' <summary>
    ''' Closing the list's default instance means the next List() finds it hidden and shows it
    ''' again, so the rules a test inserts with Rule() appear in it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        GarteRen.My.MyProject.Forms.ConnectList.Close()
    End Sub

    ' A ConnectRule row as FRegist saves it (every column filled): a POP3 rule of mode 1 into
    ' table orders of the Access target, changed by "Column=value" pairs.
    Private Sub Rule(name As String, ParamArray pairs() As String)
        ' Column name to value for the one row to insert, filled first with a default for each
        ' column and then overwritten by the pairs.
        Dim r As New Dictionary(Of String, Object)
        For Each c As Object() In Sql(defNbitFile, "PRAGMA table_info(ConnectRule)")
            If CStr(c(1)) <> "ID" Then r(CStr(c(1))) = If(CStr(c(2)).StartsWith("TEXT"), "", CObj(0))
        Next
        ' The defaults come before the caller's pairs, and a later assignment to the same key
        ' wins. For example, Rule("b", "Separator=13") stores Separator 13 instead of 1.
        For Each p As String In {"SettingName=" & name, "MailSubject=" & name, "Pop3Server=127.0.0.1", "Pop3Port=1110", "Pop3Account=garteren",
                                 "Pop3Password=" & Stored("secret"), "Validity=1", "TableMode=1", "Separator=1", "FileName=" & target,
                                 "TableName=orders", "SubjectMode=1", "SMTPPort=25"}.Concat(pairs)
            ' The key is the text before the first "=" and the value is everything after it, so a
            ' value that itself holds "=" is kept whole: "a=b=c" gives key "a" and value "b=c".
            r(p.Split("="c)(0)) = p.Substring(p.IndexOf("="c) + 1)
        Next
        ' One "?" per key, with the values passed in the dictionary's own order. Keys and Values
        ' of one Dictionary enumerate in matching order, so each value lands in its column.
        Sql(defNbitFile, "INSERT INTO ConnectRule (" & String.Join(",", r.Keys) & ") VALUES (" & String.Join(",", r.Keys.Select(Function(k) "?")) & ")", r.Values.ToArray())
    End Sub

    ''' <summary>
    ''' Encryption goes through shared state: CryptFlag must be set before Encrypt, and the result
    ''' is read from CryptPasswd afterwards. The three steps must stay in this order.
    ''' </summary>
    Private Shared Function Stored(password As String) As String
        CryptFlag = "Pass"
        Cryptogram.Encrypt(password)
        Return CryptPasswd
    End Function

    ''' <summary>
    ''' Counterpart of Stored. It decrypts a saved column value through the same shared flag and
    ''' reads OrgPasswd, so assertions can compare saved passwords with their plain text.
    ''' </summary>
    Private Shared Function Shown(stored As Object) As String
        CryptFlag = "Pass"
        Cryptogram.Decrypt(CStr(stored))
        Return OrgPasswd
    End Function

    ' The saved rules by name: column -> value (Yes/No as 1/0).
    Private Function Rules() As Dictionary(Of String, Dictionary(Of String, Object))
        ' Keyed by SettingName, and rows are read in ID order. Two rows with the same name
        ' collapse into one entry that holds the later row, which is why three saved rows can give
        ' Count 2.
        Dim all As New Dictionary(Of String, Dictionary(Of String, Object))
        Using c As New SqliteConnection("Data Source=" & defNbitFile)
            c.Open()
            Using r As SqliteDataReader = New SqliteCommand("SELECT * FROM ConnectRule ORDER BY ID", c).ExecuteReader()
                While r.Read()
                    ' Each row becomes a column-to-value map. Boolean values become 1 or 0, so
                    ' assertions can compare them as "1" and "0" through ToString, like the
                    ' numeric columns.
                    all(r("SettingName").ToString()) = Enumerable.Range(0, r.FieldCount).ToDictionary(Function(i) r.GetName(i), Function(i) If(TypeOf r(i) Is Boolean, If(CBool(r(i)), 1, 0), r(i)))
                End While
            End Using
        End Using
        Return all
    End Function

    ' The rule list as 設定 -> 受信メール設定 shows it (default instance, non-modal here).
    Private Shared Function List() As ConnectList
        ' The default instance is the one Dispose closes, so each test gets the list freshly
        ' shown.
        Dim l As ConnectList = GarteRen.My.MyProject.Forms.ConnectList
        ' The list is shown only when hidden, so repeated List() calls within a test return the
        ' same window. Show runs inside Answering, like the other actions here that can raise
        ' message boxes.
        If Not l.Visible Then Answering(Sub() l.Show())
        Return l
    End Function

    ''' <summary>
    ''' Each item is selected exactly when its text is among names. Passing no names therefore
    ''' deselects every item, and two items with the same text are both selected.
    ''' </summary>
    Private Shared Sub [Select](l As ConnectList, ParamArray names() As String)
        For Each item As ListViewItem In l.ListView1.Items
            item.Selected = names.Contains(item.Text)
        Next
    End Sub

    ' Runs act on the first visible form of type T that job shows, from a timer.
    Private Shared Sub OnShown(Of T As Form)(act As Action(Of T), Optional title As String = Nothing)
        ' A WinForms Timer ticks on the UI thread while a message loop runs. That includes the
        ' modal loop of the form that job shows, so act runs while job is still blocked.
        Dim tm As New Timer With {.Interval = 100}
        AddHandler tm.Tick, Sub()
                                ' The title filter tells apart forms of the same type, such as the
                                ' file and folder pickers found as plain Form by their caption.
                                Dim f As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible AndAlso (title Is Nothing OrElse x.Text = title))
                                If f IsNot Nothing Then
                                    ' The timer stops before act runs, because act can open
                                    ' further modal dialogs whose message loops would otherwise
                                    ' let this tick fire again on the same form.
                                    tm.Stop()
                                    act(f)
                                End If
                            End Sub
        ' The timer is armed before the caller shows anything, so it is already polling when the
        ' form appears.
        tm.Start()
    End Sub

    ' job opens the editor (FRegist's default instance); fill works on it and returns the button
    ' to press (OK, or キャンセル). An OK that a check stops is followed by キャンセル. Returns the
    ' message boxes' texts.
    Private Shared Function Edit(job As Action, fill As Func(Of FRegist, Button)) As List(Of String)
        ' After pressing the chosen button, a still-visible editor means an OK was refused by a
        ' check or a failed save. Pressing キャンセル then closes it so the modal job can return.
        OnShown(Of FRegist)(Sub(f)
                                Press(f, f.SSTab1.TabPages(0), fill(f))
                                If f.Visible Then Press(f, f.SSTab1.TabPages(0), f.CancelButton_Renamed)
                            End Sub)
        ' OnShown is armed before job runs. Job blocks while the editor is open, so nothing after
        ' this call could reach the editor in time.
        Return Answering(job)
    End Function

    ' Presses a button of the editor on its tab page (a button on a hidden page can't be pressed).
    Private Shared Sub Press(f As FRegist, page As TabPage, b As Button)
        ' The page passed in stays selected after the press, so callers passing TabPages(0) leave
        ' the editor on its first page.
        f.SSTab1.SelectedTab = page
        b.PerformClick()
    End Sub

    ' The items a combo box's drop-down fills it with.
    Private Shared Function Drop(f As FRegist, page As TabPage, box As ComboBox) As String()
        ' The box must be on the shown page before its drop-down is opened.
        f.SSTab1.SelectedTab = page
        ' Opening and then closing the drop-down raises the drop-down handling that fills the
        ' list, and the filled items remain after it closes.
        box.DroppedDown = True
        box.DroppedDown = False
        ' The items are turned into text so that tests compare plain string arrays.
        Return box.Items.Cast(Of Object)().Select(Function(o) o.ToString()).ToArray()
    End Function

    ' A mode 1 POP3 rule into table orders of the Access target, as a user fills it in. (The sub
    ' table boxes are ticked through CheckState: Mono's Checked raises no CheckStateChanged.)
    Private Sub Fill(f As FRegist, name As String)
        ' This sets the least a saveable rule needs. OkStopsOnEachCheckWithItsMessage undoes or
        ' changes one item of it per case to reach each check's message.
        f.SettingName.Text = name
        f.subject.Text = name
        f.Method1.Checked = True
        f.POP3Server.Text = "127.0.0.1"
        f.POP3Port.Text = "1110"
        f.POP3Account.Text = "garteren"
        f.POP3PassWord.Text = "secret"
        f.RcvMode1.Checked = True
        ' The first separator entry. Rule() saves Separator 1 for the same default.
        f.MarkList.SelectedIndex = 0
        f.Option3.Checked = True
        f.DatabaseType.SelectedItem = "Access2000-2003(*.md*)"
        f.defFileName.Text = target
        f.defTableName.Text = "orders"
    End Sub

    <Fact>
    Public Sub NewRulesAreSavedWithTheirSettingsAndListed()
        ' Both rules go through one shown list, which is why the list assertion afterwards sees
        ' both.
        Dim l = List()
        Dim tables As String() = Nothing, attachFields As String() = Nothing, bodyFields As String() = Nothing
        Dim seen = Edit(Sub() l.NewRuleButton.PerformClick(),
                        Function(f)
                            Fill(f, "注文")
                            f.ApopCheck.Checked = True
                            ' The port box is filled again after APOP is ticked, so the saved
                            ' Pop3Port is the asserted 1110. The connection test does the same.
                            f.POP3Port.Text = "1110"
                            f.NewMsgOnly.Checked = True
                            f.MarkList.SelectedItem = "： (全角ｺﾛﾝ)"
                            f.HeaderPickOut.Checked = True
                            f.ContentTypeCheck.Checked = True
                            f.Charset.Text = "shift_jis"
                            ' The table list is read from the Access target before a table is
                            ' chosen and is expected in name order: details, items, orders.
                            tables = Drop(f, f._SSTab1_TabPage2, f.defTableName)
                            f.defTableName.SelectedItem = "orders"
                            f.AttachSaveFolder.Text = dir
                            ' The attach field list of orders, asserted to hold name, body, mark
                            ' and attach but not ID or qty.
                            attachFields = Drop(f, f._SSTab1_TabPage5, f.AttachSaveField1)
                            f.AttachSaveField1.SelectedItem = "attach"
                            f.SendErrorMail.Checked = True
                            f.FromAddress.Text = "from@example.jp"
                            f.ToAddress.Text = "to@example.jp"
                            f.SMTPServer.Text = "127.0.0.1"
                            f.SMTPPort.Text = "2525"
                            f.SMTPAuth.Checked = True
                            f.SMTPAccount.Text = "smtpuser"
                            f.SMTPPasswd.Text = "smtppass"
                            f.Validity.Checked = True
                            Return f.Ok_Button
                        End Function)
        ' A second rule, made after the first in the same editor, takes none of its settings; it
        ' saves the subject mode the editor shows (Option3, 1) and an empty SMTP port as 25.
        seen.AddRange(Edit(Sub() l.NewRuleButton.PerformClick(),
                           Function(f)
                               ' The editor is the same default instance the first rule used, so
                               ' the asserted empty and zero values show that nothing carried
                               ' over.
                               Fill(f, "本文")
                               f.RcvMode3.Checked = True
                               ' The body field list is asserted equal to the attach field list
                               ' read for the first rule.
                               bodyFields = Drop(f, f._SSTab1_TabPage2, f.MessageFld)
                               f.MessageFld.SelectedItem = "body"
                               Return f.Ok_Button
                           End Function))
        ' Neither save raised a message box.
        Assert.Empty(seen)
        Assert.Equal({"details", "items", "orders"}, tables)
        Assert.Equal({"name", "body", "mark", "attach"}, attachFields)
        Assert.Equal(attachFields, bodyFields)
        Dim r = Rules()
        Dim a = r("注文"), b = r("本文")
        ' The stored POP3 password differs from the plain text, yet Shown decrypts it, and the
        ' SMTP password too, back to what was typed.
        Assert.NotEqual("secret", a("Pop3Password"))
        Assert.Equal({"secret", "smtppass"}, {Shown(a("Pop3Password")), Shown(a("SMTPPasswd"))})
        ' The expected values pair with the column names in order. ReceiveMethod 0 follows
        ' Method1, Separator 11 follows the full-width colon, and dbFileType 0 follows the Access
        ' type (also asserted for Access in OkChecksTheTargetTableForItsDatabase).
        Assert.Equal({"注文", "0", "127.0.0.1", "1110", "garteren", "1", "1", "1", "11", "0", target, "orders", "1", "1", "1", "shift_jis", dir, "attach", "1", "from@example.jp", "to@example.jp", "127.0.0.1", "2525", "1", "smtpuser"},
                     {"MailSubject", "ReceiveMethod", "Pop3Server", "Pop3Port", "Pop3Account", "Apop", "NewMsgOnly", "TableMode", "Separator", "dbFileType", "FileName", "TableName", "HeaderPickOut", "ContentTypeCheck", "Validity",
                      "CharsetText", "AttachFolder", "AttachField1", "SendErrorMail", "FromAddress", "ToAddress", "SMTPServer", "SMTPPort", "SMTPAuth", "SMTPAccount"}.Select(Function(k) a(k).ToString()))
        ' TableMode 3 follows RcvMode3. Validity is 0 because this fill never ticks it, and
        ' SMTPServer and SMTPPasswd are saved empty.
        Assert.Equal({"3", "body", "0", "0", "", "", "", "0", "0", "1", "25"}, {"TableMode", "MessageFld", "Apop", "SendErrorMail", "FromAddress", "SMTPServer", "SMTPPasswd", "Validity", "NewMsgOnly", "SubjectMode", "SMTPPort"}.Select(Function(k) b(k).ToString()))
        ' The list shows both, the enabled one highlighted.
        Assert.Equal({"本文 本文 メールサーバー 無効 False", "注文 注文 メールサーバー 有効 True"}, l.ListView1.Items.Cast(Of ListViewItem)().Select(Function(i) String.Join(" ", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text)) & " " & (i.BackColor = Drawing.Color.Gold)).OrderBy(Function(t) t, StringComparer.Ordinal))
        ' A save that fails keeps the editor open.
        Sql(defNbitFile, "CREATE TRIGGER refuse BEFORE INSERT ON ConnectRule BEGIN SELECT RAISE(ABORT, 'refused'); END")
        ' Set inside the tick, right after OK, to record whether the failed save left the editor
        ' open.
        Dim stayed As Boolean
        ' Edit is not used here because it would close a still-open editor without recording that
        ' it stayed. This handler records Visible first and only then cancels.
        OnShown(Of FRegist)(Sub(f)
                                Fill(f, "三")
                                Press(f, f.SSTab1.TabPages(0), f.Ok_Button)
                                stayed = f.Visible
                                If stayed Then Press(f, f.SSTab1.TabPages(0), f.CancelButton_Renamed)
                            End Sub)
        ' The trigger aborts every INSERT into ConnectRule, so the new rule's save fails, and its
        ' error message is the only message box.
        Assert.Equal({"受信メール設定の追加の際にエラーが発生しました。"}, Answering(Sub() l.NewRuleButton.PerformClick()))
        ' The editor was still visible after the refused save.
        Assert.True(stayed)
    End Sub

    <Fact>
    Public Sub ChangeAndDoubleClickLoadTheRuleAndSaveItsChanges()
        ' Rule a is the second row that Change must leave alone and that the double-click part
        ' opens.
        Rule("a")
        ' Rule b carries encrypted db and SMTP passwords, Separator 13 and Apop 1, so loading it
        ' shows whether the editor decrypts and maps each one.
        Rule("b", "dbPassword=" & Stored("dbpw"), "Separator=13", "Apop=1", "SMTPPasswd=" & Stored("smtppass"))
        Dim l = List()
        ' The selection decides which rule the change button loads.
        [Select](l, "b")
        Dim loaded As String() = Nothing
        Dim seen = Edit(Sub() l.ChangeRuleButton.PerformClick(),
                        Function(f)
                            ' These values are read before anything is changed, so they show what
                            ' loading b put into the editor.
                            loaded = {f.SettingName.Text, f.POP3PassWord.Text, f.dbPasswd.Text, f.SMTPPasswd.Text, f.MarkList.Text, f.DatabaseType.Text, f.defTableName.Text, f.ApopCheck.Checked.ToString()}
                            f.subject.Text = "changed"
                            f.POP3PassWord.Text = "newpass"
                            Return f.Ok_Button
                        End Function)
        Assert.Empty(seen)
        ' Separator 13 loads as the full-width equals sign, the default dbFileType 0 loads as the
        ' Access type, and Apop 1 loads as a ticked box.
        Assert.Equal({"b", "secret", "dbpw", "smtppass", "＝ (全角ｲｺｰﾙ)", "Access2000-2003(*.md*)", "orders", "True"}, loaded)
        Dim r = Rules()
        ' The changed rule replaces b in place instead of adding a row.
        Assert.Equal(2, r.Count)
        ' Only the typed fields changed; the db password loaded into the editor is saved back
        ' unchanged.
        Assert.Equal({"changed", "newpass", "dbpw"}, {r("b")("MailSubject"), Shown(r("b")("Pop3Password")), Shown(r("b")("dbPassword"))})
        Assert.Equal({"a", "secret"}, {r("a")("MailSubject"), Shown(r("a")("Pop3Password"))})
        ' A double-click opens the clicked rule the same way; キャンセル closes without saving.
        [Select](l, "a")
        Dim name As String = Nothing
        ' OnDoubleClick is protected on Control, so it is invoked by reflection on the ListView.
        ' This raises its DoubleClick as a user's double-click would, without a mouse.
        seen = Edit(Sub() GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l.ListView1, {EventArgs.Empty}),
                    Function(f)
                        name = f.SettingName.Text
                        f.subject.Text = "not saved"
                        Return f.CancelButton_Renamed
                    End Function)
        Assert.Equal("a", name)
        ' After キャンセル the editor's default instance is hidden.
        Assert.False(GarteRen.My.MyProject.Forms.FRegist.Visible)
        ' The subject typed before キャンセル was not saved.
        Assert.Equal("a", Rules()("a")("MailSubject"))
    End Sub

    <Fact>
    Public Sub CopySavesACopyNamedAfterTheRule()
        ' Rule a is a rule the copy must not touch.
        Rule("a")
        ' Rule b is given a non-default mode and body field, so the copy can be checked for
        ' carrying them.
        Rule("b", "TableMode=3", "MessageFld=body")
        Dim l = List()
        [Select](l, "b")
        ' Pressing OK without changes saves the copy under the name the editor proposes, with no
        ' message.
        Assert.Empty(Edit(Sub() l.CopyRuleButton.PerformClick(), Function(f) f.Ok_Button))
        Dim r = Rules()
        ' Rules() reads in ID order, so the copy is last.
        Assert.Equal({"a", "b", "bのコピー"}, r.Keys)
        ' The copy keeps b's mode, its body field and its decryptable POP3 password.
        Assert.Equal({"3", "body", "secret"}, {r("bのコピー")("TableMode").ToString(), r("bのコピー")("MessageFld"), Shown(r("bのコピー")("Pop3Password"))})
        ' The list shows the copy next to a and b.
        Assert.Equal(3, l.ListView1.Items.Count)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSelectedRulesWhenConfirmed()
        ' Three rules, so deleting two of them leaves one to check.
        Rule("a") : Rule("b") : Rule("c")
        Dim l = List()
        ' No names deselects every item.
        [Select](l)
        ' With nothing selected, the only message is the prompt to select a rule.
        Assert.Equal({"削除する受信メール設定をリストから選択してください。"}, Answering(Sub() l.DeleteRuleButton.PerformClick()))
        [Select](l, "a", "c")
        ' DialogResult.Cancel is passed as the answer to the confirmation, and no rule is removed.
        Answering(Sub() l.DeleteRuleButton.PerformClick(), DialogResult.Cancel)
        Assert.Equal(3, Rules().Count)
        ' Without that argument the confirmation goes on to delete a and c. The returned text is
        ' that confirmation.
        Assert.Equal({"選択した受信メール設定を削除しますか?"}, Answering(Sub() l.DeleteRuleButton.PerformClick()))
        ' Both the saved rules and the list now hold only b.
        Assert.Equal({"b"}, Rules().Keys)
        Assert.Equal({"b"}, l.ListView1.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
    End Sub

    <Fact>
    Public Sub StateChangeFlipsEachSelectedRule()
        ' Rule b starts disabled, so one flip of a and b tests both directions while c stays
        ' unselected.
        Rule("a") : Rule("b", "Validity=0") : Rule("c")
        Dim l = List()
        [Select](l, "a", "b")
        ' Flipping the state raises no message.
        Assert.Empty(Answering(Sub() l.ChangeCondition.PerformClick()))
        Dim r = Rules()
        ' a went from 1 to 0, b from 0 to 1, and the unselected c is unchanged.
        Assert.Equal({"0", "1", "1"}, {"a", "b", "c"}.Select(Function(n) r(n)("Validity").ToString()))
        ' The fourth column of each row shows the state text.
        Assert.Equal({"無効", "有効", "有効"}, l.ListView1.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(3).Text))
        ' Only enabled rows are highlighted in Gold.
        Assert.Equal({False, True, True}, l.ListView1.Items.Cast(Of ListViewItem)().Select(Function(i) i.BackColor = Drawing.Color.Gold))
    End Sub

    ' OK checks, in order: the name in use, then the required items (the message names the last
    ' one missing), then the collate method of mode 4; each stops the save.
    <Fact>
    Public Sub OkStopsOnEachCheckWithItsMessage()
        ' Rule a gives the name-in-use case its clash. The two x rows give the shared-name case,
        ' and Rules() shows them as a single key.
        Rule("a") : Rule("x") : Rule("x")
        Dim l = List()
        ' Each case changes the filled editor in one way and must yield exactly its one message. A
        ' second message would mean another check also fired.
        Dim cases As New List(Of Tuple(Of Action(Of FRegist), String)) From {
            Tuple.Create(Of Action(Of FRegist), String)(Sub(f) f.SettingName.Text = "a", "同じ設定名がすでに使用されていますので変更してください。"),
            Tuple.Create(Of Action(Of FRegist), String)(Sub(f) f.SettingName.Text = "", "「設定名」を入力してください。"),
            Tuple.Create(Of Action(Of FRegist), String)(Sub(f) f.POP3Account.Text = "", "「アカウント」を入力(選択)してください。"),
            Tuple.Create(Of Action(Of FRegist), String)(Sub(f) f.MarkList.SelectedIndex = -1, "「区切り記号」を選択してください。"),
            Tuple.Create(Of Action(Of FRegist), String)(Sub(f) f.RcvMode2.Checked = True, "「データベースタグ:定義ファイル名」を選択してください。"),
            Tuple.Create(Of Action(Of FRegist), String)(Sub(f) f.RcvMode3.Checked = True, "「本文出力フィールド名」を選択してください。"),
            Tuple.Create(Of Action(Of FRegist), String)(Sub(f) f.Method2.Checked = True, "「コンバートフォルダ」を入力(選択)してください。"),
            Tuple.Create(Of Action(Of FRegist), String)(Sub(f) f.defTableName.Text = "", "「テーブル名」を選択してください。"),
            Tuple.Create(Of Action(Of FRegist), String)(Sub(f)
                                                            ' Mode 2 with main and sub definition files and a
                                                            ' ticked sub table, but no link fields chosen.
                                                            f.RcvMode2.Checked = True
                                                            f.ExcelFileName.Text = "def.csv"
                                                            f.subTableFlag.CheckState = CheckState.Checked
                                                            f.subTableName.Text = "items"
                                                            f.subExcelFileName.Text = "sub.csv"
                                                        End Sub, "「サブテーブル1テーブル間リンク設定」を選択してください。"),
            Tuple.Create(Of Action(Of FRegist), String)(Sub(f)
                                                            ' Mode 4 with the collate fields set but the collate
                                                            ' method emptied.
                                                            f.RcvMode4.Checked = True
                                                            f.CollateType.Text = ""
                                                            f.CollateTypeList.Text = "typed"
                                                            f.CollateFld.Text = "mark"
                                                            f.MarkFld.Text = "name"
                                                        End Sub, "照合方法を選択してください。")}
        ' Each case opens a fresh new-rule editor, and Edit closes it with キャンセル after the refused
        ' OK.
        For Each c In cases
            Assert.Equal({c.Item2}, Edit(Sub() l.NewRuleButton.PerformClick(),
                                         Function(f)
                                             Fill(f, "new")
                                             c.Item1.Invoke(f)
                                             Return f.Ok_Button
                                         End Function))
        Next
        ' Editing one of two rules that share a name finds the name in use too.
        [Select](l, "x")
        ' Loading one x and pressing OK unchanged still clashes with the other x row.
        Assert.Equal({"同じ設定名がすでに使用されていますので変更してください。"}, Edit(Sub() l.ChangeRuleButton.PerformClick(), Function(f) f.Ok_Button))
        ' So does a copy, or a rule renamed in the editor, saved under another rule's name.
        For Each b In {l.CopyRuleButton, l.ChangeRuleButton}
            Assert.Equal({"同じ設定名がすでに使用されていますので変更してください。"}, Edit(Sub() b.PerformClick(), Function(f)
                                                                                                  f.SettingName.Text = "a"
                                                                                                  Return f.Ok_Button
                                                                                              End Function))
        Next
        ' Nothing was saved: the keys are still a and x, and the rows are still three.
        Assert.Equal(2, Rules().Count)
        Assert.Equal(3, Sql(defNbitFile, "SELECT ID FROM ConnectRule").Count)
    End Sub

    ' An Access target goes through the zero-length permission silently; a MySQL table without
    ' an auto-increment column is warned of, and the rule saved all the same.
    <Fact>
    Public Sub OkChecksTheTargetTableForItsDatabase()
        ' The MySQL table has only a VARCHAR column, so it has no auto-increment field. IF NOT
        ' EXISTS lets the same statement run again when the table is already there.
        Odbc("DSN=garteren_mysql", "CREATE TABLE IF NOT EXISTS rules_noai (name VARCHAR(50))")
        Dim l = List()
        ' The Access rule saves with no message.
        Assert.Empty(Edit(Sub() l.NewRuleButton.PerformClick(), Function(f)
                                                                     Fill(f, "access")
                                                                     Return f.Ok_Button
                                                                 End Function))
        ' The warning is the only message, and the mysql rule is still saved, as checked below.
        Assert.Equal({"メインテーブルにオートインクリメント型のフィールドがありません。" & vbNewLine & "正しく更新できない場合がありますがよろしいですか？"},
                     Edit(Sub() l.NewRuleButton.PerformClick(), Function(f)
                                                                    Fill(f, "mysql")
                                                                    f.DatabaseType.SelectedItem = "MySQL(ODBCデータソース)"
                                                                    f.defServerName.Text = "garteren_mysql"
                                                                    f.dbUserID.Text = "garteren"
                                                                    f.dbPasswd.Text = "secret"
                                                                    f.defTableName.Text = "rules_noai"
                                                                    Return f.Ok_Button
                                                                End Function))
        Dim r = Rules()
        ' Access saves dbFileType 0 and MySQL saves 40. The MySQL rule keeps the DSN in ServerName
        ' and its db password encrypted.
        Assert.Equal({"0", target, "40", "garteren_mysql", "rules_noai", "secret"},
                     {r("access")("dbFileType").ToString(), r("access")("FileName"), r("mysql")("dbFileType").ToString(), r("mysql")("ServerName"), r("mysql")("TableName"), Shown(r("mysql")("dbPassword"))})
    End Sub

    ' Table lists from each kind of target (Access, Excel sheets without "$", MySQL and
    ' PostgreSQL DSNs), the field lists of the chosen tables, and the link lists of the sub tables.
    <Fact>
    Public Sub TableAndFieldListsComeFromTheTarget()
        Odbc("DSN=garteren_mysql", "CREATE TABLE IF NOT EXISTS rules_noai (name VARCHAR(50))")
        Odbc("DSN=garteren_pg", "CREATE TABLE IF NOT EXISTS rules_reply (id SERIAL PRIMARY KEY, email VARCHAR(100), mark VARCHAR(10))")
        Dim seen As New List(Of String())
        Dim l = List()
        ' No rule is saved here; only the lists read along the way are checked.
        Edit(Sub() l.NewRuleButton.PerformClick(),
             Function(f)
                 ' Tab page 2 holds the database boxes read below.
                 Dim db = f._SSTab1_TabPage2
                 Fill(f, "lists")
                 ' Mode 4 makes the collate field box take its list from the chosen table.
                 f.RcvMode4.Checked = True
                 seen.Add(Drop(f, db, f.CollateFld))
                 ' After switching to Excel, the table list comes from the book and the field list
                 ' from the chosen sheet.
                 f.DatabaseType.SelectedItem = "Excel2000-2003(*.xl*)"
                 f.defFileName.Text = book
                 seen.Add(Drop(f, db, f.defTableName))
                 f.defTableName.Text = "Sheet1"
                 seen.Add(Drop(f, db, f.MarkFld))
                 ' PostgreSQL through its DSN. The table list is checked with Contains because the
                 ' database may hold other tables.
                 f.DatabaseType.SelectedItem = "PostgreSQL(ODBCデータソース)"
                 f.defServerName.Text = "garteren_pg" : f.dbUserID.Text = "garteren" : f.dbPasswd.Text = "secret"
                 seen.Add(Drop(f, db, f.defTableName))
                 f.defTableName.Text = "rules_reply"
                 seen.Add(Drop(f, db, f.CollateFld))
                 ' MySQL keeps the user and password already typed for PostgreSQL.
                 f.DatabaseType.SelectedItem = "MySQL(ODBCデータソース)"
                 f.defServerName.Text = "garteren_mysql"
                 seen.Add(Drop(f, db, f.defTableName))
                 f.DatabaseType.SelectedItem = "Access2000-2003(*.md*)"
                 f.defFileName.Text = target
                 f.defTableName.Text = "orders"
                 ' Back on the Access target, mode 2 and the sub tables fill the link lists on
                 ' pages 3 and 4.
                 f.RcvMode2.Checked = True
                 f.SSTab1.SelectedTab = f._SSTab1_TabPage3
                 f.subTableFlag.CheckState = CheckState.Checked
                 seen.Add(Drop(f, f._SSTab1_TabPage3, f.subTableName))
                 f.subTableName.Text = "items"
                 ' As asserted below, subLinkName lists the orders columns and mainLinkName lists
                 ' the items columns.
                 seen.Add(Drop(f, f._SSTab1_TabPage3, f.subLinkName))
                 seen.Add(Drop(f, f._SSTab1_TabPage3, f.mainLinkName))
                 f.SSTab1.SelectedTab = f._SSTab1_TabPage4
                 f.subTableFlag2.CheckState = CheckState.Checked
                 f.subTableName2.Text = "details"
                 ' subTable2LinkName repeats the items columns, while subTable1LinkName lists the
                 ' details columns.
                 seen.Add(Drop(f, f._SSTab1_TabPage4, f.subTable2LinkName))
                 seen.Add(Drop(f, f._SSTab1_TabPage4, f.subTable1LinkName))
                 Return f.CancelButton_Renamed
             End Function)
        Assert.Equal({"ID", "name", "body", "mark", "attach", "qty"}, seen(0))
        Assert.Equal({"Sheet1"}, seen(1))
        Assert.Equal({"name", "mail"}, seen(2))
        Assert.Contains("rules_reply", seen(3))
        Assert.Equal({"id", "email", "mark"}, seen(4))
        Assert.Contains("rules_noai", seen(5))
        Assert.Equal({"details", "items", "orders"}, seen(6))
        Assert.Equal(seen(0), seen(7))
        Assert.Equal({"ID", "order_id", "item"}, seen(8))
        Assert.Equal(seen(8), seen(9))
        Assert.Equal({"ID", "item_id", "detail"}, seen(10))
    End Sub

    ' 編集 opens the definition-file editor on the table of its tab: a new file is made, an
    ' existing one shown and saved back in the form the receive reads.
    <Fact>
    Public Sub DefinitionFilesAreEditedForEachTable()
        ' Of the three definition files, only sub1 exists before its editor opens; main and sub2
        ' are made by the grid's save.
        Dim main As String = Path.Combine(dir, "main.csv"), sub1 As String = Path.Combine(dir, "sub1.csv"), sub2 As String = Path.Combine(dir, "sub2.csv")
        ' One quoted label/field pair, which the sub1 grid is expected to show as 品名=item.
        File.WriteAllText(sub1, """品名"",""item""" & vbCrLf)
        Dim seen As New List(Of String)
        ' Arms a timer for the grid before pressing its button, since the press blocks while the
        ' grid is open. The timer records the grid's caption, field list and existing rows, then
        ' adds one row and saves.
        Dim grid = Sub(f As FRegist, page As TabPage, b As Button, label As String, field As String)
                       OnShown(Of FGrid)(Sub(g)
                                             ' The grid's placeholder row for new entries is left
                                             ' out, so a new file shows no rows.
                                             seen.Add(g.Info.Text & " | " & String.Join(",", g.DBName.Items.Cast(Of Object)()) & " | " & String.Join(",", g.Grid.Rows.Cast(Of DataGridViewRow)().Where(Function(row) Not row.IsNewRow).Select(Function(row) row.Cells(0).Value & "=" & row.Cells(1).Value)))
                                             g.Grid.Rows.Add(label, field)
                                             g.Save_Button.PerformClick()
                                         End Sub)
                       Press(f, page, b)
                   End Sub
        Dim l = List()
        Dim msgs = Edit(Sub() l.NewRuleButton.PerformClick(),
             Function(f)
                 Fill(f, "def")
                 f.RcvMode2.Checked = True
                 f.ExcelFileName.Text = main
                 ' The main table's edit button is pressed on page 2.
                 grid(f, f._SSTab1_TabPage2, f.subCsvEdit, "名前", "name")
                 f.SSTab1.SelectedTab = f._SSTab1_TabPage3
                 f.subTableFlag.CheckState = CheckState.Checked
                 f.subTableName.Text = "items"
                 f.subExcelFileName.Text = sub1
                 grid(f, f._SSTab1_TabPage3, f.subCsv1Edit, "数量", "order_id")
                 f.SSTab1.SelectedTab = f._SSTab1_TabPage4
                 f.subTableFlag2.CheckState = CheckState.Checked
                 f.subTableName2.Text = "details"
                 f.subExcelFileName2.Text = sub2
                 grid(f, f._SSTab1_TabPage4, f.subCsv2Edit, "明細", "detail")
                 ' The definition files are written by the grid's own save, so they remain even
                 ' though the rule is cancelled.
                 Return f.CancelButton_Renamed
             End Function)
        Assert.Empty(msgs)
        ' Each grid shows its own table's columns. Only sub1 lists a row, the one written before.
        Assert.Equal({"テーブル名 : orders    定義ファイル : " & main & " | ID,name,body,mark,attach,qty | ",
                      "テーブル名 : items    定義ファイル : " & sub1 & " | ID,order_id,item | 品名=item",
                      "テーブル名 : details    定義ファイル : " & sub2 & " | ID,item_id,detail | "}, seen)
        Assert.Equal("""名前"",""name""" & vbCrLf, File.ReadAllText(main))
        ' The new row is appended after the existing one, in the same quoted form with CRLF.
        Assert.Equal("""品名"",""item""" & vbCrLf & """数量"",""order_id""" & vbCrLf, File.ReadAllText(sub1))
        Assert.Equal("""明細"",""detail""" & vbCrLf, File.ReadAllText(sub2))
    End Sub

    ' The file pickers (the data file checked for its type) and the folder pickers.
    <Fact>
    Public Sub PickersFillTheirFields()
        ' An empty folder makes the folder picker report that no files were found.
        Dim empty As String = Path.Combine(dir, "empty")
        Directory.CreateDirectory(empty)
        ' Arms a timer for a dialog with this caption, types the file into its editable combo box
        ' and presses Open.
        Dim pick = Sub(title As String, file As String)
                       OnShown(Of Form)(Sub(d)
                                            d.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                                            d.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                                        End Sub, title)
                   End Sub
        ' Arms a timer that presses OK in the dialog with this caption.
        Dim ok = Sub(title As String) OnShown(Of Form)(Sub(d) d.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick(), title)
        Dim got As New List(Of String)
        Dim l = List()
        Dim seen = Edit(Sub() l.NewRuleButton.PerformClick(),
                        Function(f)
                            Fill(f, "pick")
                            f.dbPasswd.Text = "pw"
                            ' The book is refused as not Access, so defFileName keeps the target
                            ' filled in by Fill.
                            pick("データファイル選択", book)
                            Press(f, f._SSTab1_TabPage2, f.OpenFileDialog_DBOpenButtonButton)
                            got.Add(f.defFileName.Text)
                            ' The target is accepted, and the db password and table name are
                            ' cleared, so got holds "" for both.
                            pick("データファイル選択", target)
                            Press(f, f._SSTab1_TabPage2, f.OpenFileDialog_DBOpenButtonButton)
                            got.AddRange({f.defFileName.Text, f.dbPasswd.Text, f.defTableName.Text})
                            f.RcvMode2.Checked = True
                            ' The definition file picker fills ExcelFileName with the chosen path.
                            pick("サブテーブル1の定義ファイル選択", Path.Combine(dir, "def.csv"))
                            Press(f, f._SSTab1_TabPage2, f.OpenFileDialog_CsvOpenButtonButton)
                            got.Add(f.ExcelFileName.Text)
                            f.Method2.Checked = True
                            ' The folder picker starts from this folder, and its OK returns it,
                            ' which raises the no-files message.
                            f.FileFolder.Text = empty
                            ok("Browse For Folder")
                            Press(f, f._SSTab1_TabPage0, f.Refer_Button)
                            got.Add(f.FileFolder.Text)
                            ok("Browse For Folder")
                            ' After the attach folder picker's OK, the attach field box is
                            ' enabled.
                            Press(f, f._SSTab1_TabPage5, f.OpenFolderDialog_DBOpenButtonButton)
                            got.Add(f.AttachSaveField1.Enabled.ToString())
                            Return f.CancelButton_Renamed
                        End Function)
        ' Only the wrong-type file and the empty folder raised messages.
        Assert.Equal({"選択したファイルはAccessl2000-2003ではありません。", "フォルダーにファイルが見当たりません。"}, seen)
        Assert.Equal({target, target, "", "", Path.Combine(dir, "def.csv"), empty, "True"}, got)
    End Sub

    ' 接続テスト logs in to dovecot on loopback: plain, APOP, SSL (port 995); a wrong password is told.
    <Fact>
    Public Sub ConnectionTestLogsInToThePop3Server()
        Dim l = List()
        Dim seen = Edit(Sub() l.NewRuleButton.PerformClick(),
                        Function(f)
                            Fill(f, "pop")
                            ' Plain login on port 1110 from Fill.
                            Press(f, f._SSTab1_TabPage0, f.TestButton)
                            ' The port is entered again after ticking APOP, as in the first test.
                            f.ApopCheck.Checked = True
                            f.POP3Port.Text = "1110"
                            Press(f, f._SSTab1_TabPage0, f.TestButton)
                            f.POP3Server.Text = "localhost"
                            f.SSLCheck.Checked = True
                            Press(f, f._SSTab1_TabPage0, f.TestButton)
                            ' The same settings with a wrong password give the account message
                            ' instead of success.
                            f.POP3PassWord.Text = "wrong"
                            Press(f, f._SSTab1_TabPage0, f.TestButton)
                            Return f.CancelButton_Renamed
                        End Function)
        Assert.Equal({"接続成功", "接続成功", "接続成功", "アカウント・パスワードを確認してください。"}, seen)
    End Sub

    ' テスト送信 sends through the SMTP sink on loopback; a closed port and a missing item are told.
    <Fact>
    Public Sub SendTestMailsThroughTheSmtpServer()
        ' A unique sender, so the line found in the sink's log comes from this run.
        Dim from As String = "rules-" & Guid.NewGuid().ToString("N") & "@example.jp"
        Dim l = List()
        Dim seen = Edit(Sub() l.NewRuleButton.PerformClick(),
                        Function(f)
                            Fill(f, "smtp")
                            f.SendErrorMail.Checked = True
                            f.ToAddress.Text = "to@example.jp"
                            f.SMTPServer.Text = "127.0.0.1"
                            f.SMTPPort.Text = "2525"
                            ' The first send has no From address and is stopped by the message
                            ' asking for one.
                            Press(f, f._SSTab1_TabPage6, f.SendTest_Button)
                            f.FromAddress.Text = from
                            Press(f, f._SSTab1_TabPage6, f.SendTest_Button)
                            ' Nothing listens on 2526, so the send fails.
                            f.SMTPPort.Text = "2526"
                            Press(f, f._SSTab1_TabPage6, f.SendTest_Button)
                            Return f.CancelButton_Renamed
                        End Function)
        Assert.Equal({"送信元アドレスを入力してください。", "テストメールを送信しました。", "テストメールを送信に失敗しました。"}, seen)
        ' Gives the sink time to write its log before it is read.
        Threading.Thread.Sleep(500)
        Assert.Contains("From: " & from, File.ReadAllText("/var/log/garteren-smtp.log"))
    End Sub
End Class
