' Manages the application's PLC variables: it totals their points, creates "dynamic" variables on
' request from a "connection.address" string, and removes them again. Dynamic creation runs a
' fixed series of checks: demo quota, driver running, string format, known connection, then
' parsing by the protocol driver. Additions and removals lock on the owning connection while they
' change its variable list, then flag that connection's tree node for a refresh when the main form
' exists. Initialisation attaches a DatabaseApplication to the database module, and GetDataType
' maps .NET value types to protocol data types.
Imports Landador.Driver


Friend Class LandadorApplication
    Inherits LandadorApplicationOpc

    ''' <summary>
    ''' Adds up the Points of every variable on every project connection, so a project with no
    ''' connections or variables gives 0.
    ''' </summary>
    Public Overrides Function PuntiApp() As Integer
        Dim vpoints As Integer
        For Each c As Connessione In Progetto.Connessioni
            For Each v As Variabile In c.Variabili
                vpoints += v.Points
            Next
        Next
        Return vpoints
    End Function

    Public Function LicenzaDynamicVarOK() As Boolean
        Return License.Option1LicenseIsOK
    End Function

    Public Overrides Function AddDynamicItem(ByVal item As String) As Driver.IVariable
        Const MSG_ERROR As String = "Dynamic Variables - "
        ' As a Static local, the counter keeps its value between calls. It only advances when the
        ' option licence is missing, and it advances before the later checks, so failed attempts
        ' also use up the quota; the 11th unlicensed call and every call after it return Nothing.
        Static countDemo As Integer = 0

        If LicenzaDynamicVarOK() = False Then
            'se modalità demo conta le variabili create, se superano 10 esce in errore
            countDemo += 1
            If countDemo > 10 Then
                Logger.WriteError("Demo mode: Dynamic Variables disabled!", True)
                Return Nothing
            End If
        End If

        If (DriverAvviato = False) Then
            Logger.WriteError(MSG_ERROR & "only with server running!", True)
            Return Nothing
        End If

        ' For "PLC1.DB4.DBW7", chunks(0) is "PLC1", which is looked up as the connection name. An
        ' item with no dot yields one chunk and is rejected.
        Dim chunks As String() = item.Split("."c)
        If chunks.Length < 2 Then
            Logger.WriteError(MSG_ERROR & "Bad String: " & item, True)
            Return Nothing
        End If


        Dim con As Connessione = Progetto.GetConnessione(chunks(0))
        If con Is Nothing Then
            Logger.WriteError(MSG_ERROR & "Unknown PLC name: " & chunks(0), True)
            Return Nothing
        End If

        Dim err As String = String.Empty
        ' Takes everything after the first dot, so the address keeps its own dots ("DB4.DBW7" in
        ' the example above) instead of only chunks(1).
        Dim address As String = item.Substring(chunks(0).Length + 1)
        Dim var As Variabile = DriverProtocollo.GetVarFromString(con.CpuType, address, err)

        If var Is Nothing Then
            'Errore variabile, esci
            Logger.WriteError(MSG_ERROR & err, True)
            Return Nothing
        End If

        ' The list is changed while holding the connection's lock, as RemoveDynamicItem also does.
        ' On a simulated connection the new variable is marked connected straight away.
        SyncLock con
            con.Variabili.Add(var)
            If con.IsSimulation Then var.Status = StatoEnum.Connesso
        End SyncLock

        'aggiorna nodo subnodi per visualizzazione albero
        If FormMain IsNot Nothing Then FormMain.GetNodoConnessione(con).SubnodesToUpdate = True

        Return var
    End Function

    Public Overrides Sub RemoveDynamicItem(ByVal variable As Driver.IVariable)
        ' DirectCast throws if the variable is not a Variabile, and a Nothing argument fails at
        ' var.Connessione.
        Dim var As Driver.Variabile = DirectCast(variable, Variabile)
        Dim con As Connessione = var.Connessione
        SyncLock con
            con.Variabili.Remove(var)
        End SyncLock
        'aggiorna nodo subnodi per visualizzazione albero
        If FormMain IsNot Nothing Then FormMain.GetNodoConnessione(con).SubnodesToUpdate = True
    End Sub

    Friend Overloads Overrides Sub Init(ByVal isSoftwareLicense As Boolean, ByVal isHardwareLicense As Boolean)

        MyBase.Init(isSoftwareLicense, isHardwareLicense)

        ' The database module's application object is assigned after the base initialisation here.
        Landador.Database.modMain.LandadorApplication = New DatabaseApplication(Me)

        ModbusUIConfig.UpdateLanguage()
    End Sub

    Protected Overrides Sub setLanguage()
        MyBase.setLanguage()
        Landador.Database.modMain.UpdateLanguage()
        ModbusUIConfig.UpdateLanguage()
    End Sub

    Friend Overloads Sub InitService(ByVal isSoftwareLicense As Boolean, ByVal isHardwareLicense As Boolean)
        ' The order is the reverse of Init: the database application is assigned before the base
        ' service initialisation runs.
        Landador.Database.modMain.LandadorApplication = New DatabaseApplication(Me)

        MyBase.InitService(isSoftwareLicense, isHardwareLicense)
    End Sub

    Public Overrides Function GetDataType(ByVal obj As Object) As Landador.Driver.ProtocolDataType
        ' Enums are classified by their underlying type, so an enum declared As Byte gives
        ' TYPE_BYTE. Types are compared by their full names. Any type not listed, such as Decimal
        ' or DateTime, falls through to TYPE_INT, and a Nothing argument throws here.
        Dim objType As Type = obj.GetType
        If objType.IsEnum Then objType = objType.GetEnumUnderlyingType
        Select Case objType.FullName
            Case GetType(Boolean).FullName
                Return Driver.ProtocolDataType.TYPE_BOOL
            Case GetType(SByte).FullName
                Return Driver.ProtocolDataType.TYPE_SINT
            Case GetType(Int16).FullName
                Return Driver.ProtocolDataType.TYPE_INT
            Case GetType(Int32).FullName
                Return Driver.ProtocolDataType.TYPE_DINT
            Case GetType(Int64).FullName
                Return Driver.ProtocolDataType.TYPE_LINT
            Case GetType(Byte).FullName
                Return Driver.ProtocolDataType.TYPE_BYTE
            Case GetType(UInt16).FullName
                Return Driver.ProtocolDataType.TYPE_UINT
            Case GetType(UInt32).FullName
                Return Driver.ProtocolDataType.TYPE_UDINT
            Case GetType(UInt64).FullName
                Return Driver.ProtocolDataType.TYPE_ULINT
            Case GetType(Single).FullName
                Return Driver.ProtocolDataType.TYPE_REAL
            Case GetType(Double).FullName
                Return Driver.ProtocolDataType.TYPE_LREAL
            Case GetType(String).FullName
                Return Driver.ProtocolDataType.TYPE_STRING
        End Select
        Return Driver.ProtocolDataType.TYPE_INT
    End Function
End Class
