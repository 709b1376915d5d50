' Loads an RSA private key from a PKCS8 key file or a password-protected PKCS12 certificate and
' exposes the key's components as hex fields of fixed byte sizes. The constructor picks the loader
' from the type text and stores the exported parameters in _Params, which every Get* method reads.
' For PKCS12 it also keeps the certificate and an encrypted blob of the password and file bytes,
' returned by GetBinary. GetParams joins a type prefix and eleven fields in a fixed order; the
' PKCS12 layout byte-swaps each field and then appends the certificate subject, serial number and
' validity dates.
Imports System.Text
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports BigInt

Public Class CCertEET

    ''' <summary>
    ''' Set to the upper-cased type only after a key has loaded, so GetParams sees only "PKCS8" or
    ''' "PKCS12".
    ''' </summary>
    Dim _TypeCert As String = ""
    Dim _Cert As X509Certificate2 = Nothing
    Dim _RSA As RSACryptoServiceProvider = Nothing
    ''' <summary>
    ''' Exported with private parts, so P, Q, DP, DQ and InverseQ are present for the Get* methods.
    ''' </summary>
    Dim _Params As RSAParameters
    Dim _Password As String = ""
    ''' <summary>
    ''' Filled only in the PKCS12 branch; for PKCS8 it stays Nothing and GetBinary returns Nothing.
    ''' </summary>
    Dim _BinaryCert As Byte()

    ''' <summary>
    ''' The type is compared case-insensitively; any failure, including a cancelled password dialog
    ''' or an unknown type, throws, so a constructed object always holds a key.
    ''' </summary>
    Public Sub New(ByVal _type As String, ByVal _filename As String, ByVal fo_form As CFrmMain)
        If _type.ToUpper = "PKCS8" Then
            Dim ls_ret As String = ""
            _RSA = PKCS8.LoadRSAPrivateKey(_filename, ls_ret)
            ' ls_ret carries the loader's error text into the exception message.
            If _RSA Is Nothing Then Throw New Exception("Chyba čtení formátu PKCS8 " + ls_ret)
            _Params = _RSA.ExportParameters(True)
            _TypeCert = _type.ToUpper
        ElseIf _type.ToUpper = "PKCS12" Then
            Dim dlgcertpwd As New CDlgCertPwd
            If dlgcertpwd.ShowDialog <> DialogResult.OK Then
                Throw New Exception("Přerušeno uživatelem")
            End If
            _Password = dlgcertpwd.txtPassword.Text
            ' Repaints the main form after the dialog closes, before the file is opened.
            fo_form.Refresh()
            My.Application.DoEvents()
            'heslo a certifikát se uloží společně jako zašifrovaná binární data
            _Cert = New X509Certificate2(_filename, _Password, X509KeyStorageFlags.Exportable)
            If Not _Cert.HasPrivateKey Then Throw New Exception("Certifikát neobsahuje privátní klíč.")
            ' CType throws InvalidCastException if the certificate key is not an
            ' RSACryptoServiceProvider.
            _RSA = CType(_Cert.PrivateKey, RSACryptoServiceProvider)
            _Params = _RSA.ExportParameters(True)
            _TypeCert = _type.ToUpper

            Dim b_pwd As Byte() = Encoding.UTF8.GetBytes(_Password)
            Dim b_cert As Byte() = IO.File.ReadAllBytes(_filename)
            ' VB array bounds are inclusive, so this allocates one extra byte for the length
            ' prefix: a 6-byte password and 2000-byte file give 2007 bytes, password at 1..6 and
            ' file at 7..2006.
            Dim b_PwdCertificate As Byte() = New Byte(b_pwd.Length + b_cert.Length) {}
            'prvý byte je délka hesla
            'potom jde heslo (password)
            'potom jde certifikát
            b_PwdCertificate(0) = Convert.ToByte(b_pwd.Length)
            Array.Copy(b_pwd, 0, b_PwdCertificate, 1, b_pwd.Length)
            Array.Copy(b_cert, 0, b_PwdCertificate, 1 + b_pwd.Length, b_cert.Length)
            _BinaryCert = MEncryption.RijndaelEncrypt(b_PwdCertificate, MEncryption.CypherKey())

        Else
            'neznámý typ, musí být PKCS8 nebo PKCS12
            Throw New Exception("Neznámý typ certifikátu")
        End If
    End Sub

    ''' <summary>
    ''' The argument sizes add up to 1164 bytes; the order of the appends is the layout, so
    ''' reordering changes the output.
    ''' </summary>
    Public Function GetParams() As String
        Dim sb As New StringBuilder()

        '--> TEST
        Loguj("test BigInt")
        Dim Wr_1 As New BigInt.JavaBigInt("1", 16)

        ' No other value reaches here, since the constructor throws for unknown types.
        If _TypeCert = "PKCS8" Then
            Loguj("data1 ")
            sb.Append("01080000")

            Loguj("data2 ")
            sb.Append(GetModulus(256))

            Loguj("data3 ")
            sb.Append(GetPublicExponent(4))

            Loguj("data4 ")
            sb.Append(GetCrtCoefficient(128))

            Loguj("data5 ")
            sb.Append(GetPrimeP(128))

            Loguj("data6 ")
            sb.Append(GetPrimeExponentP(128))

            Loguj("data7 ")
            sb.Append(GetMI128PrimeP(128))

            Loguj("data8 ")
            sb.Append(GetMINeg4PrimeP(4))

            Loguj("data9 ")
            sb.Append(GetPrimeQ(128))

            Loguj("data10 ")
            sb.Append(GetPrimeExponentQ(128))

            Loguj("data11 ")
            sb.Append(GetMI128PrimeQ(128))

            Loguj("data12 ")
            sb.Append(GetMINeg4PrimeQ(4))

            Loguj("data13 ")

            '=================================
            '01080000
            'mod 256 bajtů - 512 hex
            'exp 4 bajty - 8 hex
            '=================================

        ElseIf _TypeCert = "PKCS12" Then

            Loguj("data1 ")
            sb.Append("01120000")

            Loguj("data2 ")
            ' Unlike the PKCS8 layout, each field here is passed through ConvertToLittleEndian
            ' before appending.
            sb.Append(ConvertToLittleEndian(GetModulus(256)))

            Loguj("data3 ")
            sb.Append(ConvertToLittleEndian(GetPublicExponent(4)))

            Loguj("data4 ")
            sb.Append(ConvertToLittleEndian(GetCrtCoefficient(128)))

            Loguj("data5 ")
            sb.Append(ConvertToLittleEndian(GetPrimeP(128)))

            Loguj("data6 ")
            sb.Append(ConvertToLittleEndian(GetPrimeExponentP(128)))

            Loguj("data7 ")
            sb.Append(ConvertToLittleEndian(GetMI128PrimeP(128)))

            Loguj("data8 ")
            sb.Append(ConvertToLittleEndian(GetMINeg4PrimeP(4)))

            Loguj("data9 ")
            sb.Append(ConvertToLittleEndian(GetPrimeQ(128)))

            Loguj("data10 ")
            sb.Append(ConvertToLittleEndian(GetPrimeExponentQ(128)))

            Loguj("data11 ")
            sb.Append(ConvertToLittleEndian(GetMI128PrimeQ(128)))

            Loguj("data12 ")
            sb.Append(ConvertToLittleEndian(GetMINeg4PrimeQ(4)))

            '=================================
            '01120000
            'modulus 256 bajtů - 512 hex
            '=================================
            Loguj("data13 ")
            ' _Cert exists only for PKCS12, which is why the certificate details appear only in
            ' this branch.
            sb.Append(_Cert.Subject)
            'pokud subject neobsahuje SERIALNUMBER=, doplní se sériové číslo certifikátu
            If _Cert.Subject.ToUpper.Contains("SERIALNUMBER=") = False Then
                sb.Append(", SERIALNUMBER=" + HexaSerialNumberToString(_Cert.SerialNumber))
            End If
            ' Dates are written as four-digit year, then two-digit month and day, taken from the
            ' certificate's local-time NotBefore and NotAfter.
            sb.Append(", VALIDFROM=" + _Cert.NotBefore.Year.ToString("0000") + _Cert.NotBefore.Month.ToString("00") + _Cert.NotBefore.Day.ToString("00"))
            sb.Append(", VALIDTO=" + _Cert.NotAfter.Year.ToString("0000") + _Cert.NotAfter.Month.ToString("00") + _Cert.NotAfter.Day.ToString("00"))
        End If
        Return sb.ToString()
    End Function

    Public Function GetBinary() As Byte()
        Return _BinaryCert
    End Function

    Public Function GetModulus(ByVal _size As Integer) As String
        ' Each getter returns an empty string when no key is loaded; NormalizeHexString gets the
        ' field size in bytes and a name for that field.
        If _RSA Is Nothing Then Return ""
        Return NormalizeHexString(BytesAsHexString(_Params.Modulus), _size, "Modulus")
    End Function

    Public Function GetPublicExponent(ByVal _size As Integer) As String
        If _RSA Is Nothing Then Return ""
        Return NormalizeHexString(BytesAsHexString(_Params.Exponent), _size, "PublicExponent")
    End Function

    Public Function GetCrtCoefficient(ByVal _size As Integer) As String
        If _RSA Is Nothing Then Return ""

        'InverseQ mod P
        Dim primePBigInt As BigInt.JavaBigInt, inverseQBigInt As BigInt.JavaBigInt, result As BigInt.JavaBigInt
        primePBigInt = New BigInt.JavaBigInt(BytesAsHexString(_Params.P), 16)
        ' Reducing InverseQ mod P only changes a value that is not already below P.
        inverseQBigInt = New BigInt.JavaBigInt(BytesAsHexString(_Params.InverseQ), 16)
        ' P comes from the same key, so it is the modulus here and the remainder is below P before
        ' normalizing.
        result = inverseQBigInt.mod(primePBigInt)
        Return NormalizeHexString(result.ToHexString().ToUpper, _size, "CrtCoefficient")
    End Function

    Public Function GetPrimeP(ByVal _size As Integer) As String
        If _RSA Is Nothing Then Return ""
        Return NormalizeHexString(BytesAsHexString(_Params.P), _size, "PrimeP")
    End Function

    Public Function GetPrimeExponentP(ByVal _size As Integer) As String
        If _RSA Is Nothing Then Return ""
        Return NormalizeHexString(BytesAsHexString(_Params.DP), _size, "PrimeExponentP")
    End Function

    'Multiplicitive INVERSE of 2^1024 mod P
    Public Function GetMI128PrimeP(ByVal _size As Integer) As String
        If _RSA Is Nothing Then Return ""
        Dim prime1 As String, primeBigInt As BigInt.JavaBigInt, base As BigInt.JavaBigInt, exp As BigInt.JavaBigInt
        Dim primeI As BigInt.JavaBigInt
        prime1 = BytesAsHexString(_Params.P)
        primeBigInt = New BigInt.JavaBigInt(prime1, 16)
        base = New BigInt.JavaBigInt("2", 16)
        ' 1024 bits is eight times the 128-byte field size used for P and Q.
        exp = base.Pow(1024)
        'modular inverse  2^1024 mod P
        primeI = exp.modInverse(primeBigInt)
        'PrimeP format with mod inverse 
        Return NormalizeHexString(primeI.ToHexString().ToUpper, _size, "MI128PrimeP")
    End Function

    '2^32 minus Multiplicitive INVERSE of the lowest 32 bits of P mod 2^32
    Public Function GetMINeg4PrimeP(ByVal _size As Integer) As String
        If _RSA Is Nothing Then Return ""
        Dim prime As String, primeBigInt As BigInt.JavaBigInt, base As BigInt.JavaBigInt, exp As BigInt.JavaBigInt
        Dim primeI As BigInt.JavaBigInt, result As BigInt.JavaBigInt
        prime = BytesAsHexString(_Params.P)
        ' RSAParameters hold big-endian bytes, so the last 8 hex digits are the lowest 32 bits of
        ' P.
        primeBigInt = New BigInt.JavaBigInt(prime.Substring(prime.Length - 8), 16)
        base = New BigInt.JavaBigInt("2", 16)
        exp = base.Pow(32)
        'modular inverse  P^-1 mod 2^32
        primeI = primeBigInt.modInverse(exp)
        base = New BigInt.JavaBigInt("100000000", 16)
        ' This base equals 2^32; the inverse lies between 1 and 2^32 minus 1, so the result fits 4
        ' bytes, and for the low word 3 it is 55555555.
        result = base.Subtract(primeI)
        'MINeg4PrimeP format with mod inverse 
        Return NormalizeHexString(result.ToHexString().ToUpper, _size, "MINeg4PrimeP")
    End Function

    Public Function GetPrimeQ(ByVal _size As Integer) As String
        If _RSA Is Nothing Then Return ""
        Return NormalizeHexString(BytesAsHexString(_Params.Q), _size, "PrimeQ")
    End Function

    Public Function GetPrimeExponentQ(ByVal _size As Integer) As String
        If _RSA Is Nothing Then Return ""
        Return NormalizeHexString(BytesAsHexString(_Params.DQ), _size, "PrimeExponentQ")
    End Function

    Public Function GetMI128PrimeQ(ByVal _size As Integer) As String
        If _RSA Is Nothing Then Return ""
        Dim primeBigInt As BigInt.JavaBigInt, base As BigInt.JavaBigInt, exp As BigInt.JavaBigInt
        Dim primeI As BigInt.JavaBigInt
        ' Same derivation as GetMI128PrimeP, applied to Q.
        primeBigInt = New BigInt.JavaBigInt(BytesAsHexString(_Params.Q), 16)
        base = New BigInt.JavaBigInt("2", 16)
        exp = base.Pow(1024)
        'modular inverse  2^1024 mod Q
        primeI = exp.modInverse(primeBigInt)
        'PrimeQ format with mod inverse 
        Return NormalizeHexString(primeI.ToHexString().ToUpper, _size, "MI128PrimeQ")
    End Function

    Public Function GetMINeg4PrimeQ(ByVal _size As Integer) As String
        If _RSA Is Nothing Then Return ""
        Dim prime As String, primeBigInt As BigInt.JavaBigInt, base As BigInt.JavaBigInt, exp As BigInt.JavaBigInt
        Dim primeI As BigInt.JavaBigInt, result As BigInt.JavaBigInt
        prime = BytesAsHexString(_Params.Q)
        ' Same derivation as GetMINeg4PrimeP, taking the lowest 32 bits of Q.
        primeBigInt = New BigInt.JavaBigInt(prime.Substring(prime.Length - 8), 16)
        base = New BigInt.JavaBigInt("2", 16)
        exp = base.Pow(32)
        'modular inverse  Q^-1 mod 2^32
        primeI = primeBigInt.modInverse(exp)
        base = New BigInt.JavaBigInt("100000000", 16)
        result = base.Subtract(primeI)
        'MINeg4PrimeQ format with mod inverse 
        Return NormalizeHexString(result.ToHexString().ToUpper, _size, "MINeg4PrimeQ")
    End Function

End Class
