''' <summary>
''' Modal dialog whose txtError shows a failure message and which btnClose dismisses.
''' </summary>
Public Class CDlgError

End Class
