''' <summary>
''' Turns a string into Base64 ciphertext and back with Rijndael in ECB mode, keyed from the MD5
''' hash of the password. Decrypt recovers the text only when Encrypt made it with the same
''' password, because both methods build the key the same way. Both methods read and write text as
''' ASCII, so characters outside ASCII do not survive the round trip.
''' </summary>
Public Class Encryption
    Public Shared Function Encrypt(text As String, password As String) As String
        ' Encrypt and Decrypt the string. Fix - "Padding is invalid and cannot be removed"
        Dim r As New System.Security.Cryptography.RijndaelManaged
        Dim m As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim result As String = ""
        Dim key(31) As Byte
        Dim h() As Byte = m.ComputeHash(System.Text.Encoding.ASCII.GetBytes(password))
        Array.Copy(h, 0, key, 0, 16)
        ' The second copy starts at 15, so byte 15 is overwritten with hash byte 0 and byte 31
        ' stays zero. Bytes 0–14 and 15–30 both hold the hash.
        Array.Copy(h, 0, key, 15, 16)
        r.Key = key
        r.Mode = Security.Cryptography.CipherMode.ECB
        Dim DESEncrypter As System.Security.Cryptography.ICryptoTransform = r.CreateEncryptor
        Dim Buffer As Byte() = System.Text.Encoding.ASCII.GetBytes(text)
        result = Convert.ToBase64String(DESEncrypter.TransformFinalBlock(Buffer, 0, Buffer.Length))
        Return result
    End Function

    Public Shared Function Decrypt(text As String, password As String) As String
        Dim r As New System.Security.Cryptography.RijndaelManaged
        Dim m As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim result As String = ""
        Dim key(31) As Byte
        Dim h() As Byte = m.ComputeHash(System.Text.Encoding.ASCII.GetBytes(password))
        Array.Copy(h, 0, key, 0, 16)
        ' This key layout must match Encrypt exactly, or TransformFinalBlock fails on padding or
        ' returns the wrong text.
        Array.Copy(h, 0, key, 15, 16)
        r.Key = key
        r.Mode = Security.Cryptography.CipherMode.ECB
        Dim DESDecrypter As System.Security.Cryptography.ICryptoTransform = r.CreateDecryptor
        Dim Buffer As Byte() = Convert.FromBase64String(text)
        result = System.Text.Encoding.ASCII.GetString(DESDecrypter.TransformFinalBlock(Buffer, 0, Buffer.Length))
        Return result
    End Function

End Class
