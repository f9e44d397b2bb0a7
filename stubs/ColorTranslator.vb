' Stand-in for System.Drawing.ColorTranslator.FromOle, whose Mono version ignores the system-colour
' flag (&H80000000) and turns &H80000005 (window background) into near-black. System colours the
' code names (5 Window, 15 Control) map to SystemColors; any other value is an OLE &H00BBGGRR colour.
Namespace Global.System.Drawing

    Public NotInheritable Class ColorTranslator
        Public Shared Function FromOle(ByVal oleColor As Integer) As Color
            If (oleColor And &H80000000) <> 0 Then
                Select Case oleColor And &HFF
                    Case 5
                        Return SystemColors.Window
                    Case 15
                        Return SystemColors.Control
                End Select
            End If
            Return Color.FromArgb(oleColor And &HFF, (oleColor >> 8) And &HFF, (oleColor >> 16) And &HFF)
        End Function
    End Class

End Namespace
