Imports Microsoft.Win32

Public Class StartTests
    <Fact>
    Public Sub FirstStartAcceptsTheLicenceAndOpensInTrialMode()
        ' A new user profile: no registry keys, no AppData folder.
        Registry.CurrentUser.DeleteSubKeyTree("Software\Pelvolor", False)
        Dim dataDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Pelvolor")
        If Directory.Exists(dataDir) Then Directory.Delete(dataDir, True)

        Dim accept As New Timer With {.Interval = 100}
        AddHandler accept.Tick, Sub()
                                    If DialogLicensing.Visible Then
                                        accept.Stop()
                                        DialogLicensing.Accept_Button.PerformClick()
                                    End If
                                End Sub
        accept.Start()
        Dim main As New F_Calvibex()
        accept.Stop()

        Assert.Equal(1, ClassRegistry.getLicensingValue())
        Assert.Equal(0, ModeFlag)
        Assert.True(main.mnuFile.Enabled And main.mnuConnect.Enabled And main.mnuEstablish.Enabled And main.mnuHosyu.Enabled And main.ToolStrip1.Enabled)
        For Each name As String In {"bppRule.nbs", "bppLog.nbs", "bpReg.nbs"}
            Assert.True(File.Exists(Path.Combine(dataDir, "GarteRen", name)), name)
        Next
        main.Dispose()
    End Sub
End Class
