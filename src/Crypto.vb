Namespace Passwordstate
    Public Class Crypto

        ' AES-256 with the key in appSettings (Base64); the fresh IV goes at the front of the result,
        ' so whoever holds the key can decrypt it.
        Public Shared Function AES_Encrypt(ByVal Text As String) As Byte()
            Using aes As Aes = Aes.Create()
                aes.Key = Convert.FromBase64String(ConfigurationManager.AppSettings("AESKey"))
                aes.GenerateIV()
                Dim IV As Byte() = aes.IV
                Using encryptor As ICryptoTransform = aes.CreateEncryptor()
                    Dim Plain As Byte() = Encoding.UTF8.GetBytes(Text)
                    Dim Encrypted As Byte() = encryptor.TransformFinalBlock(Plain, 0, Plain.Length)
                    Dim Result(IV.Length + Encrypted.Length - 1) As Byte
                    IV.CopyTo(Result, 0)
                    Encrypted.CopyTo(Result, IV.Length)
                    Return Result
                End Using
            End Using
        End Function

        ' Upper-case hex, two digits a byte, nothing between.
        Public Shared Function ToHexString(ByVal Bytes As Byte()) As String
            Return BitConverter.ToString(Bytes).Replace("-", "")
        End Function

    End Class
End Namespace
