' Parses and rebuilds a data block made of a one-byte error code, a one-byte data kind, a two-byte
' length and a payload. GetFromBytes is the only parser and decides how much of the header is
' present. Bytes writes the four header fields back at the same offsets GetFromBytes reads them
' from, then appends the payload. ToString and ErrorCodeToString only format the stored fields.
Imports Landador.Utils
Imports Landador.Extensions

Namespace Driver
Friend Class PDU_Data
    Private mErrorCode As Byte = PDU_DataErrorCodes.NoError
    Private mDataKinds As Byte
    Private mLength As UShort
    Private mData As Byte()

    ''' <summary>
    ''' There are three outcomes: an empty array gives Nothing, 1 to 3 bytes give an object holding
    ''' only the error code with Data left Nothing, and 4 or more bytes are fully parsed. For
    ''' example, 7 bytes declaring Length 3 with isBitAddress False give a 3-byte Data, but with
    ''' isBitAddress True byteLen becomes 1, which does not match the 3 trailing bytes, so Nothing
    ''' is returned.
    ''' </summary>
    Public Shared Function GetFromBytes(ByVal bytes As Byte(), ByVal isBitAddress As Boolean) As PDU_Data
        Dim res As PDU_Data = Nothing
        If bytes.Length = 0 Then
            Return Nothing
        ElseIf bytes.Length < 4 Then
            res = New PDU_Data
            res.ErrorCode = bytes(0)

        Else
            res = New PDU_Data
            res.ErrorCode = bytes(0)
            res.DataKinds = bytes(1)
            res.Length = Converter.Bytes_To_UShort(bytes(3), bytes(2))

            ' For bit addresses Length counts bits, rounded up to whole bytes: 16 gives 2, and 1
            ' (a single bit) gives 1.
            Dim byteLen As Integer = res.Length
            If isBitAddress Then
                byteLen = (byteLen + 7) \ 8
            End If
            ' The declared length must cover every trailing byte exactly, so both a shorter and a
            ' longer payload reject the whole block.
            If byteLen = bytes.Length - 4 Then
                Dim data(bytes.Length - 4 - 1) As Byte
                Array.Copy(bytes, 4, data, 0, bytes.Length - 4)
                res.Data = data

            Else
                Return Nothing

            End If

        End If
        Return res

    End Function

    ReadOnly Property Bytes As List(Of Byte)
        Get
            Dim res As New List(Of Byte) From {mErrorCode, mDataKinds, mLength.HiByte, mLength.LoByte}
            res.AddRange(mData)
            Return res
        End Get
    End Property

    Property ErrorCode As Byte
        Get
            Return mErrorCode
        End Get
        Set(ByVal value As Byte)
            mErrorCode = value
        End Set
    End Property

    Property DataKinds As Byte
        Get
            Return mDataKinds
        End Get
        Set(ByVal value As Byte)
            mDataKinds = value
        End Set
    End Property

    Property Length As UShort
        Get
            Return mLength
        End Get
        Set(ByVal value As UShort)
            mLength = value
        End Set
    End Property

    Property Data As Byte()
        Get
            Return mData
        End Get
        Set(ByVal value As Byte())
            mData = value
        End Set
    End Property

    ReadOnly Property ErrorCodeToString As String
        Get
            ' Any code other than NoError is shown as a decimal number, while ToString prints the
            ' same field in hex.
            Select Case mErrorCode
                Case PDU_DataErrorCodes.NoError : Return "No Error"
                Case Else : Return "Data Error: " & mErrorCode
            End Select
        End Get
    End Property

    Public Overrides Function ToString() As String
        Dim res As String = String.Empty
        res &= "Error Code: 0x" & mErrorCode.ToString("X2") & vbCrLf
        res &= "Data Kinds: 0x" & mDataKinds.ToString("X2") & vbCrLf
        res &= "Length:     " & mLength.ToString
        If mData IsNot Nothing Then
            res &= vbCrLf & "Data:       " & (BitConverter.ToString(mData))
        End If
        Return res

    End Function
End Class
End Namespace
