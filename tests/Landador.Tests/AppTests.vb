Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.ServiceModel
Imports Landador.Communication
Imports Landador.Driver
Imports Landador.Modbus

' The tests share modMain.LandadorApplication, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The application object: project files, dynamic items, the licence and the service's channel.
''' </summary>
Public Class AppTests

    ''' <summary>
    ''' xUnit builds a new AppTests for each test, so every test gets its own temporary project
    ''' file; the tests that write it delete it before they end.
    ''' </summary>
    Private ReadOnly mFile As String = Path.Combine(Path.GetTempPath(), "AppTests" & Guid.NewGuid().ToString("N") & ".mosX")

    Public Sub New()
        ' The lock and the Logger check make the shared application initialise only once,
        ' whichever test instance is constructed first; a non-null Logger is taken to mean Init
        ' has already run.
        SyncLock GetType(AppTests)
            If modMain.LandadorApplication.Logger Is Nothing Then modMain.LandadorApplication.Init(True, True)
        End SyncLock
    End Sub

    ''' <summary>A connection to a port nobody listens on (127.0.0.1), with one variable.</summary>
    Private Shared Function progetto() As Project
        ' No listener is started on the free port, so the connection never reaches a PLC, and
        ' these tests only exercise the project and application objects. The variable is an INT at
        ' DB4, offset 6, with Bit -1.
        Dim p As New Project
        Dim c As New Connessione With {.Name = "PLC1", .HostRemoto = "127.0.0.1", .PortaRemota = portaLibera()}
        p.Connessioni.Add(c)
        c.Variabili.Add(New Variabile With {.Name = "Giri", .Tipo = ProtocolArea.DataBlock, .DataBlock = 4, .Indirizzo = 6,
            .TipoDati = ProtocolDataType.TYPE_INT, .Bit = -1, .RefreshTime = 500, .Attivo = True})
        Return p
    End Function

    Private Shared Function portaLibera() As Integer
        ' Port 0 lets the system choose an unused port. The listener is stopped straight away, so
        ' the port is free again when the caller binds it.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    <Fact>
    Public Sub ProjectFileBringsBackConnectionsVariablesAndMappings()
        Dim p = progetto()
        Dim slave As New ModbusSlave With {.Name = "S1"}
        slave.MemoryAreas.Add(New MemoryArea With {.Name = "HR", .Size = 10})
        Dim mbv As New Variable With {.Name = "V1", .AddressBase1 = 1, .DataType = ModbusSlaveDataType.WordInteger}
        slave.MemoryAreas("HR").Variables.Add(mbv)
        p.Slaves.Add(slave)
        ' A second mapping to the same Modbus variable is dropped on restore.
        For i = 1 To 2
            p.Mappings.Add(New Mapping.Mapping(New Mapping.S7Map(p.Connessioni(0).Variabili(0)), New ModbusSlaveMap(mbv)))
        Next
        ' Save and Restore run back to back on the same file, so what is checked is the round trip
        ' and not the objects built above.
        p.Save(mFile)

        Dim r = Project.Restore(mFile)
        File.Delete(mFile)
        Dim v = r.GetConnessione("PLC1").GetVariabile("Giri")
        Assert.Equal({4, 6}, {CInt(v.DataBlock), v.Indirizzo})
        Dim m = Assert.Single(r.Mappings)
        Assert.Same(v, DirectCast(m.Map1, Mapping.S7Map).Item)
        ' The restored mapping must point at the very Variable object held by the restored slave,
        ' not at an equal copy.
        Assert.Same(r.Slaves("S1").MemoryAreas("HR").Variables.GetVariable("V1"), r.DictionaryVars.Keys.Single())
    End Sub

    <Fact>
    Public Sub DynamicItemsGoToARunningConnectionUpToTheDemoLimit()
        ' Its own application: the demo count lives in the instance.
        Dim app As New LandadorApplication
        app.Init(True, True)
        ' AddDynamicItem returns Nothing while DriverAvviato is False, even for an item that
        ' resolves.
        app.Progetto = progetto()
        ' The connection named DB4 exists so that "DB4.DB4.DBW7" can show that only the leading
        ' name is stripped. The rest still parses as DB 4, address 7.
        app.Progetto.Connessioni.Add(New Connessione With {.Name = "DB4"})
        Assert.Null(app.AddDynamicItem("PLC1.DB4.DBW7"))
        app.DriverAvviato = True
        Dim v As Variabile = app.AddDynamicItem("PLC1.DB4.DBW7")
        Assert.Equal({4, 7}, {CInt(v.DataBlock), v.Indirizzo})
        Assert.Contains(v, app.Progetto.GetConnessione("PLC1").Variabili)
        ' A handle above zero is assigned on add; RemoveDynamicItem sets it back to 0, as checked
        ' further down.
        Assert.True(v.Handle > 0)
        ' Only the connection's name and its dot are dropped.
        Assert.Equal(7, CType(app.AddDynamicItem("DB4.DB4.DBW7"), Variabile).Indirizzo)
        Assert.Null(app.AddDynamicItem("PLC1"))
        Assert.Null(app.AddDynamicItem("PLC9.DB4.DBW7"))
        app.RemoveDynamicItem(v)
        Assert.DoesNotContain(v, app.Progetto.GetConnessione("PLC1").Variabili)
        Assert.Equal(0, v.Handle)
        ' Five calls so far; the demo licence lets ten through.
        For i = 6 To 10
            ' Together with the earlier calls this makes ten. Those earlier calls include the ones
            ' that returned Nothing, so failed calls count too. Here i = 6..10 asks for DBW12,
            ' DBW14, DBW16, DBW18 and DBW20, and the eleventh call, DBW30, is refused.
            Assert.NotNull(app.AddDynamicItem("PLC1.DB4.DBW" & i * 2))
        Next
        Assert.Null(app.AddDynamicItem("PLC1.DB4.DBW30"))
    End Sub

    <CallbackBehavior(UseSynchronizationContext:=False, ConcurrencyMode:=ConcurrencyMode.Multiple)>
    Private Class Console_
        Implements IServiceChannelCallback
        Public ReadOnly Risposte As New BlockingCollection(Of Object)
        Public Function Prossima() As Object
            Dim o As Object = Nothing
            ' Waits up to 10 seconds for the next callback and fails the test if none arrives.
            Assert.True(Risposte.TryTake(o, 10000))
            Return o
        End Function
        Public Sub ShutdownRequest() Implements IServiceChannelCallback.ShutdownRequest
            Risposte.Add("ShutdownRequest")
        End Sub
        Public Sub ApplicationStatusChange(isStarted As Boolean, impLog As McLog.ImpostazioniLog) Implements IServiceChannelCallback.ApplicationStatusChange
            Risposte.Add(isStarted)
        End Sub
        Public Sub SendSettings(serviceSetting As ServiceSettings) Implements IServiceChannelCallback.SendSettings
            Risposte.Add(serviceSetting)
        End Sub
        Public Sub SendLog(str As String, tipo As McLog.TipoLog) Implements IServiceChannelCallback.SendLog
        End Sub
    End Class

    <Fact>
    Public Sub ServiceChannelSetsStartsStopsAndShutsDownItsConsoles()
        Dim app = modMain.LandadorApplication
        progetto().Save(mFile)
        ' The channel listens on a free loopback port, with security off to match the client
        ' binding below.
        app.IndirizzoCanale = "net.tcp://127.0.0.1:" & portaLibera() & "/Landador/ServiceChannel"
        ' Outside mono-service ServiceBase.Run returns at once.
        app.InitService(True, True)
        app.StartServiceChannel()
        Dim cb As New Console_
        Dim factory As New DuplexChannelFactory(Of Communication.IServiceChannel)(New InstanceContext(cb), New NetTcpBinding(SecurityMode.None), app.IndirizzoCanale)
        Dim canale = factory.CreateChannel()
        canale.Connect()
        canale.GetSettings()
        Dim s As ServiceSettings = cb.Prossima()
        Dim fileUtente = s.ProjectFile
        ' Points the service at the test project; the user's own file is put back before the
        ' channel is stopped.
        s.ProjectFile = mFile
        canale.SetSettings(s)
        Assert.Equal(mFile, CType(cb.Prossima(), ServiceSettings).ProjectFile)
        ' Applying the settings loads the named project into the application, as seen through
        ' app.Progetto.
        Assert.Equal("Giri", app.Progetto.GetConnessione("PLC1").Variabili(0).Name)
        canale.StartApplication()
        Assert.Equal(True, cb.Prossima())
        canale.StopApplication()
        Assert.Equal(False, cb.Prossima())
        canale.RefreshApplication()
        ' After a refresh of a stopped application the status callback reports False again.
        Assert.Equal(False, cb.Prossima())
        ' The user's service settings get their project back.
        s.ProjectFile = fileUtente
        canale.SetSettings(s)
        ' Drains the settings echo so that the next callback read is the shutdown request.
        cb.Prossima()
        ' A console still connected keeps the channel open and is asked to shut down.
        Assert.False(app.StopServiceChannel())
        Assert.Equal("ShutdownRequest", cb.Prossima())
        ' After Disconnect and Abort the service may notice the departure only later.
        ' StopServiceChannel is therefore polled up to 50 times, 100 ms apart (about 5 seconds),
        ' until it reports the channel closed.
        canale.Disconnect()
        CType(canale, ICommunicationObject).Abort()
        Dim chiuso = False
        For i = 1 To 50
            chiuso = app.StopServiceChannel()
            If chiuso Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.True(chiuso)
        File.Delete(mFile)
    End Sub

End Class
