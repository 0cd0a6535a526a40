' Persistent service options, saved and loaded through UserSettingsBase.
' ServiceChannel.SetSettings copies a client's values into the live instance, and LandadorService
' reads StartChannelOnStart and StartAppOnStart when it starts. Defaults: both start flags True,
' ExitWithNoClient False, an empty project file, Nothing for the log settings and the enum's
' default Language.
Imports Landador.Configurazione
Imports System.IO

Public Class ServiceSettings
    Inherits Landador.Configurazione.UserSettingsBase

#Region " Fields  "
    Private mStartChannelOnStart As Boolean = True
    Private mStartAppOnStart As Boolean = True
    ''' <summary>
    ''' Nothing until set; ServiceChannel.SetSettings assigns the client's value to the service
    ''' logger.
    ''' </summary>
    Private mSettingsServiceLog As McLog.ImpostazioniLog
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string operations on a fresh instance do
    ''' not fail.
    ''' </summary>
    Private mProjectFile As String = String.Empty
    Private mExitWithNoClient As Boolean = False
    Private mLanguage As Languages
#End Region

#Region "Properties"
    Public Property StartChannelOnStart() As Boolean
        Get
            Return mStartChannelOnStart
        End Get
        Set(ByVal value As Boolean)
            mStartChannelOnStart = value
        End Set
    End Property
    Public Property StartAppOnStart() As Boolean
        Get
            Return mStartAppOnStart
        End Get
        Set(ByVal value As Boolean)
            mStartAppOnStart = value
        End Set
    End Property
    Public Property ExitWithNoClient() As Boolean
        Get
            Return mExitWithNoClient
        End Get
        Set(ByVal value As Boolean)
            mExitWithNoClient = value
        End Set
    End Property
    Public Property SettingsServiceLog() As Landador.McLog.ImpostazioniLog
        Get
            Return mSettingsServiceLog
        End Get
        Set(ByVal value As Landador.McLog.ImpostazioniLog)
            mSettingsServiceLog = value
        End Set
    End Property
    Public Property ProjectFile() As String
        Get
            Return mProjectFile
        End Get
        Set(ByVal value As String)
            mProjectFile = value
        End Set
    End Property
    Public Property Language As Languages
        Get
            Return mLanguage
        End Get
        Set(ByVal value As Languages)
            mLanguage = value
        End Set
    End Property
#End Region

#Region " Constructor "
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal file As String)
        MyBase.New(file)
    End Sub
#End Region

#Region " Methods "
    ''' <summary>
    ''' Shadows hides the base Restore so callers get a ServiceSettings instance without a cast.
    ''' </summary>
    Public Shadows Shared Function Restore(ByVal file As String) As ServiceSettings
        Return UserSettingsBase.Restore(Of ServiceSettings)(file)
    End Function
    Public Shadows Shared Function Restore() As ServiceSettings
        Return UserSettingsBase.Restore(Of ServiceSettings)()
    End Function
    ''' <summary>
    ''' A missing or unreadable file yields a new instance that keeps the path and has the defaults
    ''' above, so service startup sees both start flags True.
    ''' </summary>
    Public Overloads Shared Function RestoreOrEmpty(ByVal file As String) As ServiceSettings
        If IO.File.Exists(file) Then
            Try
                Return ServiceSettings.Restore(file)
            Catch ex As Exception
                Return New ServiceSettings(file)
            End Try
        Else
            Return New ServiceSettings(file)
        End If
    End Function
#End Region

End Class
