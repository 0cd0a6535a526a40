Namespace Utils

    ''' <summary>Byte, hex and text conversions of the driver and the settings.</summary>
    Public NotInheritable Class Converter

        ''' <summary>Low byte first: a big-endian field at b(i) is read as (b(i + 1), b(i)).</summary>
        Public Shared Function Bytes_To_UShort(lo As Byte, hi As Byte) As UShort
            Return (CUShort(hi) << 8) Or lo
        End Function

        ''' <summary>Low byte first, as Bytes_To_UShort.</summary>
        Public Shared Function Bytes_To_Short(lo As Byte, hi As Byte) As Short
            Return BitConverter.ToInt16(BitConverter.GetBytes(Bytes_To_UShort(lo, hi)), 0)
        End Function

        ''' <summary>High word first: (&amp;H01, &amp;H0008) gives &amp;H010008.</summary>
        Public Shared Function UShorts_To_Integer(hi As UShort, lo As UShort) As Integer
            Return (CInt(hi) << 16) Or lo
        End Function

        Public Shared Function GetBit(b As Byte, bit As Integer) As Boolean
            Return ((b >> bit) And 1) = 1
        End Function

        ''' <summary>A value as text for the log; array items are joined by ";" as a written value is entered.</summary>
        Public Shared Function AllToString(o As Object) As String
            If o Is Nothing Then Return String.Empty
            If TypeOf o Is Array Then Return String.Join(";", DirectCast(o, Array).Cast(Of Object)().Select(AddressOf AllToString))
            Return o.ToString()
        End Function

        ''' <summary>"0AFF" for {&amp;H0A, &amp;HFF}; Nothing stays Nothing.</summary>
        Public Shared Function BytesToHexString(bytes As Byte()) As String
            If bytes Is Nothing Then Return Nothing
            Return BitConverter.ToString(bytes).Replace("-", "")
        End Function

        Public Shared Function HexStringToBytes(s As String) As Byte()
            If s Is Nothing Then Return Nothing
            Dim res(s.Length \ 2 - 1) As Byte
            For i As Integer = 0 To res.Length - 1
                res(i) = Convert.ToByte(s.Substring(i * 2, 2), 16)
            Next
            Return res
        End Function

    End Class

End Namespace
