Namespace Driver
'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
Friend Class PDU_Error
    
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
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Landador.PDU_Error", GetType(PDU_Error).Assembly)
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
    
    Friend Shared ReadOnly Property E0001() As String
        Get
            Return ResourceManager.GetString("E0001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0003() As String
        Get
            Return ResourceManager.GetString("E0003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0004() As String
        Get
            Return ResourceManager.GetString("E0004", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0005() As String
        Get
            Return ResourceManager.GetString("E0005", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0006() As String
        Get
            Return ResourceManager.GetString("E0006", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0007() As String
        Get
            Return ResourceManager.GetString("E0007", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E000A() As String
        Get
            Return ResourceManager.GetString("E000A", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0101() As String
        Get
            Return ResourceManager.GetString("E0101", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E010A() As String
        Get
            Return ResourceManager.GetString("E010A", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E010C() As String
        Get
            Return ResourceManager.GetString("E010C", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0200() As String
        Get
            Return ResourceManager.GetString("E0200", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0201() As String
        Get
            Return ResourceManager.GetString("E0201", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0202() As String
        Get
            Return ResourceManager.GetString("E0202", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0203() As String
        Get
            Return ResourceManager.GetString("E0203", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0204() As String
        Get
            Return ResourceManager.GetString("E0204", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0205() As String
        Get
            Return ResourceManager.GetString("E0205", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0206() As String
        Get
            Return ResourceManager.GetString("E0206", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0207() As String
        Get
            Return ResourceManager.GetString("E0207", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0209() As String
        Get
            Return ResourceManager.GetString("E0209", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0302() As String
        Get
            Return ResourceManager.GetString("E0302", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0303() As String
        Get
            Return ResourceManager.GetString("E0303", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0313() As String
        Get
            Return ResourceManager.GetString("E0313", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0314() As String
        Get
            Return ResourceManager.GetString("E0314", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0315() As String
        Get
            Return ResourceManager.GetString("E0315", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E031A() As String
        Get
            Return ResourceManager.GetString("E031A", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0320() As String
        Get
            Return ResourceManager.GetString("E0320", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E0381() As String
        Get
            Return ResourceManager.GetString("E0381", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E4001() As String
        Get
            Return ResourceManager.GetString("E4001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E4002() As String
        Get
            Return ResourceManager.GetString("E4002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E4003() As String
        Get
            Return ResourceManager.GetString("E4003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E4004() As String
        Get
            Return ResourceManager.GetString("E4004", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E8000() As String
        Get
            Return ResourceManager.GetString("E8000", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E8001() As String
        Get
            Return ResourceManager.GetString("E8001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E8101() As String
        Get
            Return ResourceManager.GetString("E8101", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E8103() As String
        Get
            Return ResourceManager.GetString("E8103", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E8104() As String
        Get
            Return ResourceManager.GetString("E8104", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E8105() As String
        Get
            Return ResourceManager.GetString("E8105", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E8106() As String
        Get
            Return ResourceManager.GetString("E8106", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E8107() As String
        Get
            Return ResourceManager.GetString("E8107", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E810A() As String
        Get
            Return ResourceManager.GetString("E810A", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E8301() As String
        Get
            Return ResourceManager.GetString("E8301", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E8402() As String
        Get
            Return ResourceManager.GetString("E8402", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E8404() As String
        Get
            Return ResourceManager.GetString("E8404", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E8500() As String
        Get
            Return ResourceManager.GetString("E8500", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property E8702() As String
        Get
            Return ResourceManager.GetString("E8702", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED002() As String
        Get
            Return ResourceManager.GetString("ED002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED004() As String
        Get
            Return ResourceManager.GetString("ED004", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED0A1() As String
        Get
            Return ResourceManager.GetString("ED0A1", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED201() As String
        Get
            Return ResourceManager.GetString("ED201", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED202() As String
        Get
            Return ResourceManager.GetString("ED202", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED203() As String
        Get
            Return ResourceManager.GetString("ED203", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED204() As String
        Get
            Return ResourceManager.GetString("ED204", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED205() As String
        Get
            Return ResourceManager.GetString("ED205", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED206() As String
        Get
            Return ResourceManager.GetString("ED206", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED207() As String
        Get
            Return ResourceManager.GetString("ED207", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED209() As String
        Get
            Return ResourceManager.GetString("ED209", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED20E() As String
        Get
            Return ResourceManager.GetString("ED20E", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED210() As String
        Get
            Return ResourceManager.GetString("ED210", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED240() As String
        Get
            Return ResourceManager.GetString("ED240", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED241() As String
        Get
            Return ResourceManager.GetString("ED241", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED242() As String
        Get
            Return ResourceManager.GetString("ED242", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED401() As String
        Get
            Return ResourceManager.GetString("ED401", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED402() As String
        Get
            Return ResourceManager.GetString("ED402", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED406() As String
        Get
            Return ResourceManager.GetString("ED406", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED409() As String
        Get
            Return ResourceManager.GetString("ED409", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ED802() As String
        Get
            Return ResourceManager.GetString("ED802", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property EDC01() As String
        Get
            Return ResourceManager.GetString("EDC01", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property EEF01() As String
        Get
            Return ResourceManager.GetString("EEF01", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property EFFCF() As String
        Get
            Return ResourceManager.GetString("EFFCF", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property EFFFF() As String
        Get
            Return ResourceManager.GetString("EFFFF", resourceCulture)
        End Get
    End Property
End Class
End Namespace
