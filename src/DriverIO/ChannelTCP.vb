Imports System.Net.Sockets
Imports System.Threading

Namespace DriverIO
    ''' <summary>
    ''' Host and port of the channel's single TCP connection; the fields are ReadOnly, so they
    ''' cannot change after construction.
    ''' </summary>
    Public Class TCPParameters
        Public ReadOnly Host As String
        Public ReadOnly Port As Integer

        Public Sub New(ByVal host As String, ByVal port As Integer)
            Me.Host = host
            Me.Port = port
        End Sub
    End Class

    ''' <summary>
    ''' TCP channel. Connect returns at once: the connection and then the receive loop run on a
    ''' background thread, which raises every callback. The stream is cut into whole TPKT frames
    ''' (version byte, reserved byte, big-endian total length), one frame per data callback. The
    ''' reply timeout is stopped before the callback, which may send the next request at once.
    ''' </summary>
    Public Class ChannelTCP
        Inherits ChannelPh

        Private ReadOnly mParameters As TCPParameters
        Private mClient As TcpClient
        Private mStream As NetworkStream
        ''' <summary>
        ''' mClosed is set only by Disconnect and is never cleared here. While it is True, sends are
        ''' skipped and failures and timeouts raise no callback.
        ''' </summary>
        Private mClosed As Boolean
        Private mConnected As Boolean
        ''' <summary>
        ''' mLock guards mTimer and mRequest, which are shared by the sending thread, the receive
        ''' thread and the timer callback.
        ''' </summary>
        Private ReadOnly mLock As New Object
        Private mTimer As Timer
        ''' <summary>
        ''' Each timer captures the number current when it starts, so a late tick from an older
        ''' request is recognised and ignored.
        ''' </summary>
        Private mRequest As Integer   ' numero della richiesta in attesa di risposta

        Public Sub New(ByVal p As TCPParameters)
            mParameters = p
        End Sub

        Public ReadOnly Property SocketConnected As Boolean
            Get
                ' All four conditions must hold: a failed connect, a Disconnect, or a socket the
                ' peer has closed each make this return False.
                Return mConnected AndAlso Not mClosed AndAlso mClient IsNot Nothing AndAlso mClient.Connected
            End Get
        End Property

        Public Overrides Sub Connect()
            ' A background thread does not keep the process alive at exit; the thread's name shows
            ' the host and port.
            Dim t As New Thread(AddressOf run) With {.IsBackground = True, .Name = "ChannelTCP " & mParameters.Host & ":" & mParameters.Port}
            t.Start()
        End Sub

        Public Overrides Sub Disconnect()
            SyncLock mLock
                ' The flags are set under the lock, so a timer tick running at the same moment
                ' sees mClosed and raises no timeout.
                mClosed = True
                mConnected = False
                stopTimer()
            End SyncLock
            ' Closing the client ends the blocking Read in run. The failure that follows is not
            ' reported, because mClosed is already set.
            If mClient IsNot Nothing Then mClient.Close()
        End Sub

        Public Overrides Sub SendAndReceive(ByVal bytes As Byte())
            If mClosed Then Return
            Try
                SyncLock mLock
                    ' Any earlier timer is dropped before a new request starts, so at most one
                    ' timeout is ever pending.
                    stopTimer()
                    mRequest += 1
                    If mTimeout > 0 Then
                        Dim request As Integer = mRequest
                        ' The timer is one-shot because its period is Infinite.
                        mTimer = New Timer(Sub() timeoutElapsed(request), Nothing, mTimeout, Timeout.Infinite)
                    End If
                End SyncLock
                OnLog(bytes, True)
                ' If the connection is not open yet, mStream is Nothing, and the exception goes to
                ' failed like any other write error.
                mStream.Write(bytes, 0, bytes.Length)
            Catch ex As Exception
                failed(ex.Message)
            End Try
        End Sub

        Private Sub stopTimer()
            If mTimer IsNot Nothing Then
                mTimer.Dispose()
                mTimer = Nothing
            End If
        End Sub

        Private Sub timeoutElapsed(ByVal request As Integer)
            ' Only the request still waiting for its reply times out.
            SyncLock mLock
                ' The check on mTimer being Nothing also covers a reply that arrived and stopped
                ' the timer just before this tick.
                If mClosed OrElse request <> mRequest OrElse mTimer Is Nothing Then Return
                stopTimer()
            End SyncLock
            ' OnTimeout is called outside the lock, so its handler may call SendAndReceive again
            ' on this thread.
            OnTimeout()
        End Sub

        Private Sub failed(ByVal msg As String)
            ' Errors that happen after Disconnect, such as the Read aborted by Close, are not
            ' reported.
            If mClosed Then Return
            SyncLock mLock
                mConnected = False
                stopTimer()
            End SyncLock
            OnError(msg)
        End Sub

        Private Sub run()
            Try
                mClient = New TcpClient()
                mClient.NoDelay = True
                mClient.Connect(mParameters.Host, mParameters.Port)
                ' Disconnect may have run during the blocking Connect; in that case the new socket
                ' is closed and no callback fires.
                If mClosed Then
                    mClient.Close()
                    Return
                End If
                mStream = mClient.GetStream()
                mConnected = True
            Catch ex As Exception
                failed(ex.Message)
                Return
            End Try
            ' OnConnected runs on this thread before the first Read, so its handler may send the
            ' first request.
            OnConnected()

            Dim buffer As New List(Of Byte)
            Dim chunk(4095) As Byte
            Try
                Do While Not mClosed
                    Dim n As Integer = mStream.Read(chunk, 0, chunk.Length)
                    If n <= 0 Then
                        failed("Connection closed by " & mParameters.Host & ":" & mParameters.Port)
                        Return
                    End If
                    ' Bytes accumulate across reads, because one frame may arrive in pieces or
                    ' several frames may arrive in one read.
                    buffer.AddRange(chunk.Take(n))
                    ' Whole frames only: the length field counts the 4 header bytes too.
                    Do While buffer.Count >= 4 AndAlso Not mClosed
                        ' For example, a header of 03 00 00 16 gives 22, so the first 22 bytes,
                        ' header included, form one frame.
                        Dim len As Integer = buffer(2) * 256 + buffer(3)
                        ' A length below 4 cannot be valid; taking the whole buffer as one frame
                        ' keeps the loop from stalling on it.
                        If len < 4 Then len = buffer.Count
                        If buffer.Count < len Then Exit Do
                        Dim frame As Byte() = buffer.GetRange(0, len).ToArray()
                        buffer.RemoveRange(0, len)
                        SyncLock mLock
                            stopTimer()
                        End SyncLock
                        OnLog(frame, False)
                        OnData(frame)
                    Loop
                Loop
            Catch ex As Exception
                failed(ex.Message)
            End Try
        End Sub
    End Class
End Namespace
