Imports System.IO.Ports
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Xml.Serialization

Namespace Modbus
    ''' <summary>
    ''' Connect chooses the transport from this: Tcp listens for MBAP frames, Rtu reads frames from
    ''' a serial port.
    ''' </summary>
    Public Enum ModbusSlaveMode
        Tcp
        Rtu
    End Enum

    ''' <summary>
    ''' Slave Modbus: serve le sue aree di memoria ai master su TCP (intestazione MBAP) o su porta
    ''' seriale RTU (CRC-16), funzioni 1, 2, 3, 4, 5, 6, 15, 16. Le scritture dei master passano
    ''' alle variabili mappate attraverso la mappa di ogni variabile toccata.
    ''' </summary>
    Public Class ModbusSlave
        Private mListener As TcpListener
        Private mSerial As SerialPort
        ''' <summary>
        ''' The accept thread, each client thread and Disconnect all change this list, so every
        ''' access to it locks the list.
        ''' </summary>
        Private ReadOnly mClients As New List(Of TcpClient)
        ''' <summary>
        ''' The loop threads check this flag; Disconnect clears it so that they stop.
        ''' </summary>
        Private mRunning As Boolean

        Public Event Log As EventHandler(Of LogEventArgs)

#Region " Proprietà "
        Public Property Name As String
        Public Property Mode As ModbusSlaveMode = ModbusSlaveMode.Tcp
        ''' <summary>
        ''' Indirizzo locale di ascolto TCP (0.0.0.0 = tutti).
        ''' </summary>
        Public Property IPAddress As String = "0.0.0.0"
        ''' <summary>
        ''' 502 is the standard Modbus TCP port.
        ''' </summary>
        Public Property Port As Integer = 502
        ''' <summary>
        ''' Indirizzo dello slave sulla linea RTU; in TCP si risponde a ogni unit id.
        ''' </summary>
        Public Property UnitId As Byte = 1
        Public Property PortName As String = "COM1"
        Public Property BaudRate As Integer = 9600
        Public Property Parity As Parity = Parity.None
        Public Property DataBits As Integer = 8
        Public Property StopBits As StopBits = StopBits.One

        <ComponentModel.Browsable(False)>
        Public ReadOnly Property MemoryAreas As New MemoryAreas(Me)

        ''' <summary>
        ''' Numero di master TCP collegati.
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property ClientNumber As Integer
            Get
                SyncLock mClients
                    Return mClients.Count
                End SyncLock
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Name
        End Function
#End Region

#Region " Connessione "
        ''' <summary>
        ''' Avvia il servizio; un errore (porta occupata, seriale assente) viene registrato nel log.
        ''' </summary>
        Public Sub Connect()
            ' A second call to Connect while the service is running does nothing.
            If mRunning Then Return
            Try
                If Mode = ModbusSlaveMode.Tcp Then
                    ' IPAddress.Parse throws on text that is not an address; the Catch below logs
                    ' the error. The Net. prefix is needed because the IPAddress property hides
                    ' the type name.
                    mListener = New TcpListener(Net.IPAddress.Parse(IPAddress), Port)
                    mListener.Start()
                    ' The flag is set before the thread starts, so the loop condition is already
                    ' True when the loop begins.
                    mRunning = True
                    startThread(AddressOf acceptLoop)
                    OnLog(String.Format("{0}: TCP {1}:{2}", Name, IPAddress, Port), McLog.TipoLog.Info)
                Else
                    ' The 50 ms read timeout is the gap of silence that rtuLoop treats as the end
                    ' of a frame.
                    mSerial = New SerialPort(PortName, BaudRate, Parity, DataBits, StopBits) With {.ReadTimeout = 50}
                    mSerial.Open()
                    mRunning = True
                    startThread(AddressOf rtuLoop)
                    OnLog(Name & ": RTU " & PortName, McLog.TipoLog.Info)
                End If
            Catch ex As Exception
                OnLog(Name & ": " & ex.Message, McLog.TipoLog.Error)
                ' Disconnect releases whatever was opened before the failure, for example a
                ' listener that was created but did not start.
                Disconnect()
            End Try
        End Sub

        Public Sub Disconnect()
            ' The flag is cleared first, so loops that fail because their handles are closing see
            ' False; rtuLoop then exits without logging the error.
            mRunning = False
            ' Stopping the listener makes the blocked AcceptTcpClient throw, which ends
            ' acceptLoop.
            If mListener IsNot Nothing Then mListener.Stop()
            mListener = Nothing
            If mSerial IsNot Nothing Then mSerial.Close()
            mSerial = Nothing
            SyncLock mClients
                For Each c In mClients
                    ' Closing a client makes its blocked read fail, so its clientLoop ends; that
                    ' loop's later Remove simply finds nothing in the cleared list.
                    c.Close()
                Next
                mClients.Clear()
            End SyncLock
        End Sub

        Private Sub startThread(start As ThreadStart)
            ' Background threads do not keep the process alive when it exits.
            Dim t As New Thread(start) With {.IsBackground = True, .Name = "Modbus " & Name}
            t.Start()
        End Sub

        Private Sub acceptLoop()
            ' The loop works on a local copy because Disconnect sets mListener to Nothing while
            ' the loop may still be running.
            Dim listener As TcpListener = mListener
            Try
                While mRunning
                    Dim client As TcpClient = listener.AcceptTcpClient()
                    SyncLock mClients
                        mClients.Add(client)
                    End SyncLock
                    ' One thread per master; each lambda captures the client of its own iteration.
                    startThread(Sub() clientLoop(client))
                End While
            Catch ex As Exception
                ' Stop del listener
            End Try
        End Sub

        Private Sub clientLoop(client As TcpClient)
            ' The remote endpoint is read now, because it is no longer available once the socket
            ' is closed.
            Dim remote As String = client.Client.RemoteEndPoint.ToString
            OnLog(Name & ": master " & remote & " +", McLog.TipoLog.Trace)
            Try
                Dim stream As NetworkStream = client.GetStream()
                Do
                    ' The MBAP header has 7 bytes: transaction id (bytes 0-1), protocol id (2-3),
                    ' big-endian length (4-5) and unit id (6).
                    Dim header() As Byte = readExact(stream, 7)
                    If header Is Nothing Then Exit Do
                    ' The length field counts the unit id plus the PDU, hence the -1. For example,
                    ' a length of 6 reads a 5-byte PDU. A length of 0 gives -1, so readExact
                    ' returns Nothing; a length of 1 gives an empty PDU; both end the connection.
                    Dim pdu() As Byte = readExact(stream, ((CInt(header(4)) << 8) Or header(5)) - 1)
                    If pdu Is Nothing OrElse pdu.Length = 0 Then Exit Do
                    Dim resp() As Byte = ProcessPdu(pdu)
                    ' A VB array declared with upper bound 6 + n has 7 + n bytes: the header
                    ' followed by the response PDU.
                    Dim frame(6 + resp.Length) As Byte
                    ' The transaction and protocol ids are echoed, and the unit id is copied back
                    ' below, so a request with any unit id gets an answer.
                    Array.Copy(header, frame, 4)
                    ' The new length is the response length plus 1 for the unit id, high byte
                    ' first; a 2-byte exception reply gives 3, sent as bytes 0x00 0x03.
                    frame(4) = CByte((resp.Length + 1) >> 8)
                    frame(5) = CByte((resp.Length + 1) And &HFF)
                    frame(6) = header(6)
                    Array.Copy(resp, 0, frame, 7, resp.Length)
                    stream.Write(frame, 0, frame.Length)
                Loop
            Catch ex As Exception
                ' Connessione chiusa
            End Try
            client.Close()
            SyncLock mClients
                mClients.Remove(client)
            End SyncLock
            OnLog(Name & ": master " & remote & " -", McLog.TipoLog.Trace)
        End Sub

        Private Shared Function readExact(stream As IO.Stream, count As Integer) As Byte()
            ' A negative count comes from a length field of 0 and is reported as a failed read.
            If count < 0 Then Return Nothing
            Dim buffer(count - 1) As Byte
            Dim pos As Integer = 0
            While pos < count
                Dim n As Integer = stream.Read(buffer, pos, count - pos)
                ' Read returns 0 when the remote side has closed the connection; Nothing tells the
                ' caller to stop.
                If n <= 0 Then Return Nothing
                pos += n
            End While
            Return buffer
        End Function

        ''' <summary>
        ''' Una trama RTU finisce con un silenzio sulla linea (timeout di lettura).
        ''' </summary>
        Private Sub rtuLoop()
            ' A local copy, as in acceptLoop, because Disconnect sets mSerial to Nothing.
            Dim serial As SerialPort = mSerial
            Dim buffer As New List(Of Byte)
            While mRunning
                Try
                    ' Bytes are collected until a read times out after 50 ms of silence.
                    buffer.Add(CByte(serial.ReadByte()))
                Catch ex As TimeoutException
                    ' A timeout with nothing collected only means the line is idle.
                    If buffer.Count > 0 Then
                        Dim resp() As Byte = ProcessRtuFrame(buffer.ToArray())
                        If resp IsNot Nothing Then serial.Write(resp, 0, resp.Length)
                        ' The buffer is cleared whether or not there was a reply (bad CRC, another
                        ' slave, broadcast), so the next frame starts empty.
                        buffer.Clear()
                    End If
                Catch ex As Exception
                    ' After Disconnect closes the port, ReadByte fails; mRunning is already False,
                    ' so that expected error is not logged.
                    If mRunning Then OnLog(Name & ": " & ex.Message, McLog.TipoLog.Error)
                    Exit While
                End Try
            End While
        End Sub
#End Region

#Region " Protocollo "
        ''' <summary>
        ''' Risposta RTU (indirizzo, PDU, CRC) a una trama; Nothing se il CRC è errato, se la trama
        ''' è per un altro slave o se è un broadcast (indirizzo 0).
        ''' </summary>
        Friend Function ProcessRtuFrame(frame() As Byte) As Byte()
            ' A frame needs at least the address, the function code and 2 CRC bytes. The CRC is
            ' sent low byte first, so the second-to-last byte is the low byte and the last byte is
            ' the high byte.
            If frame.Length < 4 OrElse Crc16(frame, frame.Length - 2) <> (frame(frame.Length - 2) Or (CInt(frame(frame.Length - 1)) << 8)) Then Return Nothing
            ' Address 0 is the broadcast address, so those frames are accepted as well.
            If frame(0) <> UnitId AndAlso frame(0) <> 0 Then Return Nothing
            ' The PDU is the frame without its address byte and its 2 CRC bytes; for an 8-byte
            ' frame that is bytes 1 to 5.
            Dim resp() As Byte = ProcessPdu(frame.Skip(1).Take(frame.Length - 3).ToArray())
            ' A broadcast is still processed, so its writes take effect, but no slave answers it.
            If frame(0) = 0 Then Return Nothing
            Dim out As New List(Of Byte)(resp.Length + 3)
            out.Add(UnitId)
            out.AddRange(resp)
            ' The CRC covers the address and the response PDU, and is appended low byte first.
            Dim crc As Integer = Crc16(out.ToArray(), out.Count)
            out.Add(CByte(crc And &HFF))
            out.Add(CByte(crc >> 8))
            Return out.ToArray()
        End Function

        ''' <summary>
        ''' CRC-16/Modbus dei primi count byte (nella trama: byte basso per primo).
        ''' </summary>
        Friend Shared Function Crc16(data() As Byte, count As Integer) As Integer
            ' The CRC starts at 0xFFFF and uses the reflected polynomial 0xA001, taking each byte
            ' least-significant bit first, with no final XOR.
            Dim crc As Integer = &HFFFF
            For i As Integer = 0 To count - 1
                crc = crc Xor data(i)
                For b As Integer = 1 To 8
                    crc = If((crc And 1) <> 0, (crc >> 1) Xor &HA001, crc >> 1)
                Next
            Next
            Return crc
        End Function

        ''' <summary>
        ''' La risposta (PDU) a una richiesta (PDU): eccezione 01 per una funzione sconosciuta,
        ''' 02 per indirizzi fuori da ogni area del tipo richiesto, 03 per una richiesta malformata.
        ''' </summary>
        Friend Function ProcessPdu(pdu() As Byte) As Byte()
            Dim fc As Byte = pdu(0)
            ' Any function other than the eight supported ones gets exception 01.
            If Array.IndexOf(New Byte() {1, 2, 3, 4, 5, 6, 15, 16}, fc) < 0 Then Return exceptionPdu(fc, 1)
            ' Every supported function needs at least a 2-byte address and a 2-byte quantity or
            ' value after the code.
            If pdu.Length < 5 Then Return exceptionPdu(fc, 3)
            ' Both fields are big-endian; the address is the base-0 PDU address that
            ' MemoryArea.Contains expects.
            Dim addr As Integer = (CInt(pdu(1)) << 8) Or pdu(2)
            Dim qty As Integer = (CInt(pdu(3)) << 8) Or pdu(4)
            Dim area As MemoryArea
            Dim resp As New List(Of Byte) From {fc}
            Select Case fc
                Case 1, 2, 3, 4
                    ' A read may ask for at most 2000 bits (functions 1 and 2) or 125 registers
                    ' (functions 3 and 4).
                    If qty < 1 OrElse qty > If(fc <= 2, 2000, 125) Then Return exceptionPdu(fc, 3)
                    ' Le funzioni 1..4 seguono l'ordine di MemoryAreaType.
                    area = findArea(CType(fc - 1, MemoryAreaType), addr, qty)
                    ' The whole range must lie inside one area of the requested type; a range that
                    ' spans two adjacent areas also gets exception 02.
                    If area Is Nothing Then Return exceptionPdu(fc, 2)
                    ' The lock is the same one that ReadValue and WriteValue take on the area, so
                    ' a response never mixes values from before and after a write.
                    SyncLock area
                        If fc <= 2 Then
                            ' The byte count rounds up: 10 coils give 2 bytes. Bit j of each byte
                            ' is address addr + i + j, least significant bit first, and the unused
                            ' bits of the last byte stay 0.
                            resp.Add(CByte((qty + 7) \ 8))
                            For i As Integer = 0 To qty - 1 Step 8
                                Dim b As Integer = 0
                                For j As Integer = 0 To Math.Min(8, qty - i) - 1
                                    If area.Word(addr + i + j) <> 0 Then b = b Or (1 << j)
                                Next
                                resp.Add(CByte(b))
                            Next
                        Else
                            ' Each register takes 2 bytes, high byte first.
                            resp.Add(CByte(qty * 2))
                            For i As Integer = 0 To qty - 1
                                resp.Add(CByte(area.Word(addr + i) >> 8))
                                resp.Add(CByte(area.Word(addr + i) And &HFF))
                            Next
                        End If
                    End SyncLock
                    ' Reads return here, so only writes reach writeToMapped.
                    Return resp.ToArray()
                Case 5, 6
                    ' For function 5 the value field is the coil state: FF00 means on and 0000
                    ' means off, and any other value gets exception 03. Stored through Word, FF00
                    ' becomes True.
                    If fc = 5 AndAlso qty <> &HFF00 AndAlso qty <> 0 Then Return exceptionPdu(fc, 3)
                    area = findArea(If(fc = 5, MemoryAreaType.Coils, MemoryAreaType.HoldingRegisters), addr, 1)
                    If area Is Nothing Then Return exceptionPdu(fc, 2)
                    SyncLock area
                        area.Word(addr) = CUShort(qty)
                    End SyncLock
                    ' A single write touches exactly one address, so writeToMapped is given a
                    ' count of 1.
                    qty = 1
                    ' The reply to functions 5 and 6 echoes the address and the value of the
                    ' request.
                    resp.AddRange(pdu.Skip(1).Take(4))
                Case Else ' 15, 16
                    ' Function 15 packs 8 coils into each data byte; function 16 takes 2 bytes per
                    ' register.
                    Dim bytes As Integer = If(fc = 15, (qty + 7) \ 8, qty * 2)
                    ' The byte count in pdu(5) must match the quantity, and the data starts at
                    ' pdu(6). For example, function 16 with qty 2 needs a count of 4 and a PDU of
                    ' at least 10 bytes.
                    If qty < 1 OrElse qty > If(fc = 15, 1968, 123) OrElse pdu.Length < 6 + bytes OrElse pdu(5) <> bytes Then Return exceptionPdu(fc, 3)
                    area = findArea(If(fc = 15, MemoryAreaType.Coils, MemoryAreaType.HoldingRegisters), addr, qty)
                    If area Is Nothing Then Return exceptionPdu(fc, 2)
                    SyncLock area
                        For i As Integer = 0 To qty - 1
                            If fc = 15 Then
                                ' Coil i is bit i Mod 8 of data byte i \ 8; for example, i = 9 is
                                ' bit 1 of pdu(7).
                                area.Word(addr + i) = CUShort((pdu(6 + i \ 8) >> (i Mod 8)) And 1)
                            Else
                                area.Word(addr + i) = CUShort((CInt(pdu(6 + i * 2)) << 8) Or pdu(7 + i * 2))
                            End If
                        Next
                    End SyncLock
                    ' The reply to functions 15 and 16 echoes the starting address and the
                    ' quantity.
                    resp.AddRange(pdu.Skip(1).Take(4))
            End Select
            ' The area lock is released before this call; ReadValue inside it takes the lock again
            ' for each variable.
            writeToMapped(area, addr, qty)
            Return resp.ToArray()
        End Function

        Private Shared Function exceptionPdu(fc As Byte, code As Byte) As Byte()
            ' An exception reply is the function code with its high bit set, followed by the
            ' exception code.
            Return New Byte() {CByte(fc Or &H80), code}
        End Function

        Private Function findArea(type As MemoryAreaType, addr As Integer, count As Integer) As MemoryArea
            ' If more than one area matches, the first one in list order is used.
            Return MemoryAreas.FirstOrDefault(Function(a) a.AreaType = type AndAlso a.Contains(addr, count))
        End Function

        ''' <summary>
        ''' Passa il nuovo valore di ogni variabile toccata da una scrittura del master all'altro
        ''' lato della sua mappatura (S7Map.Write).
        ''' </summary>
        Private Sub writeToMapped(area As MemoryArea, addr As Integer, count As Integer)
            ' A variable occupies the base-0 addresses from AddressBase1 - 1 up to that plus
            ' WordCount; it counts as touched if that span overlaps the written range. For
            ' example, a write at 10 with count 2 touches a variable with AddressBase1 10 and
            ' WordCount 2, which spans addresses 9 to 10.
            Dim touched = area.Variables.Where(Function(v) v.Map IsNot Nothing AndAlso
                                                   v.AddressBase1 - 1 < addr + count AndAlso v.AddressBase1 - 1 + v.WordCount > addr).ToList()
            For Each v In touched
                ' Each variable is handled on its own, so a map that fails is logged and the
                ' remaining variables are still passed on.
                Try
                    v.Map.WriteToMapped(area.ReadValue(v))
                Catch ex As Exception
                    OnLog(Name & " - " & v.Name & ": " & ex.Message, McLog.TipoLog.Error)
                End Try
            Next
        End Sub
#End Region

        Protected Sub OnLog(message As String, type As McLog.TipoLog)
            ' The event is raised on the thread that logs: the caller of Connect, the accept
            ' thread, a client thread or the serial thread.
            RaiseEvent Log(Me, New LogEventArgs(message, type))
        End Sub
    End Class
End Namespace
