Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Two-way encryption of the values the program keeps: the repository connection string in the
''' user settings, environment passwords and REPO_ID in the repository. decrypt inverts encrypt.
''' </summary>
Public Class Encrypt
    Private ReadOnly _key As Byte() = New SHA256Managed().ComputeHash(Encoding.UTF8.GetBytes("DeployManager.Encrypt"))

    Public Function encrypt(ByVal plainText As String) As String
        Using aes As New RijndaelManaged With {.Key = _key}
            aes.GenerateIV()
            Dim data As Byte() = Encoding.UTF8.GetBytes(plainText)
            Dim cipher As Byte() = aes.CreateEncryptor().TransformFinalBlock(data, 0, data.Length)
            Return Convert.ToBase64String(aes.IV.Concat(cipher).ToArray())
        End Using
    End Function

    Public Function decrypt(ByVal cipherText As String) As String
        Dim data As Byte() = Convert.FromBase64String(cipherText)
        Using aes As New RijndaelManaged With {.Key = _key, .IV = data.Take(16).ToArray()}
            Return Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(data, 16, data.Length - 16))
        End Using
    End Function
End Class
