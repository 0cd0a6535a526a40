' Converts a protocol data unit between raw bytes and an object. GetFromBytes validates a received
' buffer and splits it into header fields, a PDU_Parameter and a PDU_Data, while Bytes rebuilds
' the byte layout from the same fields. Both sides use a 10-byte header, which grows to 12 bytes
' with a two-byte error code for Type2 and Type3, followed by the parameter block and then the
' data block. When serializing, the header length fields come from the blocks' real sizes; when
' parsing they are trusted once a bounds check passes.
Imports Landador.Utils
Imports Landador.Extensions

Namespace Driver
Friend Class PDU
    Public Const MAX_PDU_SIZE = 212

    Private mType As PDU_Type = PDU_Type.Type1
    Private mSequenceNumber As UInt16 = 0
    Private mErrorCode As UInt16 = 0
    Private mParameter As PDU_Parameter = Nothing
    Private mData As PDU_Data = Nothing


    ''' <summary>
    ''' Returns Nothing for a buffer under 10 bytes, a first byte other than &amp;H32, an undefined
    ''' type byte, a Type2/Type3 buffer under 12 bytes, or declared lengths that run past the end.
    ''' Extra trailing bytes are ignored.
    ''' </summary>
    Public Shared Function GetFromBytes(bytes() As Byte, isBitAddress As Boolean) As PDU
        Dim newPdu As PDU = Nothing

        If (bytes.Length < 10) Then
            Return Nothing
        Else
            If (bytes(0) <> &H32) Then
                ' protocol id != S7
            Else
                Dim _type = bytes(1)
                If Not System.Enum.IsDefined(GetType(PDU_Type), _type) Then
                    ' error type not recognized
                Else
                    newPdu = New PDU
                    newPdu.Type = CType(_type, PDU_Type)

                    ' PDU Reference, il numero deve essere incrementato per ogni
                    ' nuova PDU, PLC risponde con lo stesso numero
                    newPdu.SequenceNumber = Converter.Bytes_To_UShort(bytes(5), bytes(4))

                    ' Lunghezza Parameter
                    Dim lenParameter = Converter.Bytes_To_UShort(bytes(7), bytes(6))
                    ' Lunghezza Data -> lettura = 0, write = 0 fino alla risposta
                    Dim lenData = Converter.Bytes_To_UShort(bytes(9), bytes(8))
                    ' The blocks start right after the header; for Type2/Type3 the error code
                    ' pushes them two bytes further.
                    Dim offset = 10

                    If (newPdu.Type = PDU_Type.Type2) OrElse (newPdu.Type = PDU_Type.Type3) Then
                        If bytes.Length < 12 Then
                            Return Nothing
                        End If
                        newPdu.ErrorCode = Converter.Bytes_To_UShort(bytes(11), bytes(10))
                        offset += 2
                    End If

                    ' Example: a Type2 PDU with 2 parameter bytes and 4 data bytes needs 12 + 2 +
                    ' 4 = 18 bytes, so a 17-byte buffer is rejected here.
                    If offset + CInt(lenParameter) + CInt(lenData) > bytes.Length Then
                        Return Nothing
                    End If

                    If lenParameter > 0 Then
                        Dim paramBuf(lenParameter - 1) As Byte
                        Array.Copy(bytes, offset, paramBuf, 0, lenParameter)
                        newPdu.Parameter = PDU_Parameter.GetFromBytes(paramBuf)
                    End If

                    If lenData > 0 Then
                        Dim dataBuf(lenData - 1) As Byte
                        ' Data sits directly after the parameter block, so its source offset adds
                        ' the parameter length.
                        Array.Copy(bytes, offset + lenParameter, dataBuf, 0, lenData)
                        newPdu.Data = PDU_Data.GetFromBytes(dataBuf, isBitAddress)
                    End If

                End If
            End If
        End If

        Return newPdu
    End Function

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The length fields at indices 6–7 and 8–9 are written as zero placeholders and patched once
    ''' each block is appended. A missing parameter or data block therefore leaves its length at
    ''' zero.
    ''' </summary>
    Public ReadOnly Property Bytes As List(Of Byte)
        Get
            Dim byts As New List(Of Byte)

            byts.Add(&H32)

            ' The type is written as one byte at index 1, the position GetFromBytes checks against
            ' PDU_Type.
            byts.Add(CByte(mType))
            ' reserved
            byts.Add(0)
            byts.Add(0)

            ' sequence number
            byts.Add(mSequenceNumber.HiByte)
            byts.Add(mSequenceNumber.LoByte)

            ' length param
            byts.Add(0) ' hi
            byts.Add(0) 'lo

            ' length data
            byts.Add(0) ' hi
            byts.Add(0) 'lo

            ' Error codes
            If (mType = PDU_Type.Type2) OrElse (mType = PDU_Type.Type3) Then
                ' Same Type2/Type3 rule as in GetFromBytes, so a serialized response parses back
                ' with its blocks at offset 12.
                byts.Add(mErrorCode.HiByte)
                byts.Add(mErrorCode.LoByte)
            End If


            If mParameter IsNot Nothing Then
                'Param
                Dim paramBytes = mParameter.Bytes
                byts.AddRange(paramBytes)

                ' Param Length
                Dim paramLen As UInt16 = CUShort(paramBytes.Count)
                ' Fixed indices work because the six bytes before the length fields (id, type, two
                ' reserved, sequence number) never change size.
                byts(6) = paramLen.HiByte
                byts(7) = paramLen.LoByte
            End If

            If mData IsNot Nothing Then

                'Data
                Dim dataBytes = mData.Bytes
                byts.AddRange(dataBytes)

                ' Data Length
                Dim dataLen As UInt16 = CUShort(dataBytes.Count)
                byts(8) = dataLen.HiByte
                byts(9) = dataLen.LoByte
            End If

            Return byts
        End Get
    End Property


    Public Property Type As PDU_Type
        Get
            Return mType
        End Get
        Set(value As PDU_Type)
            mType = value
        End Set
    End Property

    Public Property SequenceNumber As UInt16
        Get
            Return mSequenceNumber
        End Get
        Set(value As UInt16)
            mSequenceNumber = value
        End Set
    End Property

    Public Property ErrorCode() As UInt16
        Get
            Return mErrorCode
        End Get
        Set(value As UInt16)
            mErrorCode = value
        End Set
    End Property

    Public Property Parameter() As PDU_Parameter
        Get
            Return mParameter
        End Get
        Set(value As PDU_Parameter)
            mParameter = value
        End Set
    End Property

    Public Property Data() As PDU_Data
        Get
            Return mData
        End Get
        Set(value As PDU_Data)
            mData = value
        End Set
    End Property

End Class
End Namespace
