''' <summary>
''' The licence agreement, shown from F_Calvibex's constructor until it is accepted. It touches no
''' F_Calvibex member. Refusing, or closing the window any other way, ends the program.
''' </summary>
Public Class DialogLicensing
    Private Sub Accept_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Accept_Button.Click
        ClassRegistry.setLicensingValue()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Refuse_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Refuse_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DialogLicensing_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If Me.DialogResult <> System.Windows.Forms.DialogResult.OK Then
            End
        End If
    End Sub
End Class
