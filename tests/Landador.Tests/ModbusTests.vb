Imports System.Net
Imports System.Net.Sockets
Imports Landador.Mapping
Imports Landador.Modbus

Public Class ModbusTests
    ''' <summary>The S7 side of a mapping: holds the value, as S7Map holds its variable.</summary>
    Private Class ValueMap
        Inherits Map
        ''' <summary>
        ''' When the slave passes a Modbus write through the mapping, Write stores it here, so the
        ''' tests read the forwarded value from this field.
        ''' </summary>
        Public Value As Object
        Public Overrides ReadOnly Property Parameters As List(Of String)
            Get
                Return New List(Of String) From {"PLC1", "V"}
            End Get
        End Property
        Public Overrides Sub Write(o As Object)
            Value = o
        End Sub
        Public Overrides ReadOnly Property IsWritable As Boolean
            Get
                Return True
            End Get
        End Property
        Public Overrides Function GetValue() As Object
            Return Value
        End Function
        Public Overrides Function GetQuality() As Quality
            Return Quality.Good
        End Function
    End Class

    ''' <summary>
    ''' Builds a byte array from integers. CByte throws for values outside 0–255, which is why the
    ''' CRC is split with And &amp;HFF and &gt;&gt; 8 before being passed in.
    ''' </summary>
    Private Shared Function B(ParamArray x() As Integer) As Byte()
        Return x.Select(Function(i) CByte(i)).ToArray()
    End Function

    Private Shared Function NewSlave() As ModbusSlave
        Dim slave As New ModbusSlave With {.Name = "S1", .IPAddress = "127.0.0.1"}
        slave.MemoryAreas.Add(New MemoryArea With {.Name = "HR", .AreaType = MemoryAreaType.HoldingRegisters, .StartAddress = 1, .Size = 10})
        slave.MemoryAreas.Add(New MemoryArea With {.Name = "CO", .AreaType = MemoryAreaType.Coils, .StartAddress = 1, .Size = 8})
        Return slave
    End Function

    ''' <summary>Maps a Modbus variable and sends it the S7 value, as S7Map.mItem_Updated does.</summary>
    Private Shared Function Mapped(area As MemoryArea, v As Variable, value As Object) As ValueMap
        ' The variable must be in its area before it is mapped. The initial value then reaches the
        ' Modbus variable through the mapping, just as a PLC update would.
        area.Variables.Add(v)
        Dim s7 As New ValueMap With {.Value = value}
        Dim m As New Mapping.Mapping(s7, New ModbusSlaveMap(v))
        s7.MappedVar.Write(value)
        Return s7
    End Function

    <Fact>
    Public Sub AnswersEachFunctionFamilyAndPassesWritesToTheMap()
        Dim slave = NewSlave()
        Dim word = Mapped(slave.MemoryAreas("HR"), New Variable With {.Name = "0", .AddressBase1 = 1, .DataType = ModbusSlaveDataType.WordInteger}, CShort(-2))
        Dim coil = Mapped(slave.MemoryAreas("CO"), New Variable With {.Name = "0", .AddressBase1 = 2, .DataType = ModbusSlaveDataType.Bit}, True)

        ' Function 3 at protocol address 0 reads the register with AddressBase1 1. The reply is a
        ' byte count of 2 followed by -2 as FF FE.
        Assert.Equal(B(3, 2, &HFF, &HFE), slave.ProcessPdu(B(3, 0, 0, 0, 1)))
        ' Function 1 reads 2 coils from address 0. Only the coil at AddressBase1 2 is True, so
        ' only bit 1 is set and the data byte is 2.
        Assert.Equal(B(1, 1, 2), slave.ProcessPdu(B(1, 0, 0, 0, 2)))
        ' Function 6 echoes the request back, and the written 7 is passed on to the mapped side.
        Assert.Equal(B(6, 0, 0, 0, 7), slave.ProcessPdu(B(6, 0, 0, 0, 7)))
        Assert.Equal(CShort(7), word.Value)
        ' Function 15 writes 3 coils from one data byte of 1. Only the first coil is set, so the
        ' mapped coil (the second) becomes False.
        Assert.Equal(B(15, 0, 0, 0, 3), slave.ProcessPdu(B(15, 0, 0, 0, 3, 1, 1)))
        Assert.Equal(False, coil.Value)
        ' Unknown function, address past the area, and an area type the slave has not.
        Assert.Equal(B(&H88, 1), slave.ProcessPdu(B(8, 0, 0, 0, 0)))
        ' Start 9 with count 2 needs zero-based registers 9 and 10, but the area only covers 0 to
        ' 9.
        Assert.Equal(B(&H83, 2), slave.ProcessPdu(B(3, 0, 9, 0, 2)))
        Assert.Equal(B(&H84, 2), slave.ProcessPdu(B(4, 0, 0, 0, 1)))
    End Sub

    <Fact>
    Public Sub PacksThirtyTwoBitValuesHighWordFirstAndBitsInRegisters()
        Dim slave = NewSlave()
        Dim hr = slave.MemoryAreas("HR")
        Mapped(hr, New Variable With {.Name = "0", .AddressBase1 = 1, .DataType = ModbusSlaveDataType.DWordInteger}, &H12345678)
        Dim real = Mapped(hr, New Variable With {.Name = "1", .AddressBase1 = 3, .DataType = ModbusSlaveDataType.DWordFloatingPoint}, 1.5F)
        Dim bit3 = Mapped(hr, New Variable With {.Name = "2", .AddressBase1 = 5, .DataType = ModbusSlaveDataType.Bit, .Bit = 3}, True)
        Dim bit0 = Mapped(hr, New Variable With {.Name = "3", .AddressBase1 = 5, .DataType = ModbusSlaveDataType.Bit, .Bit = 0}, True)
        Mapped(hr, New Variable With {.Name = "4", .AddressBase1 = 6, .DataType = ModbusSlaveDataType.ArrayWordUnsignedInteger, .Length = 2}, New UShort() {1, 65535})

        ' The 7 registers hold: 0x12345678 high word first; 1.5F as 3F C0 00 00; register 5 with
        ' bits 0 and 3 set, which is 9; then 1 and 65535. That is 14 bytes.
        Assert.Equal(B(3, 14, &H12, &H34, &H56, &H78, &H3F, &HC0, 0, 0, 0, 9, 0, 1, &HFF, &HFF), slave.ProcessPdu(B(3, 0, 0, 0, 7)))
        ' Function 16 writes two registers from address 2, and 40 20 00 00 is 2.5 as a single.
        slave.ProcessPdu(B(16, 0, 2, 0, 2, 4, &H40, &H20, 0, 0))
        Assert.Equal(2.5F, real.Value)
        ' Writing 1 to the register holding both bit variables sets bit 0 and clears bit 3.
        slave.ProcessPdu(B(6, 0, 4, 0, 1))
        Assert.Equal(False, bit3.Value)
        Assert.Equal(True, bit0.Value)
    End Sub

    <Fact>
    Public Sub RtuFramesCarryAndCheckTheCrc()
        Dim slave = NewSlave()
        Mapped(slave.MemoryAreas("HR"), New Variable With {.Name = "0", .AddressBase1 = 1, .DataType = ModbusSlaveDataType.WordUnsignedInteger}, 258US)
        ' An RTU frame is the unit id, then the PDU, then the CRC. The reply returns 258 as the
        ' bytes 01 02.
        Dim resp = slave.ProcessRtuFrame(B(1, 3, 0, 0, 0, 1, &H84, &HA))
        Assert.Equal(B(1, 3, 2, 1, 2), resp.Take(5).ToArray())
        ' The CRC covers the first 5 bytes and follows them low byte first.
        Dim crc = ModbusSlave.Crc16(resp, 5)
        Assert.Equal(B(crc And &HFF, crc >> 8), resp.Skip(5).ToArray())
        ' Frames with a wrong CRC or a unit id other than 1 get Nothing, meaning no reply at all.
        Assert.Null(slave.ProcessRtuFrame(B(1, 3, 0, 0, 0, 1, &H84, &HB)))
        Assert.Null(slave.ProcessRtuFrame(B(2, 3, 0, 0, 0, 1, &H84, &H39)))
    End Sub

    <Fact>
    Public Sub MasterReadsAndWritesOverTcp()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim slave = NewSlave()
        slave.Port = port
        Dim s7 = Mapped(slave.MemoryAreas("HR"), New Variable With {.Name = "0", .AddressBase1 = 2, .DataType = ModbusSlaveDataType.WordInteger}, CShort(1234))
        slave.Connect()
        Try
            Using client As New TcpClient("127.0.0.1", port)
                Dim stream = client.GetStream()
                Dim ask = Function(pdu() As Byte) As Byte()
                              ' The MBAP header is transaction id 9, protocol id 0, then a length
                              ' that counts the unit id (1) plus the PDU.
                              Dim frame = B(0, 9, 0, 0, 0, pdu.Length + 1, 1).Concat(pdu).ToArray()
                              stream.Write(frame, 0, frame.Length)
                              Dim buffer(259) As Byte
                              Dim n = stream.Read(buffer, 0, buffer.Length)
                              ' The slave echoes the transaction and protocol ids. The PDU starts
                              ' after the 7-byte header.
                              Assert.Equal(B(0, 9, 0, 0), buffer.Take(4).ToArray())
                              Return buffer.Skip(7).Take(n - 7).ToArray()
                          End Function
                ' AddressBase1 2 is protocol address 1, and 1234 is 04 D2.
                Assert.Equal(B(3, 2, &H4, &HD2), ask(B(3, 0, 1, 0, 1)))
                Assert.Equal(1, slave.ClientNumber)
                ' The write FF FF reaches the mapped side as the signed value -1.
                ask(B(6, 0, 1, &HFF, &HFF))
                Assert.Equal(CShort(-1), s7.Value)
            End Using
        Finally
            slave.Disconnect()
        End Try
    End Sub

    <Fact>
    Public Sub RestoredSlavesKeepTheirLinksAndRelayTheLog()
        Dim slaves As New ModbusSlaves From {NewSlave()}
        slaves(0).MemoryAreas("HR").Variables.Add(New Variable With {.Name = "7", .AddressBase1 = 3})
        Dim xs As New Xml.Serialization.XmlSerializer(GetType(ModbusSlaves))
        Dim text As New IO.StringWriter()
        ' The collection is round-tripped through XmlSerializer, then looked up by the slave's,
        ' area's and variable's names.
        xs.Serialize(text, slaves)
        Dim restored = CType(xs.Deserialize(New IO.StringReader(text.ToString)), ModbusSlaves)
        Dim v = restored("S1").MemoryAreas("HR").Variables.GetVariable("7")
        ' The map's parameters name the slave, the area and the variable, so the restored variable
        ' still reaches its parents.
        Assert.Equal({"S1", "HR", "7"}, New ModbusSlaveMap(v).Parameters)
        Dim logged As String = Nothing
        AddHandler restored.Log, Sub(s, e) logged = e.Message
        ' Port -1 is outside the TCP range. The message Connect logs is relayed through the
        ' restored collection's Log event and starts with the slave's name.
        restored("S1").Port = -1
        restored("S1").Connect()
        Assert.StartsWith("S1", logged)
    End Sub
End Class
