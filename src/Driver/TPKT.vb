' Wraps a physical channel so outgoing payloads are framed as RFC1006 packets and incoming bytes
' are unpacked back into TPDUs. Bytes received by the channel reach dataHandler, which checks the
' frame and passes either the TPDU to DataCallback or an error message to ErrorCallback.
Imports Landador.DriverIO
Namespace Driver
Public Class TPKT
    Protected mDataCallback As DataEventHandler = Nothing
    Protected mErrorCallback As MsgEventHandler = Nothing

    Protected mChannelPh As ChannelPh

    Public Sub New(ByVal channelPh As ChannelPh)
        mChannelPh = channelPh
        ' Setting this replaces any receive callback already on the channel, so that channel's
        ' incoming data goes only to this instance.
        mChannelPh.DataReceivedCallback = New DataEventHandler(AddressOf dataHandler)
    End Sub

    Public Property DataCallback() As DataEventHandler
        Get
            Return mDataCallback
        End Get
        Set(ByVal value As DataEventHandler)
            mDataCallback = value
        End Set
    End Property

    Public Property ErrorCallback() As MsgEventHandler
        Get
            Return mErrorCallback
        End Get
        Set(ByVal value As MsgEventHandler)
            mErrorCallback = value
        End Set
    End Property

    Public ReadOnly Property ChannelPh() As ChannelPh
        Get
            Return mChannelPh
        End Get
    End Property

    Protected Sub dataHandler(ByVal sender As Object, ByVal e As DataEventArgs)
        Dim rf As New RFC1006(e.Bytes)
        If rf.IsWellFormed Then
            OnData(rf.TPDU)
        Else
            ' BitConverter.ToString writes the raw frame as dash-separated hex pairs, for example
            ' bytes {3, 0} become "03-00".
            OnError(Landador.Risorse.TestiS7.BadTPKT & vbCrLf & BitConverter.ToString(e.Bytes))
        End If
    End Sub
    Protected Sub OnData(ByVal bytes As Byte())
        ' With no subscriber, a parsed TPDU is discarded without notice.
        If mDataCallback IsNot Nothing Then
            Dim e As New DataEventArgs(bytes)
            Call mDataCallback(Me, e)
        End If
    End Sub

    Protected Sub OnError(ByVal strError As String)
        If mErrorCallback IsNot Nothing Then
            Dim e As New MsgEventArgs(strError)
            Call mErrorCallback(Me, e)
        End If
    End Sub

    Public Sub SendData(ByVal bytes As Byte())
        ' The channel is given the framed bytes, not the bare payload.
        Dim rf As RFC1006 = RFC1006.GetRFC1006(bytes)
        mChannelPh.SendAndReceive(rf.Bytes)
    End Sub
End Class
End Namespace
