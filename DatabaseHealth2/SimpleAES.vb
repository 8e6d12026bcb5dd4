Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' AES (Rijndael, 256-bit key) of a text setting such as the saved server list. The key and IV
''' come from the passphrase given to the constructor; the cipher text is Base64.
''' </summary>
Public Class SimpleAES
    Private ReadOnly m_key() As Byte
    Private ReadOnly m_iv() As Byte

    Public Sub New(ByVal passphrase As String)
        Using derive As New Rfc2898DeriveBytes(passphrase, Encoding.UTF8.GetBytes("DatabaseHealth2.SimpleAES"), 1000)
            m_key = derive.GetBytes(32)
            m_iv = derive.GetBytes(16)
        End Using
    End Sub

    Public Function EncryptData(ByVal plainText As String) As String
        Using aes As Aes = Aes.Create(), ms As New MemoryStream()
            Using cs As New CryptoStream(ms, aes.CreateEncryptor(m_key, m_iv), CryptoStreamMode.Write)
                Dim data() As Byte = Encoding.UTF8.GetBytes(plainText)
                cs.Write(data, 0, data.Length)
            End Using
            Return Convert.ToBase64String(ms.ToArray())
        End Using
    End Function

    ''' <summary>
    ''' Text that is not Base64, or not made with this passphrase, throws a CryptographicException
    ''' (or a FormatException), which the callers catch.
    ''' </summary>
    Public Function DecryptData(ByVal cipherText As String) As String
        Dim data() As Byte
        Try
            data = Convert.FromBase64String(cipherText)
        Catch ex As FormatException
            Throw New CryptographicException(ex.Message)
        End Try
        Using aes As Aes = Aes.Create(), ms As New MemoryStream()
            Using cs As New CryptoStream(ms, aes.CreateDecryptor(m_key, m_iv), CryptoStreamMode.Write)
                cs.Write(data, 0, data.Length)
            End Using
            Return Encoding.UTF8.GetString(ms.ToArray())
        End Using
    End Function
End Class
