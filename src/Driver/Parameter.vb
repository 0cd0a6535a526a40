' Holds one parameter of a connection TPDU as a type code followed by value bytes. The value size
' is fixed by the code in the constructor rather than read from the input, and TPDU steps past
' each parsed parameter by that size plus two.
Imports Landador.Utils

Namespace Driver
Friend Class Parameter
    Private mCode As ParameterType
    Private mValue As List(Of Byte) = New List(Of Byte)

    ''' <summary>
    ''' The layout at index is code, then length, then value. The length byte is skipped, and the
    ''' value is copied from index + 2 for as many bytes as the constructor allotted. An undefined
    ''' code returns Nothing, which ends TPDU's parameter loop.
    ''' </summary>
    Public Shared Function GetFromBytes(ByVal bytes As Byte(), ByVal index As Integer) As Parameter
        Dim res As Parameter = Nothing
        Dim code As Byte = bytes(index)
        If [Enum].IsDefined(GetType(ParameterType), code) = True Then
            res = New Parameter(code)
            For i As Integer = 0 To res.Value.Count - 1
                res.Value(i) = bytes(index + 1 + i + 1)
            Next
        End If
        Return res

    End Function

    ''' <summary>
    ''' TPDUSize gets one zero placeholder byte and both TSAP codes get two; any other code gets no
    ''' value, so its Length is 0.
    ''' </summary>
    Sub New(ByVal code As ParameterType)
        mCode = code
        Select Case mCode
            Case ParameterType.TPDUSize
                mValue.Add(Nothing)

            Case ParameterType.TSAP_IDcallingTSAP, ParameterType.TSAP_IDcalledTSAP
                mValue.Add(Nothing)
                mValue.Add(Nothing)

        End Select
    End Sub

    ReadOnly Property Code As ParameterType
        Get
            Return mCode
        End Get
    End Property

    ReadOnly Property Length As Byte
        Get
            Return CByte(mValue.Count)
        End Get
    End Property

    ReadOnly Property Value As List(Of Byte)
        Get
            Return mValue
        End Get
    End Property

    ReadOnly Property Bytes As List(Of Byte)
        Get
            Dim res As New List(Of Byte) From {mCode, Length}
            res.AddRange(mValue)
            Return res
        End Get
    End Property
End Class
End Namespace
