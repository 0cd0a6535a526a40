' Encodes and decodes the parameter block of a PDU for three codes: Read and Write carry a single
' addressed item request, and OpenS7connection carries a length value. GetFromBytes picks the
' layout from the first byte and the buffer length and fills the properties, while Bytes writes
' the same layouts back. The byte offsets in the two methods must therefore stay aligned. A
' parameter with any other code serializes to just its code byte, and GetFromBytes returns Nothing
' for it.
Imports Landador.Utils
Imports Landador.Extensions

Namespace Driver
Friend Class PDU_Parameter
    Private mCode As PDU_ParameterCode = PDU_ParameterCode.OpenS7connection

    ''' <summary>
    ''' Written only in the OpenS7connection layout; the Read/Write layout does not include it.
    ''' </summary>
    Private mOpenS7connectionLength As UInt16

    ' Read / Write
    Private mRW_Requests As Byte = 1
    Private mRW_DataType As PDU_DataTypes
    Private mRW_Length As UInt16
    Private mRW_DB As UInt16
    Private mRW_AreaCode As ProtocolArea
    Private mRW_StartAddress As Integer

    ''' <summary>
    ''' Returns Nothing for an empty buffer, an unrecognized code, a Read/Write block that is
    ''' neither 14 nor 2 bytes long, or an OpenS7connection block under 8 bytes.
    ''' </summary>
    Public Shared Function GetFromBytes(bytes() As Byte) As PDU_Parameter
        Dim param As PDU_Parameter = Nothing

        If (bytes.Length < 1) Then
            Return Nothing
        End If

        Dim codeByte As Byte = bytes(0)

        Select Case codeByte
            Case PDU_ParameterCode.Read, PDU_ParameterCode.Write
                If (codeByte = PDU_ParameterCode.Read) Then
                    param = New PDU_Parameter(PDU_ParameterCode.Read)
                Else
                    param = New PDU_Parameter(PDU_ParameterCode.Write)
                End If

                ' The 14-byte form mirrors Bytes. It holds the code, the request count, three
                ' fixed bytes that are not checked here, the data type at 5, the length at 6–7,
                ' the DB at 8–9, the area at 10 and a three-byte address at 11–13.
                If bytes.Length = 14 Then
                    param.RW_Requests = bytes(1)
                    param.RW_DataType = CType(bytes(5), PDU_DataTypes)

                    ' (6) item count 
                    param.RW_Length = Converter.Bytes_To_UShort(bytes(7), bytes(6))
                    param.RW_DB = Converter.Bytes_To_UShort(bytes(9), bytes(8))
                    param.RW_AreaCode = CType(bytes(10), ProtocolArea)
                    param.RW_StartAddress = Converter.UShorts_To_Integer(bytes(11), Converter.Bytes_To_UShort(bytes(13), bytes(12)))
                ElseIf bytes.Length = 2 Then
                    ' The 2-byte form carries only the request count; data type, length, DB, area
                    ' and address keep their defaults.
                    param.RW_Requests = bytes(1)
                Else
                    Return Nothing
                End If

            Case PDU_ParameterCode.OpenS7connection
                param = New PDU_Parameter(PDU_ParameterCode.OpenS7connection)
                ' esempio risposta 4400000001000003EEC0

                ' normale parametro sono 8 byte
                If (bytes.Length < 8) Then
                    Return Nothing
                End If
                ' Only bytes 6–7 are kept; bytes 1–5 and anything past byte 7 are not checked.
                param.OpenS7connectionLength = Converter.Bytes_To_UShort(bytes(7), bytes(6))

            Case Else
                ' Code not recognized 
        End Select

        Return param
    End Function

    Public Sub New(code As PDU_ParameterCode)
        mCode = code
    End Sub

    Public ReadOnly Property Bytes() As List(Of Byte)
        Get
            Dim byts As New List(Of Byte)
            ' The code byte always comes first; what follows depends on the code.
            byts.Add(CInt(mCode))
            Select Case mCode
                Case PDU_ParameterCode.Read, PDU_ParameterCode.Write
                    ' requests
                    byts.Add(mRW_Requests)
                    ' data
                    byts.Add(&H12S)
                    byts.Add(&HAS)
                    byts.Add(&H10S)

                    ' data type
                    byts.Add(mRW_DataType)

                    ' length
                    byts.Add(mRW_Length.HiByte)
                    byts.Add(mRW_Length.LoByte)

                    ' DB
                    byts.Add(mRW_DB.HiByte)
                    byts.Add(mRW_DB.LoByte)

                    ' area and address
                    byts.Add(CInt(mRW_AreaCode))
                    ' The address goes out as three bytes, high to low: bits 16–23, 8–15, then
                    ' 0–7. Anything above bit 23 was already dropped by the RW_StartAddress
                    ' setter.
                    byts.Add(Extensions.Extensions.LoByte(Extensions.Extensions.HiUShort(mRW_StartAddress)))
                    byts.Add(Extensions.Extensions.HiByte(Extensions.Extensions.LoUShort(mRW_StartAddress)))
                    byts.Add(Extensions.Extensions.LoByte(Extensions.Extensions.LoUShort(mRW_StartAddress)))

                ' Eight bytes in all: the code, five fixed bytes and the length high byte first.
                ' This puts the length at indices 6–7, where GetFromBytes reads it.
                Case PDU_ParameterCode.OpenS7connection
                    byts.Add(&H0S)
                    byts.Add(&H0S)
                    byts.Add(&H1S)
                    byts.Add(&H0S)
                    byts.Add(&H3S)
                    byts.Add(mOpenS7connectionLength.HiByte)
                    byts.Add(mOpenS7connectionLength.LoByte)

            End Select
            Return byts
        End Get
    End Property

    Public ReadOnly Property Code As PDU_ParameterCode
        Get
            Return mCode
        End Get
    End Property

    Public Property OpenS7connectionLength As UInt16
        Get
            Return mOpenS7connectionLength
        End Get
        Set(value As UInt16)
            mOpenS7connectionLength = value
        End Set
    End Property

    ' il numero di richieste, compreso il primo, contenute in
    ' un'unica PDU
    Public Property RW_Requests() As Byte
        Get
            Return mRW_Requests
        End Get
        Set(value As Byte)
            mRW_Requests = value
        End Set
    End Property

    Public Property RW_DataType() As PDU_DataTypes
        Get
            Return mRW_DataType
        End Get
        Set(value As PDU_DataTypes)
            mRW_DataType = value
        End Set
    End Property

    Public Property RW_Length As UInt16
        Get
            Return mRW_Length
        End Get
        Set(value As UInt16)
            mRW_Length = value
        End Set
    End Property

    Public Property RW_DB() As UInt16
        Get
            Return mRW_DB
        End Get
        Set(value As UInt16)
            mRW_DB = value
        End Set
    End Property

    Public Property RW_AreaCode() As ProtocolArea
        Get
            Return mRW_AreaCode
        End Get
        Set(value As ProtocolArea)
            mRW_AreaCode = value
        End Set
    End Property

    ''' <summary>
    ''' Only the low 24 bits are kept to fit the three address bytes. For example, &amp;H1ABCDEF is
    ''' stored as &amp;HABCDEF, and -1 is stored as &amp;HFFFFFF.
    ''' </summary>
    Public Property RW_StartAddress() As Integer
        Get
            Return mRW_StartAddress
        End Get
        Set(value As Integer)
            ' only 3 bytes for address
            mRW_StartAddress = (value And &HFFFFFF)
        End Set
    End Property

End Class
End Namespace
