''' <summary>
''' Product name, version and the registered user and group.
''' </summary>
Public Class AboutVersion
    Private Sub AboutVersion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        With My.Application.Info.Version
            VersionLabel.Text = "バージョン " & .Major & "." & .Minor & "." & .Build
        End With
        ' A null or empty RegUserName shows the unregistered text; the group label has no such
        ' check and shows RegGroupName as is.
        If String.IsNullOrEmpty(RegUserName) Then
            UserLabel.Text = "ユーザー名：（未登録）"
        Else
            UserLabel.Text = "ユーザー名：" & RegUserName
        End If
        GroupLabel.Text = "グループ名：" & RegGroupName
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
