' Implements a WCF duplex service contract that lets client sessions connect, read and change the
' service settings, and start or stop the shared application. Connect captures the caller's
' callback and context channel and adds the instance to the shared list. Later operations use
' those captured objects to log the session id or to reply through the callback, so Connect must
' come first. An explicit Disconnect and the channel's Closed event both go through
' privateDisconnect, which logs, clears the channel and callback, and removes the instance from
' the list.
Imports System.Collections.Generic
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports Landador.Extensions.StringExtensions

Namespace Communication

    ''' <summary>
    ''' PerSession gives each client session its own instance, so mCallback and mContextChannel
    ''' always belong to exactly one client.
    ''' </summary>
    <ServiceBehavior(InstanceContextMode:=InstanceContextMode.PerSession)> _
    Public Class ServiceChannel
        Implements IServiceChannel
#Region " Fields "
        ''' <summary>
        ''' Each access reads modMain again rather than caching the application, so it reflects
        ''' whatever modMain holds at call time.
        ''' </summary>
        Private ReadOnly Property LandadorApplication As LandadorApplication
            Get
                Return modMain.LandadorApplication
            End Get
        End Property
        ''' <summary>
        ''' May return Nothing when the application has no logger; RefreshApplication checks for
        ''' this before reading its settings.
        ''' </summary>
        Private ReadOnly Property Logger As Landador.McLog.Log
            Get
                Return modMain.LandadorApplication.Logger
            End Get
        End Property

        ''' <summary>
        ''' Set only in Connect and cleared in privateDisconnect; every reply to the client goes
        ''' through it.
        ''' </summary>
        Private mCallback As IServiceChannelCallback = Nothing
        ''' <summary>
        ''' WithEvents attaches the Closed, Faulted and other handlers below to whichever channel is
        ''' assigned, and assigning Nothing detaches them.
        ''' </summary>
        Private WithEvents mContextChannel As IContextChannel
        ''' <summary>
        ''' Shared by all sessions and holds every connected channel. Entries are added in Connect
        ''' and removed in privateDisconnect, under a lock on the list. Service stop waits for this
        ''' list to be empty.
        ''' </summary>
        Private Shared ReadOnly msServiceChannels As New List(Of ServiceChannel)
#End Region

#Region " Properties "
        ''' <summary>
        ''' Returns the shared list itself, not a copy; LandadorService.OnStop polls its Count while
        ''' waiting for clients to leave.
        ''' </summary>
        Public Shared ReadOnly Property ServiceChannels As List(Of ServiceChannel)
            Get
                Return msServiceChannels
            End Get
        End Property
        Public ReadOnly Property Callback As IServiceChannelCallback
            Get
                Return mCallback
            End Get
        End Property
        Public ReadOnly Property ContextChannel As IContextChannel
            Get
                Return mContextChannel
            End Get
        End Property
#End Region

#Region " Methods "
        Public Sub Connect() Implements IServiceChannel.Connect
            LandadorApplication.ServiceLogger.WriteInfo(Risorse.TestiCommon.ConnectInit, True)
            ' GetCallbackChannel works only inside an operation call, so the callback is captured
            ' here for use by later calls in the same session.
            mCallback = OperationContext.Current.GetCallbackChannel(Of IServiceChannelCallback)()
            mContextChannel = OperationContext.Current.Channel
            ' Sessions connect and disconnect on their own instances, so additions and removals on
            ' the shared list are serialized with this lock.
            SyncLock msServiceChannels
                msServiceChannels.Add(Me)
            End SyncLock
            LandadorApplication.ServiceLogger.WriteInfo(Risorse.TestiCommon.ConnectEnd.FormatWith(mContextChannel.SessionId), True)
        End Sub
        Public Sub Disconnect() Implements IServiceChannel.Disconnect
            privateDisconnect()
        End Sub

        ''' <summary>
        ''' Copies the client's values onto the application's ServiceSetting field by field, then
        ''' saves the settings and echoes them back through the callback.
        ''' </summary>
        Public Sub SetSettings(ByVal serviceSetting As ServiceSettings) Implements IServiceChannel.SetSettings
            LandadorApplication.ServiceLogger.WriteInfo(Risorse.TestiCommon.SetSettings.FormatWith(mContextChannel.SessionId), True)
            With serviceSetting
                LandadorApplication.ServiceLogger.Impostazioni = .SettingsServiceLog

                LandadorApplication.ServiceSetting.StartAppOnStart = .StartAppOnStart
                LandadorApplication.ServiceSetting.StartChannelOnStart = .StartChannelOnStart
                LandadorApplication.ServiceSetting.ExitWithNoClient = .ExitWithNoClient

                ' The project file is replaced and the configuration reloaded only while the
                ' application is stopped; while it runs, the client's ProjectFile is ignored.
                If Not LandadorApplication.ApplicationIsStarted Then
                    LandadorApplication.ServiceSetting.ProjectFile = .ProjectFile
                    LandadorApplication.LeggiFileConfigurazione()
                    LandadorApplication.UpdateVariableTags()
                End If

                LandadorApplication.ServiceSetting.Language = .Language
            End With
            ' Saving before replying means the client receives the settings actually kept. For
            ' example, if the application is running, the reply carries the old ProjectFile.
            LandadorApplication.SaveServiceSetting()
            mCallback.SendSettings(LandadorApplication.ServiceSetting)
        End Sub
        ''' <summary>
        ''' The reply goes out through the callback rather than as a return value, so this needs a
        ''' prior Connect.
        ''' </summary>
        Public Sub GetSettings() Implements IServiceChannel.GetSettings
            mCallback.SendSettings(LandadorApplication.ServiceSetting)
        End Sub

        Public Sub StartApplication() Implements IServiceChannel.StartApplication
            With LandadorApplication
                ' The guard makes a repeated call neither log nor set the flag again;
                ' StopApplication mirrors this.
                If Not .ApplicationIsStarted Then
                    .ServiceLogger.WriteInfo(Risorse.TestiCommon.StartApplication.FormatWith(mContextChannel.SessionId), True)
                    .ApplicationIsStarted = True
                End If
            End With
        End Sub
        Public Sub StopApplication() Implements IServiceChannel.StopApplication
            With LandadorApplication
                If .ApplicationIsStarted Then
                    .ServiceLogger.WriteInfo(Risorse.TestiCommon.StopApplication.FormatWith(mContextChannel.SessionId), True)
                    .ApplicationIsStarted = False
                End If
            End With
        End Sub
        ''' <summary>
        ''' Sends the current run state and logger settings; impLog stays Nothing when there is no
        ''' logger.
        ''' </summary>
        Public Sub RefreshApplication() Implements IServiceChannel.RefreshApplication
            Dim impLog As McLog.ImpostazioniLog = Nothing
            If Logger IsNot Nothing Then impLog = Logger.Impostazioni
            mCallback.ApplicationStatusChange(LandadorApplication.ApplicationIsStarted, impLog)
        End Sub
        ''' <summary>
        ''' Replaces the application logger's settings and persists them at once.
        ''' </summary>
        Public Sub SetAppSettings(ByVal impLog As McLog.ImpostazioniLog) Implements IServiceChannel.SetAppSettings
            LandadorApplication.ServiceLogger.WriteInfo(Risorse.TestiCommon.SetAppSettings.FormatWith(mContextChannel.SessionId), True)
            Logger.Impostazioni = impLog
            LandadorApplication.SaveApplicationSetting()
        End Sub

        ''' <summary>
        ''' Shared by Disconnect and the Closed handler.
        ''' </summary>
        Private Sub privateDisconnect()
            ' Logging must come first because the message reads mContextChannel.SessionId, which
            ' is cleared on the next line.
            LandadorApplication.ServiceLogger.WriteInfo(Risorse.TestiCommon.Disconnect.FormatWith(mContextChannel.SessionId), True)

            ' Clearing the WithEvents field also unhooks the Closed handler, so a Closed event
            ' after an explicit Disconnect does not run this again.
            mContextChannel = Nothing
            SyncLock msServiceChannels
                msServiceChannels.Remove(Me)
            End SyncLock
            mCallback = Nothing
        End Sub
        ''' <summary>
        ''' Covers a client that drops without calling Disconnect, so it is still removed from the
        ''' shared list.
        ''' </summary>
        Private Sub mContextChannel_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mContextChannel.Closed
            LandadorApplication.ServiceLogger.WriteTrace("Context Channel Closed.", True)
            privateDisconnect()
        End Sub
        ''' <summary>
        ''' A fault is only logged here; removal from the list happens when the channel raises
        ''' Closed.
        ''' </summary>
        Private Sub mContextChannel_Faulted(ByVal sender As Object, ByVal e As System.EventArgs) Handles mContextChannel.Faulted
            LandadorApplication.ServiceLogger.WriteTrace("Context Channel Faulted.", True)
        End Sub
        Private Sub mContextChannel_Opening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mContextChannel.Opening
            LandadorApplication.ServiceLogger.WriteTrace("Context Channel Opening.", True)
        End Sub
        Private Sub mContextChannel_Closing(ByVal sender As Object, ByVal e As System.EventArgs) Handles mContextChannel.Closing
            LandadorApplication.ServiceLogger.WriteTrace("Context Channel Closing.", True)
        End Sub
        Private Sub mContextChannel_Opened(ByVal sender As Object, ByVal e As System.EventArgs) Handles mContextChannel.Opened
            LandadorApplication.ServiceLogger.WriteTrace("Context Channel Opened.", True)
        End Sub
#End Region

    End Class  'ServiceChannel

End Namespace
