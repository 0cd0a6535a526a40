Imports System.Runtime.CompilerServices

Namespace Extensions

    Public Module StringExtensions
        ''' <summary>String.Format with the string as the format.</summary>
        <Extension()> Public Function FormatWith(format As String, ParamArray args() As Object) As String
            Return String.Format(format, args)
        End Function

        ''' <summary>True for Nothing, "" and blanks.</summary>
        <Extension()> Public Function IsEmptyOrWhiteSpace(s As String) As Boolean
            Return String.IsNullOrWhiteSpace(s)
        End Function

        <Extension()> Public Function IsNotEmptyOrWhiteSpace(s As String) As Boolean
            Return Not String.IsNullOrWhiteSpace(s)
        End Function
    End Module

    ''' <summary>Byte and word parts of the driver's numbers.</summary>
    Public Module Extensions
        <Extension()> Public Function LoByte(v As UShort) As Byte
            Return CByte(v And &HFFUS)
        End Function
        <Extension()> Public Function HiByte(v As UShort) As Byte
            Return CByte(v >> 8)
        End Function
        <Extension()> Public Function LoUShort(v As Integer) As UShort
            Return CUShort(v And &HFFFF)
        End Function
        <Extension()> Public Function HiUShort(v As Integer) As UShort
            Return CUShort((v >> 16) And &HFFFF)
        End Function
        ''' <summary>Replaces the low byte of the variable.</summary>
        <Extension()> Public Sub SetLoByte(ByRef v As UShort, b As Byte)
            v = (v And &HFF00US) Or b
        End Sub
        ''' <summary>Replaces the high byte of the variable.</summary>
        <Extension()> Public Sub SetHiByte(ByRef v As UShort, b As Byte)
            v = (v And &HFFUS) Or (CUShort(b) << 8)
        End Sub
        ''' <summary>Same bits: &amp;HFF gives -1.</summary>
        <Extension()> Public Function ToSByte(b As Byte) As SByte
            Return CSByte(If(b > 127, b - 256, b))
        End Function
        ''' <summary>Same bits: -1 gives &amp;HFF.</summary>
        <Extension()> Public Function ToByte(s As SByte) As Byte
            Return CByte(s And &HFF)
        End Function
    End Module

    Public Module ControlExtensions
        ''' <summary>Sets the value, held within Minimum..Maximum.</summary>
        <Extension()> Public Sub SetValue(n As NumericUpDown, value As Decimal)
            n.Value = Math.Max(n.Minimum, Math.Min(n.Maximum, value))
        End Sub
        ''' <summary>Sets the range and adds it to the control's tooltip.</summary>
        <Extension()> Public Sub AddMinMaxToToolTip(nud As NumericUpDown, tt As ToolTip, min As Decimal, max As Decimal)
            nud.Minimum = min
            nud.Maximum = max
            Dim testo As String = tt.GetToolTip(nud)
            tt.SetToolTip(nud, If(testo = "", "", testo & vbCrLf) & String.Format("Min: {0} - Max: {1}", min, max))
        End Sub
        <Extension()> Public Function IntegerValue(nud As NumericUpDown) As Integer
            Return CInt(nud.Value)
        End Function
    End Module

End Namespace
