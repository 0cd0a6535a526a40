' Form for testing address parsing. It takes each line of the input box, parses it as an
' S7-300/400 variable address, and lists either the parser's error message or a summary of the
' parsed variable, one result line per input line. On load the input is filled with sample
' addresses.
Imports Landador.Driver
Friend Class frmTestParsing
    Private Sub btnParse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnParse.Click
        txtResult.Clear()
        Dim separators As String()
        Dim chunks As String()
        Dim chunk As String
        Dim ris As Variabile
        Dim error_message As String
        Dim result As String = String.Empty
        ' CrLf is listed before Lf so that Windows line endings split cleanly. Lf alone covers
        ' pasted Unix text. StringSplitOptions.None keeps blank lines, which are passed to the
        ' parser like any other line.
        separators = New String() {ControlChars.CrLf, ControlChars.Lf}
        chunks = txtStringa.Text.Split(separators, StringSplitOptions.None)
        Dim cpuType As CpuTypes = CpuTypes.S7_300_400

        For Each chunk In chunks
            error_message = String.Empty
            ris = DriverProtocollo.GetVarFromString(cpuType, chunk, error_message)
            If ris Is Nothing Then
                result &= error_message & ControlChars.CrLf
            Else
                ' Each result reads as the address formatted for the CPU type, then the data type
                ' name, an optional "[length]", and the refresh time.
                Dim s As String = ris(cpuType) & " " & CType(ris.TipoDati, ProtocolDataType).ToString
                If Not String.IsNullOrEmpty(ris.LengthToString) Then
                    s &= " [" & ris.LengthToString & "]"
                End If
                s &= " " & ris.RefreshTime.ToString
                result &= s & ControlChars.CrLf
            End If
        Next
        txtResult.Text = result
    End Sub

    Private Sub frmLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The samples cover the E, A, M, DB and V areas in bit, byte, word and double-word forms,
        ' and the first sample carries a bracketed length. The last sample has no trailing line
        ' break, so splitting creates no empty final entry.
        Me.txtStringa.Text = "E0.6[5]" & ControlChars.CrLf & _
                             "E0.6" & ControlChars.CrLf & _
                             "EB8" & ControlChars.CrLf & _
                             "EW5" & ControlChars.CrLf & _
                             "ED6" & ControlChars.CrLf & _
                             "A3.4" & ControlChars.CrLf & _
                             "AB8" & ControlChars.CrLf & _
                             "AW5" & ControlChars.CrLf & _
                             "AD6" & ControlChars.CrLf & _
                             "M3.4" & ControlChars.CrLf & _
                             "MB8" & ControlChars.CrLf & _
                             "MW5" & ControlChars.CrLf & _
                             "MD6" & ControlChars.CrLf & _
                             "DB4.DBX7.3" & ControlChars.CrLf & _
                             "DB4.DBB7" & ControlChars.CrLf & _
                             "DB4.DBW7" & ControlChars.CrLf & _
                             "DB4.DBD7" & ControlChars.CrLf & _
                             "V3.4" & ControlChars.CrLf & _
                             "VB8" & ControlChars.CrLf & _
                             "VW5" & ControlChars.CrLf & _
                             "VD6"
    End Sub

End Class
