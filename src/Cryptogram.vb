Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts and decrypts the stored passwords (ConnectRule Pop3Password, dbPassword, SMTPPasswd)
''' and the registry code number. The caller sets CryptFlag first: "Pass" puts the result in
''' CryptPasswd (Encrypt) / OrgPasswd (Decrypt), "Code" in CryptCode / OrgCode.
''' AES with a fixed key, Base64 text: printable, no outer spaces, 44 characters for up to 31 bytes.
''' </summary>
Module Cryptogram

    Private ReadOnly CryptKey As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("GarteRen/Pelvolor/Cryptogram"))
    Private ReadOnly CryptIV As Byte() = MD5.Create().ComputeHash(Encoding.UTF8.GetBytes("GarteRen/Pelvolor/IV"))

    '----------------------------------------------------------------------
    '機能：暗号化（結果は CryptFlag により CryptPasswd / CryptCode へ）
    '関数名：Encrypt
    '----------------------------------------------------------------------
    Public Sub Encrypt(ByVal s As String)
        Dim result As String = ""

        If Not String.IsNullOrEmpty(s) Then
            Using aes As Aes = Aes.Create()
                Using enc As ICryptoTransform = aes.CreateEncryptor(CryptKey, CryptIV)
                    Dim b As Byte() = Encoding.UTF8.GetBytes(s)
                    result = Convert.ToBase64String(enc.TransformFinalBlock(b, 0, b.Length))
                End Using
            End Using
        End If

        If CryptFlag = "Code" Then
            CryptCode = result
        Else
            CryptPasswd = result
        End If
    End Sub

    '----------------------------------------------------------------------
    '機能：復号（結果は CryptFlag により OrgPasswd / OrgCode へ）
    '関数名：Decrypt
    'メモ：空文字・Nothing・復号できない値は "" を返す（getMasterValue は Try の外で呼ぶ）
    '----------------------------------------------------------------------
    Public Sub Decrypt(ByVal s As String)
        Dim result As String = ""

        If Not String.IsNullOrEmpty(s) Then
            Try
                Using aes As Aes = Aes.Create()
                    Using dec As ICryptoTransform = aes.CreateDecryptor(CryptKey, CryptIV)
                        Dim b As Byte() = Convert.FromBase64String(s.Trim())
                        result = Encoding.UTF8.GetString(dec.TransformFinalBlock(b, 0, b.Length))
                    End Using
                End Using
            Catch ex As Exception
                result = ""
            End Try
        End If

        If CryptFlag = "Code" Then
            OrgCode = result
        Else
            OrgPasswd = result
        End If
    End Sub

End Module
