Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' 加密文件：用8位密钥（DES）写入、读出文本。
''' </summary>
Public Class Encryptor
    ''' <summary>
    ''' The ASCII bytes of the key string are kept and serve as both key and IV in both methods, so
    ''' only an Encryptor built from the same string reads a file back.
    ''' </summary>
    Private KeyBytes As Byte()
    Public Sub New(ByVal key As String)
        KeyBytes = System.Text.Encoding.ASCII.GetBytes(key)
    End Sub
    ''' <summary>
    ''' Encrypts the UTF-8 bytes in one TransformFinalBlock call, which also pads the last block,
    ''' and overwrites the file with the result.
    ''' </summary>
    Public Sub EncSaveFile(ByVal str As String, ByVal path As String)
        Using des As New DESCryptoServiceProvider With {.Key = KeyBytes, .IV = KeyBytes}
            Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(str)
            File.WriteAllBytes(path, des.CreateEncryptor().TransformFinalBlock(data, 0, data.Length))
        End Using
    End Sub
    ''' <summary>
    ''' Reads the whole file and decrypts it with the same key and IV. With another key the padding
    ''' check fails and the call throws, as the tests expect.
    ''' </summary>
    Public Function EncGetFile(ByVal path As String) As String
        Using des As New DESCryptoServiceProvider With {.Key = KeyBytes, .IV = KeyBytes}
            Dim data As Byte() = File.ReadAllBytes(path)
            Return System.Text.Encoding.UTF8.GetString(des.CreateDecryptor().TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function
End Class
