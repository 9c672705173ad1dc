Imports System.Security.Cryptography

''' <summary>
''' DES encryption of passwords and share ids: the same text and key always give the same
''' upper-case hex string, and Decrypt turns it back. With an empty iv the key serves as iv.
''' </summary>
Public Class DES
    Public Shared Function Encrypt(ByVal Text As String, ByVal Key As String, ByVal IV As String) As String
        Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(Text)
        data = Transform(data, Key, IV, True)
        Return BitConverter.ToString(data).Replace("-", "")
    End Function

    Public Shared Function Decrypt(ByVal Text As String, ByVal Key As String, ByVal IV As String) As String
        If Text Is Nothing OrElse Text.Length Mod 16 <> 0 Then Throw New ArgumentException("Not an encrypted text.")
        Dim data(Text.Length \ 2 - 1) As Byte
        For i As Integer = 0 To data.Length - 1
            data(i) = Convert.ToByte(Text.Substring(i * 2, 2), 16)
        Next
        Return System.Text.Encoding.UTF8.GetString(Transform(data, Key, IV, False))
    End Function

    Private Shared Function Transform(ByVal Data() As Byte, ByVal Key As String, ByVal IV As String, ByVal Forward As Boolean) As Byte()
        Using alg As New DESCryptoServiceProvider()
            alg.Key = KeyBytes(Key)
            alg.IV = KeyBytes(IIf(IV = "", Key, IV))
            Dim t As ICryptoTransform = IIf(Forward, alg.CreateEncryptor(), alg.CreateDecryptor())
            Return t.TransformFinalBlock(Data, 0, Data.Length)
        End Using
    End Function

    Private Shared Function KeyBytes(ByVal Key As String) As Byte()
        Dim b(7) As Byte
        Dim k() As Byte = System.Text.Encoding.UTF8.GetBytes(Key)
        Array.Copy(k, b, Math.Min(8, k.Length))
        Return b
    End Function
End Class
