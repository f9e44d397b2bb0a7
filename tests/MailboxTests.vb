Imports System.Reflection
Imports Mono.Data.Sqlite

' Mailbox maintenance (FMailDel, 保守 -> メールボックス保守) against dovecot on loopback, as
' .ci/servers sets it up: user garteren, password secret, plain POP3 on 1110 and SSL on 995.
' Each test empties the mailbox, puts its mails in, and works the form through its own handlers.
Public Class MailboxTests
    Implements IDisposable

    Private Const Maildir As String = "/var/lib/garteren-mail/garteren/Maildir"

    ' Empties the mailbox, then puts the mails in; the server numbers them in the order of the
    ' time in front of each file name. The names are new each time (the server keeps a mail's
    ' number by its name).
    Private Shared Sub Mailbox(ParamArray mails As Byte()())
        For Each d As String In {"new", "cur"}
            For Each f As String In Directory.GetFiles(Path.Combine(Maildir, d))
                File.Delete(f)
            Next
        Next
        Dim run As String = Guid.NewGuid().ToString("N")
        For i As Integer = 0 To mails.Length - 1
            File.WriteAllBytes(Path.Combine(Maildir, "new", (1000000 + i) & ".test" & i & "." & run), mails(i))
        Next
    End Sub

    ' Names in the mailbox's files, to see what the server removed.
    Private Shared Function Stored() As String()
        Return Directory.GetFiles(Path.Combine(Maildir, "new")).Concat(Directory.GetFiles(Path.Combine(Maildir, "cur"))).Select(Function(f) Path.GetFileName(f).Split("."c)(1)).OrderBy(Function(n) n).ToArray()
    End Function

    ' A text/plain mail whose From name, subject (encoded words) and body are in the charset.
    Private Shared Function Mail(name As String, subject As String, charset As String, transfer As String, body As String) As Byte()
        Dim enc As Text.Encoding = Text.Encoding.GetEncoding(charset)
        Dim word = Function(s As String) "=?" & charset & "?B?" & Convert.ToBase64String(enc.GetBytes(s)) & "?="
        Dim bytes As Byte() = enc.GetBytes(body & vbCrLf)
        If transfer = "base64" Then bytes = Text.Encoding.ASCII.GetBytes(Convert.ToBase64String(bytes) & vbCrLf)
        If transfer = "quoted-printable" Then bytes = Text.Encoding.ASCII.GetBytes(String.Concat(bytes.Select(Function(b) If(b >= 128 Or b = 61, "=" & b.ToString("X2"), ChrW(b).ToString()))))
        Return Text.Encoding.ASCII.GetBytes("From: " & word(name) & " <a@example.jp>" & vbCrLf & "To: garteren@localhost" & vbCrLf &
            "Subject: " & word(subject) & vbCrLf & "Date: Mon, 01 Dec 2025 10:00:00 +0900" & vbCrLf & "MIME-Version: 1.0" & vbCrLf &
            "Content-Type: text/plain; charset=" & charset & vbCrLf & "Content-Transfer-Encoding: " & transfer & vbCrLf & vbCrLf).Concat(bytes).ToArray()
    End Function

    Private Shared ReadOnly Japanese As Byte()() = {
        Mail("山田太郎", "ご注文の確認", "iso-2022-jp", "7bit", "日本語の本文です。"),
        Mail("鈴木花子", "見積もり依頼", "shift_jis", "8bit", "シフトJISの本文。"),
        Mail("佐藤", "UTF-8の件名", "utf-8", "base64", "UTF-8でbase64の本文です。")}

    ' A fresh profile with a POP3 rule row as FRegist stores it (password by Cryptogram.Encrypt),
    ' and a folder rule (ReceiveMethod 1) that FMailDel must not offer. getMailHeader moves the
    ' main window's progress bar: unless a test made the real main window (whose start shows
    ' the licence and trial dialogs), a bare one holding only that bar stands in for it.
    Private Shared Sub Profile(ssl As Boolean, Optional password As String = "secret")
        If GarteRen.My.MyProject.Forms.m_F_Calvibex Is Nothing Then
            Dim main As F_Calvibex = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(F_Calvibex)), F_Calvibex)
            GC.SuppressFinalize(main)
            main.ProgressBar1 = New ProgressBar()
            GarteRen.My.MyProject.Forms.m_F_Calvibex = main
            bareMain = main
        End If
        NewProfile()
        CryptFlag = "Pass"
        Cryptogram.Encrypt(password)
        Using c As New SqliteConnection("Data Source=" & defNbitFile)
            c.Open()
            Using cmd As New SqliteCommand("INSERT INTO ConnectRule (SettingName, MailSubject, ReceiveMethod, Pop3Server, Pop3Account, Pop3Password, Pop3Port, POPSSL, SubjectMode) VALUES (@n, '', 0, @s, 'garteren', @p, @port, @ssl, 0), ('フォルダー', '', 1, '', '', '', NULL, 0, 0)", c)
                cmd.Parameters.AddWithValue("@n", "メールボックス")
                cmd.Parameters.AddWithValue("@s", If(ssl, "localhost", "127.0.0.1"))
                cmd.Parameters.AddWithValue("@p", CryptPasswd)
                cmd.Parameters.AddWithValue("@port", If(ssl, 995, 1110))
                cmd.Parameters.AddWithValue("@ssl", ssl)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Shared bareMain As F_Calvibex

    ' Closes the window (ending its POP3 session) and drops the bare main window.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim f As FMailDel = GarteRen.My.MyProject.Forms.m_FMailDel
        If f IsNot Nothing AndAlso Not f.IsDisposed Then f.Close()
        If bareMain IsNot Nothing AndAlso GarteRen.My.MyProject.Forms.m_F_Calvibex Is bareMain Then GarteRen.My.MyProject.Forms.m_F_Calvibex = Nothing
        bareMain = Nothing
    End Sub

    ' FMailDel opened (the default instance, which the header fetch fills) with the rule chosen,
    ' and its header list fetched with the toolbar's ヘッダー一覧取得.
    Private Shared Function Fetched() As FMailDel
        Dim f As FMailDel = GarteRen.My.MyProject.Forms.FMailDel
        f.Show()
        f.SelectRule.SelectedIndex = f.SelectRule.Items.IndexOf("メールボックス")
        f.ToolStripButton1.PerformClick()
        Return f
    End Function

    Private Shared Function Column(f As FMailDel, c As Integer) As String()
        Return f.MailHeaderList.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(c).Text).ToArray()
    End Function

    Private Shared Sub SelectOnly(f As FMailDel, row As Integer)
        For Each i As ListViewItem In f.MailHeaderList.Items
            i.Selected = (i.Index = row)
        Next
    End Sub

    ' A protected On... of a control, as the user's click or key raises it.
    Private Shared Sub Raise(target As Control, name As String, e As EventArgs)
        target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {e})
    End Sub

    ' Runs job while answering Mono's file dialog (its DialogForm) with the file name and Save.
    Private Shared Sub Saving(job As Action, file As String)
        Dim timer As New Timer With {.Interval = 100}
        Dim all As Func(Of Control, IEnumerable(Of Control)) = Function(c) c.Controls.Cast(Of Control)().SelectMany(Function(k) {k}.Concat(all(k)))
        AddHandler timer.Tick, Sub()
                                   For Each d As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.GetType().Name = "DialogForm" AndAlso o.Visible).ToList()
                                       all(d).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                                       all(d).OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
                                   Next
                               End Sub
        timer.Start()
        Try
            job()
        Finally
            timer.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub HeaderListShowsTheMailboxDecodedAndSortsByColumn()
        Profile(ssl:=False)
        Mailbox(Japanese)
        Dim f As FMailDel = Fetched()
        Assert.Equal({"メールボックス"}, f.SelectRule.Items.Cast(Of String)().ToArray())
        Assert.Equal({"1", "2", "3"}, Column(f, 0))
        Assert.Equal({"山田太郎<a@example.jp>", "鈴木花子<a@example.jp>", "佐藤<a@example.jp>"}, Column(f, 1))
        Assert.Equal({"ご注文の確認", "見積もり依頼", "UTF-8の件名"}, Column(f, 2))
        Assert.Equal("2025/12/01 10:00:00", Column(f, 3)(0))
        Assert.Equal({"text/plain", "text/plain", "text/plain"}, Column(f, 4))
        Assert.Equal({"iso-2022-jp", "shift_jis", "utf-8"}, Column(f, 6))
        Assert.Equal({"7bit", "8bit", "base64"}, Column(f, 9))

        ' A click on Size sorts by size, descending first; a click on ID then ascends by ID.
        Dim sizes As Integer() = Column(f, 5).Select(Function(s) CInt(s)).ToArray()
        Raise(f.MailHeaderList, "OnColumnClick", New ColumnClickEventArgs(5))
        Assert.Equal(sizes.OrderByDescending(Function(s) s).ToArray(), Column(f, 5).Select(Function(s) CInt(s)).ToArray())
        Raise(f.MailHeaderList, "OnColumnClick", New ColumnClickEventArgs(0))
        Assert.Equal({"1", "2", "3"}, Column(f, 0))
    End Sub

    <Fact>
    Public Sub BodyIsShownDecodedAndWrittenToATextFile()
        Profile(ssl:=False)
        Mailbox(Japanese.Concat({Mail("QP", "QP", "utf-8", "quoted-printable", "?QPの本文")}).ToArray())
        Dim f As FMailDel = Fetched()
        SelectOnly(f, 1)
        f.ToolStripButton2.PerformClick()
        Assert.EndsWith(vbCrLf & vbCrLf & "シフトJISの本文。", f.txtHonbun.Text.TrimEnd())
        SelectOnly(f, 0)
        f.ToolStripButton2.PerformClick()
        Assert.EndsWith(vbCrLf & vbCrLf & "日本語の本文です。", f.txtHonbun.Text.TrimEnd())
        SelectOnly(f, 3)
        Assert.Empty(Answering(Sub() f.ToolStripButton2.PerformClick()))
        Assert.EndsWith(vbCrLf & vbCrLf & "?QPの本文", f.txtHonbun.Text.TrimEnd())

        ' テキスト出力 takes the selected mail's body into the file the dialog names.
        Dim file As String = Path.Combine(Path.GetTempPath(), "mailbox-" & Guid.NewGuid().ToString("N") & ".txt")
        SelectOnly(f, 2)
        Saving(Sub() f.mnuExportText_Click(f.mnuExportText, EventArgs.Empty), file)
        Assert.EndsWith("UTF-8でbase64の本文です。", IO.File.ReadAllText(file).TrimEnd())
        IO.File.Delete(file)
    End Sub

    ' The server ends the session partway through a mail, or sends only the first line of TOP's
    ' answer and then nothing (the read gives up after 10 s): the fetch goes on with what came. A
    ' proxy passes the session on to dovecot, but of RETR's answer it passes all but the last 7
    ' bytes (the body's last "。", its line end and the end mark), and then closes.
    <Theory>
    <InlineData("RETR", "シフトJISの本文")>
    <InlineData("TOP", "シフトJISの本文。")>
    Public Sub BodyCutOffByTheServerEndsTheFetch(command As String, body As String)
        Profile(ssl:=False)
        Mailbox(Japanese)
        Dim proxy As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 1112)
        proxy.Start()
        Sql(defNbitFile, "UPDATE ConnectRule SET Pop3Port = 1112 WHERE SettingName = 'メールボックス'")
        Dim cut, armed As Boolean
        Dim pass As New Threading.Thread(Sub()
                                             Using client As Net.Sockets.TcpClient = proxy.AcceptTcpClient(), server As New Net.Sockets.TcpClient("127.0.0.1", 1110)
                                                 Dim c As Net.Sockets.NetworkStream = client.GetStream(), s As Net.Sockets.NetworkStream = server.GetStream()
                                                 Dim back As New Threading.Thread(Sub()
                                                                                      Dim b(65535) As Byte, got As New List(Of Byte)
                                                                                      Dim m As Integer = s.Read(b, 0, b.Length)
                                                                                      Do While m > 0
                                                                                          If Not cut Then c.Write(b, 0, m) Else got.AddRange(b.Take(m))
                                                                                          If cut AndAlso Text.Encoding.ASCII.GetString(got.ToArray()).EndsWith(vbCrLf & "." & vbCrLf) Then
                                                                                              If command = "TOP" Then
                                                                                                  c.Write(got.ToArray(), 0, got.IndexOf(10) + 1)        ' up to the first LF
                                                                                                  got.Clear()
                                                                                                  cut = False
                                                                                              Else
                                                                                                  c.Write(got.ToArray(), 0, got.Count - 7)
                                                                                                  client.Close()
                                                                                                  Exit Do
                                                                                              End If
                                                                                          End If
                                                                                          m = s.Read(b, 0, b.Length)
                                                                                      Loop
                                                                                  End Sub) With {.IsBackground = True}
                                                 back.Start()
                                                 Dim buf(4095) As Byte
                                                 Try
                                                     Dim n As Integer = c.Read(buf, 0, buf.Length)
                                                     Do While n > 0
                                                         If Text.Encoding.ASCII.GetString(buf, 0, n).StartsWith(command) AndAlso armed Then cut = True
                                                         s.Write(buf, 0, n)
                                                         n = c.Read(buf, 0, buf.Length)
                                                     Loop
                                                 Catch
                                                 End Try
                                                 back.Join()
                                             End Using
                                         End Sub) With {.IsBackground = True}
        pass.Start()
        Dim f As FMailDel = Fetched()
        Assert.Equal(3, f.MailHeaderList.Items.Count)
        SelectOnly(f, 1)
        armed = True                                                  ' the list's own TOPs pass
        Assert.Empty(Answering(Sub() f.ToolStripButton2.PerformClick()))
        Assert.EndsWith(vbCrLf & vbCrLf & body, f.txtHonbun.Text)
        proxy.Stop()
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSelectedMailsWhenTheSessionEnds()
        Profile(ssl:=False)
        Mailbox(Japanese)
        Dim f As FMailDel = Fetched()
        SelectOnly(f, 0)
        f.ToolStripButton4.PerformClick()
        SelectOnly(f, 1)
        Raise(f.MailHeaderList, "OnKeyUp", New KeyEventArgs(Keys.Delete))
        Assert.Equal({"2"}, Column(f, 0))
        ' DELE only marks them; closing the window sends QUIT and the server removes them.
        Assert.Equal(3, Stored().Length)
        f.Close()
        Assert.Equal({"test1"}, Stored())
    End Sub

    <Fact>
    Public Sub StopEndsTheFetchPartway()
        Profile(ssl:=False)
        Mailbox(Enumerable.Repeat(Japanese(2), 60).ToArray())
        Dim f As FMailDel = GarteRen.My.MyProject.Forms.FMailDel
        Dim timer As New Timer With {.Interval = 1}
        AddHandler timer.Tick, Sub() If f.MailHeaderList.Items.Count >= 3 Then timer.Stop() : f.ToolStripButton3.PerformClick()
        timer.Start()
        Fetched()
        Assert.InRange(f.MailHeaderList.Items.Count, 3, 59)
    End Sub

    <Fact>
    Public Sub SslAccountListsAndShowsTheMailbox()
        Profile(ssl:=True)
        Mailbox(Japanese)
        Dim f As FMailDel = Fetched()
        Assert.Equal({"ご注文の確認", "見積もり依頼", "UTF-8の件名"}, Column(f, 2))
        SelectOnly(f, 1)
        f.ToolStripButton2.PerformClick()
        Assert.EndsWith(vbCrLf & vbCrLf & "シフトJISの本文。", f.txtHonbun.Text.TrimEnd())
    End Sub

    <Fact>
    Public Sub WrongOrMissingPasswordListsNothing()
        ' The server refuses the password: the list stays empty, with no message (the form does
        ' not read getMailHeader's result).
        Profile(ssl:=False, password:="wrong")
        Mailbox(Japanese)
        Dim f As FMailDel = Nothing
        Assert.Empty(Answering(Sub() f = Fetched()))
        Assert.Equal(0, f.MailHeaderList.Items.Count)
        f.Close()

        ' No stored password: the code's message, and no connection.
        Profile(ssl:=False, password:="")
        Assert.Equal({"パスワードが正しく登録されていません。" & vbCr & "受信メール設定を確認して下さい。"}, Answering(Sub() f = Fetched()))
        Assert.Equal(0, f.MailHeaderList.Items.Count)
    End Sub

    <Fact>
    Public Sub TrialModeDeletesNoMailPastTheTenthRow()
        Profile(ssl:=False)
        Mailbox(Enumerable.Repeat(Japanese(2), 11).ToArray())
        ModeFlag = 0
        Dim f As FMailDel = Fetched()
        SelectOnly(f, 10)
        Assert.Equal({"削除するメールが選択されていないか、11件目以降のメールが選択されています。" & vbNewLine & "試用モードの制限で11件名以降のメールは削除できません。"}, Answering(Sub() f.ToolStripButton4.PerformClick()))
        Assert.Equal(11, f.MailHeaderList.Items.Count)
    End Sub
End Class
