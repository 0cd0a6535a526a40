Imports System.ServiceModel
Imports System.Threading
Imports Landador
Imports Landador.Communication
Imports Landador.McLog

''' <summary>
''' Example console for the service's WCF channel: connects, reads the settings, sets a project
''' file, starts, refreshes and stops the application, then disconnects, printing what the
''' service's callbacks bring.
''' Usage: ServiceClient.exe [address] [project file]
''' </summary>
Module Program

    <CallbackBehavior(UseSynchronizationContext:=False, ConcurrencyMode:=ConcurrencyMode.Multiple)>
    Class Richiami
        Implements IServiceChannelCallback
        Public ReadOnly Risposta As New AutoResetEvent(False)
        Public Impostazioni As ServiceSettings

        Public Sub ShutdownRequest() Implements IServiceChannelCallback.ShutdownRequest
            Console.WriteLine("ShutdownRequest")
        End Sub
        Public Sub ApplicationStatusChange(isStarted As Boolean, impLog As ImpostazioniLog) Implements IServiceChannelCallback.ApplicationStatusChange
            Console.WriteLine("ApplicationStatusChange: started = {0}", isStarted)
            Risposta.Set()
        End Sub
        Public Sub SendSettings(serviceSetting As ServiceSettings) Implements IServiceChannelCallback.SendSettings
            Console.WriteLine("SendSettings: ProjectFile = '{0}', StartAppOnStart = {1}, StartChannelOnStart = {2}, Language = {3}",
                              serviceSetting.ProjectFile, serviceSetting.StartAppOnStart, serviceSetting.StartChannelOnStart, serviceSetting.Language)
            Impostazioni = serviceSetting
            Risposta.Set()
        End Sub
        Public Sub SendLog(str As String, tipo As TipoLog) Implements IServiceChannelCallback.SendLog
            Console.WriteLine("SendLog: {0}", str)
        End Sub
    End Class

    Function Main(args() As String) As Integer
        Dim indirizzo As String = If(args.Length > 0, args(0), "net.tcp://127.0.0.1:8733/Landador/ServiceChannel")
        Dim cb As New Richiami
        Dim factory As New DuplexChannelFactory(Of Communication.IServiceChannel)(New InstanceContext(cb), New NetTcpBinding(SecurityMode.None), indirizzo)
        Dim canale As Communication.IServiceChannel = factory.CreateChannel()

        canale.Connect()
        canale.GetSettings()
        cb.Risposta.WaitOne(5000)
        If args.Length > 1 Then
            cb.Impostazioni.ProjectFile = args(1)
            canale.SetSettings(cb.Impostazioni)
            cb.Risposta.WaitOne(5000)
        End If
        canale.StartApplication()
        cb.Risposta.WaitOne(5000)
        ' Time for the connections' log lines.
        Thread.Sleep(3000)
        canale.RefreshApplication()
        cb.Risposta.WaitOne(5000)
        canale.StopApplication()
        cb.Risposta.WaitOne(5000)
        canale.Disconnect()
        ' Disconnect ends the session; on Mono a Close after it waits for its time-out.
        CType(canale, ICommunicationObject).Abort()
        factory.Abort()
        Return 0
    End Function

End Module
