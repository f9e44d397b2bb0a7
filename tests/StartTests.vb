' The program started as a new user starts it: its own process with a new home folder (registry
' under ~/.mono, AppData under ~/.local/share), in the test's display, driven with xdotool.
Public Class StartTests
    Private Shared Function Xdotool(args As String) As String
        Dim info As New ProcessStartInfo("sh", "-c """ & args & """") With {.UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8}
        Dim p As Process = Process.Start(info)
        Dim out As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return out
    End Function

    ' The X window whose title is the given one, waiting up to 60 seconds for it.
    Private Shared Function FindWindow(title As String) As String
        For i As Integer = 1 To 120
            For Each line As String In Xdotool("for w in $(xdotool search --onlyvisible --name .); do echo $w $(xdotool getwindowname $w); done").Split(ControlChars.Lf)
                If line.EndsWith(" " & title) Then Return line.Split(" "c)(0)
            Next
            Threading.Thread.Sleep(500)
        Next
        Return ""
    End Function

    Private Shared Function Start(home As String) As Process
        Dim info As New ProcessStartInfo("mono", "GarteRen.exe") With {.UseShellExecute = False, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        info.EnvironmentVariables("HOME") = home
        Return Process.Start(info)
    End Function

    <Fact>
    Public Sub FirstStartShowsTheLicenceAndOpensTheMainWindowOnceAccepted()
        Dim home As String = Path.Combine(Path.GetTempPath(), "garteren-start-" & Guid.NewGuid().ToString("N"))
        Dim dataDir As String = Path.Combine(home, ".local/share/Pelvolor/GarteRen")

        ' Refusing the agreement ends the program before any system file is copied.
        Dim program As Process = Start(home)
        ' The keyboard goes to the window under the pointer (no window manager).
        Xdotool("xdotool mousemove --window " & FindWindow("CalvibexPRO 使用許諾契約") & " 20 20 key Escape")
        Dim ended As Boolean = program.WaitForExit(30000)
        If Not ended Then program.Kill()
        Assert.True(ended)
        Assert.False(Directory.Exists(dataDir))

        ' Accepting opens the main window, in trial mode, with the system files in its folder.
        program = Start(home)
        Try
            Xdotool("xdotool mousemove --window " & FindWindow("CalvibexPRO 使用許諾契約") & " 20 20 key Return")
            Dim main As String = FindWindow("CalvibexPRO")
            Assert.NotEqual("", main)
            For Each name As String In {"bppRule.nbs", "bppLog.nbs", "bpReg.nbs"}
                Assert.True(File.Exists(Path.Combine(dataDir, name)), name)
            Next
            ' The menus are enabled: 設定 -> 受信メール設定 opens the rule list.
            Xdotool("xdotool mousemove --window " & main & " 217 13 click 1 sleep 1 mousemove --window " & main & " 250 36 click 1")
            Assert.NotEqual("", FindWindow("受信メール設定一覧"))
        Finally
            program.Kill()
            Directory.Delete(home, True)
        End Try
    End Sub
End Class
