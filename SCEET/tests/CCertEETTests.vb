Imports System.Globalization
Imports System.IO
Imports System.Numerics
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports Xunit

' One class, so that the tests, which show forms and answer modal dialogs, run one at a time.
Public Class CCertEETTests

    ''' <summary>
    ''' Both data files sit under the test output folder, and Password must open cert.p12.
    ''' </summary>
    Private Shared ReadOnly KeyFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "key.der")
    Private Shared ReadOnly CertFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "cert.p12")
    Private Const Password As String = "heslo123"

    ' Xvfb resets when its last client leaves, and a form's first font briefly opens and closes
    ' a display of its own; WinForms' lasting connection, made first, keeps the server up.
    Shared Sub New()
        Application.DoEvents()
    End Sub

    ' Both files hold the same key; the certificate's public key gives the modulus.
    Private Shared Function KeyModulus() As Byte()
        ' Only the public key is read here, so no Exportable flag is needed.
        Dim cert As New X509Certificate2(CertFile, Password)
        Return CType(cert.PublicKey.Key, RSA).ExportParameters(False).Modulus
    End Function

    Private Shared Function Hex(ByVal _params As String, ByVal _start As Integer, ByVal _length As Integer) As BigInteger
        ' The leading "0" keeps a first digit of 8 to F from being parsed as a negative
        ' two's-complement value.
        Return BigInteger.Parse("0" & _params.Substring(_start, _length), NumberStyles.HexNumber)
    End Function

    ' Answers the next modal dialog of type T from the message loop that shows it.
    Private Shared Sub WhenShown(Of T As Form)(ByVal answer As Action(Of T))
        ' The timer ticks on the UI message loop, including the nested loop a modal ShowDialog
        ' runs, so it can find the dialog while the call that opened it still blocks.
        Dim timer As New Timer() With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' Requiring Modal and Visible stops WhenShown(Of Form) from
                                   ' matching the non-modal main form.
                                   Dim dlg As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Modal AndAlso f.Visible)
                                   If dlg Is Nothing Then Return
                                   ' Disposing on the first match answers exactly one dialog.
                                   timer.Dispose()
                                   answer(dlg)
                               End Sub
        timer.Start()
    End Sub

    <Fact>
    Public Sub MainFormLoadsPkcs8Key()
        Using form As New CFrmMain()
            form.Show()
            form.txtFile.Text = KeyFile
            form.btnLoad.PerformClick()
            Assert.StartsWith("01080000", form.txtParams.Text)
            Assert.False(form.btnSave.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Pkcs8ParamsHoldTheKeyAndItsMontgomeryConstants()
        Dim params As String = New CCertEET("PKCS8", KeyFile, New CFrmMain()).GetParams()
        ' The field sizes are 256 + 4 + 128×7 + 4×2 = 1164 bytes, so the header plus two hex
        ' digits per byte gives 2336 characters.
        Assert.Equal(8 + 2 * 1164, params.Length)
        ' The offsets follow the field order: modulus at 8, exponent at 520, CRT coefficient at
        ' 528, P at 784, its exponent at 1040, its inverse at 1296, its 4-byte constant at 1552,
        ' and then Q at 1560.
        Dim n As BigInteger = Hex(params, 8, 512), p As BigInteger = Hex(params, 784, 256), q As BigInteger = Hex(params, 1560, 256)
        Assert.Equal(BitConverter.ToString(KeyModulus()).Replace("-", ""), params.Substring(8, 512))
        Assert.Equal(n, p * q)
        Assert.Equal(BigInteger.One, Hex(params, 1296, 256) * BigInteger.Pow(2, 1024) Mod p)
        ' With m = -P^-1 mod 2^32, P·m ≡ -1, which is 2^32 - 1.
        Assert.Equal(BigInteger.Pow(2, 32) - 1, p * Hex(params, 1552, 8) Mod BigInteger.Pow(2, 32))
        Assert.Equal(BigInteger.One, Hex(params, 2072, 256) * BigInteger.Pow(2, 1024) Mod q)
        ' Each field is padded to its size, and a value one digit too long is refused.
        Assert.Equal("0ABC", NormalizeHexString("ABC", 2, "Modulus"))
        Assert.Equal("Modulus size error: 3 > 2!", Assert.Throws(Of Exception)(Function() NormalizeHexString("ABCDE", 2, "Modulus")).Message)
        ' Each step of GetParams is written to the program's log.
        Dim logFile As String = Global.SCEET.My.MyProject.Application.Log.DefaultFileLogWriter.FullLogFileName
        ' The log ends with the message from the last Loguj call in the PKCS8 branch.
        Assert.EndsWith(vbTab & "data13 " & Environment.NewLine, File.ReadAllText(logFile))
    End Sub

    <Fact>
    Public Sub MainFormLoadsPkcs12AndSavesTheEncryptedBundle()
        Dim bundleFile As String = Path.GetTempFileName()
        ' Deleting the new temporary file leaves a unique path, so any file found there later was
        ' written by Save.
        File.Delete(bundleFile)
        Using form As New CFrmMain()
            form.Show()
            form.cboType.SelectedIndex = 1
            form.txtFile.Text = CertFile
            WhenShown(Of CDlgCertPwd)(Sub(dlg)
                                          dlg.txtPassword.Text = Password
                                          dlg.btnOK.PerformClick()
                                      End Sub)
            form.btnLoad.PerformClick()

            Dim params As String = form.txtParams.Text
            Dim modulus As Byte() = KeyModulus()
            ' The expected modulus reverses the bytes within each 4-byte group, not across all 256
            ' bytes.
            For i As Integer = 0 To modulus.Length - 1 Step 4
                Array.Reverse(modulus, i, 4)
            Next
            Assert.StartsWith("01120000" & BitConverter.ToString(modulus).Replace("-", ""), params)
            ' The tail checks the subject, the serial number and the year-month-day dates that
            ' follow the last key field.
            Assert.EndsWith("CN=SCEET test, SERIALNUMBER=258, VALIDFROM=20260101, VALIDTO=20360101", params)

            ' The save dialog opens with the focus on its file name, as a user finds it.
            WhenShown(Of Form)(Sub(dlg)
                                   dlg.ActiveControl.Text = bundleFile
                                   dlg.AcceptButton.PerformClick()
                               End Sub)
            form.btnSave.PerformClick()
        End Using

        Dim bundle As Byte() = File.ReadAllBytes(bundleFile)
        File.Delete(bundleFile)
        Using rijndael As New RijndaelManaged()
            rijndael.Key = MEncryption.CypherKey()
            ' RijndaelEncrypt puts the 16-byte IV in front of the cipher text.
            rijndael.IV = bundle.Take(16).ToArray()
            Dim plain As Byte() = rijndael.CreateDecryptor().TransformFinalBlock(bundle, 16, bundle.Length - 16)
            ' The expected plaintext is the length byte, the password and the whole file; CByte of
            ' the character count equals the UTF-8 byte count because the password is ASCII.
            Dim expected As Byte() = {CByte(Password.Length)}.Concat(Text.Encoding.UTF8.GetBytes(Password)).Concat(File.ReadAllBytes(CertFile)).ToArray()
            Assert.Equal(expected, plain)
        End Using
    End Sub

    <Fact>
    Public Sub MainFormShowsLoadErrorsInTheErrorDialog()
        Dim shown As String = Nothing
        Using form As New CFrmMain()
            form.Show()
            ' With the default PKCS8 type, an empty path makes the key load fail and brings up the
            ' error dialog.
            form.txtFile.Text = ""
            WhenShown(Of CDlgError)(Sub(dlg)
                                        shown = dlg.txtError.Text
                                        dlg.btnClose.PerformClick()
                                    End Sub)
            form.btnLoad.PerformClick()
        End Using
        Assert.StartsWith("Chyba čtení formátu PKCS8", shown)
    End Sub

    <Fact>
    Public Sub UnknownTypeAndCancelledPasswordThrow()
        ' Nothing can stand in for the form because an unknown type throws before the form is
        ' used.
        Assert.Equal("Neznámý typ certifikátu", Assert.Throws(Of Exception)(Function() New CCertEET("DER", KeyFile, Nothing)).Message)
        Using form As New CFrmMain()
            ' Cancel makes the constructor throw before any file is read.
            WhenShown(Of CDlgCertPwd)(Sub(dlg) dlg.btnCancel.PerformClick())
            Assert.Equal("Přerušeno uživatelem", Assert.Throws(Of Exception)(Function() New CCertEET("PKCS12", CertFile, form)).Message)
        End Using
    End Sub

    <Fact>
    Public Sub LoadRSAPrivateKeyNamesWhereTheFileIsWrong()
        Dim file As String = Path.GetTempFileName()
        Dim errMsg As String = Nothing
        Try
            IO.File.WriteAllBytes(file, {&H4, &H82, &H1, &H0})
            Assert.Null(PKCS8.LoadRSAPrivateKey(file, errMsg))
            ' These four bytes are refused at the first check, which reports "#1".
            Assert.Equal("#1", errMsg)
            ' The first 22 bytes of a valid key get past the early checks and fail at step 6.
            IO.File.WriteAllBytes(file, IO.File.ReadAllBytes(KeyFile).Take(22).ToArray())
            Assert.Null(PKCS8.LoadRSAPrivateKey(file, errMsg))
            Assert.StartsWith("#6:", errMsg)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

End Class
