' Runs the S7 request-reply exchange over an IsoTP link: opening the connection, reading bytes,
' and writing bytes or bits in a PLC area. Each public request records the pending step in
' mLastStep, takes the next sequence number and sends one PDU. dataHandler validates the reply
' against that step and number, then forwards the result to ReadBytesCallback, WriteCallback or
' ConnectedCallback, or reports a failure through ErrorCallback or ErrorResponseCallback.
' Connecting takes two replies: ConnectionRequest asks IsoTP for a connection, its confirm makes
' connectionConfirmHandler send the S7 open request, and that reply raises ConnectedCallback. Only
' one step and one sequence number are kept, so one request should be outstanding at a time.
Imports Landador.Extensions

Namespace Driver
    Class S7Protocol

        Protected mReadBytesCallback As DriverIO.DataEventHandler = Nothing
        Protected mErrorCallback As DriverIO.MsgEventHandler = Nothing
        Protected mErrorResponseCallback As DriverIO.MsgEventHandler = Nothing
        Protected mConnectedCallback As EventHandler = Nothing
        Protected mWriteCallback As EventHandler = Nothing

        Protected mIsoTP As IsoTP

        ''' <summary>
        ''' mLastStep names the request awaiting a reply. mLastArea remembers the area of the last
        ''' read so its reply can be parsed. mSequenceNumber holds the number of the last request
        ''' sent.
        ''' </summary>
        Private mLastStep As StepS7 = StepS7.None
        Private mLastArea As ProtocolArea = ProtocolArea.Merker
        ''' <summary>
        ''' Starts at &amp;HFFFF so that the first getSequenceNumber call wraps to 0.
        ''' </summary>
        Private mSequenceNumber As UInt16 = &HFFFFUS

        Public Sub New(ByVal isoTP As IsoTP)
            mIsoTP = isoTP
            ' Takes over IsoTP's data and connection-confirm callbacks, so replies from the link
            ' always arrive here.
            mIsoTP.DataCallback = New DriverIO.DataEventHandler(AddressOf dataHandler)
            mIsoTP.ConnectionConfirmCallback = New EventHandler(AddressOf connectionConfirmHandler)
        End Sub

        Public Property ReadBytesCallback() As DriverIO.DataEventHandler
            Get
                Return mReadBytesCallback
            End Get
            Set(ByVal Value As DriverIO.DataEventHandler)
                mReadBytesCallback = Value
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

        Public Property ErrorResponseCallback() As DriverIO.MsgEventHandler
            Get
                Return mErrorResponseCallback
            End Get
            Set(ByVal Value As DriverIO.MsgEventHandler)
                mErrorResponseCallback = Value
            End Set
        End Property

        Public Property ConnectedCallback() As EventHandler
            Get
                Return mConnectedCallback
            End Get
            Set(ByVal Value As EventHandler)
                mConnectedCallback = Value
            End Set
        End Property

        Public Property WriteCallback() As EventHandler
            Get
                Return mWriteCallback
            End Get
            Set(ByVal Value As EventHandler)
                mWriteCallback = Value
            End Set
        End Property

        Public ReadOnly Property IsoTP() As IsoTP
            Get
                Return mIsoTP
            End Get
        End Property

        Protected Sub dataHandler(ByVal sender As Object, ByVal e As DriverIO.DataEventArgs)
            ' Only replies to Counter or Timer reads are parsed with isBitAddress False. Every
            ' other reply is parsed with True.
            Dim isBitAddress As Boolean = True
            If mLastStep = StepS7.ReadBytes Then
                If mLastArea = ProtocolArea.Counter OrElse mLastArea = ProtocolArea.Timer Then isBitAddress = False
            End If
            Dim response As PDU = PDU.GetFromBytes(e.Bytes, isBitAddress)

            ' Checks run in a fixed order: parse result, PDU error code, sequence number, presence
            ' of a parameter, then the per-step parameter code and data error code. Every failure
            ' goes to OnError except data-level error codes, which go to OnErrorResponse. Both
            ' paths reset mLastStep to None.
            If response Is Nothing Then
                OnError(Risorse.TestiS7.TPDU_ErrorWrongNumberBytes)
                Return
            End If

            If response.ErrorCode <> PDU_ErrorCodes.NoError Then
                OnError(UtilityPDU.PDU_ErrorCodesToString(response.ErrorCode))
                Return
            End If
            ' Only the reply to the most recent request matches, so a late reply to an earlier
            ' request is rejected here.
            If response.SequenceNumber <> mSequenceNumber Then
                OnError(Risorse.TestiS7.PDU_BadSequenceNumber)
                Return
            End If
            If response.Parameter Is Nothing Then
                OnError(Risorse.TestiS7.TPDU_ErrorWrongNumberBytes)
                Return
            End If
            ' No case handles None or ConnectionRequest, so a valid reply arriving in those steps
            ' passes every check and is then ignored.
            Select Case mLastStep
                Case StepS7.OpenS7connection
                    If response.Parameter.Code <> PDU_ParameterCode.OpenS7connection Then
                        OnError(Risorse.TestiS7.PDU_BadType.FormatWith(UtilityPDU.PDU_ParameterCodeToString(PDU_ParameterCode.OpenS7connection), UtilityPDU.PDU_ParameterCodeToString(response.Parameter.Code)))
                        Return
                    End If
                    OnConnected()
                Case StepS7.ReadBytes
                    If response.Parameter.Code <> PDU_ParameterCode.Read Then
                        OnError(Risorse.TestiS7.PDU_BadType.FormatWith(UtilityPDU.PDU_ParameterCodeToString(PDU_ParameterCode.Read), UtilityPDU.PDU_ParameterCodeToString(response.Parameter.Code)))
                        Return
                    End If
                    If response.Data.ErrorCode <> PDU_DataErrorCodes.NoError Then 'See If the data return
                        OnErrorResponse(getErrorString(response.Data.ErrorCode))
                        Return
                    End If
                    ' Unlike the other success paths, OnReadBytes leaves mLastStep set to
                    ' ReadBytes.
                    OnReadBytes(response.Data.Data)
                Case StepS7.WriteBytes
                    If response.Parameter.Code <> PDU_ParameterCode.Write Then
                        OnError(Risorse.TestiS7.PDU_BadType.FormatWith(UtilityPDU.PDU_ParameterCodeToString(PDU_ParameterCode.Write), UtilityPDU.PDU_ParameterCodeToString(response.Parameter.Code)))
                        Return
                    End If
                    If response.Data.ErrorCode <> PDU_DataErrorCodes.NoError Then 'See If the data return
                        OnErrorResponse(getErrorString(response.Data.ErrorCode))
                        Return
                    End If
                    OnWrite()
                ' A bit-write reply is checked exactly like a byte-write reply and also ends in
                ' OnWrite.
                Case StepS7.WriteBit
                    If response.Parameter.Code <> PDU_ParameterCode.Write Then
                        OnError(Risorse.TestiS7.PDU_BadType.FormatWith(UtilityPDU.PDU_ParameterCodeToString(PDU_ParameterCode.Write), UtilityPDU.PDU_ParameterCodeToString(response.Parameter.Code)))
                        Return
                    End If
                    If response.Data.ErrorCode <> PDU_DataErrorCodes.NoError Then 'See If the data return
                        OnErrorResponse(getErrorString(response.Data.ErrorCode))
                        Return
                    End If
                    OnWrite()
            End Select
        End Sub

        ''' <summary>
        ''' Maps a data error code to a resource text and prefixes the code as two upper-case hex
        ''' digits from the X2 format, so 10 appears as 0x0A. Codes without a named case use the
        ''' generic data-error text.
        ''' </summary>
        Private Function getErrorString(ByVal errorCode As Byte) As String
            Dim errorString As String
            Select Case errorCode
                Case PDU_DataErrorCodes.AddressOutOfRange
                    errorString = Risorse.TestiS7.PDU_AddressOutOfRange
                Case PDU_DataErrorCodes.WriteDataSizeMismatch
                    errorString = Risorse.TestiS7.PDU_WriteDataSizeMismatch
                Case PDU_DataErrorCodes.ItemNotAvailable
                    errorString = Risorse.TestiS7.PDU_ItemNotAvailable
                Case Else
                    errorString = Risorse.TestiS7.PDU_DataError
            End Select
            Return "Error Code (0x" & errorCode.ToString("X2") & ") - " & errorString
        End Function

        ''' <summary>
        ''' Runs when IsoTP reports a connection confirm. If no ConnectionRequest was pending, the
        ''' error is reported, but the method still goes on to send the S7 open request. The
        ''' sequence number is reset to &amp;HFFFF first, so the open request always carries 0.
        ''' </summary>
        Protected Sub connectionConfirmHandler(ByVal sender As Object, ByVal e As EventArgs)
            If mLastStep <> StepS7.ConnectionRequest Then
                mLastStep = StepS7.None
                OnError(Risorse.TestiS7.S7ProtocolBadSequenceResponce)
            End If

            mSequenceNumber = &HFFFFUS
            mLastStep = StepS7.OpenS7connection

            Dim request As PDU = New PDU
            request.Type = PDU_Type.Type1
            request.SequenceNumber = getSequenceNumber()
            request.Parameter = New PDU_Parameter(PDU_ParameterCode.OpenS7connection)
            request.Parameter.OpenS7connectionLength = 960
            mIsoTP.SendData(request.Bytes.ToArray)
        End Sub


        ''' <summary>
        ''' mSequenceNumber + 1 is computed as Integer, so 65535 + 1 gives 65536 without overflow,
        ''' and Mod 65536 wraps it to 0. The stored value is the one the reply must echo.
        ''' </summary>
        Private Function getSequenceNumber() As UInt16
            mSequenceNumber = CUShort((mSequenceNumber + 1) Mod 65536)
            Return mSequenceNumber
        End Function

        Protected Sub OnReadBytes(ByVal bytes As Byte())
            If Not mReadBytesCallback Is Nothing Then
                Dim e As DriverIO.DataEventArgs = New DriverIO.DataEventArgs(bytes)
                mReadBytesCallback(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' OnError and OnErrorResponse both clear mLastStep before calling back, so a stray later
        ''' reply falls through the step switch unhandled.
        ''' </summary>
        Protected Sub OnError(ByVal strError As String)
            mLastStep = StepS7.None
            If Not mErrorCallback Is Nothing Then
                Dim e As DriverIO.MsgEventArgs = New DriverIO.MsgEventArgs(strError)
                mErrorCallback(Me, e)
            End If
        End Sub

        Protected Sub OnErrorResponse(ByVal strError As String)
            mLastStep = StepS7.None
            If Not mErrorResponseCallback Is Nothing Then
                Dim e As DriverIO.MsgEventArgs = New DriverIO.MsgEventArgs(strError)
                mErrorResponseCallback(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' OnConnected and OnWrite clear mLastStep before calling back. A callback that sends the
        ''' next request therefore sets its own step, and nothing overwrites it afterwards.
        ''' </summary>
        Protected Sub OnConnected()
            mLastStep = StepS7.None
            If Not mConnectedCallback Is Nothing Then
                mConnectedCallback(Me, EventArgs.Empty)
            End If
        End Sub

        Protected Sub OnWrite()
            mLastStep = StepS7.None
            If Not mWriteCallback Is Nothing Then
                mWriteCallback(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Only records the step here. The S7 open request follows once IsoTP confirms the
        ''' connection.
        ''' </summary>
        Public Sub ConnectionRequest(ByVal sourceTSAP As UInt16, ByVal destinationTSAP As UInt16, ByVal TPDUsize As TPDUsize)
            mLastStep = StepS7.ConnectionRequest
            mIsoTP.ConnectionRequest(sourceTSAP, destinationTSAP, TPDUsize)
        End Sub

        ''' <summary>
        ''' mLastArea is saved before sending so dataHandler knows whether to parse the reply as
        ''' counter or timer data. Example: reading 4 bytes from DataBlock 5 at byte 10 sends one
        ''' request of BYTE type with length 4, DB 5 and start 80.
        ''' </summary>
        Public Sub ReadBytes(ByVal area As ProtocolArea, ByVal dataBlock As UInt16, ByVal startAddress As Integer, ByVal count As UInt16)
            mLastArea = area
            mLastStep = StepS7.ReadBytes
            Dim request As PDU = New PDU
            request.Type = PDU_Type.Type1
            request.SequenceNumber = getSequenceNumber()
            request.Parameter = New PDU_Parameter(PDU_ParameterCode.Read)
            With request.Parameter
                .RW_Requests = 1
                If area = ProtocolArea.Counter Then
                    .RW_DataType = PDU_DataTypes.Counter
                ElseIf area = ProtocolArea.Timer Then
                    .RW_DataType = PDU_DataTypes.Timer
                Else
                    .RW_DataType = PDU_DataTypes.BYTE
                End If
                .RW_Length = count
                If area = ProtocolArea.DataBlock Then
                    .RW_DB = dataBlock
                Else
                    .RW_DB = 0     'Only Used With DataBlocks
                End If
                ' The ProtocolArea value is written as the area code unchanged.
                .RW_AreaCode = area
                ' startAddress is a byte offset. Multiplying by 8 gives the field's bit address, so
                ' byte 10 becomes 80. Counters and timers are addressed by number, as in WriteBytes.
                If area = ProtocolArea.Counter OrElse area = ProtocolArea.Timer Then
                    .RW_StartAddress = startAddress
                Else
                    .RW_StartAddress = startAddress * 8
                End If
            End With
            mIsoTP.SendData(request.Bytes.ToArray)
        End Sub

        ''' <summary>
        ''' Counters and timers are counted in items of two bytes, so 4 bytes give RW_Length 2 and
        ''' an odd trailing byte is left out of the count. Other areas count bytes and turn the
        ''' start into a bit address. In the data section, counters and timers get a length in bytes
        ''' and other areas a length in bits, so 3 bytes give 24. CUShort throws an
        ''' OverflowException if the bit length passes 65535, which is above 8191 bytes.
        ''' </summary>
        Public Sub WriteBytes(ByVal area As ProtocolArea, ByVal dataBlock As UInt16, ByVal startAddress As Integer, ByVal bytes As Byte())
            mLastStep = StepS7.WriteBytes
            Dim request As PDU = New PDU
            request.Type = PDU_Type.Type1
            request.SequenceNumber = getSequenceNumber()
            request.Parameter = New PDU_Parameter(PDU_ParameterCode.Write)
            With request
                With .Parameter
                    .RW_Requests = 1
                    If area = ProtocolArea.Counter Then
                        .RW_DataType = PDU_DataTypes.Counter
                        .RW_Length = CUShort(bytes.Length \ 2)
                        .RW_StartAddress = startAddress
                    ElseIf area = ProtocolArea.Timer Then
                        .RW_DataType = PDU_DataTypes.Timer
                        .RW_Length = CUShort(bytes.Length \ 2)
                        .RW_StartAddress = startAddress
                    Else
                        .RW_DataType = PDU_DataTypes.BYTE
                        .RW_Length = CUShort(bytes.Length)
                        .RW_StartAddress = startAddress * 8
                    End If
                    If area = ProtocolArea.DataBlock Then
                        .RW_DB = dataBlock
                    Else
                        .RW_DB = 0     'Only Used With DataBlocks
                    End If
                    .RW_AreaCode = area
                End With

                .Data = New PDU_Data
                With .Data
                    .ErrorCode = 0
                    If area = ProtocolArea.Counter OrElse area = ProtocolArea.Timer Then
                        .DataKinds = &H9
                        .Length = CUShort(bytes.Length)
                    Else
                        .DataKinds = &H4
                        .Length = CUShort(bytes.Length * 8)
                    End If
                    .Data = bytes
                End With
            End With
            mIsoTP.SendData(request.Bytes.ToArray)
        End Sub

        ''' <summary>
        ''' Writes with BOOL type and uses startAddress as given, without the multiplication by 8
        ''' that ReadBytes and WriteBytes apply, so the caller passes the bit address. Both the
        ''' request length and the data length are bytes.Length. DataKinds is 3 here, instead of the
        ''' 4 or 9 that WriteBytes uses.
        ''' </summary>
        Public Sub WriteBit(ByVal area As ProtocolArea, ByVal dataBlock As UInt16, ByVal startAddress As Integer, ByVal bytes As Byte())
            mLastStep = StepS7.WriteBit
            Dim request As PDU = New PDU
            request.Type = PDU_Type.Type1
            request.SequenceNumber = getSequenceNumber()
            request.Parameter = New PDU_Parameter(PDU_ParameterCode.Write)
            With request
                With .Parameter
                    .RW_Requests = 1
                    .RW_DataType = PDU_DataTypes.BOOL
                    .RW_Length = CUShort(bytes.Length)
                    If area = ProtocolArea.DataBlock Then
                        .RW_DB = dataBlock
                    Else
                        .RW_DB = 0     'Only Used With DataBlocks
                    End If
                    .RW_AreaCode = area
                    .RW_StartAddress = startAddress
                End With

                .Data = New PDU_Data
                With .Data
                    .ErrorCode = 0
                    .DataKinds = 3
                    .Length = CUShort(bytes.Length)
                    .Data = bytes
                End With
            End With
            mIsoTP.SendData(request.Bytes.ToArray)
        End Sub


        ''' <summary>
        ''' The step whose reply dataHandler is waiting for; None means no reply is expected.
        ''' </summary>
        Private Enum StepS7
            None
            ConnectionRequest
            OpenS7connection
            ReadBytes
            WriteBytes
            WriteBit
        End Enum
    End Class

End Namespace
