''' <summary>
''' Main window: the user picks a type and a file, Load builds a CCertEET and shows its parameter
''' string, and Save writes that certificate's encrypted bundle to a chosen file. The certificate is
''' kept in _Cert between the two clicks, so Save relies on an earlier successful Load, and errors
''' from either step go to ShowError.
''' </summary>
Public Class CFrmMain

    Dim _Cert As CCertEET = Nothing

    Private Sub CFrmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Index 0 is PKCS8, the default that the PKCS8 form test relies on.
        cboType.SelectedIndex = 0
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
        If dlgOpen.ShowDialog() = DialogResult.OK Then txtFile.Text = dlgOpen.FileName
    End Sub

    Private Sub btnLoad_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLoad.Click
        Try
            ' The combo text becomes the type, so an item must read PKCS8 or PKCS12 in any letter
            ' case.
            Dim lo_cert As New CCertEET(cboType.Text, txtFile.Text, Me)
            txtParams.Text = lo_cert.GetParams()
            ' _Cert is replaced only after GetParams succeeds, so a failed load keeps the earlier
            ' certificate.
            _Cert = lo_cert
            ' Only a PKCS12 certificate has the encrypted password and certificate to save.
            btnSave.Enabled = _Cert.GetBinary() IsNot Nothing
        Catch ex As Exception
            ShowError(ex.Message)
        End Try
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        If dlgSave.ShowDialog() <> DialogResult.OK Then Return
        Try
            IO.File.WriteAllBytes(dlgSave.FileName, _Cert.GetBinary())
        Catch ex As Exception
            ShowError(ex.Message)
        End Try
    End Sub

End Class
