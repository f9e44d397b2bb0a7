' What the program's start sets up before a job runs, for the tests that call its forms and
' modules in this process: the system files fresh from the build in a new folder, the globals
' that point at them, an answer to each message box the code shows, the main window as the
' start makes it, and the rows of the databases the jobs write.
Imports System.Data.Odbc
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Profile
    ' A new folder holding the three system files; defNbitFile and the other paths point into it.
    Friend Function NewProfile() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "garteren-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        For Each name As String In {"bppRule.nbs", "bppLog.nbs", "bpReg.nbs"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(dir, name))
        Next
        strAppDataPath = dir
        defNbitFile = Path.Combine(dir, "bppRule.nbs")
        regFileName = Path.Combine(dir, "bpReg.nbs")
        eventLogFileName = Path.Combine(dir, "bppLog.nbs")
        logFileName = eventLogFileName
        prgDirName = AppDomain.CurrentDomain.BaseDirectory
        Return dir
    End Function

    ' Runs job while answering every message box it shows with the given button (OK/Yes: the
    ' box's first button; Cancel/No: its last); returns the texts of the boxes, in order (Mono's
    ' MessageBoxForm keeps its text in msgbox_text).
    Friend Function Answering(job As Action, Optional answer As DialogResult = DialogResult.OK) As List(Of String)
        Dim seen As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                                           Dim buttons = f.Controls.OfType(Of Button)().OrderBy(Function(b) b.Left).ToList()
                                           seen.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                           If answer = DialogResult.OK Or answer = DialogResult.Yes Then buttons.First().PerformClick() Else buttons.Last().PerformClick()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            job()
        Finally
            timer.Stop()
        End Try
        Return seen
    End Function

    ' The main window (default instance) as the start makes it: licence accepted, the trial
    ' dialog and any message box closed. The start copies the system files from beside the
    ' program, which is not the test host.
    Friend Function Main() As F_Calvibex
        Dim form As F_Calvibex = Nothing
        ClassRegistry.setLicensingValue()
        Dim data As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Pelvolor/GarteRen")
        Directory.CreateDirectory(data)
        For Each name As String In {"bppRule.nbs", "bppLog.nbs", "bpReg.nbs"}
            If Not File.Exists(Path.Combine(data, name)) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(data, name))
        Next
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.OfType(Of DialogTrial)().ToList()
                                        f.Close()
                                    Next
                                End Sub
        closer.Start()
        Answering(Sub() form = GarteRen.My.MyProject.Forms.F_Calvibex)
        closer.Stop()
        Return form
    End Function

    ' 接続 -> 受信処理開始 (the toolbar's button calls the same handler); the message boxes' texts.
    Friend Function Receive() As List(Of String)
        Return Answering(Sub() Main().mnuMailGet_Click(Main().mnuMailGet, EventArgs.Empty))
    End Function

    ' A statement on a SQLite file with "?" values; the rows it gives.
    Friend Function Sql(file As String, text As String, ParamArray values() As Object) As List(Of Object())
        Dim rows As New List(Of Object())
        Using c As New SqliteConnection("Data Source=" & file), cmd As New SqliteCommand(text, c)
            c.Open()
            For Each v As Object In values
                cmd.Parameters.Add(New SqliteParameter With {.Value = v})
            Next
            Using r As SqliteDataReader = cmd.ExecuteReader()
                While r.Read()
                    Dim row(r.FieldCount - 1) As Object
                    r.GetValues(row)
                    rows.Add(row)
                End While
            End Using
        End Using
        Return rows
    End Function

    ' Statements separated by ";" on an ODBC DSN; the rows of the last one.
    Friend Function Odbc(dsn As String, text As String) As List(Of Object())
        Dim rows As New List(Of Object())
        Using c As New OdbcConnection(dsn)
            c.Open()
            For Each s As String In text.Split(";"c)
                rows.Clear()
                Using cmd As New OdbcCommand(s, c), r As OdbcDataReader = cmd.ExecuteReader()
                    While r.Read()
                        Dim row(r.FieldCount - 1) As Object
                        r.GetValues(row)
                        rows.Add(row)
                    End While
                End Using
            Next
        End Using
        Return rows
    End Function
End Module
