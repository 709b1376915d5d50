Imports System.Security.Cryptography

Module MEncryption

    ''' <summary>
    ''' Encrypts with RijndaelManaged at its defaults (CBC, PKCS7) under a fresh random IV and
    ''' returns the IV followed by the cipher text.
    ''' </summary>
    Public Function RijndaelEncrypt(ByVal _data As Byte(), ByVal _key As Byte()) As Byte()
        Using rijndael As New RijndaelManaged()
            rijndael.Key = _key
            rijndael.GenerateIV()
            Using encryptor As ICryptoTransform = rijndael.CreateEncryptor()
                Dim b_cipher As Byte() = encryptor.TransformFinalBlock(_data, 0, _data.Length)
                Dim b_result As Byte() = New Byte(rijndael.IV.Length + b_cipher.Length - 1) {}
                rijndael.IV.CopyTo(b_result, 0)
                b_cipher.CopyTo(b_result, rijndael.IV.Length)
                Return b_result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The program's fixed 256-bit key, shared with whoever reads the bundle back.
    ''' </summary>
    Public Function CypherKey() As Byte()
        Return New Byte() {&H6A, &H16, &H6D, &HA0, &HCB, &HBF, &H51, &H88, &H52, &H98, &HD6, &HD, &HF6, &HEB, &H87, &HA5,
                           &H12, &HBD, &H50, &HA4, &H94, &H6F, &H32, &H3D, &H4E, &HB9, &HC4, &H12, &H56, &H3A, &H4B, &H4F}
    End Function

End Module
