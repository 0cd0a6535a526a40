Namespace Driver
    Public Module DriverCommon
        ''' <summary>
        ''' Two packed BCD bytes to their value: hi holds thousands and hundreds, lo tens and units.
        ''' </summary>
        Public Function BCD2Integer(ByVal lo As Byte, Optional ByVal hi As Byte = 0) As Integer
            Return (hi >> 4) * 1000 + (hi And &HF) * 100 + (lo >> 4) * 10 + (lo And &HF)
        End Function

        ''' <summary>
        ''' 0..9999 to two packed BCD bytes: (0) tens and units, (1) thousands and hundreds.
        ''' </summary>
        Public Function Integer2BCD(ByVal v As Integer) As Byte()
            Return New Byte() {CByte(((v \ 10) Mod 10) * 16 + v Mod 10), CByte(((v \ 1000) Mod 10) * 16 + (v \ 100) Mod 10)}
        End Function

        ''' <summary>
        ''' Value equality: numbers of different types compare by value, arrays element by element.
        ''' </summary>
        Public Function Equals(ByVal a As Object, ByVal b As Object) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            If TypeOf a Is Array AndAlso TypeOf b Is Array Then
                Dim x As Array = DirectCast(a, Array), y As Array = DirectCast(b, Array)
                If x.Length <> y.Length Then Return False
                For i As Integer = 0 To x.Length - 1
                    If Not Equals(x.GetValue(i), y.GetValue(i)) Then Return False
                Next
                Return True
            End If
            If isNumero(a) AndAlso isNumero(b) Then Return CDbl(a) = CDbl(b)
            Return a.Equals(b)
        End Function

        Private Function isNumero(ByVal o As Object) As Boolean
            Dim tc As TypeCode = Type.GetTypeCode(o.GetType())
            Return tc >= TypeCode.SByte AndAlso tc <= TypeCode.Decimal
        End Function
    End Module
End Namespace
