' Hex-string utilities for the SCEET program, plus a modal error dialog and a log writer. The log
' writer flushes after every entry.
Imports System.Text

Module ModuleSCEET

    Public Sub ShowError(ByVal fc_error As String)
        Dim frmError As New CDlgError
        frmError.txtError.Text = fc_error
        frmError.ShowDialog()
    End Sub

    Public Function BytesAsHexString(ByVal _data As Byte()) As String
        Dim i As Integer
        Dim fc_str As StringBuilder = New StringBuilder()

        ' Each byte becomes two uppercase hex digits in array order. For example, {&H0A, &HFF}
        ' gives "0AFF", and an empty array gives "".
        For i = 1 To _data.Length
            fc_str.Append(String.Format("{0:X2}", _data(i - 1)))
        Next

        Return fc_str.ToString()

    End Function

    Public Function NormalizeHexString(ByVal _text As String, ByVal _size As Integer, ByVal _name As String) As String

        ' (length + 1) \ 2 is the byte count, with an odd final digit rounded up. For example,
        ' "ABC" with _size 2 gives 2, which is accepted, and the result is left-padded to "0ABC".
        ' With _size 1 it throws instead.
        If (_text.Length + 1) \ 2 > _size Then
            Throw New Exception(_name & " size error: " & CStr((_text.Length + 1) \ 2) & " > " & _size.ToString() & "!")
        End If

        If _text.Length < _size * 2 Then
            For i As Integer = 1 To (_size * 2 - _text.Length)
                _text = "0" & _text
            Next
        End If

        Return _text

    End Function

    Public Function ConvertToLittleEndian(ByVal fc_data As String) As String
        Dim fc_return As String = ""
        Dim i As Integer

        ' Reverses the byte order inside each 8-digit group, so "11223344" becomes "44332211". The
        ' input length must be a multiple of 8, or Substring throws.
        For i = 0 To fc_data.Length - 1 Step 8
            fc_return &= fc_data.Substring(i + 6, 2)
            fc_return &= fc_data.Substring(i + 4, 2)
            fc_return &= fc_data.Substring(i + 2, 2)
            fc_return &= fc_data.Substring(i + 0, 2)
        Next

        Return fc_return

    End Function

    Public Sub Loguj(ByVal fc_text As String)
        My.Application.Log.WriteEntry(fc_text)
        ' The file log buffers its lines, and Mono does not flush it when the program ends.
        My.Application.Log.DefaultFileLogWriter.Flush()
    End Sub

    Public Function HexaSerialNumberToString(ByVal fc_serNum As String) As String
        Dim ser_num As Int64 = 0
        Dim i As Int64 = 1
        Dim pom As Int64

        ' Consumes two hex digits from the right, each worth 256 times the previous pair. For
        ' example, "0102" gives 2 + 1*256 = 258.
        While fc_serNum.Length > 0
            pom = Convert.ToInt64(fc_serNum.Substring(fc_serNum.Length - 2, 2), 16)
            fc_serNum = fc_serNum.Substring(0, fc_serNum.Length - 2)

            ser_num += pom * i
            i = 256 * i

        End While

        Return CStr(ser_num)
    End Function

End Module
