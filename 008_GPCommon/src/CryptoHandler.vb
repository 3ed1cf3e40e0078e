''' <summary>
''' Symmetric encryption of short stored values (AES; the key text is hashed to the AES key, the
''' random IV leads the Base64 result).
''' </summary>
Public Class CryptoHandler
    Public Shared Function Encrypt(ByVal text As String, ByVal key As String) As String
        Using aes As Aes = CreateAes(key)
            aes.GenerateIV()
            Dim plain As Byte() = Encoding.UTF8.GetBytes(text)
            Dim cipher As Byte() = aes.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length)
            Return Convert.ToBase64String(aes.IV.Concat(cipher).ToArray())
        End Using
    End Function

    Public Shared Function Decrypt(ByVal text As String, ByVal key As String) As String
        Dim data As Byte() = Convert.FromBase64String(text)
        Using aes As Aes = CreateAes(key)
            aes.IV = data.Take(16).ToArray()
            Return Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(data, 16, data.Length - 16))
        End Using
    End Function

    Private Shared Function CreateAes(ByVal key As String) As Aes
        Dim aes As Aes = Aes.Create()
        Using sha As SHA256 = SHA256.Create()
            aes.Key = sha.ComputeHash(Encoding.UTF8.GetBytes(key))
        End Using
        Return aes
    End Function
End Class
