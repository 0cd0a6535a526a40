Option Strict Off
Option Explicit On

Namespace Risorse


Partial Public Class DefinitionDS
    Inherits Global.System.Data.DataSet
    
    Partial Public Class ElencoTipoDatiRow
        Inherits Global.System.Data.DataRow
        
        Private tableElencoTipoDati As ElencoTipoDatiDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetTipoWin32Null()
            Me(Me.tableElencoTipoDati.TipoWin32Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsNumBitNull() As Boolean
            Return Me.IsNull(Me.tableElencoTipoDati.NumBitColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetNumBitNull()
            Me(Me.tableElencoTipoDati.NumBitColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function GetTipoDatiRows() As TipoDatiRow()
            If (Me.Table.ChildRelations("ElencoTipoDatiTipoDati") Is Nothing) Then
                Return New TipoDatiRow(-1) {}
            Else
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("ElencoTipoDatiTipoDati")),TipoDatiRow())
            End If
        End Function
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Public Class MainCodesRow
        Inherits Global.System.Data.DataRow
        
        Private tableMainCodes As MainCodesDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableMainCodes = CType(Me.Table,MainCodesDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Protocol() As Integer
            Get
                Return CType(Me(Me.tableMainCodes.ProtocolColumn),Integer)
            End Get
            Set
                Me(Me.tableMainCodes.ProtocolColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property MainCode() As Integer
            Get
                Return CType(Me(Me.tableMainCodes.MainCodeColumn),Integer)
            End Get
            Set
                Me(Me.tableMainCodes.MainCodeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Errors() As String
            Get
                Try 
                    Return CType(Me(Me.tableMainCodes.ErrorsColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'Errors' nella tabella 'MainCodes' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMainCodes.ErrorsColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsErrorsNull() As Boolean
            Return Me.IsNull(Me.tableMainCodes.ErrorsColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetErrorsNull()
            Me(Me.tableMainCodes.ErrorsColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function GetSubCodesRows() As SubCodesRow()
            If (Me.Table.ChildRelations("MainCodesSubCodes") Is Nothing) Then
                Return New SubCodesRow(-1) {}
            Else
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("MainCodesSubCodes")),SubCodesRow())
            End If
        End Function
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Public Class SubCodesRow
        Inherits Global.System.Data.DataRow
        
        Private tableSubCodes As SubCodesDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableSubCodes = CType(Me.Table,SubCodesDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Protocol() As Integer
            Get
                Return CType(Me(Me.tableSubCodes.ProtocolColumn),Integer)
            End Get
            Set
                Me(Me.tableSubCodes.ProtocolColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property MainCode() As Integer
            Get
                Return CType(Me(Me.tableSubCodes.MainCodeColumn),Integer)
            End Get
            Set
                Me(Me.tableSubCodes.MainCodeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property SubCode() As Integer
            Get
                Return CType(Me(Me.tableSubCodes.SubCodeColumn),Integer)
            End Get
            Set
                Me(Me.tableSubCodes.SubCodeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property Errors() As String
            Get
                Try 
                    Return CType(Me(Me.tableSubCodes.ErrorsColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'Errors' nella tabella 'SubCodes' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSubCodes.ErrorsColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Property MainCodesRowParent() As MainCodesRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("MainCodesSubCodes")),MainCodesRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("MainCodesSubCodes"))
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function IsErrorsNull() As Boolean
            Return Me.IsNull(Me.tableSubCodes.ErrorsColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub SetErrorsNull()
            Me(Me.tableSubCodes.ErrorsColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Class ElencoTipoPLCRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As ElencoTipoPLCRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub New(ByVal row As ElencoTipoPLCRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Row() As ElencoTipoPLCRow
            Get
                Return Me.eventRow
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Class ElencoAreaRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As ElencoAreaRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub New(ByVal row As ElencoAreaRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Row() As ElencoAreaRow
            Get
                Return Me.eventRow
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Class TipoDatiRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As TipoDatiRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub New(ByVal row As TipoDatiRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Row() As TipoDatiRow
            Get
                Return Me.eventRow
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Class ElencoTipoDatiRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As ElencoTipoDatiRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub New(ByVal row As ElencoTipoDatiRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Row() As ElencoTipoDatiRow
            Get
                Return Me.eventRow
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Class MainCodesRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As MainCodesRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub New(ByVal row As MainCodesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Row() As MainCodesRow
            Get
                Return Me.eventRow
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Class SubCodesRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As SubCodesRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub New(ByVal row As SubCodesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Row() As SubCodesRow
            Get
                Return Me.eventRow
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Delegate Sub ElencoTipoPLCRowChangeEventHandler(ByVal sender As Object, ByVal e As ElencoTipoPLCRowChangeEvent)
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Delegate Sub ElencoAreaRowChangeEventHandler(ByVal sender As Object, ByVal e As ElencoAreaRowChangeEvent)
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Delegate Sub TipoDatiRowChangeEventHandler(ByVal sender As Object, ByVal e As TipoDatiRowChangeEvent)
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Delegate Sub ElencoTipoDatiRowChangeEventHandler(ByVal sender As Object, ByVal e As ElencoTipoDatiRowChangeEvent)
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Delegate Sub MainCodesRowChangeEventHandler(ByVal sender As Object, ByVal e As MainCodesRowChangeEvent)
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Delegate Sub SubCodesRowChangeEventHandler(ByVal sender As Object, ByVal e As SubCodesRowChangeEvent)
    
End Class
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class OPCError
        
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Landador.OPCError", GetType(OPCError).Assembly)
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
        
        '''<summary>
        '''  Looks up a localized string similar to The advise limit has been exceeded..
        '''</summary>
        Friend Shared ReadOnly Property CONNECT_E_ADVISELIMIT() As String
            Get
                Return ResourceManager.GetString("CONNECT_E_ADVISELIMIT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The connection cannot be completed..
        '''</summary>
        Friend Shared ReadOnly Property CONNECT_E_CANNOTCONNECT() As String
            Get
                Return ResourceManager.GetString("CONNECT_E_CANNOTCONNECT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The connection does not exist..
        '''</summary>
        Friend Shared ReadOnly Property CONNECT_E_NOCONNECTION() As String
            Get
                Return ResourceManager.GetString("CONNECT_E_NOCONNECTION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The connection could not be created..
        '''</summary>
        Friend Shared ReadOnly Property CONNECT_E_OVERRIDDEN() As String
            Get
                Return ResourceManager.GetString("CONNECT_E_OVERRIDDEN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The user does not have the correct security level..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_BADRIGHTS() As String
            Get
                Return ResourceManager.GetString("OPC_E_BADRIGHTS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The data type is not supported by this server..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_BADTYPE() As String
            Get
                Return ResourceManager.GetString("OPC_E_BADTYPE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The server cannot process the request because it is too busy..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_BUSY() As String
            Get
                Return ResourceManager.GetString("OPC_E_BUSY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The deadband for this item has never been set..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_DEADBANDNOTSET() As String
            Get
                Return ResourceManager.GetString("OPC_E_DEADBANDNOTSET", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The item does not support deadband..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_DEADBANDNOTSUPPORTED() As String
            Get
                Return ResourceManager.GetString("OPC_E_DEADBANDNOTSUPPORTED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The duplicate name is not allowed for this operation..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_DUPLICATENAME() As String
            Get
                Return ResourceManager.GetString("OPC_E_DUPLICATENAME", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The item identifier is invalid (e.g. named does not match a known Item ID).
        ''' 
        '''Validation of syntax is server-dependent. It is recommended that servers validate syntax upon receiving AddItems and return E_INVALIDITEMID as appropriate..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_INVALID_PID() As String
            Get
                Return ResourceManager.GetString("OPC_E_INVALID_PID", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The browse branch parameter is invalid..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_INVALIDBRANCHNAME() As String
            Get
                Return ResourceManager.GetString("OPC_E_INVALIDBRANCHNAME", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The configuration file is invalid or cannot be read..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_INVALIDCONFIGFILE() As String
            Get
                Return ResourceManager.GetString("OPC_E_INVALIDCONFIGFILE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Continuation point is invalid..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_INVALIDCONTINUATIONPOINT() As String
            Get
                Return ResourceManager.GetString("OPC_E_INVALIDCONTINUATIONPOINT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to An invalid filter parameter was passed to the server..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_INVALIDFILTER() As String
            Get
                Return ResourceManager.GetString("OPC_E_INVALIDFILTER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The value of the handle is invalid..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_INVALIDHANDLE() As String
            Get
                Return ResourceManager.GetString("OPC_E_INVALIDHANDLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The item ID is not defined in the server address space or no longer exists in the server address space..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_INVALIDITEMID() As String
            Get
                Return ResourceManager.GetString("OPC_E_INVALIDITEMID", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The time specified in the request is invalid..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_INVALIDTIME() As String
            Get
                Return ResourceManager.GetString("OPC_E_INVALIDTIME", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The server does not support buffering on the specified item..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_NOBUFFERING() As String
            Get
                Return ResourceManager.GetString("OPC_E_NOBUFFERING", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to (not used). The information or method requested does not exist..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_NOINFO() As String
            Get
                Return ResourceManager.GetString("OPC_E_NOINFO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The requested item was not found..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_NOTFOUND() As String
            Get
                Return ResourceManager.GetString("OPC_E_NOTFOUND", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The specified action is optional and not supported on this server..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_NOTSUPPORTED() As String
            Get
                Return ResourceManager.GetString("OPC_E_NOTSUPPORTED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The item is not available for adding..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_PUBLIC() As String
            Get
                Return ResourceManager.GetString("OPC_E_PUBLIC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The range is not configured for this item..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_RANGE() As String
            Get
                Return ResourceManager.GetString("OPC_E_RANGE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The update rate has not been set for the item..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_RATENOTSET() As String
            Get
                Return ResourceManager.GetString("OPC_E_RATENOTSET", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The unknown item ID is not defined in the address space of the server on enable of the subscription..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_UNKNOWNITEMID() As String
            Get
                Return ResourceManager.GetString("OPC_E_UNKNOWNITEMID", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The unknown access path is not defined in the address space of the server..
        '''</summary>
        Friend Shared ReadOnly Property OPC_E_UNKNOWNPATH() As String
            Get
                Return ResourceManager.GetString("OPC_E_UNKNOWNPATH", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The conditions are already acknowledged..
        '''</summary>
        Friend Shared ReadOnly Property OPC_S_ALREADYACKED() As String
            Get
                Return ResourceManager.GetString("OPC_S_ALREADYACKED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Value was out of range, but set to the nearest legal value..
        '''</summary>
        Friend Shared ReadOnly Property OPC_S_CLAMP() As String
            Get
                Return ResourceManager.GetString("OPC_S_CLAMP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The data queue has overflowed and data has been lost..
        '''</summary>
        Friend Shared ReadOnly Property OPC_S_DATAQUEUEOVERFLOW() As String
            Get
                Return ResourceManager.GetString("OPC_S_DATAQUEUEOVERFLOW", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Buffering is enabled..
        '''</summary>
        Friend Shared ReadOnly Property OPC_S_INUSE() As String
            Get
                Return ResourceManager.GetString("OPC_S_INUSE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The buffer time parameter has been revised to a value which is supported by the server..
        '''</summary>
        Friend Shared ReadOnly Property OPC_S_INVALIDBUFFERTIME() As String
            Get
                Return ResourceManager.GetString("OPC_S_INVALIDBUFFERTIME", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The max size parameter has been revised to a value which is supported by the server..
        '''</summary>
        Friend Shared ReadOnly Property OPC_S_INVALIDMAXSIZE() As String
            Get
                Return ResourceManager.GetString("OPC_S_INVALIDMAXSIZE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Value was accepted but will change the update rate..
        '''</summary>
        Friend Shared ReadOnly Property OPC_S_UNSUPPORTEDRATE() As String
            Get
                Return ResourceManager.GetString("OPC_S_UNSUPPORTEDRATE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Duplicate name not allowed..
        '''</summary>
        Friend Shared ReadOnly Property OPCCPX_E_FILTER_DUPLICATE() As String
            Get
                Return ResourceManager.GetString("OPCCPX_E_FILTER_DUPLICATE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to One or more filter conditions are invalid..
        '''</summary>
        Friend Shared ReadOnly Property OPCCPX_E_FILTER_ERROR() As String
            Get
                Return ResourceManager.GetString("OPCCPX_E_FILTER_ERROR", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The requested filter is not a valid filter..
        '''</summary>
        Friend Shared ReadOnly Property OPCCPX_E_FILTER_INVALID() As String
            Get
                Return ResourceManager.GetString("OPCCPX_E_FILTER_INVALID", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The requested new type for the attribute or event is not supported..
        '''</summary>
        Friend Shared ReadOnly Property OPCCPX_E_TYPE_CHANGED() As String
            Get
                Return ResourceManager.GetString("OPCCPX_E_TYPE_CHANGED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Filter resulted in no data passing..
        '''</summary>
        Friend Shared ReadOnly Property OPCCPX_S_FILTER_NO_DATA() As String
            Get
                Return ResourceManager.GetString("OPCCPX_S_FILTER_NO_DATA", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
