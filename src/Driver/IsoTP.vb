' Sits between a TPKT link and the layer above, wrapping outgoing bytes in TPDUs and unwrapping
' incoming ones. The constructor takes over the TPKT's DataCallback, so every received frame goes
' through DataHandler. mLastTPDU records the type of the last TPDU sent and decides which reply
' type DataHandler accepts: a connection confirm after ConnectionRequest, or a data TPDU after
' SendData. Accepted replies reach the owner through ConnectionConfirmCallback or DataCallback,
' and mismatches go through ErrorCallback.
Imports Landador.Extensions

Namespace Driver
    Class IsoTP

        Protected mDataCallback As DriverIO.DataEventHandler = Nothing
        Protected mErrorCallback As DriverIO.MsgEventHandler = Nothing
        Protected mConnectionConfirmCallback As EventHandler = Nothing

        Protected mTPKT As TPKT
        ''' <summary>
        ''' ConnectionRequest and SendData set this before their frame is sent, and DataHandler
        ''' reads it to pick the expected reply type.
        ''' </summary>
        Private mLastTPDU As TPDU_Types

        Public Sub New(ByVal tpkt As TPKT)
            mTPKT = tpkt
            ' Replaces any DataCallback already set on this TPKT, so the TPKT feeds only this
            ' IsoTP.
            mTPKT.DataCallback = New DriverIO.DataEventHandler(AddressOf DataHandler)
        End Sub

        Public Property DataCallback() As DriverIO.DataEventHandler
            Get
                Return mDataCallback
            End Get
            Set(ByVal Value As DriverIO.DataEventHandler)
                mDataCallback = Value
            End Set
        End Property

        Public Property ErrorCallback() As DriverIO.MsgEventHandler
            Get
                Return mErrorCallback
            End Get
            Set(ByVal Value As DriverIO.MsgEventHandler)
                mErrorCallback = Value
            End Set
        End Property

        Public Property ConnectionConfirmCallback() As EventHandler
            Get
                Return mConnectionConfirmCallback
            End Get
            Set(ByVal Value As EventHandler)
                mConnectionConfirmCallback = Value
            End Set
        End Property

        Public ReadOnly Property TPKT() As TPKT
            Get
                Return mTPKT
            End Get
        End Property

        ''' <summary>
        ''' Parses the frame, then checks its type against mLastTPDU. On a mismatch, the error text
        ''' names both the expected and the received type and appends the raw frame as
        ''' hyphen-separated hex from BitConverter.ToString. For a data TPDU, only its Data payload
        ''' is passed on.
        ''' </summary>
        Protected Sub DataHandler(ByVal sender As Object, ByVal e As DriverIO.DataEventArgs)
            Dim received As TPDU = TPDU.GetFromBytes(e.Bytes)

            If mLastTPDU = TPDU_Types.ConnectionRequest Then
                If received.TPDU_Type <> TPDU_Types.ConnectionConfirm Then
                    Dim str As String = Risorse.TestiS7.TPDU_BadType.FormatWith(UtilityPDU.TPDU_TypeToString(TPDU_Types.ConnectionConfirm), UtilityPDU.TPDU_TypeToString(received.TPDU_Type))
                    OnError(str & vbNewLine & BitConverter.ToString(e.Bytes))
                Else
                    OnConnectionConfirm()
                End If
            Else
                If received.TPDU_Type <> TPDU_Types.Data Then
                    Dim str As String = Risorse.TestiS7.TPDU_BadType.FormatWith(UtilityPDU.TPDU_TypeToString(TPDU_Types.Data), UtilityPDU.TPDU_TypeToString(received.TPDU_Type))
                    OnError(str & vbNewLine & BitConverter.ToString(e.Bytes))
                Else
                    OnData(received.Data.ToArray)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Each On method does nothing when no callback is set, so results with no listener are
        ''' dropped without error.
        ''' </summary>
        Protected Sub OnData(ByVal bytes As Byte())
            If Not mDataCallback Is Nothing Then
                Dim e As DriverIO.DataEventArgs = New DriverIO.DataEventArgs(bytes)
                mDataCallback(Me, e)
            End If
        End Sub

        Protected Sub OnError(ByVal strError As String)
            If Not mErrorCallback Is Nothing Then
                Dim e As DriverIO.MsgEventArgs = New DriverIO.MsgEventArgs(strError)
                mErrorCallback(Me, e)
            End If
        End Sub

        Protected Sub OnConnectionConfirm()
            If Not mConnectionConfirmCallback Is Nothing Then
                mConnectionConfirmCallback(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Builds a connection request with destination reference 0 and source reference 1, plus
        ''' three parameters: calling TSAP, called TSAP and TPDU size. Each TSAP is stored with
        ''' LoByte at index 0 and HiByte at index 1.
        ''' </summary>
        Public Sub ConnectionRequest(ByVal sourceTSAP As UInt16, ByVal destinationTSAP As UInt16, ByVal TPDUsize As TPDUsize)
            mLastTPDU = TPDU_Types.ConnectionRequest
            Dim request As TPDU = New TPDU(TPDU_Types.ConnectionRequest)
            request.DestinationReference = 0
            request.SourceReference = 1

            Dim param As Parameter = New Parameter(ParameterType.TSAP_IDcallingTSAP)
            param.Value(0) = sourceTSAP.LoByte
            param.Value(1) = sourceTSAP.HiByte
            request.Parameters.Add(param)

            param = New Parameter(ParameterType.TSAP_IDcalledTSAP)
            param.Value(0) = destinationTSAP.LoByte
            param.Value(1) = destinationTSAP.HiByte
            request.Parameters.Add(param)

            param = New Parameter(ParameterType.TPDUSize)
            ' The TPDUsize value is written as a single byte.
            param.Value(0) = TPDUsize
            request.Parameters.Add(param)

            mTPKT.SendData(request.Bytes.ToArray)
        End Sub

        Public Sub SendData(ByVal bytes As Byte())
            mLastTPDU = TPDU_Types.Data
            mTPKT.SendData(TPDU.GetDataTPDU(bytes).Bytes.ToArray)
        End Sub

    End Class

End Namespace
