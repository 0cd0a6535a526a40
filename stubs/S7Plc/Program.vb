' Stand-in for an S7 PLC (the device itself cannot be had here). It listens on 127.0.0.1 at the
' port given on the command line and answers what the Landador driver sends: the COTP connection
' request, the S7 setup communication, read-var and write-var of one item, from an in-memory store
' of the areas E (0x81), A (0x82), M (0x83), DB (0x84, any number, created on first use), counters
' (0x1C) and timers (0x1D). Usage: mono S7Plc.exe <port>
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Private ReadOnly mMemoria As New Dictionary(Of Integer, Byte())

    Sub Main(ByVal args() As String)
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 102)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("S7Plc listening on 127.0.0.1:" & port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() serve(client)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    ''' <summary>
    ''' Memory of one area (and DB number): 64 KB, created on first use.
    ''' </summary>
    Private Function area(ByVal code As Integer, ByVal db As Integer) As Byte()
        Dim key As Integer = code * 65536 + If(code = &H84, db, 0)
        SyncLock mMemoria
            If Not mMemoria.ContainsKey(key) Then mMemoria(key) = New Byte(65535) {}
            Return mMemoria(key)
        End SyncLock
    End Function

    Private Sub serve(ByVal client As TcpClient)
        Try
            Using client
                Dim s As NetworkStream = client.GetStream()
                Do
                    Dim header As Byte() = leggi(s, 4)
                    If header Is Nothing Then Exit Do
                    Dim tpdu As Byte() = leggi(s, header(2) * 256 + header(3) - 4)
                    If tpdu Is Nothing Then Exit Do
                    Dim risposta As Byte() = Nothing
                    Select Case tpdu(1) >> 4
                        Case &HE   ' connection request -> connection confirm
                            risposta = New Byte() {6, &HD0, 0, 1, 0, 1, 0}
                        Case &HF   ' data: one S7 PDU after the 3-byte header
                            Dim pdu(tpdu.Length - 4) As Byte
                            Array.Copy(tpdu, 3, pdu, 0, pdu.Length)
                            Dim r As List(Of Byte) = s7(pdu)
                            r.InsertRange(0, New Byte() {2, &HF0, &H80})
                            risposta = r.ToArray()
                    End Select
                    If risposta IsNot Nothing Then
                        Dim frame As New List(Of Byte) From {3, 0, CByte((risposta.Length + 4) >> 8), CByte((risposta.Length + 4) And &HFF)}
                        frame.AddRange(risposta)
                        s.Write(frame.ToArray(), 0, frame.Count)
                    End If
                Loop
            End Using
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    Private Function leggi(ByVal s As NetworkStream, ByVal n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim letti As Integer = 0
        While letti < n
            Dim k As Integer = s.Read(b, letti, n - letti)
            If k <= 0 Then Return Nothing
            letti += k
        End While
        Return b
    End Function

    ''' <summary>
    ''' Answers one S7 job with an ack-data PDU (type 3, no error) that echoes the PDU reference.
    ''' </summary>
    Private Function s7(ByVal pdu As Byte()) As List(Of Byte)
        Dim plen As Integer = pdu(6) * 256 + pdu(7)
        Dim p As Integer = 10                        ' start of the parameter block
        Dim param As New List(Of Byte)
        Dim data As New List(Of Byte)
        Select Case pdu(p)
            Case &HF0   ' setup communication: PDU length 240
                param.AddRange(New Byte() {&HF0, 0, 0, 1, 0, 1, 0, &HF0})
            Case 4, 5   ' read / write of one item: 12 0A 10 TS count(2) db(2) area addr(3)
                Dim ts As Integer = pdu(p + 5)
                Dim count As Integer = pdu(p + 6) * 256 + pdu(p + 7)
                Dim db As Integer = pdu(p + 8) * 256 + pdu(p + 9)
                Dim code As Integer = pdu(p + 10)
                Dim addr As Integer = pdu(p + 11) * 65536 + pdu(p + 12) * 256 + pdu(p + 13)
                Dim mem As Byte() = area(code, db)
                Dim tc As Boolean = (code = &H1C OrElse code = &H1D)   ' counters/timers: 2 bytes each
                ' The start is a bit address, or the number of a counter or timer.
                Dim start As Integer = If(tc, addr * 2, addr >> 3)
                param.AddRange(New Byte() {pdu(p), 1})
                If pdu(p) = 4 Then
                    Dim n As Integer = count * If(tc, 2, 1)
                    data.AddRange(New Byte() {&HFF, CByte(If(tc, 9, 4)), CByte(((n * If(tc, 1, 8)) >> 8) And &HFF), CByte((n * If(tc, 1, 8)) And &HFF)})
                    data.AddRange(mem.Skip(start).Take(n))
                Else
                    Dim d As Integer = p + plen + 4              ' payload of the data item
                    If ts = 1 Then                               ' one bit at byte.bit
                        Dim mask As Byte = CByte(1 << (addr And 7))
                        If pdu(d) <> 0 Then mem(addr >> 3) = mem(addr >> 3) Or mask Else mem(addr >> 3) = mem(addr >> 3) And Not mask
                    Else
                        Array.Copy(pdu, d, mem, start, pdu.Length - d)
                    End If
                    data.Add(&HFF)
                End If
        End Select
        Dim r As New List(Of Byte) From {&H32, 3, 0, 0, pdu(4), pdu(5), CByte(param.Count >> 8), CByte(param.Count And &HFF), CByte(data.Count >> 8), CByte(data.Count And &HFF), 0, 0}
        r.AddRange(param)
        r.AddRange(data)
        Return r
    End Function
End Module
