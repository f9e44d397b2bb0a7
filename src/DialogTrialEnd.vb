''' <summary>
''' OK closes the dialog with an OK result, Cancel closes it and then ends the whole program, and
''' both order controls open the same ordering web page.
''' </summary>
Public Class DialogTrialEnd
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        ' Closing only dismisses this form, but the End statement after it stops the entire
        ' application, so a caller never acts on the Cancel result.
        Me.Close()
        End
    End Sub

    Private Sub OrderButton_Click(sender As Object, e As System.EventArgs) Handles OrderButton.Click
        System.Diagnostics.Process.Start("http://www.vendor-shop.example/software/order.html")
    End Sub

    Private Sub OrderURL_Click(sender As Object, e As System.EventArgs) Handles OrderURL.Click
        System.Diagnostics.Process.Start("http://www.vendor-shop.example/software/order.html")
    End Sub
End Class
