' Reads a DER-encoded RSA private key from a file by walking its bytes by hand rather than with a
' parser. LoadRSAPrivateKey checks the outer wrapper and skips to the inner key bytes.
' DecodeRSAPrivateKey then reads the nine integers in order, using GetIntegerSize for each length.
' The result is an RSACryptoServiceProvider, or Nothing with errMsg set to a short "#n" code.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates

Public Class PKCS8

    ''' <summary>
    ''' errMsg is always assigned. It is "" on success, a read-exception message, a check code from
    ''' "#1" to "#5", "#6:" plus an exception message, or whatever DecodeRSAPrivateKey set.
    ''' </summary>
    Public Shared Function LoadRSAPrivateKey(ByVal FN As String, ByRef errMsg As String) As RSACryptoServiceProvider
        errMsg = ""
        Dim fc_fileCont As Byte()
        Dim RSA As RSACryptoServiceProvider

        Try
            fc_fileCont = System.IO.File.ReadAllBytes(FN)
        Catch ex As Exception
            errMsg = ex.Message
            Return Nothing
        End Try

        Dim seqOID As Byte() = {&H30, &HD, &H6, &H9, &H2A, &H86, &H48, &H86, &HF7, &HD, &H1, &H1, &H1, &H5, &H0}
        Dim seq As Byte() = New Byte(14) {}

        Dim mem As MemoryStream = New MemoryStream(fc_fileCont)
        Dim lenstream As Integer = CType(mem.Length, Integer)
        Dim binr As BinaryReader = New BinaryReader(mem)
        Dim bt As Byte = 0
        Dim twobytes As UInt16

        Try
            twobytes = binr.ReadUInt16

            ' ReadUInt16 is little-endian, so &H8130 matches the file bytes 30 81 and &H8230
            ' matches 30 82. The one or two length bytes that follow are skipped unread. Any other
            ' opening, including a short-form length, fails with "#1".
            If (twobytes = &H8130) Then
                binr.ReadByte()
            ElseIf (twobytes = &H8230) Then
                binr.ReadInt16()
            Else
                errMsg = "#1"
                Return Nothing
            End If


            ' Tag 02 followed by the bytes 01 00 is a one-byte integer equal to zero. Anything
            ' else is rejected with "#2" or "#3".
            bt = binr.ReadByte

            If (bt <> &H2) Then
                errMsg = "#2"
                Return Nothing
            End If

            twobytes = binr.ReadUInt16

            If (twobytes <> &H1) Then
                errMsg = "#3"
                Return Nothing
            End If

            ' The next 15 bytes must equal seqOID exactly.
            seq = binr.ReadBytes(15)


            If (Not CompareBytearrays(seq, seqOID)) Then
                errMsg = "#4"
                Return Nothing
            End If

            ' Tag 04 introduces the byte string that holds the inner key.
            bt = binr.ReadByte

            If (bt <> &H4) Then
                errMsg = "#5"
                Return Nothing
            End If

            bt = binr.ReadByte

            ' The length is skipped in each form. If bt is neither &H81 nor &H82, it was itself a
            ' short length and is simply discarded.
            If (bt = &H81) Then
                binr.ReadByte()
            ElseIf (bt = &H82) Then
                binr.ReadUInt16()
            End If

            ' All remaining bytes are taken as the inner key, whatever the declared length said.
            Dim RSAPrivkey As Byte() = binr.ReadBytes(CInt(lenstream - mem.Position))

            RSA = DecodeRSAPrivateKey(RSAPrivkey, errMsg)

            Return RSA

        Catch ex As Exception
            errMsg = "#6:" & ex.Message
            Return Nothing
        Finally
            ' Closing the reader also closes the MemoryStream it wraps. Because this runs in
            ' Finally, it happens on every early Return too.
            binr.Close()
        End Try
    End Function

    Private Shared Function DecodeRSAPrivateKey(ByVal privkey() As Byte, ByRef errMsg As String) As RSACryptoServiceProvider
        errMsg = ""
        Dim MODULUS() As Byte
        Dim E() As Byte
        Dim D() As Byte
        Dim P() As Byte
        Dim Q() As Byte
        Dim DP() As Byte
        Dim DQ() As Byte
        Dim IQ() As Byte

        ' ---------  Set up stream to decode the asn.1 encoded RSA private key  ------
        Dim mem As MemoryStream = New MemoryStream(privkey)
        Dim binr As BinaryReader = New BinaryReader(mem) 'wrap Memory Stream with BinaryReader for easy reading
        Dim bt As Byte = 0
        Dim twobytes As UInt16 = 0
        Dim elems As Integer = 0

        Try

            twobytes = binr.ReadUInt16 'read two bytes
            ' The inner key needs the same long-form sequence header as the outer wrapper.
            If (twobytes = &H8130) Then
                binr.ReadByte()
            ElseIf (twobytes = &H8230) Then
                binr.ReadInt16()
            Else
                errMsg = "#7"
                Return Nothing
            End If

            ' Bytes 02 01 followed by 00 (&H102 little-endian) form the version integer, which
            ' must be zero.
            twobytes = binr.ReadUInt16
            If (twobytes <> &H102) Then
                errMsg = "#8"
                Return Nothing
            End If

            bt = binr.ReadByte
            If (bt <> &H0) Then
                errMsg = "#9"
                Return Nothing
            End If


            'The RSAPrivateKeyStructure 
            '------------------------------------------------------
            'version           Version
            'modulus           Integer
            'publicExponent    Integer
            'privateExponent   Integer
            'prime1            Integer
            'prime2            Integer
            'exponent1         Integer -- d mod (p-1)
            'exponent2         Integer -- d mod (q-1)
            'coefficient       Integer -- (inverse of q) mod p
            '------------------------------------------------------

            elems = GetIntegerSize(binr)
            ' Each ReadBytes takes exactly the size GetIntegerSize reported. Because that size
            ' excludes leading zero bytes, every array starts at its first nonzero byte.
            MODULUS = binr.ReadBytes(elems)

            elems = GetIntegerSize(binr)
            E = binr.ReadBytes(elems)

            elems = GetIntegerSize(binr)
            D = binr.ReadBytes(elems)

            elems = GetIntegerSize(binr)
            P = binr.ReadBytes(elems)

            elems = GetIntegerSize(binr)
            Q = binr.ReadBytes(elems)

            elems = GetIntegerSize(binr)
            DP = binr.ReadBytes(elems)

            elems = GetIntegerSize(binr)
            DQ = binr.ReadBytes(elems)

            elems = GetIntegerSize(binr)
            IQ = binr.ReadBytes(elems)

            ' ------- create RSACryptoServiceProvider instance and initialize with private key -----
            Dim RSA As RSACryptoServiceProvider = New RSACryptoServiceProvider()
            Dim RSAparams As RSAParameters = New RSAParameters()
            RSAparams.Modulus = MODULUS
            RSAparams.Exponent = E
            RSAparams.D = D
            RSAparams.P = P
            RSAparams.Q = Q
            RSAparams.DP = DP
            RSAparams.DQ = DQ
            RSAparams.InverseQ = IQ
            RSA.ImportParameters(RSAparams)
            Return RSA

        Catch ex As Exception
            errMsg = "#10:" & ex.Message
            Return Nothing
        Finally
            binr.Close()
        End Try
    End Function


    ''' <summary>
    ''' Returns 0 when the next byte is not the integer tag 02, having consumed only that byte.
    ''' </summary>
    Private Shared Function GetIntegerSize(ByVal binr As BinaryReader) As Integer
        Dim bt As Byte = 0
        Dim count As Integer = 0
        Dim highbyte As Byte = &H0
        Dim lowbyte As Byte = &H0

        bt = binr.ReadByte
        If bt <> &H2 Then
            Return 0
        End If

        bt = binr.ReadByte
        ' &H81 means one length byte follows. &H82 means two big-endian bytes follow; for example,
        ' 01 00 gives 256. Any other value is the length itself.
        If (bt = &H81) Then
            count = binr.ReadByte() ' data size in next byte
        ElseIf (bt = &H82) Then
            highbyte = binr.ReadByte()
            ' data size in next 2 bytes
            lowbyte = binr.ReadByte()
            Dim modint As Byte() = New Byte(3) {}
            modint(0) = lowbyte
            modint(1) = highbyte
            modint(2) = &H0
            modint(3) = &H0
            count = BitConverter.ToInt32(modint, 0)
        Else
            count = bt
        End If

        ' Leading zero bytes are consumed and subtracted from the count. For example, a 129-byte
        ' modulus with a 00 sign byte yields 128.
        While (binr.ReadByte() = &H0)
            count -= 1
        End While

        ' The loop also consumed the first nonzero byte, so the stream steps back one byte for the
        ' caller's ReadBytes.
        binr.BaseStream.Seek(-1, SeekOrigin.Current)

        Return count
    End Function

    ''' <summary>
    ''' Arrays of different lengths are unequal. Otherwise the arrays are compared position by
    ''' position, stopping at the first difference.
    ''' </summary>
    Private Shared Function CompareBytearrays(ByVal a As Byte(), ByVal b As Byte()) As Boolean
        If a.Length <> b.Length Then
            Return False
        End If
        Dim i As Integer = 0
        For Each c As Byte In a
            If c <> b(i) Then
                Return False
            End If
            i += 1
        Next

        Return True
    End Function

End Class
