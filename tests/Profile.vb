' What the program's start sets up before a job runs, for the tests that call its forms and
' modules in this process: the system files fresh from the build in a new folder, the globals
' that point at them, and an answer to each message box the code shows.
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
End Module
