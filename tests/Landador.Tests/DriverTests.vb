Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Landador.Driver
Imports Landador.DriverIO

''' <summary>
''' There is no shared fixture: each test builds its own channel, protocol stack or connection.
''' </summary>
Public Class DriverTests

    ''' <summary>
    ''' A channel that keeps what the layers send and hands them the frames a PLC would answer.
    ''' </summary>
    Private Class CanaleProva
        Inherits ChannelPh
        ''' <summary>
        ''' Each outgoing frame is recorded as BitConverter hex, for example bytes 3 and 0 become
        ''' "03-00". The tests compare the last entry.
        ''' </summary>
        Public ReadOnly Inviati As New List(Of String)
        Public Overrides Sub Connect()
        End Sub
        Public Overrides Sub Disconnect()
        End Sub
        ''' <summary>
        ''' SendAndReceive only records the frame and never answers. The test supplies each reply
        ''' itself through Ricevi.
        ''' </summary>
        Public Overrides Sub SendAndReceive(bytes As Byte())
            Inviati.Add(BitConverter.ToString(bytes))
        End Sub
        Public Sub Ricevi(hex As String)
            ' Parses the same hyphenated hex that Inviati records back into bytes. It then raises
            ' DataReceivedCallback as though the bytes had arrived from the wire, and this drives
            ' the layers' next step.
            DataReceivedCallback.Invoke(Me, New DataEventArgs(hex.Split("-"c).Select(Function(h) Convert.ToByte(h, 16)).ToArray()))
        End Sub
    End Class

    Public Sub New()
        ' Locking on the type object stops tests running in parallel from initialising the shared
        ' application twice. A Nothing Logger is taken to mean it has not been initialised yet.
        SyncLock GetType(DriverTests)
            If modMain.LandadorApplication.Logger Is Nothing Then modMain.LandadorApplication.Init(True, True)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Turns a failed parse into an exception carrying the parser's error text. Addresses default
    ''' to the S7-300/400 family.
    ''' </summary>
    Private Shared Function parse(s As String, Optional cpu As CpuTypes = CpuTypes.S7_300_400) As Variabile
        Dim err As String = Nothing
        Dim v As Variabile = DriverProtocollo.GetVarFromString(cpu, s, err)
        If v Is Nothing Then Throw New Exception(err)
        Return v
    End Function

    <Fact>
    Public Sub S7LayersConnectReadAndRejectBadFrames()
        Dim ch As New CanaleProva
        Dim tpkt As New TPKT(ch)
        ' The stack runs S7Protocol over IsoTP over TPKT over the test channel. Frames go down
        ' through the layers in that order and replies come back up.
        Dim s7 As New S7Protocol(New IsoTP(tpkt))
        Dim connesso As Boolean, letti As Byte() = Nothing, errore As String = Nothing
        s7.ConnectedCallback = Sub(s, e) connesso = True
        s7.ReadBytesCallback = Sub(s, e) letti = e.Bytes
        s7.ErrorCallback = Sub(s, e) errore = e.Message
        ' TPKT framing errors share the S7 handler, so a bad frame length also lands in errore.
        tpkt.ErrorCallback = s7.ErrorCallback

        ' Each reply fed in with Ricevi makes the stack send its next frame. The third exchange
        ' ends the handshake and raises ConnectedCallback.
        s7.ConnectionRequest(2, &H102US, TPDUsize.Octets_1024)
        Assert.Equal("03-00-00-16-11-E0-00-00-00-01-00-C1-02-02-00-C2-02-02-01-C0-01-0A", ch.Inviati.Last)
        ch.Ricevi("03-00-00-0B-06-D0-00-01-00-01-00")
        Assert.Equal("03-00-00-19-02-F0-80-32-01-00-00-00-00-00-08-00-00-F0-00-00-01-00-03-03-C0", ch.Inviati.Last)
        ch.Ricevi("03-00-00-1B-02-F0-80-32-03-00-00-00-00-00-08-00-00-00-00-F0-00-00-01-00-01-00-F0")
        Assert.True(connesso)

        s7.ReadBytes(ProtocolArea.DataBlock, 4, 6, 4)
        Assert.Equal("03-00-00-1F-02-F0-80-32-01-00-00-00-01-00-0E-00-00-04-01-12-0A-10-02-00-04-00-04-84-00-00-30", ch.Inviati.Last)
        ch.Ricevi("03-00-00-1D-02-F0-80-32-03-00-00-00-01-00-02-00-08-00-00-04-01-FF-04-00-20-00-AB-CD-00")
        ' letti holds only the data taken out of the reply, not the whole frame.
        Assert.Equal(New Byte() {0, &HAB, &HCD, 0}, letti)
        Assert.Null(errore)

        ' The same reply again carries an old PDU reference.
        s7.ReadBytes(ProtocolArea.DataBlock, 4, 6, 4)
        ch.Ricevi("03-00-00-1D-02-F0-80-32-03-00-00-00-01-00-02-00-08-00-00-04-01-FF-04-00-20-00-AB-CD-00")
        Assert.Equal(Landador.Risorse.TestiS7.PDU_BadSequenceNumber, errore)
        ' A TPKT length that is not the frame's.
        ch.Ricevi("03-00-00-20-02-F0-80")
        Assert.StartsWith(Landador.Risorse.TestiS7.BadTPKT, errore)
        ' Counters and timers are addressed by number, not by bit address.
        s7.ReadBytes(ProtocolArea.Counter, 0, 3, 1)
        Assert.EndsWith("1C-00-00-03", ch.Inviati.Last)
        ' A one-bit item carries one byte.
        Assert.NotNull(PDU_Data.GetFromBytes(New Byte() {&HFF, 3, 0, 1, 1}, True))
    End Sub

    <Fact>
    Public Sub AddressParserReadsTheTestFormFormsAndRejectsBadOnes()
        ' A worked example: INT[4] gives length 4 and 4 × 2 = 8 bytes. The ",500" suffix is the
        ' refresh time, and DB1 gives DataBlock 1.
        Dim v As Variabile = parse("DB1.DBW0:INT[4],500")
        Assert.Equal(ProtocolDataType.TYPE_ARRAY_INT, CType(v.TipoDati, ProtocolDataType))
        Assert.Equal({4, 8, 500, 1}, {v.Length, CInt(v.NumeroBytes), v.RefreshTime, CInt(v.DataBlock)})
        ' Indexing a parsed variable by CPU type gives its address text. The canonical form puts a
        ' space after "DBX".
        Assert.Equal("DB4.DBX 7.3", parse("DB4.DBX7.3")(CpuTypes.S7_300_400))
        v = parse("M3.4")
        ' M3.4 is parsed as a Merker (memory flag) at byte 3, bit 4, with the default type BOOL.
        Assert.Equal({CInt(ProtocolArea.Merker), 3, 4, ProtocolDataType.TYPE_BOOL}, {v.Tipo, v.Indirizzo, v.Bit, CType(v.TipoDati, ProtocolDataType)})
        Assert.Equal(CInt(ProtocolDataType.TYPE_DWORD), parse("AD6").TipoDati)
        v = parse("VW5", CpuTypes.S7_200)
        Assert.Equal({CInt(ProtocolArea.DataBlock), 1, 5}, {v.Tipo, CInt(v.DataBlock), v.Indirizzo})

        Dim err As String = Nothing
        Assert.Null(DriverProtocollo.GetVarFromString(CpuTypes.S7_300_400, "E0.6[5]", err))
        ' Error texts follow the pattern "S7 Expression: <input> - <reason>".
        Assert.Equal("S7 Expression: E0.6[5] - Bad Datatype: BOOL[5]", err)
        Assert.Null(DriverProtocollo.GetVarFromString(CpuTypes.S7_300_400, "VW5", err))
        Assert.Equal("S7 Expression: VW5 - Bad Address: VW5", err)
        Assert.Null(DriverProtocollo.GetVarFromString(CpuTypes.S7_300_400, "T5", err))
        Assert.Null(DriverProtocollo.GetVarFromString(CpuTypes.S7_300_400, "DB1.DBX", err))
    End Sub

    <Fact>
    Public Sub ValuesEncodeBigEndianAndDecodeBack()
        ' 3.5 as an IEEE single is 0x40600000, and it is sent most significant byte first.
        Dim v As Variabile = parse("MD0:REAL")
        v.Value = 3.5F
        Assert.Equal("40-60-00-00", BitConverter.ToString(v.ValoreToByte))
        v = parse("MW0")
        v.TipoDati = ProtocolDataType.TYPE_BCD
        ' In BCD each nibble is one decimal digit, so 1234 becomes the bytes 12 and 34.
        v.Value = 1234
        Assert.Equal("12-34", BitConverter.ToString(v.ValoreToByte))
        Assert.Equal(1234, v.ByteToValore(New Byte() {&H12, &H34}))
        ' A byte array given as text goes out in its own order.
        v = parse("MB0[3]")
        v.Value = "1;2;3"
        Assert.Equal("01-02-03", BitConverter.ToString(v.ValoreToByte))
        ' DATE_AND_TIME fields are checked one by one (hour 25 here).
        v = parse("MB0[8]")
        v.TipoDati = ProtocolDataType.TYPE_DATE_AND_TIME
        ' The expected DateTime shows the bytes are read as BCD fields; for example, &H23 in the
        ' first byte gives year 2023.
        Assert.Equal(New DateTime(2023, 1, 2, 3, 4, 5, 678), v.ByteToValore(New Byte() {&H23, 1, 2, 3, 4, 5, &H67, &H81}))
        Assert.Throws(Of Exception)(Function() v.ByteToValore(New Byte() {&H23, 1, 2, &H25, 4, 5, 0, 0}))
        ' A DATE keeps its day whatever the hour, and reads back as written.
        v = parse("MW0")
        v.TipoDati = ProtocolDataType.TYPE_DATE
        v.Value = New DateTime(2024, 5, 6, 15, 0, 0)
        ' Only the date survives a round trip through TYPE_DATE: the 15:00 time is dropped.
        Assert.Equal(New DateTime(2024, 5, 6), v.ByteToValore(v.ValoreToByte))
        ' An array of another element type is refused.
        v = parse("MW0:INT[2]")
        v.Value = New Integer() {1, 2}
        ' A mismatched array type makes ValoreToByte return Nothing instead of throwing.
        Assert.Null(v.ValoreToByte)
    End Sub

    <Fact>
    Public Sub SimulationConnectsWithoutPlcAndWritesAtOnce()
        ' In simulation, Connetti(True) needs no PLC, so port 1 is never contacted.
        Dim conn As New Connessione With {.Name = "Sim", .HostRemoto = "127.0.0.1", .PortaRemota = 1}
        Dim v As Variabile = parse("DB1.DBW0:INT")
        conn.Variabili.Add(v)
        conn.Connetti(True)
        Assert.Equal(StatoEnum.Connesso, v.Status)
        ' In simulation the write is applied at once, so Value already holds -7 when WriteValue
        ' returns.
        Assert.True(v.WriteValue(CShort(-7)))
        Assert.Equal(CShort(-7), v.Value)
        conn.Disconnetti()
        Assert.Equal(StatoEnum.Disconnesso, conn.Status)
    End Sub

    <Fact>
    Public Sub ReadAndWriteRoundTripAgainstThePlcStandIn()
        Dim port As Integer = portaLibera()
        Dim plc As Process = avviaPlc(port)
        Dim conn As New Connessione With {.Name = "PLC", .HostRemoto = "127.0.0.1", .PortaRemota = port}
        Try
            ' Every variable refreshes every 100 ms. Each one is paired by index with the value at
            ' the same position in valori.
            Dim vars As Variabile() = {parse("DB1.DBW0:INT,100"), parse("M12.3,100"), parse("DB1.DBB8:LINT[2],100"), parse("AW4:DINT,100"), parse("DB7.DBB0:STRING[8],100"),
                                   parse("DB1.DBB24:LREAL[2],100"), parse("DB1.DBB40:ULINT[2],100")}
            Dim valori As Object() = {CShort(-1234), True, New Long() {1, -2}, 123456, "ciao", New Double() {1.5, -2.25}, New ULong() {3, 4}}
            For Each v In vars
                conn.Variabili.Add(v)
            Next
            conn.Connetti()
            Assert.True(attendi(Function() vars.All(Function(v) v.Status = StatoEnum.Connesso)), "not connected")
            ' The first value read from fresh PLC memory is zero.
            Assert.Equal(CShort(0), vars(0).Value)
            For i As Integer = 0 To vars.Length - 1
                Assert.True(vars(i).WriteValue(valori(i)))
            Next
            ' The values come back only through the PLC's memory: the driver shows what it reads.
            Assert.True(attendi(Function() Enumerable.Range(0, vars.Length).All(Function(i) DriverCommon.Equals(vars(i).Value, valori(i)))),
                        String.Join(" ", vars.Select(Function(v) v.ValoreToString)))
        Finally
            ' The Finally block disconnects and kills the PLC process even when an assertion
            ' fails, so no process is left holding the port.
            conn.Disconnetti()
            plc.Kill()
        End Try
    End Sub

    ''' <summary>
    ''' Polls the condition every 50 ms until it holds or ten seconds of wall-clock time pass. It
    ''' returns False on timeout so the caller's Assert reports it.
    ''' </summary>
    Private Shared Function attendi(condizione As Func(Of Boolean)) As Boolean
        Dim limite As DateTime = DateTime.Now.AddSeconds(10)
        While DateTime.Now < limite
            If condizione() Then Return True
            Thread.Sleep(50)
        End While
        Return False
    End Function

    ''' <summary>
    ''' Gets a free port the same way PostgresServer does: bind port 0, read the port number,
    ''' release it.
    ''' </summary>
    Private Shared Function portaLibera() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    ''' <summary>
    ''' Starts stubs/S7Plc (built with the solution) on the port and waits until it listens.
    ''' </summary>
    Private Shared Function avviaPlc(port As Integer) As Process
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "S7Plc.exe")
        ' The presence of the Mono.Runtime type shows the tests run on Mono. There the executable
        ' is started through the mono host, with its path quoted, rather than directly.
        Dim mono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing
        Dim psi As New ProcessStartInfo(If(mono, "mono", exe), If(mono, """" & exe & """ ", "") & port) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Dim p As Process = Process.Start(psi)
        ' The PLC is ready once a TCP connection to its port succeeds. Connection failures are
        ' caught and count as "not yet".
        Assert.True(attendi(Function()
                                Try
                                    Using c As New TcpClient("127.0.0.1", port)
                                        Return True
                                    End Using
                                Catch
                                    Return False
                                End Try
                            End Function), "S7Plc not listening")
        Return p
    End Function
End Class
