Namespace Risorse

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''  Texts of the program (TestiCommon.resx Italian, TestiCommon.en.resx English).
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class TestiCommon

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Landador.TestiCommon", GetType(TestiCommon).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property CmdWriteVar() As String
            Get
                Return ResourceManager.GetString("CmdWriteVar", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConnectEnd() As String
            Get
                Return ResourceManager.GetString("ConnectEnd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConnectInit() As String
            Get
                Return ResourceManager.GetString("ConnectInit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConnessioneLog() As String
            Get
                Return ResourceManager.GetString("ConnessioneLog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Connetti() As String
            Get
                Return ResourceManager.GetString("Connetti", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Disconnect() As String
            Get
                Return ResourceManager.GetString("Disconnect", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorReadFile() As String
            Get
                Return ResourceManager.GetString("ErrorReadFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorWriteFile() As String
            Get
                Return ResourceManager.GetString("ErrorWriteFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportAdd() As String
            Get
                Return ResourceManager.GetString("ImportAdd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportErrorCSV() As String
            Get
                Return ResourceManager.GetString("ImportErrorCSV", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportErrorIntValue() As String
            Get
                Return ResourceManager.GetString("ImportErrorIntValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportErrorNotCompatible() As String
            Get
                Return ResourceManager.GetString("ImportErrorNotCompatible", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportErrorNum() As String
            Get
                Return ResourceManager.GetString("ImportErrorNum", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportModify() As String
            Get
                Return ResourceManager.GetString("ImportModify", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportRow() As String
            Get
                Return ResourceManager.GetString("ImportRow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportVarsFine() As String
            Get
                Return ResourceManager.GetString("ImportVarsFine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportVarsInizio() As String
            Get
                Return ResourceManager.GetString("ImportVarsInizio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitPolling2() As String
            Get
                Return ResourceManager.GetString("InitPolling2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LastReadTime() As String
            Get
                Return ResourceManager.GetString("LastReadTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Lunghezza() As String
            Get
                Return ResourceManager.GetString("Lunghezza", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property mnuAddDispositivo_Click() As String
            Get
                Return ResourceManager.GetString("mnuAddDispositivo_Click", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NuovoValore() As String
            Get
                Return ResourceManager.GetString("NuovoValore", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProjectLoad() As String
            Get
                Return ResourceManager.GetString("ProjectLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProjectSaved() As String
            Get
                Return ResourceManager.GetString("ProjectSaved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PuntiIllimitati() As String
            Get
                Return ResourceManager.GetString("PuntiIllimitati", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Scaled() As String
            Get
                Return ResourceManager.GetString("Scaled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ScritturaVariabile() As String
            Get
                Return ResourceManager.GetString("ScritturaVariabile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SelezionaDispositivo() As String
            Get
                Return ResourceManager.GetString("SelezionaDispositivo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SenzaNome() As String
            Get
                Return ResourceManager.GetString("SenzaNome", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ServiceStarted() As String
            Get
                Return ResourceManager.GetString("ServiceStarted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ServiceStopped() As String
            Get
                Return ResourceManager.GetString("ServiceStopped", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ServiceStopped2() As String
            Get
                Return ResourceManager.GetString("ServiceStopped2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SetAppSettings() As String
            Get
                Return ResourceManager.GetString("SetAppSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SetSettings() As String
            Get
                Return ResourceManager.GetString("SetSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Sottoscritto() As String
            Get
                Return ResourceManager.GetString("Sottoscritto", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StartApplication() As String
            Get
                Return ResourceManager.GetString("StartApplication", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Status() As String
            Get
                Return ResourceManager.GetString("Status", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StopApplication() As String
            Get
                Return ResourceManager.GetString("StopApplication", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strConnessione1() As String
            Get
                Return ResourceManager.GetString("strConnessione1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strModifiche() As String
            Get
                Return ResourceManager.GetString("strModifiche", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strModifiche2() As String
            Get
                Return ResourceManager.GetString("strModifiche2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strOPC1() As String
            Get
                Return ResourceManager.GetString("strOPC1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strOPCServer2() As String
            Get
                Return ResourceManager.GetString("strOPCServer2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strOPCServer3() As String
            Get
                Return ResourceManager.GetString("strOPCServer3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strOPCServer4() As String
            Get
                Return ResourceManager.GetString("strOPCServer4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UtilizzoRete() As String
            Get
                Return ResourceManager.GetString("UtilizzoRete", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ValoriAmmessi() As String
            Get
                Return ResourceManager.GetString("ValoriAmmessi", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaitingAppClosed2() As String
            Get
                Return ResourceManager.GetString("WaitingAppClosed2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaitWatchTime() As String
            Get
                Return ResourceManager.GetString("WaitWatchTime", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
