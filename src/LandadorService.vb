' Runs the shared application as a Windows service. OnStart returns at once and leaves a thread to
' log, start the service channel and set the application running, each according to the saved
' settings. OnStop stops the application and disposes the project. It then retries stopping the
' channel until no client is connected, saves the settings and closes the service log. OnShutdown
' only logs and disposes the logger.
Imports System.Diagnostics
Imports System.ServiceProcess
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Xml.Serialization
Imports Landador.Communication
Imports Landador.Extensions.StringExtensions

''' <summary>
''' Windows service host around the shared LandadorApplication passed to the constructor.
''' </summary>
Class LandadorService
    Inherits ServiceBase

#Region " Fields "
    Private ReadOnly mLandadorApplication As LandadorApplication
#End Region

#Region " Methods Override "
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' The work runs on a separate thread so that OnStart returns without waiting for startup.
        Dim t As New Thread(New ParameterizedThreadStart(AddressOf OnBackgroundStart))
        t.Start(Nothing)
    End Sub
    Protected Overrides Sub OnStop()
        mLandadorApplication.ApplicationIsStarted = False
        With mLandadorApplication
            .Progetto.Dispose()

            ' If the first stop fails, it waits 50 ms, then makes up to 20 attempts 120 ms apart,
            ' about 2.45 s in all. Each attempt needs an empty client list and a successful
            ' StopServiceChannel; AndAlso calls StopServiceChannel only once the list is empty.
            ' After 20 failed attempts it continues anyway.
            If Not (.StopServiceChannel()) Then
                Thread.Sleep(50)
                For count As Integer = 1 To 20
                    If ServiceChannel.ServiceChannels.Count = 0 AndAlso .StopServiceChannel Then
                        Exit For
                    Else
                        .ServiceLogger.WriteInfo(Risorse.TestiCommon.WaitingAppClosed2.FormatWith(count), True)
                    End If
                    Thread.Sleep(120)
                Next
            End If
            ' Settings are saved whether or not the channel stopped.
            .SaveServiceSetting()

            If .ServiceLogger IsNot Nothing Then
                With .ServiceLogger
                    .WriteInfo(Risorse.TestiCommon.ServiceStopped.FormatWith(Me.ServiceName), True)
                    .Flush()
                    .Dispose()
                End With
            End If

        End With
    End Sub

    Protected Overrides Sub OnContinue()
        MyBase.OnContinue()
    End Sub

    Protected Overrides Sub OnShutdown()
        MyBase.OnShutdown()
        With mLandadorApplication.ServiceLogger
            .WriteInfo(Risorse.TestiCommon.ServiceStopped2.FormatWith(Me.ServiceName), True)
            .Dispose()
        End With
    End Sub
#End Region

#Region " Costructor "
    Public Sub New(ByVal landadorApplication As LandadorApplication)
        Me.AutoLog = False
        Me.CanShutdown = True
        ' Must match the ServiceName set in ProjectInstaller.
        Me.ServiceName = "S7.Net2ModbusService"

        mLandadorApplication = landadorApplication
    End Sub

    <DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try

        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' startService contains no Await, so its work runs to completion synchronously on the thread
    ''' started in OnStart.
    ''' </summary>
    Protected Async Sub OnBackgroundStart(ByVal state As Object)
        Await startService()
    End Sub
    Private Async Function startService() As Task
        mLandadorApplication.ServiceLogger.WriteInfo(Risorse.TestiCommon.ServiceStarted.FormatWith(ServiceName), True)

        With mLandadorApplication

            ' The channel is started before the application is marked running, and each step is
            ' skipped when its flag is off.
            If .ServiceSetting.StartChannelOnStart Then .StartServiceChannel()

            If .ServiceSetting.StartAppOnStart Then .ApplicationIsStarted = True

        End With
    End Function

End Class
