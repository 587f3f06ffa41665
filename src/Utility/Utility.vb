Imports System.Security.Cryptography

Namespace Global.Daltenor

    ' Hides a path carried in a URL: AES with the program's fixed key, written as Base64.
    Public Class Utility

        ''' <summary>
        ''' A SHA-256 hash of fixed text gives the same 32-byte key in every process, so text
        ''' encrypted in one request decrypts in any other.
        ''' </summary>
        Private Shared ReadOnly Key As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("Daltenor.Utility.TextKey"))

        Public Shared Function EncryptText(ByVal text As String) As String
            Dim data As Byte() = Encoding.UTF8.GetBytes(text)
            Using alg As Aes = MakeAes(), enc As ICryptoTransform = alg.CreateEncryptor()
                ' PKCS7 padding, the Aes default, rounds up to whole 16-byte blocks: 20 UTF-8
                ' bytes give 32 bytes, which is 44 Base64 characters.
                Return Convert.ToBase64String(enc.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function

        Public Shared Function DecryptText(ByVal text As String) As String
            Dim data As Byte() = Convert.FromBase64String(text)
            Using alg As Aes = MakeAes(), dec As ICryptoTransform = alg.CreateDecryptor()
                Return Encoding.UTF8.GetString(dec.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function

        Private Shared Function MakeAes() As Aes
            Dim alg As Aes = Aes.Create()
            alg.Key = Key
            ' Derived from the key and not stored with the output, so DecryptText rebuilds it from
            ' the Base64 text alone.
            alg.IV = Key.Take(16).ToArray()
            Return alg
        End Function

    End Class

End Namespace
