''' <summary>
''' Settings of the desktop program (window, recent projects, start options, language, log and the
''' module windows), saved by the main window on close to LandadorApplication.FileImpostazioni.
''' </summary>
Public Class ImpostazioniApplicazione
    Inherits Landador.Configurazione.UserSettingsBase

#Region " Properties "
    Public Property SettingsFinestra As ImpostazioniFinestra
    Public Property FileRecenti As New List(Of String)
    Public Property Avviato As Boolean
    Public Property CaricaUltimaConf As Boolean
    Public Property AvviaRidotto As Boolean
    Public Property Simulation As Boolean
    Public Property TopMost As Boolean
    Public Property Language As Languages
    Public Property DateTimeFormat As New Utility.DateTimeFormats
    Public Property SettingsLog As McLog.ImpostazioniLog
    Public Property SettingsFinestraMBSlave As ImpostazioniFinestra
    Public Property MBSlaveMappingSetting As MappingSetting
    Public Property SettingsFinestraDatabase As ImpostazioniFinestra
    Public Property DatabaseMappingSetting As MappingSetting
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
    ''' As ServiceSettings.RestoreOrEmpty: a missing or unreadable file gives the defaults, bound
    ''' to the same file.
    ''' </summary>
    Public Shared Function RestoreOrEmpty(ByVal file As String) As ImpostazioniApplicazione
        If IO.File.Exists(file) Then
            Try
                Return Landador.Configurazione.UserSettingsBase.Restore(Of ImpostazioniApplicazione)(file)
            Catch ex As Exception
                Return New ImpostazioniApplicazione(file)
            End Try
        Else
            Return New ImpostazioniApplicazione(file)
        End If
    End Function
#End Region

End Class
