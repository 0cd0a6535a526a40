Imports System.Globalization
Imports System.IO
Imports System.ServiceModel
Imports System.Threading
Imports Landador.Communication
Imports Landador.Configurazione
Imports Landador.Driver
Imports Landador.Extensions.StringExtensions
Imports Landador.McLog
Imports Landador.Risorse

''' <summary>
''' Base of LandadorApplication: the log, the settings, the project, the licence and the help of
''' the desktop program (Init) and of the service (InitService, with its WCF channel), and the
''' registry of the tags that the driver's variables take (the OPC server is hidden here).
''' </summary>
Friend MustInherit Class LandadorApplicationOpc

#Region " Fields "
    Private mLogger, mServiceLogger As Log
    Private mProgetto As Project
    Private mSetting As ImpostazioniApplicazione
    Private mServiceSetting As ServiceSettings
    Private ReadOnly mConfig As New Configuration
    Private ReadOnly mLicense As New Licenza
    Private mHTMLHelp As HTMLHelp
    Private mDriverAvviato, mModificato, mChiusura, mApplicationIsStarted, mIsService As Boolean
    Private mFormMain As Finestre.frmMain
    Private mServiceHost As ServiceHost
    Private mVariableProjectName, mVariableUsedTags, mVariableLicenseTags As VarInternal

    ''' <summary>
    ''' The last tag handle given: a registered variable holds a positive Handle.
    ''' </summary>
    Private Shared msUltimoHandle As Integer
#End Region

#Region " Properties "
    Public ReadOnly Property Logger As Log
        Get
            Return mLogger
        End Get
    End Property
    Public ReadOnly Property ServiceLogger As Log
        Get
            Return mServiceLogger
        End Get
    End Property
    ''' <summary>
    ''' Never Nothing: the form disposes it before replacing it, and a connection's Name reads it
    ''' while a project file is deserialised.
    ''' </summary>
    Public Property Progetto As Project
        Get
            If mProgetto Is Nothing Then mProgetto = New Project
            Return mProgetto
        End Get
        Set(value As Project)
            mProgetto = value
        End Set
    End Property
    Public ReadOnly Property Setting As ImpostazioniApplicazione
        Get
            Return mSetting
        End Get
    End Property
    Public ReadOnly Property ServiceSetting As ServiceSettings
        Get
            Return mServiceSetting
        End Get
    End Property
    Public ReadOnly Property Config As Configuration
        Get
            Return mConfig
        End Get
    End Property
    Public ReadOnly Property License As Licenza
        Get
            Return mLicense
        End Get
    End Property
    Public ReadOnly Property HTMLHelp As HTMLHelp
        Get
            Return mHTMLHelp
        End Get
    End Property
    ''' <summary>
    ''' Topics are named by file ("Default.htm"), so no prefix goes before them.
    ''' </summary>
    Public ReadOnly Property HelpPrefix As String
        Get
            Return String.Empty
        End Get
    End Property
    Public Property DriverAvviato As Boolean
        Get
            Return mDriverAvviato
        End Get
        Set(value As Boolean)
            mDriverAvviato = value
        End Set
    End Property
    ''' <summary>
    ''' The main window's title shows the flag, so it is refreshed on the window's thread.
    ''' </summary>
    Public Property Modificato As Boolean
        Get
            Return mModificato
        End Get
        Set(value As Boolean)
            mModificato = value
            Dim f As Finestre.frmMain = mFormMain
            If f IsNot Nothing AndAlso f.IsHandleCreated Then
                If f.InvokeRequired Then f.BeginInvoke(New MethodInvoker(AddressOf f.SetText)) Else f.SetText()
            End If
        End Set
    End Property
    Public Property Chiusura As Boolean
        Get
            Return mChiusura
        End Get
        Set(value As Boolean)
            mChiusura = value
        End Set
    End Property
    Friend Property FormMain As Finestre.frmMain
        Get
            Return mFormMain
        End Get
        Set(value As Finestre.frmMain)
            mFormMain = value
        End Set
    End Property
    Public ReadOnly Property FileImpostazioni As String
        Get
            Return Path.Combine(App.CartellaDati, "Settings.xml")
        End Get
    End Property
    ''' <summary>
    ''' Address of the service's WCF channel, from the setting ServiceChannelAddress of the
    ''' program's .config file.
    ''' </summary>
    Friend Property IndirizzoCanale As String = System.Configuration.ConfigurationManager.AppSettings("ServiceChannelAddress")

    Public ReadOnly Property VariableProjectName As VarInternal
        Get
            Return mVariableProjectName
        End Get
    End Property
    Public ReadOnly Property VariableUsedTags As VarInternal
        Get
            Return mVariableUsedTags
        End Get
    End Property
    Public ReadOnly Property VariableLicenseTags As VarInternal
        Get
            Return mVariableLicenseTags
        End Get
    End Property

    ''' <summary>
    ''' Service start and stop: connects or disconnects the project as the window's Start and Stop
    ''' do, then tells every connected console. It never throws (it runs from the service's
    ''' start thread).
    ''' </summary>
    Public Property ApplicationIsStarted As Boolean
        Get
            Return mApplicationIsStarted
        End Get
        Set(value As Boolean)
            Try
                If value Then
                    Progetto.ConnectAll(False)
                    License.LicenseControl(True)
                    DriverAvviato = True
                Else
                    License.LicenseControl(False)
                    DriverAvviato = False
                    Progetto.DisconnectAll()
                End If
                mApplicationIsStarted = value
            Catch ex As Exception
                mLogger.WriteError(ex.Message, True)
            End Try
            Dim impLog As ImpostazioniLog = mLogger.Impostazioni
            aiClient(Sub(c) c.ApplicationStatusChange(mApplicationIsStarted, impLog))
        End Set
    End Property
#End Region

#Region " Overridable "
    Public MustOverride Function PuntiApp() As Integer
    Public MustOverride Function AddDynamicItem(ByVal item As String) As IVariable
    Public MustOverride Sub RemoveDynamicItem(ByVal variable As IVariable)
    Public MustOverride Function GetDataType(ByVal obj As Object) As ProtocolDataType
#End Region

#Region " Init "
    ''' <summary>
    ''' Desktop start, before the main window is created.
    ''' </summary>
    Friend Overridable Sub Init(ByVal isSoftwareLicense As Boolean, ByVal isHardwareLicense As Boolean)
        initComune()
    End Sub

    ''' <summary>
    ''' Service start: the service settings, the service log, the project they name, then the
    ''' service runs until the service manager stops it.
    ''' </summary>
    Friend Sub InitService(ByVal isSoftwareLicense As Boolean, ByVal isHardwareLicense As Boolean)
        mIsService = True
        mServiceSetting = ServiceSettings.RestoreOrEmpty(Path.Combine(App.CartellaDati, "ServiceSettings.xml"))
        mServiceLogger = New Log("Service")
        If mServiceSetting.SettingsServiceLog IsNot Nothing Then mServiceLogger.Impostazioni = mServiceSetting.SettingsServiceLog
        initComune()
        AddHandler mServiceLogger.LineWritten, AddressOf inviaLog
        AddHandler mLogger.LineWritten, AddressOf inviaLog
        InitTags()
        LeggiFileConfigurazione()
        System.ServiceProcess.ServiceBase.Run(New LandadorService(DirectCast(Me, LandadorApplication)))
    End Sub

    Private Sub initComune()
        ' The tables must be there before a project is read: variables look them up meanwhile.
        mConfig.Load()
        mSetting = ImpostazioniApplicazione.RestoreOrEmpty(FileImpostazioni)
        mLogger = New Log()
        If mSetting.SettingsLog IsNot Nothing Then mLogger.Impostazioni = mSetting.SettingsLog
        SetHelpFile(If(mIsService, mServiceSetting.Language, mSetting.Language))
    End Sub

    ''' <summary>
    ''' Selects the help of the language and applies the language (the window calls it when the
    ''' user switches language).
    ''' </summary>
    Friend Sub SetHelpFile(ByVal lang As Languages)
        mHTMLHelp = New HTMLHelp(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Help", If(lang = Languages.EN, "en", "it")))
        setLanguage()
    End Sub

    ''' <summary>
    ''' English reads the English texts and formats as the invariant culture, Italian uses it-IT
    ''' (as the main window does); worker threads take the same texts.
    ''' </summary>
    Protected Overridable Sub setLanguage()
        Dim lang As Languages = If(mIsService, mServiceSetting.Language, mSetting.Language)
        Dim ui As New CultureInfo(If(lang = Languages.EN, "en", "it-IT"))
        Dim culture As CultureInfo = If(lang = Languages.EN, CultureInfo.InvariantCulture, ui)
        CultureInfo.DefaultThreadCurrentUICulture = ui
        Thread.CurrentThread.CurrentUICulture = ui
        Thread.CurrentThread.CurrentCulture = culture
    End Sub
#End Region

#Region " Settings and project "
    Friend Sub SaveServiceSetting()
        ' The log settings a console sent go to the service's log; they are kept from there.
        mServiceSetting.SettingsServiceLog = mServiceLogger.Impostazioni
        mServiceSetting.Save()
    End Sub

    Friend Sub SaveApplicationSetting()
        mSetting.SettingsLog = mLogger.Impostazioni
        mSetting.Save(FileImpostazioni)
    End Sub

    ''' <summary>
    ''' Service: reads the project file the service settings name; an unreadable file leaves an
    ''' empty project.
    ''' </summary>
    Friend Sub LeggiFileConfigurazione()
        Dim file As String = mServiceSetting.ProjectFile
        Progetto.Dispose()
        Try
            Progetto = Project.Restore(file)
            mVariableProjectName.Value = file
            mLogger.WriteInfo(TestiCommon.ProjectLoad.FormatWith(file), True)
        Catch ex As Exception
            mLogger.WriteError(ex.Message, True)
            Progetto = New Project
            mVariableProjectName.Value = TestiCommon.SenzaNome
        End Try
    End Sub

    Friend Function GetLicenseTermsFile() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "License.txt")
    End Function
#End Region

#Region " Tags "
    Friend Sub InitTags()
        mVariableProjectName = New VarInternal("ProjectName", "Project file", False, TestiCommon.SenzaNome, Nothing, True)
        mVariableUsedTags = New VarInternal("UsedTags", "Points in use", False, 0, Nothing, True)
        mVariableLicenseTags = New VarInternal("LicenseTags", "Licensed points", False, 0, Nothing, True)
        AddTag(mVariableProjectName, Quality.Good)
        AddTag(mVariableUsedTags, Quality.Good)
        AddTag(mVariableLicenseTags, Quality.Good)
    End Sub

    ''' <summary>
    ''' The demo licence limits no points (its limits are in the code that uses the options), so
    ''' the licensed points are unlimited (Integer.MaxValue).
    ''' </summary>
    Friend Sub UpdateVariableTags()
        If mVariableUsedTags Is Nothing Then Return
        mVariableUsedTags.Value = PuntiApp()
        mVariableLicenseTags.Value = Integer.MaxValue
    End Sub

    Public Shared Sub AddTag(ByVal item As IVariable, ByVal q As Quality)
        setHandle(item, Interlocked.Increment(msUltimoHandle))
    End Sub

    Public Shared Sub RemoveTag(ByVal item As IVariable, ByVal q As Quality)
        setHandle(item, 0)
    End Sub

    ''' <summary>
    ''' With the OPC server hidden nothing reads a tag's quality, so the update has nowhere to go.
    ''' </summary>
    Public Shared Sub UpdateTag(ByVal item As IVariable, ByVal q As Quality)
    End Sub

    Private Shared Sub setHandle(ByVal item As IVariable, ByVal handle As Integer)
        If TypeOf item Is Variabile Then
            DirectCast(item, Variabile).Handle = handle
        Else
            DirectCast(item, VarInternal).Handle = handle
        End If
    End Sub
#End Region

#Region " Service channel "
    ''' <summary>
    ''' Opens the WCF channel: a duplex TCP binding without security at IndirizzoCanale.
    ''' </summary>
    Friend Sub StartServiceChannel()
        mServiceHost = New ServiceHost(GetType(ServiceChannel))
        mServiceHost.AddServiceEndpoint(GetType(Communication.IServiceChannel), New NetTcpBinding(SecurityMode.None), IndirizzoCanale)
        mServiceHost.Open()
    End Sub

    ''' <summary>
    ''' Asks every connected console to shut down and closes the channel once none is left;
    ''' True when it is closed.
    ''' </summary>
    Friend Function StopServiceChannel() As Boolean
        aiClient(Sub(c) c.ShutdownRequest())
        If ServiceChannel.ServiceChannels.Count > 0 Then Return False
        If mServiceHost IsNot Nothing Then
            mServiceHost.Close()
            mServiceHost = Nothing
        End If
        Return True
    End Function

    Private Sub inviaLog(ByVal str As String, ByVal tipo As TipoLog)
        aiClient(Sub(c) c.SendLog(str, tipo))
    End Sub

    ''' <summary>
    ''' Calls every connected console. A console that cannot be reached is dropped: on Mono a
    ''' channel never reports its own close.
    ''' </summary>
    Private Sub aiClient(ByVal chiamata As Action(Of IServiceChannelCallback))
        Dim canali As ServiceChannel()
        SyncLock ServiceChannel.ServiceChannels
            canali = ServiceChannel.ServiceChannels.ToArray()
        End SyncLock
        For Each sc As ServiceChannel In canali
            Try
                chiamata(sc.Callback)
            Catch ex As Exception
                SyncLock ServiceChannel.ServiceChannels
                    ServiceChannel.ServiceChannels.Remove(sc)
                End SyncLock
            End Try
        Next
    End Sub
#End Region

End Class
