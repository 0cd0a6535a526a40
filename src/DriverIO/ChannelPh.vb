Namespace DriverIO
    ''' <summary>
    ''' Physical channel under the TPKT layer: it connects, sends one request at a time and hands
    ''' every received frame to DataReceivedCallback. A reply that does not come within the
    ''' timeout raises TimeoutCallback.
    ''' </summary>
    Public MustInherit Class ChannelPh
        Protected mTimeout As Integer = 1000

        Public Property DataReceivedCallback As DataEventHandler
        Public Property ErrorCallback As MsgEventHandler
        Public Property ConnectedCallback As EventHandler
        Public Property TimeoutCallback As EventHandler
        Public Property LogCallback As LogEventHandler

        Public MustOverride Sub Connect()
        Public MustOverride Sub Disconnect()
        Public MustOverride Sub SendAndReceive(ByVal bytes As Byte())

        ''' <summary>
        ''' Reply timeout in ms for the following requests; 0 means no timeout.
        ''' </summary>
        Public Sub SetTimeout(ByVal ms As Integer)
            mTimeout = ms
        End Sub

        Protected Sub OnData(ByVal bytes As Byte())
            If DataReceivedCallback IsNot Nothing Then DataReceivedCallback.Invoke(Me, New DataEventArgs(bytes))
        End Sub

        Protected Sub OnError(ByVal msg As String)
            If ErrorCallback IsNot Nothing Then ErrorCallback.Invoke(Me, New MsgEventArgs(msg))
        End Sub

        Protected Sub OnConnected()
            If ConnectedCallback IsNot Nothing Then ConnectedCallback.Invoke(Me, EventArgs.Empty)
        End Sub

        Protected Sub OnTimeout()
            If TimeoutCallback IsNot Nothing Then TimeoutCallback.Invoke(Me, EventArgs.Empty)
        End Sub

        Protected Sub OnLog(ByVal bytes As Byte(), ByVal send As Boolean)
            If LogCallback IsNot Nothing Then LogCallback.Invoke(Me, New LogEventArgs(bytes, send))
        End Sub
    End Class
End Namespace
