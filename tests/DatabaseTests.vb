' Receive from a folder of .eml files (ReceiveMethod 1, ConvertMail), and into the other
' database kinds FRegist offers: MySQL (DSN garteren_mysql, MariaDB) and PostgreSQL (DSN
' garteren_pg) through ODBC, Excel, SQL Server and Oracle through the OleDb stand-in's files.
' Each receive goes through the main window's handler as the program joins it.
Public Class DatabaseTests
    Private Const MyDsn As String = "DSN=garteren_mysql;UID=garteren;PWD=secret;"
    Private Const PgDsn As String = "DSN=garteren_pg;UID=garteren;PWD=secret;"
    Private ReadOnly dir As String
    Private ReadOnly box As String
    Private ReadOnly target As String
    Private mailNo As Integer

    Public Sub New()
        Main()
        dir = NewProfile()
        box = Path.Combine(dir, "mails")
        Directory.CreateDirectory(box)
        target = Path.Combine(dir, "target.mdb")
        Environment.SetEnvironmentVariable("GARTEREN_SERVERDB", dir)
        autoConnectMode = 0
        Main().Timer1.Enabled = False
    End Sub

    ' A ConnectRule row as FRegist saves it: a folder rule of mode 1 into table "orders" of the
    ' Access target, changed by "Column=value" pairs.
    Private Function Rule(ParamArray pairs() As String) As String
        CryptFlag = "Pass"
        Cryptogram.Encrypt("secret")
        Dim r As New Dictionary(Of String, Object) From {{"SettingName", "r" & mailNo}, {"ReceiveMethod", 1}, {"ConvertFolder", box}, {"Pop3Server", ""}, {"Pop3Account", ""},
            {"Validity", 1}, {"TableMode", 1}, {"Separator", 1}, {"FileName", target}, {"TableName", "orders"}, {"SubjectMode", 2},
            {"dbFileType", 0}, {"dbUserID", "garteren"}, {"dbPassword", CryptPasswd}}
        For Each p As String In pairs
            r(p.Split("="c)(0)) = p.Substring(p.IndexOf("="c) + 1)
        Next
        mailNo += 1
        Sql(defNbitFile, "INSERT INTO ConnectRule (" & String.Join(",", r.Keys) & ") VALUES (" & String.Join(",", r.Keys.Select(Function(k) "?")) & ")", r.Values.ToArray())
        Return CStr(r("SettingName"))
    End Function

    ' A .eml file (UTF-8 or the charset given, 8bit) in the rule's folder; its body lines joined with CRLF.
    Private Function Eml(body As String, Optional from As String = "Taro <taro@example.jp>", Optional folder As String = Nothing, Optional charset As String = "utf-8") As String
        mailNo += 1
        Dim name As String = Path.Combine(If(folder, box), "m" & mailNo & ".eml")
        File.WriteAllText(name, "From: " & from & vbCrLf & "To: shop@example.jp" & vbCrLf & "Subject: mail " & mailNo & vbCrLf &
            "Date: Mon, 01 Jun 2026 10:00:00 +0900" & vbCrLf & "Message-ID: <m" & mailNo & "." & Guid.NewGuid().ToString("N") & "@example.jp>" & vbCrLf &
            "Content-Type: text/plain; charset=" & charset & vbCrLf & "Content-Transfer-Encoding: 8bit" & vbCrLf & vbCrLf &
            body.Replace(vbLf, vbCrLf) & vbCrLf, If(charset = "utf-8", New Text.UTF8Encoding(False), Text.Encoding.GetEncoding(charset)))
        Return name
    End Function

    Private Function Results() As IEnumerable(Of String)
        Return Sql(eventLogFileName, "SELECT Result FROM eventLog WHERE Result <> '受信処理を開始しました。' ORDER BY ID").Select(Function(r) CStr(r(0)))
    End Function

    ' New mail only: a second run over the same files takes none (Message-ID); delete: the
    ' processed .eml files go, other files stay; each mail has its receive log row. One file is
    ' Shift_JIS. A file with no blank line is skipped and stays.
    <Fact>
    Public Sub FolderOfEmlFilesNewOnlyThenDeleted()
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, name TEXT(50), qty LONG)")
        Dim ruleName As String = Rule("NewMsgOnly=1")
        Dim a As String = Eml("name:山田" & vbLf & "qty:3")
        Dim b As String = Eml("name:鈴木" & vbLf & "qty:5", charset:="shift_jis")
        File.WriteAllText(Path.Combine(box, "note.txt"), "not a mail")
        File.WriteAllText(Path.Combine(box, "head.eml"), "From: x@example.jp" & vbCrLf & "Subject: no body" & vbCrLf)
        Receive()
        Receive()
        Assert.Equal({"山田|3", "鈴木|5"}, Sql(target, "SELECT name, qty FROM orders").Select(Function(r) r(0) & "|" & r(1)).OrderBy(Function(x) x, StringComparer.Ordinal))
        Assert.Equal(2, Sql(eventLogFileName, "SELECT MessageID FROM receiveLog WHERE MessageID LIKE 'm%'").Count)
        Sql(defNbitFile, "UPDATE ConnectRule SET NewMsgOnly = 0, MailDelete = 1 WHERE SettingName = ?", ruleName)
        Receive()
        Assert.Equal({"2通正常処理。", "選択したフォルダにメールがありません。", "2通正常処理。"}, Results())
        Assert.Equal({"head.eml", "note.txt"}, Directory.GetFiles(box).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n))
    End Sub

    ' A missing folder stops the run with its message; a folder whose only mail fails says so.
    <Fact>
    Public Sub FolderMissingOrEveryMailFailed()
        Sql(target, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, name TEXT(50))")
        Dim ruleName As String = Rule("ConvertFolder=" & Path.Combine(dir, "none"))
        Receive()
        Assert.Equal("処理を中止しました。イベントログを確認してください。", Main().lblState.Text)
        Sql(defNbitFile, "UPDATE ConnectRule SET ConvertFolder = ? WHERE SettingName = ?", box, ruleName)
        Eml("nothing:matches")
        Receive()
        Assert.Equal("1通エラー。", Results().Last())
    End Sub

    ' MySQL (type 40), mode 2 with both sub tables: text columns (which MariaDB reports as ODBC
    ' VarChar and Text) land with the numbers, the sub rows linked by the auto-increment numbers
    ' (the link column named alike in both tables); the last value keeps its last character.
    <Fact>
    Public Sub MySqlDefinitionFileWithSubTables()
        Odbc(MyDsn, "DROP TABLE IF EXISTS t5_orders, t5_items, t5_opts;" &
             "CREATE TABLE t5_orders (orderno INT AUTO_INCREMENT PRIMARY KEY, name VARCHAR(50), note TEXT, qty INT);" &
             "CREATE TABLE t5_items (itemno INT AUTO_INCREMENT PRIMARY KEY, orderno INT, item VARCHAR(50), price INT);" &
             "CREATE TABLE t5_opts (ID INT AUTO_INCREMENT PRIMARY KEY, itemno INT, opt VARCHAR(50))")
        File.WriteAllText(Path.Combine(dir, "main.def"), """お名前："",""name""" & vbCrLf & """数量："",""qty""" & vbCrLf & """備考："",""note""" & vbCrLf)
        File.WriteAllText(Path.Combine(dir, "sub1.def"), """品名："",""item""" & vbCrLf & """価格："",""price""" & vbCrLf)
        File.WriteAllText(Path.Combine(dir, "sub2.def"), """色："",""opt""" & vbCrLf)
        Rule("dbFileType=40", "ServerName=garteren_mysql", "TableName=t5_orders", "TableMode=2", "ExcelFileName=" & Path.Combine(dir, "main.def"),
             "subTableFlag=1", "subTableName=t5_items", "subExcelFileName=" & Path.Combine(dir, "sub1.def"), "subLinkName=orderno", "mainLinkName=orderno",
             "subTableFlag2=1", "subTableName2=t5_opts", "subExcelFileName2=" & Path.Combine(dir, "sub2.def"), "subTable2LinkName=itemno", "subTable1LinkName=itemno")
        Eml("お名前：山田" & vbLf & "数量：3" & vbLf & "備考：至急" & vbLf & "お願いします" & vbLf &
            "品名：りんご" & vbLf & "価格：100" & vbLf & "色：赤" & vbLf & "品名：みかん" & vbLf & "価格：50" & vbLf & "色：橙色" & vbLf)
        Receive()
        Dim main = Odbc(MyDsn, "SELECT orderno, name, qty, note FROM t5_orders").Single()
        Assert.Equal("山田|3", main(1) & "|" & main(2))
        Assert.StartsWith("至急" & vbLf & "お願いします", CStr(main(3)))
        Dim items = Odbc(MyDsn, "SELECT itemno, orderno, item, price FROM t5_items ORDER BY itemno")
        Assert.Equal({main(0) & "|りんご|100", main(0) & "|みかん|50"}, items.Select(Function(r) r(1) & "|" & r(2) & "|" & r(3)))
        Assert.Equal({items(0)(0) & "|赤", items(1)(0) & "|橙色"}, Odbc(MyDsn, "SELECT itemno, opt FROM t5_opts ORDER BY ID").Select(Function(r) r(0) & "|" & r(1)))
    End Sub

    ' The auto-increment lookups: FRegist's OK warns for a MySQL table without one (and saves);
    ' mysqlGetAiField names the column.
    <Fact>
    Public Sub MySqlAutoIncrementLookups()
        Odbc(MyDsn, "DROP TABLE IF EXISTS t5_noai, t5_ai;CREATE TABLE t5_noai (ID INT PRIMARY KEY, name VARCHAR(50));" &
             "CREATE TABLE t5_ai (No INT AUTO_INCREMENT PRIMARY KEY, name VARCHAR(50))")
        intFRegistOpenMode = 0
        TargetSetting = ""
        Dim f As New FRegist()
        f.Show()
        f.SettingName.Text = "mysql"
        f.Method2.Checked = True
        f.FileFolder.Text = box
        f.RcvMode1.Checked = True
        f.MarkList.SelectedIndex = 0
        f.Option5.Checked = True
        f.DatabaseType.Text = "MySQL(ODBCデータソース)"
        f.defServerName.Text = "garteren_mysql"
        f.dbUserID.Text = "garteren"
        f.dbPasswd.Text = "secret"
        f.defTableName.Text = "t5_noai"
        Dim shown = Answering(Sub() f.Ok_Button.PerformClick())
        Assert.Contains("メインテーブルにオートインクリメント型のフィールドがありません。" & vbNewLine & "正しく更新できない場合がありますがよろしいですか？", shown)
        Assert.Equal("t5_noai|40", String.Join("|", Sql(defNbitFile, "SELECT TableName, dbFileType FROM ConnectRule WHERE SettingName = 'mysql'").Single()))
        dbFileTypeFlag = 40
        ServerName = "garteren_mysql"
        dbUserID = "garteren"
        dbPassword = "secret"
        Assert.Equal("No", mysqlGetAiField("t5_ai"))
        Assert.Equal("", mysqlGetAiField("t5_noai"))
    End Sub

    ' PostgreSQL (type 50) is offered for the reply mode: each body line marks its row, then the
    ' From address does.
    <Fact>
    Public Sub PostgreSqlReplyMode()
        Odbc(PgDsn, "DROP TABLE IF EXISTS t5_reply;CREATE TABLE t5_reply (id SERIAL PRIMARY KEY, email VARCHAR(100), mark INT);" &
             "INSERT INTO t5_reply (email, mark) VALUES ('a@example.jp', 0), ('b@example.jp', 0), ('taro@example.jp', 0)")
        Dim ruleName As String = Rule("dbFileType=50", "ServerName=garteren_pg", "TableName=t5_reply", "TableMode=4", "CollateType=0", "CollateFld=email", "MarkFld=mark")
        Eml("a@example.jp" & vbLf & "b@example.jp")
        Receive()
        Assert.Equal({"a@example.jp|1", "b@example.jp|1", "taro@example.jp|0"}, Odbc(PgDsn, "SELECT email, mark FROM t5_reply ORDER BY id").Select(Function(r) r(0) & "|" & r(1)))
        Sql(defNbitFile, "UPDATE ConnectRule SET CollateType = 2 WHERE SettingName = ?", ruleName)
        Receive()
        Assert.Equal(1, Odbc(PgDsn, "SELECT mark FROM t5_reply WHERE email = 'taro@example.jp'").Single()(0))
    End Sub

    ' Excel 2003 (10) in mode 1 and Excel 2007 (11) in the reply mode, two mails in one run: each
    ' mail addresses the sheet as [name$].
    <Fact>
    Public Sub ExcelSheetsByLabelsAndReplyMode()
        Dim xls As String = Path.Combine(dir, "book.xls"), xlsx As String = Path.Combine(dir, "book.xlsx")
        Sql(xls, "CREATE TABLE [orders$] (name TEXT, qty DOUBLE)")
        Sql(xlsx, "CREATE TABLE [reply$] (email TEXT, mark DOUBLE)")
        Sql(xlsx, "INSERT INTO [reply$] VALUES ('a@example.jp', 0), ('b@example.jp', 0), ('c@example.jp', 0)")
        Dim replies As String = Path.Combine(dir, "replies")
        Directory.CreateDirectory(replies)
        Rule("dbFileType=10", "FileName=" & xls)
        Rule("dbFileType=11", "FileName=" & xlsx, "ConvertFolder=" & replies, "TableName=reply", "TableMode=4", "CollateType=0", "CollateFld=email", "MarkFld=mark")
        Eml("name:山田" & vbLf & "qty:3")
        Eml("a@example.jp", folder:=replies)
        Eml("c@example.jp", folder:=replies)
        Receive()
        Assert.Equal("山田|3", String.Join("|", Sql(xls, "SELECT name, qty FROM [orders$]").Single()))
        Assert.Equal({"a@example.jp|1", "b@example.jp|0", "c@example.jp|1"}, Sql(xlsx, "SELECT email, mark FROM [reply$]").Select(Function(r) r(0) & "|" & r(1)))
    End Sub

    ' SQL Server, Windows (20) and SQL Server (21) login, through the stand-in's file
    ' <server>_<database>.db: mode 1 and the header mode.
    <Fact>
    Public Sub SqlServerLabelsAndHeaders()
        Dim db As String = Path.Combine(dir, "sqlsrv_garteren.db")
        Sql(db, "CREATE TABLE orders (ID INTEGER PRIMARY KEY AUTOINCREMENT, name TEXT(50), qty LONG)")
        Sql(db, "CREATE TABLE mails (ID INTEGER PRIMARY KEY AUTOINCREMENT, _from TEXT(255), _subject TEXT(255), body MEMO)")
        Rule("dbFileType=20", "ServerName=sqlsrv", "DatabaseName=garteren")
        Rule("dbFileType=21", "ServerName=sqlsrv", "DatabaseName=garteren", "TableMode=3", "TableName=mails", "MessageFld=body")
        Eml("name:山田" & vbLf & "qty:3")
        Receive()
        Assert.Equal("山田|3", String.Join("|", Sql(db, "SELECT name, qty FROM orders").Single()))
        Dim mail = Sql(db, "SELECT _from, _subject, body FROM mails").Single()
        Assert.Equal("Taro <taro@example.jp>|mail " & mailNo, mail(0) & "|" & mail(1))
        Assert.StartsWith("name:山田" & vbCrLf & "qty:3", CStr(mail(2)))
    End Sub

    ' Oracle (30) through the stand-in's file <server>_<user>.db: the reply mode, the second
    ' body line marking rows whose field holds the first line's value.
    <Fact>
    Public Sub OracleReplyMode()
        Dim db As String = Path.Combine(dir, "orasrv_scott.db")
        Sql(db, "CREATE TABLE reply (ID INTEGER PRIMARY KEY AUTOINCREMENT, email TEXT(100))")
        Sql(db, "INSERT INTO reply (email) VALUES ('old@example.jp'), ('b@example.jp')")
        Rule("dbFileType=30", "ServerName=orasrv", "dbUserID=scott", "TableName=reply", "TableMode=4", "CollateType=1", "CollateFld=email", "MarkFld=email")
        Eml("new@example.jp" & vbLf & "old@example.jp")
        Receive()
        Assert.Equal({"new@example.jp", "b@example.jp"}, Sql(db, "SELECT email FROM reply ORDER BY ID").Select(Function(r) CStr(r(0))))
    End Sub
End Class
