' Encodes and decodes transport units carried inside RFC1006 packets. GetFromBytes recognises only
' connection confirms and data units, and reads the type from the high nibble of byte 1. A
' connection confirm also yields the CDT, both references, the class option and a list of
' Parameter objects. Bytes serialises connection requests and confirms with their parameters, and
' data units as a fixed three-byte header ahead of mData.
Imports Landador.Utils
Imports Landador.Extensions

Namespace Driver
Friend Class TPDU
    Private mTPDU_Type As TPDU_Types = TPDU_Types.ConnectionRequest
    Private mCDT As Byte = 0
    Private mDestinationReference As UInt16 = 0
    Private mSourceReference As UInt16 = 0
    Private mClassOption As Byte = 0
    Private mParameters As List(Of Parameter) = New List(Of Parameter)
    Private mData As List(Of Byte) = New List(Of Byte)

    ''' <summary>
    ''' Input shorter than 4 bytes, a connection confirm shorter than its 7-byte fixed part, or any
    ''' other type code returns Nothing.
    ''' </summary>
    Public Shared Function GetFromBytes(ByVal bytes As Byte()) As TPDU
        Dim res As TPDU = Nothing
        If bytes.Length < 4 Then
            Return Nothing
        End If

        Select Case bytes(1) >> 4
            Case TPDU_Types.ConnectionConfirm
                If bytes.Length < 7 Then
                    Return Nothing
                Else
                    res = New TPDU(TPDU_Types.ConnectionConfirm)
                    With res
                        .CDT = bytes(1) And &HF
                        .DestinationReference = Converter.Bytes_To_UShort(bytes(3), bytes(2))
                        .SourceReference = Converter.Bytes_To_UShort(bytes(5), bytes(4))
                        .ClassOption = bytes(6)

                        Dim i As Integer = 7
                        ' Parsing continues while at least two bytes (code and length) remain
                        ' after i and stops at the first unknown code. For example, a TPDUSize
                        ' parameter at 7 moves i to 10.
                        Do While bytes.Length - 1 > i
                            Dim parameter As Parameter = Parameter.GetFromBytes(bytes, i)
                            If parameter Is Nothing Then
                                Exit Do
                            Else
                                .Parameters.Add(parameter)
                                i += parameter.Length + 2
                            End If
                        Loop
                    End With
                End If

            Case TPDU_Types.Data
                res = New TPDU(TPDU_Types.Data)
                ' The first three bytes are the header that Bytes writes for a data unit, so the
                ' payload starts at offset 3.
                Dim data(bytes.Length - 3 - 1) As Byte
                Array.Copy(bytes, 3, data, 0, data.Length)
                res.Data.AddRange(data)
        End Select
        Return res

    End Function

    ''' <summary>
    ''' Builds an outgoing data unit whose header Bytes adds later, so bytes should be the bare
    ''' payload.
    ''' </summary>
    Public Shared Function GetDataTPDU(ByVal bytes As Byte()) As TPDU
        Dim res As New TPDU(TPDU_Types.Data)
        res.Data.AddRange(bytes)
        Return res
    End Function

    Sub New(ByVal type As TPDU_Types)
        mTPDU_Type = type
    End Sub

    ReadOnly Property Bytes As List(Of Byte)
        Get
            Dim res As New List(Of Byte)
            Select Case mTPDU_Type
                Case TPDU_Types.ConnectionRequest, TPDU_Types.ConnectionConfirm
                    res.Add(0)
                    res.Add(((mTPDU_Type << 4) + mCDT))
                    res.Add(mDestinationReference.HiByte)
                    res.Add(mDestinationReference.LoByte)
                    res.Add(mSourceReference.HiByte)
                    res.Add(mSourceReference.LoByte)
                    res.Add(mClassOption)
                    For Each p As Parameter In mParameters
                        res.AddRange(p.Bytes)
                    Next
                    ' Byte 0 is filled in last with the count of bytes that follow it: 6 with no
                    ' parameters, or 9 with one TPDUSize parameter.
                    res(0) = res.Count - 1

                Case TPDU_Types.Data
                    res.Add(2)
                    res.Add((mTPDU_Type << 4))
                    res.Add(&H80)
                    res.AddRange(mData)

            End Select
            Return res

        End Get
    End Property

    Property TPDU_Type As TPDU_Types
        Get
            Return mTPDU_Type
        End Get
        Set(ByVal value As TPDU_Types)
            mTPDU_Type = value
        End Set
    End Property

    Property CDT As Byte
        Get
            Return mCDT
        End Get
        Set(ByVal value As Byte)
            ' Only the low nibble is kept because the CDT shares byte 1 with the type code; for
            ' example, &H1F is stored as &HF.
            mCDT = value And &HF
        End Set
    End Property

    Property DestinationReference As UInt16
        Get
            Return mDestinationReference
        End Get
        Set(ByVal value As UInt16)
            mDestinationReference = value
        End Set
    End Property

    Property SourceReference As UInt16
        Get
            Return mSourceReference
        End Get
        Set(ByVal value As UInt16)
            mSourceReference = value
        End Set
    End Property

    Property ClassOption As Byte
        Get
            Return mClassOption
        End Get
        Set(ByVal value As Byte)
            mClassOption = value
        End Set
    End Property

    ReadOnly Property Parameters As List(Of Parameter)
        Get
            Return mParameters
        End Get
    End Property

    ReadOnly Property Data As List(Of Byte)
        Get
            Return mData
        End Get
    End Property
End Class
End Namespace
