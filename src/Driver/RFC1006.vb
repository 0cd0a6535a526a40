' Wraps a payload in a four-byte header and reads one back. Offset 0 holds the version, offsets 2
' and 3 hold the total packet length including the header, and the rest is the TPDU. GetRFC1006
' builds outgoing packets, while the constructors copy received bytes so that IsWellFormed and
' TPDU can check and extract them.
Imports Landador.Utils
Imports Landador.Extensions

Namespace Driver
Friend Class RFC1006
    Private mBytes As Byte()

    ''' <summary>
    ''' Only the first length bytes are copied, so a larger receive buffer can be passed along with
    ''' the count actually read.
    ''' </summary>
    Public Sub New(ByVal bytes As Byte(), ByVal length As Integer)
        Dim newBytes(length - 1) As Byte
        Array.Copy(bytes, 0, newBytes, 0, length)
        mBytes = newBytes
    End Sub

    Public Sub New(ByVal bytes As Byte())
        Me.New(bytes, bytes.Length)
    End Sub

    ReadOnly Property Bytes As Byte()
        Get
            Return mBytes
        End Get
    End Property

    ReadOnly Property IsWellFormed As Boolean
        Get
            ' An empty or short buffer reads as version 0 or length 0, so it is never well formed.
            Return (Version = 3 AndAlso PacketLength = mBytes.Length)
        End Get
    End Property

    ReadOnly Property Version As Byte
        Get
            If mBytes.Length > 0 Then
                Return mBytes(0)
            Else
                Return 0
            End If
        End Get
    End Property

    ReadOnly Property PacketLength As UShort
        Get
            If mBytes.Length > 3 Then
                Return Converter.Bytes_To_UShort(mBytes(3), mBytes(2))
            Else
                Return 0
            End If
        End Get
    End Property

    ReadOnly Property TPDU As Byte()
        Get
            If mBytes.Length > 3 Then
                Dim len As Integer = mBytes.Length - 4
                Dim res(len - 1) As Byte
                Array.Copy(mBytes, 4, res, 0, len)
                Return res
            Else
                Return New Byte() {}
            End If
        End Get
    End Property

    ''' <summary>
    ''' For example, a 7-byte TPDU gives an 11-byte packet with 3 at offset 0, 0 at offset 1 and 11
    ''' split over offsets 2 and 3.
    ''' </summary>
    Public Shared Function GetRFC1006(ByVal bytes As Byte()) As RFC1006
        Dim len As Integer = bytes.Length + 4
        Dim newBytes(len - 1) As Byte
        Array.Copy(bytes, 0, newBytes, 4, len - 4)
        newBytes(0) = 3
        Dim len_UInt16 As UInt16 = len
        newBytes(2) = len_UInt16.HiByte
        newBytes(3) = len_UInt16.LoByte

        Return New RFC1006(newBytes)

    End Function

End Class
End Namespace
