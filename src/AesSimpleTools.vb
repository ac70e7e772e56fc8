''' <summary>
''' AES under a key derived from a password. The encrypted text is hex: a random IV, the cipher
''' text and an HMAC of both, so that a wrong password is told apart from a right one.
''' </summary>
Public Class AesSimpleTools
    Private Shared ReadOnly mSalt() As Byte = Encoding.UTF8.GetBytes("Snapshot.AesSimpleTools")
    Private mKey() As Byte
    Private mMacKey() As Byte

    Public Sub New(password As String)
        Using oDerive As New Rfc2898DeriveBytes(password, mSalt, 1000)
            mKey = oDerive.GetBytes(32)
            mMacKey = oDerive.GetBytes(32)
        End Using
    End Sub

    Public Function EncryptString(text As String) As String
        Using oAes As Aes = Aes.Create()
            oAes.Key = mKey
            Dim aPlain() As Byte = Encoding.UTF8.GetBytes(text)
            Dim aData() As Byte = oAes.IV.Concat(oAes.CreateEncryptor().TransformFinalBlock(aPlain, 0, aPlain.Length)).ToArray()
            Return BitConverter.ToString(aData.Concat(Sign(aData)).ToArray()).Replace("-", "")
        End Using
    End Function

    ''' <summary>
    ''' Throws CryptographicException for a text that was not encrypted under this password,
    ''' the empty text included.
    ''' </summary>
    Public Function DecryptString(text As String) As String
        text = text.Trim()
        Dim aAll(text.Length \ 2 - 1) As Byte
        For iI As Integer = 0 To aAll.Length - 1
            aAll(iI) = Convert.ToByte(text.Substring(iI * 2, 2), 16)
        Next
        Dim aData() As Byte = aAll.Take(aAll.Length - 32).ToArray()
        If Not Sign(aData).SequenceEqual(aAll.Skip(aData.Length)) Then
            Throw New CryptographicException("The text was not encrypted under this password.")
        End If
        Using oAes As Aes = Aes.Create()
            oAes.Key = mKey
            oAes.IV = aData.Take(16).ToArray()
            Return Encoding.UTF8.GetString(oAes.CreateDecryptor().TransformFinalBlock(aData, 16, aData.Length - 16))
        End Using
    End Function

    Private Function Sign(aData() As Byte) As Byte()
        Using oMac As New HMACSHA256(mMacKey)
            Return oMac.ComputeHash(aData)
        End Using
    End Function
End Class
