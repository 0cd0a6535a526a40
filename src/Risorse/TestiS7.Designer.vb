Namespace Risorse

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class TestiS7
        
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Landador.TestiS7", GetType(TestiS7).Assembly)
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
        
        Friend Shared ReadOnly Property ApriFileTIA() As String
            Get
                Return ResourceManager.GetString("ApriFileTIA", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Apri Progetto S7.
        '''</summary>
        Friend Shared ReadOnly Property ApriProgettoS7() As String
            Get
                Return ResourceManager.GetString("ApriProgettoS7", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to BadDataTooManyElements.
        '''</summary>
        Friend Shared ReadOnly Property BadDataTooManyElements() As String
            Get
                Return ResourceManager.GetString("BadDataTooManyElements", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to BadDatatype.
        '''</summary>
        Friend Shared ReadOnly Property BadDatatype() As String
            Get
                Return ResourceManager.GetString("BadDatatype", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to BadTPKT.
        '''</summary>
        Friend Shared ReadOnly Property BadTPKT() As String
            Get
                Return ResourceManager.GetString("BadTPKT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Se modifichi il tipo di PLC devi ricaricare il Progetto Step7..
        '''</summary>
        Friend Shared ReadOnly Property CambioCPU() As String
            Get
                Return ResourceManager.GetString("CambioCPU", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Demo20Byte.
        '''</summary>
        Friend Shared ReadOnly Property Demo20Byte() As String
            Get
                Return ResourceManager.GetString("Demo20Byte", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Enable Refresh Time.
        '''</summary>
        Friend Shared ReadOnly Property EnableRefreshTime() As String
            Get
                Return ResourceManager.GetString("EnableRefreshTime", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Intervallo scambio dati.
        '''</summary>
        Friend Shared ReadOnly Property FormatoTimeMs() As String
            Get
                Return ResourceManager.GetString("FormatoTimeMs", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Ultimo periodo.
        '''</summary>
        Friend Shared ReadOnly Property FormatoTimeString() As String
            Get
                Return ResourceManager.GetString("FormatoTimeString", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Indirizzo IP.
        '''</summary>
        Friend Shared ReadOnly Property IndirizzoIP() As String
            Get
                Return ResourceManager.GetString("IndirizzoIP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Out of Range.
        '''</summary>
        Friend Shared ReadOnly Property OutOfRange() As String
            Get
                Return ResourceManager.GetString("OutOfRange", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to PDU_AddressOutOfRange.
        '''</summary>
        Friend Shared ReadOnly Property PDU_AddressOutOfRange() As String
            Get
                Return ResourceManager.GetString("PDU_AddressOutOfRange", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to PDU_BadSequenceNumber.
        '''</summary>
        Friend Shared ReadOnly Property PDU_BadSequenceNumber() As String
            Get
                Return ResourceManager.GetString("PDU_BadSequenceNumber", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to PDU_BadType.
        '''</summary>
        Friend Shared ReadOnly Property PDU_BadType() As String
            Get
                Return ResourceManager.GetString("PDU_BadType", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to PDU_DataError.
        '''</summary>
        Friend Shared ReadOnly Property PDU_DataError() As String
            Get
                Return ResourceManager.GetString("PDU_DataError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to PDU_ItemNotAvailable.
        '''</summary>
        Friend Shared ReadOnly Property PDU_ItemNotAvailable() As String
            Get
                Return ResourceManager.GetString("PDU_ItemNotAvailable", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to PDU_WriteDataSizeMismatch.
        '''</summary>
        Friend Shared ReadOnly Property PDU_WriteDataSizeMismatch() As String
            Get
                Return ResourceManager.GetString("PDU_WriteDataSizeMismatch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Porta IP.
        '''</summary>
        Friend Shared ReadOnly Property PortaIP() As String
            Get
                Return ResourceManager.GetString("PortaIP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to S7ProtocolBadSequenceResponce.
        '''</summary>
        Friend Shared ReadOnly Property S7ProtocolBadSequenceResponce() As String
            Get
                Return ResourceManager.GetString("S7ProtocolBadSequenceResponce", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to TPDU_BadType.
        '''</summary>
        Friend Shared ReadOnly Property TPDU_BadType() As String
            Get
                Return ResourceManager.GetString("TPDU_BadType", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to TPDU_ErrorWrongNumberBytes.
        '''</summary>
        Friend Shared ReadOnly Property TPDU_ErrorWrongNumberBytes() As String
            Get
                Return ResourceManager.GetString("TPDU_ErrorWrongNumberBytes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Valore indirizzo diverso tra inizio ed estensione.
        '''</summary>
        Friend Shared ReadOnly Property ValoreIndirizzoDiverso() As String
            Get
                Return ResourceManager.GetString("ValoreIndirizzoDiverso", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
