Namespace Driver
    Public Delegate Sub TagWithTimestampDelegate(ByVal item As IVariable, ByVal quality As Quality, ByVal timestamp As DateTime)

    Public Delegate Sub TagDelegate(ByVal item As IVariable, ByVal quality As Quality)

    ''' <summary>
    ''' Stato dell'item o del device: interessa solamente la connessione, pertanto in caso di 
    ''' un qualsiasi tipo di errore è impostato a Errore
    ''' </summary>
    Public Enum StatoEnum As UInt16
        Disconnesso = 0
        Connesso = 1
        Errore = 2
        Indefinito = 3
        LastKnowValue = 4
    End Enum

    ''' <summary>
    ''' Values match the OPC quality codes: every value below 64 is a bad substatus in steps of 4,
    ''' Uncertain is 64 and Good is 192 (0xC0).
    ''' </summary>
    Public Enum Quality As Short
        Bad = 0
        ConfigurationError = 4
        NotConnected = 8
        DeviceFailure = 12
        SensorFailure = 16
        LastKnownValue = 20
        CommFailure = 24
        OutOfService = 28
        Uncertain = 64
        Good = 192
    End Enum

    Public Interface IVariable
        ''' <summary>
        ''' Indica se può essere scritta oppure solo letta
        ''' </summary>
        ReadOnly Property IsWritable() As Boolean
        Property Subscribed() As Boolean
        ''' <summary>
        ''' ByRef lets the implementation replace the caller's value, so the caller may get back a
        ''' different object.
        ''' </summary>
        Function WriteValue(ByRef newValue As Object) As Boolean
        ReadOnly Property TipoDatiToString() As String
        Property Dynamic() As Boolean
        Property Description() As String
        Property Name() As String
        Property Value() As Object
        Property Datatype() As ProtocolDataType
        Property Length() As Integer
        Event Updated(ByVal sender As Object, ByVal e As EventArgs)
    End Interface
End Namespace
