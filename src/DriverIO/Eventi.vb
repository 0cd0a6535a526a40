Namespace DriverIO
    ''' <summary>
    ''' Callback types of the physical channel and of the protocol layers stacked on it.
    ''' </summary>
    Public Delegate Sub DataEventHandler(ByVal sender As Object, ByVal e As DataEventArgs)
    ''' <summary>
    ''' Carries an error text from the channel, such as an exception message or ChannelTCP's
    ''' connection-closed notice.
    ''' </summary>
    Public Delegate Sub MsgEventHandler(ByVal sender As Object, ByVal e As MsgEventArgs)
    Public Delegate Sub LogEventHandler(ByVal sender As Object, ByVal e As LogEventArgs)

    ''' <summary>
    ''' The constructor keeps the array it is given, and Bytes returns that same array to every
    ''' reader.
    ''' </summary>
    Public Class DataEventArgs
        Inherits EventArgs
        Private ReadOnly mBytes As Byte()
        Public Sub New(ByVal bytes As Byte())
            mBytes = bytes
        End Sub
        Public ReadOnly Property Bytes As Byte()
            Get
                Return mBytes
            End Get
        End Property
    End Class

    Public Class MsgEventArgs
        Inherits EventArgs
        Private ReadOnly mMessage As String
        Public Sub New(ByVal msg As String)
            mMessage = msg
        End Sub
        Public ReadOnly Property Message As String
            Get
                Return mMessage
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One frame sent (Send = True) or received on the channel.
    ''' </summary>
    Public Class LogEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' For received frames ChannelTCP passes the same array that it hands to the data callback;
        ''' for sent frames it passes the caller's own array.
        ''' </summary>
        Private ReadOnly mBytes As Byte()
        Private ReadOnly mSend As Boolean
        Public Sub New(ByVal bytes As Byte(), ByVal send As Boolean)
            mBytes = bytes
            mSend = send
        End Sub
        Public ReadOnly Property Bytes As Byte()
            Get
                Return mBytes
            End Get
        End Property
        ''' <summary>
        ''' Send is False for a frame read from the socket and True for a request about to be
        ''' written.
        ''' </summary>
        Public ReadOnly Property Send As Boolean
            Get
                Return mSend
            End Get
        End Property
    End Class
End Namespace
