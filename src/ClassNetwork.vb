''' <summary>
''' Supplies the name of the user running the process, read through Environment.UserName, from one
''' public function.
''' </summary>
Module ClassNetwork

    '----------------------------------------------------------------------
    '機能：ログオンユーザー名を取得
    '関数名：getUserName
    '----------------------------------------------------------------------
    Public Function getUserName() As String
        Return Environment.UserName
    End Function

End Module
