''' <summary>
''' The name of the operating system. F_Calvibex looks for "Server" in it.
''' </summary>
Module WindowsCheck

    '----------------------------------------------------------------------
    '機能：OS名を取得（例：Windows Server 2019 Standard）
    '関数名：WindowsVesionCheck
    '----------------------------------------------------------------------
    Public Function WindowsVesionCheck() As String
        Dim name As Object = Nothing

        Try
            name = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "ProductName", Nothing)
        Catch ex As Exception

        End Try
        If name Is Nothing OrElse name.ToString() = "" Then
            Return Environment.OSVersion.VersionString
        End If
        Return name.ToString()
    End Function

End Module
