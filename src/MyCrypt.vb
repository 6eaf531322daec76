Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts the database passwords kept in the registry. Encrypt uses the same key that the
''' callers hand to Decrypt. The result is Base64 text: a random IV followed by the AES cipher
''' text of the UTF-8 bytes.
''' </summary>
Public Class MyCrypt
    Private Const DefaultKey As String = "CHANGE_ME_DECRYPT_KEY"

    Public Function Encrypt(ByVal text As String) As String
        Using aes As Aes = CreateAes(DefaultKey)
            aes.GenerateIV()
            Using ms As New MemoryStream()
                ms.Write(aes.IV, 0, aes.IV.Length)
                Using cs As New CryptoStream(ms, aes.CreateEncryptor(), CryptoStreamMode.Write)
                    Dim data As Byte() = Encoding.UTF8.GetBytes(text)
                    cs.Write(data, 0, data.Length)
                End Using
                Return Convert.ToBase64String(ms.ToArray())
            End Using
        End Using
    End Function

    Public Function Decrypt(ByVal text As String, ByVal key As String) As String
        Dim data As Byte() = Convert.FromBase64String(text)
        Using aes As Aes = CreateAes(key)
            Dim iv(aes.BlockSize \ 8 - 1) As Byte
            Array.Copy(data, iv, iv.Length)
            aes.IV = iv
            Using cs As New CryptoStream(New MemoryStream(data, iv.Length, data.Length - iv.Length), aes.CreateDecryptor(), CryptoStreamMode.Read)
                Using reader As New StreamReader(cs, Encoding.UTF8)
                    Return reader.ReadToEnd()
                End Using
            End Using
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
