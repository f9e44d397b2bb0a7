' Receive by POP3 into an Access database (a SQLite file through the OleDb stand-in),
' through the main window's handlers as the program joins them, against dovecot on loopback
' (user "receive", password "secret") and the SMTP sink on port 2525.
Public Class ReceiveTests
    ''' <summary>
    ''' Root of the test mailbox. The constructor empties its Maildir before each test, and Put
    ''' drops each new message file into Maildir/new.
    ''' </summary>
    Private Const Box As String = "/var/lib/garteren-mail/receive"
    ''' <summary>
    ''' Code page 50220 is ISO-2022-JP. It encodes the test bodies and the B-encoded words in the
    ''' From, Subject and To headers.
    ''' </summary>
    Private Shared ReadOnly Jis As Text.Encoding = Text.Encoding.GetEncoding(50220)
    Private Shared ReadOnly Sjis As Text.Encoding = Text.Encoding.GetEncoding(932)
    Private Shared ReadOnly Utf8 As Text.Encoding = New Text.UTF8Encoding(False)
    ''' <summary>
    ''' Latin-1 turns each byte 0–255 into the char of the same code and back. Encoded bytes can
    ''' ride inside ordinary strings this way, and Put's Raw.GetBytes writes them out as they were.
    ''' </summary>
    Private Shared ReadOnly Raw As Text.Encoding = Text.Encoding.GetEncoding(28591)     ' bytes as chars
    ''' <summary>
    ''' Shared across test instances and never reset. Rule and Put both step it, which keeps each
    ''' rule's SettingName "r" &amp; n and each mail file name distinct within one run.
    ''' </summary>
    Private Shared mailNo As Integer
    ''' <summary>
    ''' Profile folder from NewProfile. It holds the target database, the definition CSVs the tests
    ''' write, and the .nbs files that AutoReceivesOnceAndExits copies.
    ''' </summary>
    Private ReadOnly dir As String
    ''' <summary>
    ''' Database file that every rule from Rule stores into. Each test creates its own tables here
    ''' with Sql before receiving.
    ''' </summary>
    Private ReadOnly target As String

    ''' <summary>
    ''' Runs before each test, because xUnit builds a new instance per test. Every test therefore
    ''' starts with an empty mailbox, a fresh profile and scheduling switched off.
    ''' </summary>
    Public Sub New()
        ' The mailbox user of these tests, made here if the servers script has not made it.
        If Not File.ReadAllText("/etc/garteren/users").Contains("receive:") Then
            ' Passwd-style line for user "receive" with the plain password "secret" and Box as its
            ' home. It is appended only when the users file has no "receive:" entry yet.
            File.AppendAllText("/etc/garteren/users", "receive:{PLAIN}secret:8:8::" & Box & vbLf)
            For Each d As String In {"new", "cur", "tmp"}
                Directory.CreateDirectory(Path.Combine(Box, "Maildir", d))
            Next
            ' Opens the new mailbox tree to every user, so processes other than this test's can
            ' create and remove message files in it.
            Process.Start("chmod", "-R 777 " & Box).WaitForExit()
        End If
        ' Deletes files in new, cur and tmp but keeps the folders. Mail left by an earlier test
        ' cannot reach this test's receives.
        For Each f As String In Directory.GetFiles(Path.Combine(Box, "Maildir"), "*", SearchOption.AllDirectories)
            File.Delete(f)
        Next
        ' Main() is called first for its effect on the main window. The later lines take Timer1
        ' from the same window.
        Main()
        dir = NewProfile()
        target = Path.Combine(dir, "target.mdb")
        ' Mode 0 and a stopped Timer1 keep the scheduled receive from firing in the middle of a
        ' test. ScheduledReceiveAtIntervalAndDailyTime switches these on and puts mode 0 back in
        ' its Finally block.
        autoConnectMode = 0
        Main().Timer1.Enabled = False
    End Sub

    ' A ConnectRule row as FRegist saves it: a POP3 rule of mode 1 into table "orders" of the
    ' target file, changed by "Column=value" pairs.
    Private Function Rule(ParamArray pairs() As String) As Integer
        ' CryptFlag is set before Encrypt is called. CryptPasswd, read in the dictionary below, is
        ' expected to hold the encrypted password afterwards.
        CryptFlag = "Pass"
        Cryptogram.Encrypt("secret")
        ' Defaults for the rule: POP3 on loopback port 1110 as user "receive", enabled (Validity
        ' 1), mode 1 with separator code 1, into table "orders" of target. SettingName uses the
        ' current mailNo, so each rule gets a new name.
        Dim r As New Dictionary(Of String, Object) From {{"SettingName", "r" & mailNo}, {"ReceiveMethod", 0}, {"Pop3Server", "127.0.0.1"},
            {"Pop3Port", 1110}, {"Pop3Account", "receive"}, {"Pop3Password", CryptPasswd}, {"Validity", 1}, {"TableMode", 1},
            {"Separator", 1}, {"FileName", target}, {"TableName", "orders"}, {"SubjectMode", 0}, {"dbFileType", 0}}
        ' The key is the text before the first "=" and the value is everything after it.
        ' "ExcelFileName=/a=b.csv" sets ExcelFileName to "/a=b.csv", and "TableMode=" sets
        ' TableMode to an empty string. Overridden values are strings even where the default was
        ' an integer.
        For Each p As String In pairs
            r(p.Split("="c)(0)) = p.Substring(p.IndexOf("="c) + 1)
        Next
        ' Stepped after the row is built, so the next Rule or Put call sees a new number.
        mailNo += 1
        ' Column names come from the dictionary's keys and one "?" is written per key. The
        ' parameters come from Values in the same enumeration order, so each value lands in its
        ' own column. Overriding an existing key keeps its position, and new keys are appended.
        Sql(defNbitFile, "INSERT INTO ConnectRule (" & String.Join(",", r.Keys) & ") VALUES (" & String.Join(",", r.Keys.Select(Function(k) "?")) & ")", r.Values.ToArray())
        ' MAX(ID) is read right after the insert, so it returns the new rule's ID. Tests use that
        ' ID to change or disable the rule later.
        Return CInt(Sql(defNbitFile, "SELECT MAX(ID) FROM ConnectRule")(0)(0))
    End Function

    ' Puts a mail into the mailbox: From and Subject as ISO-2022-JP encoded words, the body in
    ' the charset and transfer encoding given ("7bit" ISO-2022-JP, "8bit" Shift_JIS or UTF-8,
    ' "base64", "quoted-printable"; charset "" names none and writes ISO-2022-JP), or a whole
    ' body part when contentType is multipart. Folded puts the values of From, Subject and To
    ' (then with a name, 受付) on the next line.
    Private Shared Sub Put(body As String, Optional charset As String = "ISO-2022-JP", Optional cte As String = "7bit",
                           Optional contentType As String = "text/plain", Optional dateText As String = Nothing, Optional folded As Boolean = False,
                           Optional qSubject As String = Nothing)
        ' Both "ISO-2022-JP" and "" map to ISO-2022-JP and "Shift_JIS" maps to Shift_JIS. Every
        ' other charset name, "UTF-8" included, falls through to UTF-8 without a BOM.
        Dim enc As Text.Encoding = If(charset = "ISO-2022-JP" Or charset = "", Jis, If(charset = "Shift_JIS", Sjis, Utf8))
        ' Test bodies are written with LF line ends. These become CRLF before encoding, so the
        ' message text uses CRLF line breaks.
        Dim bytes As Byte() = enc.GetBytes(body.Replace(vbLf, vbCrLf))
        Dim text As String
        If cte = "base64" Then
            ' InsertLineBreaks splits the base64 text into lines of 76 chars.
            text = Convert.ToBase64String(bytes, Base64FormattingOptions.InsertLineBreaks)
        ElseIf cte = "quoted-printable" Then
            ' Bytes 33–126 other than "=" (61), plus CR, LF and space, pass through as their own
            ' char. Every other byte becomes "=" and two upper-case hex digits: ":" stays ":", "="
            ' becomes "=3D" and byte 0xE6 becomes "=E6".
            text = String.Concat(bytes.Select(Function(b) If(b >= 33 AndAlso b <= 126 AndAlso b <> 61 OrElse b = 13 OrElse b = 10 OrElse b = 32, ChrW(b).ToString(), "=" & b.ToString("X2"))))
        Else
            ' For "7bit" and "8bit" the encoded bytes are kept as Raw chars, so the file gets the
            ' charset's bytes unchanged.
            text = Raw.GetString(bytes)
        End If
        ' qSubject: sender and subject as UTF-8 Q words, the subject given in its encoded form.
        Dim head As String = "From: " & If(qSubject Is Nothing, "=?ISO-2022-JP?B?" & Convert.ToBase64String(Jis.GetBytes("山田")), "=?utf-8?q?" & String.Concat(Utf8.GetBytes("山田").Select(Function(b) "=" & b.ToString("X2")))) & "?= <yamada@example.jp>" & vbCrLf &
            "To: receive@example.jp" & vbCrLf & "Subject: " & If(qSubject Is Nothing, "=?ISO-2022-JP?B?" & Convert.ToBase64String(Jis.GetBytes("注文です")), "=?utf-8?q?" & qSubject) & "?=" & vbCrLf &
            "Date: " & If(dateText, Now.ToString("ddd, dd MMM yyyy HH:mm:ss +0900", Globalization.CultureInfo.InvariantCulture)) & vbCrLf &
            "Message-ID: <" & Guid.NewGuid().ToString("N") & "@example.jp>" & vbCrLf & "MIME-Version: 1.0" & vbCrLf &
            If(contentType.StartsWith("multipart"), "Content-Type: " & contentType & vbCrLf & vbCrLf & body,
               "Content-Type: " & contentType & If(charset = "", "", "; charset=" & charset) & vbCrLf & "Content-Transfer-Encoding: " & cte & vbCrLf & vbCrLf & text)
        ' Each header's value moves to a continuation line that begins with a space. The To line
        ' also gains a B-encoded name before the address. Replace works on the whole head string,
        ' body included, so these labels must not appear in a body.
        If folded Then head = head.Replace("From: ", "From:" & vbCrLf & " ").Replace("Subject: ", "Subject:" & vbCrLf & " ").Replace("To: ", "To:" & vbCrLf & " =?ISO-2022-JP?B?" & Convert.ToBase64String(Jis.GetBytes("受付")) & "?= ")
        mailNo += 1
        ' Name made from the UTC tick count and the six-digit counter, with a ".rcv" suffix. The
        ' counter keeps two Puts in the same tick apart.
        Dim name As String = Path.Combine(Box, "Maildir", "new", DateTime.UtcNow.Ticks & "." & mailNo.ToString("D6") & ".rcv")
        ' Raw.GetBytes writes each char as one byte. Encoded bytes carried as Raw chars, including
        ' multipart bodies that callers pre-encode, reach the file as they were.
        File.WriteAllBytes(name, Raw.GetBytes(head))
    End Sub

    ''' <summary>
    ''' Returns each row as an object array. No ORDER BY is given, and the asserts compare rows in
    ''' the order they come back.
    ''' </summary>
    Private Function Rows(table As String, Optional columns As String = "*") As List(Of Object())
        Return Sql(target, "SELECT " & columns & " FROM " & table)
    End Function

    <Fact>
    Public Sub ModeOneStoresLabelledLinesForEachSeparatorCode()
        ' Each separator code gets its own rule update, mail and receive. All of them add to the
        ' same table.
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255), 電話 TEXT(255))")
        ' MailDelete is on because the final assert expects exactly one row per code. A mail still
        ' in the box would be stored again on the next loop's receive.
        Dim id As Integer = Rule("MailDelete=1")
        ' Code -> the line's form; 5, 15 and 21 put the label in brackets.
        Dim forms As New Dictionary(Of Integer, String) From {{1, "{0}:{1}"}, {2, "{0};{1}"}, {3, "{0}={1}"}, {4, "{0}-{1}"}, {5, "[{0}]{1}"},
            {11, "{0}：{1}"}, {12, "{0}；{1}"}, {13, "{0}＝{1}"}, {14, "{0}－{1}"}, {15, "［{0}］{1}"}, {21, "【{0}】{1}"}}
        For Each f In forms
            ' The separator of the same rule changes in place before each mail, so only one rule
            ' ever runs.
            Sql(defNbitFile, "UPDATE ConnectRule SET Separator=? WHERE ID=?", f.Key, id)
            ' For code 5 the body reads "[氏名]山田 5" then "[電話]03-5". For code 11 it reads "氏名：山田
            ' 11" then "電話：03-11".
            Put(String.Format(f.Value, "氏名", "山田 " & f.Key) & vbLf & String.Format(f.Value, "電話", "03-" & f.Key), "Shift_JIS", "8bit")
            Receive()
        Next
        ' Expects one row per code, in the dictionary's order, with 氏名 and 電話 joined by "|". The
        ' first row is "山田 1|03-1".
        Assert.Equal(forms.Keys.Select(Function(k) "山田 " & k & "|03-" & k), Rows("orders", "氏名, 電話").Select(Function(r) String.Join("|", r)))
    End Sub

    <Fact>
    Public Sub JapaneseMailInEachCharsetAndTransferEncoding()
        ' From and To are in brackets because both are SQL keywords. Subject, From and To are
        ' filled from the mail's headers by column name.
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255), Subject TEXT(255), [From] TEXT(255), [To] TEXT(255))")
        Rule("ContentTypeCheck=1")                                           ' no CharsetText: ISO-2022-JP where a mail names none
        Put("氏名:ジス 太郎")
        Put("氏名:シフトジス 太郎", "Shift_JIS", "8bit")
        Put("氏名:ユーティーエフ 太郎", "UTF-8", "8bit")
        Put("氏名:ベース64 太郎", "UTF-8", "base64")
        Put("氏名:キューピー 太郎", "UTF-8", "quoted-printable")
        Put("氏名:キューピー 次郎", "Shift_JIS", "quoted-printable")
        ' Alternative with the text part first, in ISO-2022-JP bytes, then an HTML part. The
        ' assert expects one row for it, taken from the text part.
        Put("--b1" & vbCrLf & "Content-Type: text/plain; charset=ISO-2022-JP" & vbCrLf & vbCrLf & Raw.GetString(Jis.GetBytes("氏名:マルチ 太郎")) & vbCrLf &
            "--b1" & vbCrLf & "Content-Type: text/html; charset=UTF-8" & vbCrLf & vbCrLf & "<p>x</p>" & vbCrLf & "--b1--" & vbCrLf, contentType:="multipart/alternative; boundary=""b1""")
        ' Both parts base64, alone and nested in multipart/mixed.
        Dim alt As String = "--b3" & vbCrLf & "Content-Type: text/plain; charset=UTF-8" & vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf & Convert.ToBase64String(Utf8.GetBytes("氏名:ベース64 次郎")) & vbCrLf &
            "--b3" & vbCrLf & "Content-Type: text/html; charset=UTF-8" & vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf & Convert.ToBase64String(Utf8.GetBytes("<p>x</p>")) & vbCrLf & "--b3--" & vbCrLf
        ' The same base64 alternative is sent alone here and nested in multipart/mixed on the next
        ' line. That is why "ベース64 次郎" is expected twice.
        Put(alt, contentType:="multipart/alternative; boundary=""b3""")
        Put("--b4" & vbCrLf & "Content-Type: multipart/alternative; boundary=""b3""" & vbCrLf & vbCrLf & alt & "--b4--" & vbCrLf, contentType:="multipart/mixed; boundary=""b4""")
        ' The label sits after two leading spaces and must still be recognised.
        Put("  氏名:字下げ 太郎")                                            ' an indented label
        Put("氏名:折り返し 太郎", folded:=True)
        ' No charset parameter is written. The body is ISO-2022-JP, which matches the rule's
        ' default for mails that name no charset.
        Put("氏名:既定 太郎", charset:="")
        ' In multipart/mixed, an alternative that puts HTML before the text.
        Put("--b4" & vbCrLf & "Content-Type: multipart/alternative; boundary=""b5""" & vbCrLf & vbCrLf & "--b5" & vbCrLf & "Content-Type: text/html; charset=UTF-8" & vbCrLf & vbCrLf & "<p>ご注文ありがとうございます。</p>" & vbCrLf &
            "--b5" & vbCrLf & "Content-Type: text/plain; charset=ISO-2022-JP" & vbCrLf & vbCrLf & Raw.GetString(Jis.GetBytes("氏名:エイチティーエムエル 太郎")) & vbCrLf & "--b5--" & vbCrLf & "--b4--" & vbCrLf, contentType:="multipart/mixed; boundary=""b4""")
        ' One receive takes all thirteen mails queued above.
        Receive()
        ' Expects one row per mail in the order the Puts ran. Every body variant must decode to
        ' the same label and value.
        Assert.Equal({"ジス 太郎", "シフトジス 太郎", "ユーティーエフ 太郎", "ベース64 太郎", "キューピー 太郎", "キューピー 次郎", "マルチ 太郎", "ベース64 次郎", "ベース64 次郎", "字下げ 太郎", "折り返し 太郎", "既定 太郎", "エイチティーエムエル 太郎"}, Rows("orders", "氏名").Select(Function(r) CStr(r(0))))
        ' Every row must decode Subject and From. The sender's name is stored directly before the
        ' address in angle brackets, with no space between.
        Assert.All(Rows("orders", "Subject, [From]"), Sub(r) Assert.Equal("注文です|山田<yamada@example.jp>", String.Join("|", r)))
        ' Row 10 is the folded mail, the only one whose To carries a name. The name is expected
        ' directly before the bare address.
        Assert.Equal("受付receive@example.jp", Rows("orders", "[To]")(10)(0))
        ' A UTF-8 Q subject on its own line, after a sender in a UTF-8 Q word; "_" is a space.
        Put("氏名:キュー 三郎", qSubject:="=E6=B3=A8=E6=96=87_=E3=81=A7=E3=81=99")
        Receive()
        ' The new mail's row comes last. The assert expects the "_" between the two encoded halves
        ' to come back as a space.
        Assert.Equal("注文 です", Rows("orders", "Subject").Last()(0))
    End Sub

    <Fact>
    Public Sub ModeTwoDefinitionFileWithAndWithoutTeigiOption()
        ' Two tables with the same columns. The rule without TeigiOption writes orders, and the
        ' one with it writes orders2.
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255), 電話 TEXT(255), Subject TEXT(255))")
        Sql(target, "CREATE TABLE orders2 (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255), 電話 TEXT(255), Subject TEXT(255))")
        ' Without TeigiOption the definition file names the header label too; with it, header
        ' lines go to the columns of their own names. A malformed file (an odd number of values)
        ' stops a receive before them and leaves the next file readable.
        File.WriteAllText(Path.Combine(dir, "odd.csv"), """お名前："",""氏名"",""電話番号：""" & vbCrLf, Utf8)
        ' The receive runs while the mailbox is still empty. The last event-log result must be the
        ' definition-file message.
        Dim odd As Integer = Rule("TableMode=2", "ExcelFileName=" & Path.Combine(dir, "odd.csv"))
        Receive()
        Assert.Equal("定義ファイルを確認してください。", Sql(eventLogFileName, "SELECT Result FROM eventLog").Last()(0))
        ' Validity 0 keeps the broken rule out of every later receive in this test.
        Sql(defNbitFile, "UPDATE ConnectRule SET Validity=0 WHERE ID=?", odd)
        ' Each line pairs a label in the mail with a column. "Subject:" maps the Subject header
        ' into the Subject column.
        File.WriteAllText(Path.Combine(dir, "def.csv"), """Subject:"",""Subject""" & vbCrLf & """お名前："",""氏名""" & vbCrLf & """電話番号："",""電話""" & vbCrLf, Utf8)
        ' def2 has no Subject line. With TeigiOption the header still reaches the Subject column
        ' by its own name.
        File.WriteAllText(Path.Combine(dir, "def2.csv"), """お名前："",""氏名""" & vbCrLf & """電話番号："",""電話""" & vbCrLf, Utf8)
        Rule("TableMode=2", "ExcelFileName=" & Path.Combine(dir, "def.csv"))
        Rule("TableMode=2", "TeigiOption=1", "TableName=orders2", "ExcelFileName=" & Path.Combine(dir, "def2.csv"))
        ' Neither rule deletes the mail, so both rules read the same mail, and each table must get
        ' exactly one row.
        Put("ご注文ありがとうございます。" & vbLf & "お名前：佐藤 花子" & vbLf & "電話番号：03-1111")
        Receive()
        Assert.Equal("佐藤 花子|03-1111|注文です", String.Join("|", Rows("orders", "氏名, 電話, Subject").Single()))
        Assert.Equal("佐藤 花子|03-1111|注文です", String.Join("|", Rows("orders2", "氏名, 電話, Subject").Single()))
    End Sub

    <Fact>
    Public Sub ModeThreeStoresHeadersByNameAndTheBody()
        ' The Message_ID column receives the Message-ID header, and Body is the MessageFld column
        ' for the decoded text.
        Sql(target, "CREATE TABLE msgs (ID INTEGER PRIMARY KEY AUTOINCREMENT, Subject TEXT(255), [From] TEXT(255), [To] TEXT(255), Message_ID TEXT(255), Body MEMO)")
        ' Mode 3 stores headers by column name and the body into the field named by MessageFld.
        Rule("TableMode=3", "TableName=msgs", "MessageFld=Body")
        Put("本文の一行目" & vbLf & "二行目", "UTF-8", "base64")
        Receive()
        Dim r = Rows("msgs", "Subject, [From], [To], Message_ID, Body").Single()
        ' The first three values are Subject, From and To. To is the bare address because this
        ' mail's To has no name.
        Assert.Equal("注文です|山田<yamada@example.jp>|receive@example.jp", String.Join("|", r.Take(3)))
        ' Put builds the Message-ID from a Guid in "N" form, 32 lower-case hex digits, which is
        ' what the pattern matches.
        Assert.Matches("<[0-9a-f]{32}@example.jp>", CStr(r(3)))
        ' CRs are dropped and the text is trimmed before comparing, so line-end style and any
        ' trailing newline in the stored body do not matter.
        Assert.Equal("本文の一行目" & vbLf & "二行目", CStr(r(4)).Replace(vbCr, "").Trim())
    End Sub

    <Fact>
    Public Sub ModeFourMarksTheReplyTableByEachCollateType()
        ' The three rows start with flag 0. Each collate type should set some of them to 1.
        Sql(target, "CREATE TABLE replies (ID INTEGER PRIMARY KEY AUTOINCREMENT, code TEXT(50), mail TEXT(255), flag SHORT)")
        Sql(target, "INSERT INTO replies (code, mail, flag) VALUES ('A1','yamada@example.jp',0), ('A2','x@example.jp',0), ('A3','y@example.jp',0)")
        ' MailDelete keeps each mail from being collated again by the next receive.
        Dim id As Integer = Rule("MailDelete=1", "TableMode=4", "TableName=replies", "CollateType=0", "CollateFld=code", "MarkFld=flag")
        Put("A2" & vbLf & "A3")                                           ' 0: each body line marks its row
        Receive()
        ' Rows A2 and A3 are marked and A1 is not.
        Assert.Equal({"0", "1", "1"}, Rows("replies", "flag").Select(Function(r) CStr(r(0))))
        Sql(target, "UPDATE replies SET flag=0")
        ' Only the collate type and field change between runs. Flags are cleared first, so each
        ' assert sees one run's marks only.
        Sql(defNbitFile, "UPDATE ConnectRule SET CollateType=2, CollateFld='mail' WHERE ID=?", id)
        Put("返信します")                                                   ' 2: the sender's address marks its row
        Receive()
        Assert.Equal({"1", "0", "0"}, Rows("replies", "flag").Select(Function(r) CStr(r(0))))
        ' MarkFld is now the code column itself. The mark written is text from the mail, not a
        ' flag.
        Sql(defNbitFile, "UPDATE ConnectRule SET CollateType=1, CollateFld='code', MarkFld='code' WHERE ID=?", id)
        Put("B2" & vbLf & "A2")                                           ' 1: line 2 found, set to line 1
        Receive()
        Assert.Equal({"A1", "B2", "A3"}, Rows("replies", "code").Select(Function(r) CStr(r(0))))
    End Sub

    ' Two blocks for sub table 1, each with its sub table 2 lines; the first columns of both sub
    ' tables hold data.
    <Fact>
    Public Sub SubTablesTakeOneRowPerBlockLinkedToTheirParent()
        ' 注文No is the main table's key. The expected sub table rows carry it in their own 注文No
        ' column.
        Sql(target, "CREATE TABLE orders (注文No INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255))")
        ' 品名 is UNIQUE, so a second "りんご" is refused. 明細No is the key that color rows point back
        ' to.
        Sql(target, "CREATE TABLE items (品名 TEXT(255) UNIQUE, 数量 TEXT(255), 備考 MEMO, 注文No LONG, 明細No INTEGER PRIMARY KEY AUTOINCREMENT)")
        Sql(target, "CREATE TABLE colors (色 TEXT(255), 明細No LONG, ID INTEGER PRIMARY KEY AUTOINCREMENT)")
        ' Sub table 1 labels use full-width colons. Sub table 2 uses a full-width equals sign, so
        ' its lines never match sub table 1's labels.
        File.WriteAllText(Path.Combine(dir, "sub1.csv"), """品名："",""品名""" & vbCrLf & """数量："",""数量""" & vbCrLf & """備考："",""備考""" & vbCrLf, Utf8)
        File.WriteAllText(Path.Combine(dir, "sub2.csv"), """色＝"",""色""" & vbCrLf, Utf8)
        ' A malformed file (an odd number of values) for the first, then the second sub table,
        ' stops a receive before them and leaves the next file readable.
        File.WriteAllText(Path.Combine(dir, "odd.csv"), """品名："",""品名"",""数量：""" & vbCrLf, Utf8)
        ' Both rules are created before the loop starts. The first receive runs both of them, and
        ' the second runs only the rule still enabled. The mailbox is empty during both, so the
        ' failure must come from the definition file alone.
        For Each odd As Integer In {Rule("subTableFlag=1", "subTableName=items", "subExcelFileName=" & Path.Combine(dir, "odd.csv"), "mainLinkName=注文No", "subLinkName=注文No"),
                                    Rule("subTableFlag=1", "subTableName=items", "subExcelFileName=" & Path.Combine(dir, "sub1.csv"), "mainLinkName=注文No", "subLinkName=注文No",
                                         "subTableFlag2=1", "subTableName2=colors", "subExcelFileName2=" & Path.Combine(dir, "odd.csv"), "subTable2LinkName=明細No", "subTable1LinkName=明細No")}
            Receive()
            Assert.Equal("定義ファイルを確認してください。", Sql(eventLogFileName, "SELECT Result FROM eventLog").Last()(0))
            Sql(defNbitFile, "UPDATE ConnectRule SET Validity=0 WHERE ID=?", odd)
        Next
        ' A valid rule with both sub tables: items links to orders by 注文No, and colors links to
        ' items by 明細No.
        Rule("subTableFlag=1", "subTableName=items", "subExcelFileName=" & Path.Combine(dir, "sub1.csv"), "mainLinkName=注文No", "subLinkName=注文No",
             "subTableFlag2=1", "subTableName2=colors", "subExcelFileName2=" & Path.Combine(dir, "sub2.csv"), "subTable2LinkName=明細No", "subTable1LinkName=明細No")
        ' 氏名 goes to the main row. Each "品名：" starts a new item block, and the "色＝" lines belong
        ' to the block above them: red and blue to りんご, orange to みかん.
        Put("氏名:佐藤" & vbLf & "品名：りんご" & vbLf & "数量：3" & vbLf & "備考：赤い" & vbLf & "色＝赤" & vbLf & "色＝青" & vbLf &
            "品名：みかん" & vbLf & "数量：5" & vbLf & "備考：甘い" & vbLf & "色＝橙")
        Receive()
        ' orders must hold one row. Its column 0, 注文No, is the parent key the items must carry.
        Dim main = Rows("orders").Single()
        Dim items = Rows("items", "品名, 数量, 備考, 注文No, 明細No")
        Assert.Equal({"りんご|3", "みかん|5"}, items.Select(Function(r) r(0) & "|" & r(1)))
        ' Every item row carries the parent's 注文No.
        Assert.All(items, Sub(r) Assert.Equal(CStr(main(0)), CStr(r(3))))
        ' 備考 of the first block may hold more text after "赤い" but must not run on into the second
        ' block's item.
        Assert.StartsWith("赤い", CStr(items(0)(2)))
        Assert.DoesNotContain("みかん", CStr(items(0)(2)))
        ' Colors reach 明細No through their own block. The first two point at the first item and the
        ' third at the second.
        Assert.Equal({"赤|" & items(0)(4), "青|" & items(0)(4), "橙|" & items(1)(4)}, Rows("colors", "色, 明細No").Select(Function(r) r(0) & "|" & r(1)))
        ' A block that sub table 1 refuses (品名 is unique) fails the mail, and the first mail, read
        ' again.
        Put("氏名:鈴木" & vbLf & "品名：りんご")
        Receive()
        Assert.Equal("2通エラー。", Sql(eventLogFileName, "SELECT Result FROM eventLog").Last()(0))
    End Sub

    <Fact>
    Public Sub AttachmentsAreSavedAndTheirPathsStored()
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255), Att1 TEXT(255), Att2 TEXT(255), Att3 TEXT(255))")
        ' FullName gives the absolute folder path. The asserts open the saved files through the
        ' paths stored in the columns.
        Dim folder As String = Directory.CreateDirectory(Path.Combine(dir, "att")).FullName
        Sql(target, "CREATE TABLE msgs (ID INTEGER PRIMARY KEY AUTOINCREMENT, Body MEMO)")
        ' The mode 1 rule stores the first, second and third attachment paths into Att1, Att2 and
        ' Att3.
        Rule("AttachFolder=" & folder, "AttachField1=Att1", "AttachField2=Att2", "AttachField3=Att3")
        ' The mode 3 rule runs second and deletes. Both rules read the same four mails, and the
        ' last result row is this rule's.
        Rule("AttachFolder=" & folder, "TableMode=3", "TableName=msgs", "MessageFld=Body", "MailDelete=1")
        ' Every byte is written as "=XX", which is valid quoted-printable even for bytes that
        ' could pass through as they are.
        Dim qp As String = String.Concat(Utf8.GetBytes("メモです").Select(Function(b) "=" & b.ToString("X2")))
        ' Attachment name as an ISO-2022-JP B word. Att3 is expected to end with the decoded name.
        Dim jname As String = "=?ISO-2022-JP?B?" & Convert.ToBase64String(Jis.GetBytes("写真.png")) & "?="
        ' The text part 8bit, then base64, quoted-printable, and base64 in Shift_JIS, under an
        ' outer 7bit header.
        ' The last mail's memo part has its disposition first, with no parameters.
        For Each text As String In {"UTF-8" & vbCrLf & vbCrLf & Raw.GetString(Utf8.GetBytes("氏名:添付 太郎")), "UTF-8" & vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf & Convert.ToBase64String(Utf8.GetBytes("氏名:添付 太郎")),
                                    "UTF-8" & vbCrLf & "Content-Transfer-Encoding: quoted-printable" & vbCrLf & vbCrLf & String.Concat(Utf8.GetBytes("氏名:添付 太郎").Select(Function(b) "=" & b.ToString("X2"))),
                                    "Shift_JIS" & vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf & Convert.ToBase64String(Sjis.GetBytes("氏名:添付 太郎"))}
            ' Only the Shift_JIS mail puts the disposition first with no filename. Its name comes
            ' from the Content-Type's name parameter instead.
            Dim memo As String = If(text.StartsWith("Shift_JIS"), "Content-Disposition: attachment" & vbCrLf & "Content-Type: text/plain; charset=UTF-8; name=""memo.txt""",
                                    "Content-Type: text/plain; charset=UTF-8" & vbCrLf & "Content-Disposition: attachment; filename=""memo.txt""")
            ' contentType also carries the outer transfer-encoding line, because in the multipart
            ' case Put writes contentType as given. Parts: text, memo.txt in quoted-printable
            ' UTF-8, list.csv as base64 Shift_JIS bytes, and three raw bytes as a PNG.
            Put("--b2" & vbCrLf & "Content-Type: text/plain; charset=" & text & vbCrLf &
                "--b2" & vbCrLf & memo & vbCrLf & "Content-Transfer-Encoding: quoted-printable" & vbCrLf & vbCrLf & qp & vbCrLf &
                "--b2" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf &
                "Content-Disposition: attachment; filename=""list.csv""" & vbCrLf & vbCrLf & Convert.ToBase64String(Sjis.GetBytes("品名,数量")) & vbCrLf &
                "--b2" & vbCrLf & "Content-Type: image/png; name=""" & jname & """" & vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf &
                "Content-Disposition: attachment; filename=""" & jname & """" & vbCrLf & vbCrLf & Convert.ToBase64String({1, 2, 3}) & vbCrLf & "--b2--" & vbCrLf,
                contentType:="multipart/mixed; boundary=""b2""" & vbCrLf & "Content-Transfer-Encoding: 7bit")
        Next
        ' One receive runs both rules over all four mails.
        Receive()
        Assert.Equal(4, Rows("orders").Count)
        ' The stored body is the text part alone. TrimEnd drops any trailing line end.
        Assert.All(Rows("msgs", "Body"), Sub(r) Assert.Equal("氏名:添付 太郎", CStr(r(0)).TrimEnd()))
        Assert.Equal("4通正常処理。4通削除。", Sql(eventLogFileName, "SELECT Result FROM eventLog").Last()(0))
        For Each r In Rows("orders", "氏名, Att1, Att2, Att3")
            Assert.Equal("添付 太郎", r(0))
            ' Stored paths end with "_" and the file name, so some prefix sits before the original
            ' name.
            Assert.EndsWith("_memo.txt", CStr(r(1)))
            Assert.EndsWith("_写真.png", CStr(r(3)))
            ' Text attachments are saved in Shift_JIS.
            Assert.Equal("メモです", Sjis.GetString(File.ReadAllBytes(CStr(r(1)))).Trim())
            ' list.csv was sent as Shift_JIS bytes, and reading it back as Shift_JIS must give the
            ' same text.
            Assert.Equal("品名,数量", Sjis.GetString(File.ReadAllBytes(CStr(r(2)))))
            ' Binary attachments must be saved byte for byte.
            Assert.Equal({1, 2, 3}, File.ReadAllBytes(CStr(r(3))).Select(Function(b) CInt(b)))
        Next
        ' Two text parts: the stored body begins with the first one's text, without the mail's
        ' header again.
        Put("--b2" & vbCrLf & "Content-Type: text/plain; charset=UTF-8" & vbCrLf & vbCrLf & Raw.GetString(Utf8.GetBytes("氏名:二部 太郎")) & vbCrLf &
            "--b2" & vbCrLf & "Content-Type: text/plain; charset=UTF-8" & vbCrLf & vbCrLf & "PS" & vbCrLf & "--b2--" & vbCrLf, contentType:="multipart/mixed; boundary=""b2""")
        ' The earlier mails were deleted, so only this mail is read. The last msgs row is its
        ' body.
        Receive()
        Assert.StartsWith("氏名:二部 太郎", CStr(Rows("msgs", "Body").Last()(0)))
    End Sub

    <Fact>
    Public Sub DeleteAfterReceiveEmptiesTheMailbox()
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255))")
        ' MailDelete is the only change from the default rule.
        Rule("MailDelete=1")
        Put("氏名:一")
        Put("氏名:二")
        Receive()
        Assert.Equal(2, Rows("orders").Count)
        ' Both new and cur are checked, since a read mail may be moved from new to cur before it
        ' is deleted.
        Assert.Empty(Directory.GetFiles(Path.Combine(Box, "Maildir", "new")).Concat(Directory.GetFiles(Path.Combine(Box, "Maildir", "cur"))))
        Assert.Equal("2通正常処理。2通削除。", Sql(eventLogFileName, "SELECT Result FROM eventLog").Last()(0))
        ' receiveLog is expected to hold one row per mail received.
        Assert.Equal(2, Sql(eventLogFileName, "SELECT * FROM receiveLog").Count)
    End Sub

    <Fact>
    Public Sub NewMailOnlyTakesNothingOld()
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255))")
        ' With NewMsgOnly the rule takes only mail not taken by an earlier run. No mail is
        ' deleted.
        Rule("NewMsgOnly=1")
        Put("氏名:一")
        Put("氏名:二")
        Receive()
        Put("氏名:三")
        ' Only "三" is new at this point.
        Receive()
        ' Nothing is new, so the last event-log result must be the no-unread-mail message and no
        ' row is added.
        Receive()
        Assert.Equal({"一", "二", "三"}, Rows("orders", "氏名").Select(Function(r) CStr(r(0))))
        Assert.Equal("メールボックスに未読メールがありません。", Sql(eventLogFileName, "SELECT Result FROM eventLog").Last()(0))
    End Sub

    ' SSL on port 995 (certificate for localhost), with delete: the bodies decoded once and the
    ' session ended once.
    <Fact>
    Public Sub SslOnPort995()
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255))")
        ' The server is named localhost so it matches the certificate's name. The port and POPSSL
        ' switch to the SSL connection.
        Rule("Pop3Server=localhost", "Pop3Port=995", "POPSSL=1", "MailDelete=1")
        Put("氏名:エスエスエル 一")
        Put("氏名:エスエスエル 二", "UTF-8", "base64")
        Put("氏名:エスエスエル 三", "UTF-8", "quoted-printable")
        Receive()
        Assert.Equal({"エスエスエル 一", "エスエスエル 二", "エスエスエル 三"}, Rows("orders", "氏名").Select(Function(r) CStr(r(0))))
        ' The result names three handled and three deleted mails, and receiveLog gets one row
        ' each.
        Assert.Equal("3通正常処理。3通削除。", Sql(eventLogFileName, "SELECT Result FROM eventLog").Last()(0))
        Assert.Equal(3, Sql(eventLogFileName, "SELECT * FROM receiveLog").Count)
    End Sub

    <Fact>
    Public Sub ApopLoginWhenTheRuleAsksForIt()
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255))")
        Rule("Apop=1")
        Put("氏名:エーポップ")
        ' Counts lines in the mail server's log that record an APOP login for user receive.
        Dim logins As Func(Of Integer) = Function() File.ReadAllLines("/var/log/garteren-dovecot.log").Count(Function(l) l.Contains("user=<receive>, method=APOP"))
        Dim before As Integer = logins()
        Receive()
        Assert.Equal("エーポップ", Rows("orders", "氏名").Single()(0))
        ' Exactly one more APOP login than before, so the receive used APOP.
        Assert.Equal(before + 1, logins())
    End Sub

    ' Two rules over one mail: the event log has a start row and a result row for each, the
    ' receive log a row for each, and the failing one logs the mail and sends the error mail.
    <Fact>
    Public Sub LogsForEachRuleAndErrorMailForAFailedMail()
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255))")
        Sql(target, "CREATE TABLE counts (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255), 数量 INTEGER)")
        ' A unique admin address, so the SMTP log search finds only this test's error mail.
        Dim admin As String = "admin-" & Guid.NewGuid().ToString("N") & "@example.jp"
        ' The first rule stores 氏名 into orders and should succeed.
        Rule()
        ' The second rule writes into counts, whose INTEGER 数量 column gets the text "たくさん". That
        ' mail fails and sends the error mail through the sink on port 2525.
        Rule("TableName=counts", "SendErrorMail=1", "FromAddress=calvibex@example.jp", "ToAddress=" & admin, "SMTPServer=127.0.0.1", "SMTPPort=2525")
        Put("氏名:ログ" & vbLf & "数量:たくさん")
        Receive()
        ' Rows in ID order: each rule logs its start row and then its result row, with rtnOK and
        ' rtnNG counting its good and failed mails.
        Assert.Equal({"受信処理を開始しました。|0|0", "1通正常処理。|1|0", "受信処理を開始しました。|0|0", "1通エラー。|0|1"},
                     Sql(eventLogFileName, "SELECT Result, rtnOK, rtnNG FROM eventLog ORDER BY ID").Select(Function(r) String.Join("|", r)))
        Assert.Equal({"注文です", "注文です"}, Sql(eventLogFileName, "SELECT HeaderSubject FROM receiveLog").Select(Function(r) CStr(r(0))))
        ' Only the failing rule writes errorLog, with code -103 and the mail's subject.
        Assert.Equal("-103|注文です", String.Join("|", Sql(eventLogFileName, "SELECT ErrorCode, subject FROM errorLog").Single()))
        ' The error mail can reach the SMTP log after Receive returns. The loop polls up to 50 ×
        ' 100 ms, about 5 seconds.
        For i As Integer = 1 To 50
            If File.ReadAllText("/var/log/garteren-smtp.log").Contains(admin) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Dim sent As String = File.ReadAllText("/var/log/garteren-smtp.log")
        Assert.Contains("To: " & admin, sent)
        ' The subject is searched only after the admin's To line, so it must belong to that mail.
        Assert.Contains("Subject: Error notification by CalvibexPRO", sent.Substring(sent.IndexOf("To: " & admin)))
    End Sub

    ' A rule saved with no TableMode stores nothing, and the next rule still runs.
    <Fact>
    Public Sub RuleWithoutTableModeLeavesTheNextRuleRunning()
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255))")
        ' "TableMode=" saves an empty string in TableMode.
        Rule("TableMode=")
        Rule()
        Put("氏名:空")
        ' The assert expects nothing collected by Answering during this receive.
        Assert.Empty(Answering(Sub() Receive()))
        ' The last event-log row is the second rule's result, so the run did not stop at the empty
        ' rule.
        Assert.Equal("1通正常処理。", Sql(eventLogFileName, "SELECT Result FROM eventLog ORDER BY ID").Last()(0))
        Assert.Equal("空", Rows("orders", "氏名").Single()(0))
    End Sub

    ' The result list: one row per mail; the ID and Size columns sort as numbers, the others as text.
    <Fact>
    Public Sub ResultListSortsByEachColumn()
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255))")
        Rule()
        ' Bodies of n·n·10 "x"s give sizes that grow with n and cross digit counts. A text sort of
        ' Size and ID would differ from a number sort.
        For n As Integer = 1 To 11
            Put("氏名:" & n & vbLf & New String("x"c, n * n * 10))
        Next
        Receive()
        Dim list As ListView = Main().ReceiveMailList
        ' Reading Handle creates the list's window handle, so sorting behaves as it does when the
        ' window is shown.
        Assert.NotEqual(IntPtr.Zero, list.Handle)                             ' as when the window is shown
        ' The private click handler is fetched by reflection and called directly.
        Dim click = GetType(F_Calvibex).GetMethod("ReceiveMailList_ColumnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' Eight columns, 0 to 7. Each is clicked twice, and the first click on a column is
        ' expected to sort descending, the second ascending.
        For column As Integer = 0 To 7
            For Each order As SortOrder In {SortOrder.Descending, SortOrder.Ascending}
                click.Invoke(Main(), {list, New ColumnClickEventArgs(column)})
                Assert.Equal(order, list.Sorting)
                Dim texts = list.Items.Cast(Of ListViewItem)().Select(Function(it) it.SubItems(column).Text).ToList()
                ' Columns 0 and 6 (ID and Size) are compared as integers and the rest as
                ' current-culture text. The list's order must equal that sorted order.
                Dim sorted = If(column = 0 OrElse column = 6, texts.OrderBy(Function(t) CInt(t)).ToList(), texts.OrderBy(Function(t) t, StringComparer.CurrentCulture).ToList())
                If order = SortOrder.Descending Then sorted.Reverse()
                Assert.Equal(sorted, texts)
            Next
        Next
        Assert.Equal(11, list.Items.Count)
        ' Clears the sorter and sort order so later tests that use the same window see the list
        ' unsorted.
        list.ListViewItemSorter = Nothing
        list.Sorting = SortOrder.None
    End Sub

    ' GarteRen.exe --auto as a user starts it: one receive of the enabled rules, then the end.
    <Fact>
    Public Sub AutoReceivesOnceAndExits()
        ' A fresh HOME for the child process, so it reads only the data and settings written
        ' below.
        Dim home As String = Path.Combine(Path.GetTempPath(), "garteren-auto-" & Guid.NewGuid().ToString("N"))
        Dim data As String = Directory.CreateDirectory(Path.Combine(home, ".local/share/Pelvolor/GarteRen")).FullName
        ' Settings the child reads from the registry folder under HOME. Licensing is written as 1.
        Dim reg As String = Directory.CreateDirectory(Path.Combine(home, ".mono/registry/CurrentUser/software/pelvolor/garteren/setting")).FullName
        File.WriteAllText(Path.Combine(reg, "values.xml"), "<values><value name=""Licensing"" type=""int"">1</value></values>")
        ' The child uses copies of the profile's rule, log and registration files, placed where it
        ' looks under HOME.
        For Each name As String In {"bppRule.nbs", "bppLog.nbs", "bpReg.nbs"}
            File.Copy(Path.Combine(dir, name), Path.Combine(data, name))
        Next
        ' defNbitFile points at the copied rule file, so Rule below writes into the file the child
        ' reads. target still points at the profile folder.
        defNbitFile = Path.Combine(data, "bppRule.nbs")
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255))")
        Rule()
        Put("氏名:自動")
        ' Started from the test's base directory with "--auto" and an extra argument, which must
        ' not stop the automatic run.
        Dim info As New ProcessStartInfo("mono", "GarteRen.exe --auto extra") With {.UseShellExecute = False, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        info.EnvironmentVariables("HOME") = home
        Dim program As Process = Process.Start(info)
        ' Waits up to 60 seconds. A process still running is killed before the assert fails.
        Dim ended As Boolean = program.WaitForExit(60000)
        If Not ended Then program.Kill()
        Assert.True(ended)
        Assert.Equal("自動", Rows("orders", "氏名").Single()(0))
        ' The result is read from the copied log file, where the child wrote it.
        Assert.Equal("1通正常処理。", Sql(Path.Combine(data, "bppLog.nbs"), "SELECT Result FROM eventLog").Last()(0))
        Directory.Delete(home, True)
    End Sub

    ' 接続設定 saves the interval and the daily time; Timer1 starts the receive when the time
    ' comes and sets the next time, also after a run that failed.
    <Fact>
    Public Sub ScheduledReceiveAtIntervalAndDailyTime()
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255))")
        Dim id As Integer = Rule()
        ' Counts result rows only, leaving out the start message. It rises once per finished run.
        Dim results As Func(Of Integer) = Function() Sql(eventLogFileName, "SELECT COUNT(*) FROM eventLog WHERE Result<>'受信処理を開始しました。'").Single()(0)
        ' Starts Timer1 at 10 ms and pumps window messages with DoEvents, so timer ticks can run
        ' on this thread. It stops once a new result row appears, or after 300 × 10 ms.
        Dim tick As Action = Sub()
                                 Main().Timer1.Interval = 10
                                 Main().Timer1.Enabled = True
                                 Dim n As Integer = results()
                                 For i As Integer = 1 To 300
                                     Application.DoEvents()
                                     If results() > n Then Exit For
                                     Threading.Thread.Sleep(10)
                                 Next
                             End Sub
        Try
            Dim conn As New FConn
            conn.Show()
            ' Option4 selects the interval schedule.
            conn.Option4.Checked = True
            ' Digits followed by letters are refused by OK too.
            conn.intervalVal.Text = "12abc"
            Assert.Equal({"半角数字で入力してください。", "3分以上の間隔を指定してください。"}, Answering(Sub()
                                                                                         ' Moving focus out of intervalVal and onto
                                                                                         ' Close_Button makes its Leave check run before the
                                                                                         ' click.
                                                                                         conn.intervalVal.Focus()
                                                                                         conn.Close_Button.Focus()
                                                                                         conn.Close_Button.PerformClick()
                                                                                     End Sub))
            conn.intervalVal.Text = "5"
            conn.intervalVal.Focus()
            conn.Close_Button.Focus()                                      ' Leave accepts the interval
            conn.Close_Button.PerformClick()
            ' Reloads the saved schedule into autoConnectMode, autoConnectInterval and
            ' nextExecTime.
            ClassRegistry.getConnectValue()
            Assert.Equal(1, autoConnectMode)
            Assert.Equal(5, autoConnectInterval)
            ' A 5-minute interval puts the next run between 4.9 and 5 minutes from now.
            Assert.InRange(nextExecTime, Now.AddMinutes(4.9), Now.AddMinutes(5))
            Put("氏名:間隔")
            ' A time in the past makes the next tick start a receive.
            nextExecTime = Now.AddSeconds(-1)
            tick()
            Assert.Equal(1, results())
            Assert.Equal("間隔", Rows("orders", "氏名").Single()(0))
            ' After the run, the next time is again about 5 minutes ahead.
            Assert.InRange(nextExecTime, Now.AddMinutes(4.5), Now.AddMinutes(5))
            ' With no rule to run, the next time counts from this run too.
            Sql(defNbitFile, "UPDATE ConnectRule SET Validity=0 WHERE ID=?", id)
            nextExecTime = Now.AddSeconds(-1)
            tick()
            Assert.InRange(nextExecTime, Now.AddMinutes(4.5), Now.AddMinutes(5))
            Sql(defNbitFile, "UPDATE ConnectRule SET Validity=1 WHERE ID=?", id)

            ' Thirty minutes ago, cut to whole minutes. At 14:05:30 this gives 13:35.
            Dim daily As Date = Now.AddMinutes(-30)
            daily = daily.Date.AddHours(daily.Hour).AddMinutes(daily.Minute)
            Dim nextDaily As Date = Date.Today.Add(daily.TimeOfDay)               ' the first such time after now
            ' Today at that time is normally past, so it moves to tomorrow: at 14:05:30, tomorrow
            ' 13:35. At 00:10 the time is 23:40, which is still ahead today and is kept.
            If nextDaily <= Now Then nextDaily = nextDaily.AddDays(1)
            conn = New FConn
            conn.Show()
            conn.Option5.Checked = True
            conn.setHour.Text = daily.Hour.ToString()
            conn.setMin.Text = daily.Minute.ToString()
            ' Close_Button saves the daily hour and minute.
            conn.Close_Button.PerformClick()
            ClassRegistry.getConnectValue()
            Assert.Equal(2, autoConnectMode)
            ' The saved daily time must be the next such time after now.
            Assert.Equal(nextDaily, autoConnectTime)
            ' A failed run (no server on the port) and a good one: each sets the next day's time.
            For Each port As Integer In {1111, 1110}
                Sql(defNbitFile, "UPDATE ConnectRule SET Pop3Port=? WHERE ID=?", port, id)
                ' Setting both times a day back makes the run due on the next tick.
                autoConnectTime = daily.AddDays(-1)
                nextExecTime = autoConnectTime
                Dim before As Integer = results()
                tick()
                Assert.Equal(before + 1, results())
                Assert.Equal(nextDaily, nextExecTime)
            Next
        Finally
            ' Stops the timer and saves mode 0, so the schedule set above cannot fire in later
            ' tests.
            Main().Timer1.Enabled = False
            ClassRegistry.setConnectValue(0, 0, Now.ToString("yyyy/MM/dd HH:mm:ss"))
            autoConnectMode = 0
        End Try
    End Sub

    ' 日時指定受信: one rule, the mails inside the date range; 全てのメール takes them again
    ' though the rule takes new mail only.
    <Fact>
    Public Sub PeriodReceiveTakesMailsInsideTheRange()
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255))")
        ' Only the "期間" rule is chosen below, and it takes new mail only. Rule "他" is never run.
        Rule("SettingName=期間", "NewMsgOnly=1")
        Rule("SettingName=他")
        Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        ' Date headers 72 and 12 hours ago, 1 hour ago, and 24 hours ahead. The range from one day
        ' ago to now holds only -12 and -1.
        For Each d As Integer In {-72, -12, -1, 24}
            Put("氏名:" & d, dateText:=Now.AddHours(d).ToString("ddd, dd MMM yyyy HH:mm:ss +0900", inv))
        Next
        Dim period As New FPeriod
        period.Show()
        ' The first pass takes the two mails as new. The second, with 全てのメール checked, must take
        ' them again despite NewMsgOnly.
        For Each all As Boolean In {False, True}
            period.TargetRule.Text = "期間"
            period.DT1.Value = Now.AddDays(-1)
            period.DT2.Value = Now
            period.AllMsgReceive.Checked = all
            ' Each Start click must show exactly the start message.
            Assert.Equal("受信処理を開始します。", Answering(Sub() period.Start_Button.PerformClick()).Single())
        Next
        period.Close()
        ' Expects four rows: the two in-range mails once per pass, in header order.
        Assert.Equal({"-12", "-1", "-12", "-1"}, Rows("orders", "氏名").Select(Function(r) CStr(r(0))))
    End Sub

    ' 処理中止 during a receive: the run stops, and with new mail only the next run takes the rest.
    <Fact>
    Public Sub CancelStopsARunningReceive()
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, 氏名 TEXT(255))")
        Rule("NewMsgOnly=1")
        ' Fifty mails, so the receive is still running when the cancel fires.
        For n As Integer = 1 To 50
            Put("氏名:" & n)
        Next
        ' A window timer that checks the result list every 20 ms. Its ticks can only fire if
        ' Receive pumps window messages.
        Dim cancel As New Timer With {.Interval = 20}
        AddHandler cancel.Tick, Sub()
                                    ' After at least three mails are listed, the timer stops
                                    ' itself and calls the cancel handler once.
                                    If Main().ReceiveMailList.Items.Count >= 3 Then
                                        cancel.Stop()
                                        Main().mnuCancel_Click(Main().mnuCancel, EventArgs.Empty)
                                    End If
                                End Sub
        cancel.Start()
        ' The text Receive returns must contain the cancelled message.
        Assert.Contains("受信処理を中止しました。", Receive())
        Dim first As Integer = Rows("orders").Count
        ' At least the three listed mails were stored, but not all fifty.
        Assert.InRange(first, 3, 49)
        Receive()
        ' With NewMsgOnly the second run takes exactly the rest. Every number 1 to 50 appears once
        ' and in order.
        Assert.Equal(Enumerable.Range(1, 50).Select(Function(n) n.ToString()), Rows("orders", "氏名").Select(Function(r) CStr(r(0))))
    End Sub
End Class
