Namespace Risorse

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''  Common words (TestiComuni.resx Italian, TestiComuni.en.resx English).
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class TestiComuni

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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Landador.TestiComuni", GetType(TestiComuni).Assembly)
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

        Friend Shared ReadOnly Property Active() As String
            Get
                Return ResourceManager.GetString("Active", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Descrizione() As String
            Get
                Return ResourceManager.GetString("Descrizione", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Dimensione() As String
            Get
                Return ResourceManager.GetString("Dimensione", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property disconnesso() As String
            Get
                Return ResourceManager.GetString("disconnesso", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Indirizzo() As String
            Get
                Return ResourceManager.GetString("Indirizzo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Nome() As String
            Get
                Return ResourceManager.GetString("Nome", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Tipo() As String
            Get
                Return ResourceManager.GetString("Tipo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TipoDato() As String
            Get
                Return ResourceManager.GetString("TipoDato", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Valore() As String
            Get
                Return ResourceManager.GetString("Valore", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Variabile() As String
            Get
                Return ResourceManager.GetString("Variabile", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
