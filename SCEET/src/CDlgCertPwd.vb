''' <summary>
''' Password prompt opened with ShowDialog; CCertEET reads its txtPassword only after OK.
''' </summary>
Public Class CDlgCertPwd

End Class
