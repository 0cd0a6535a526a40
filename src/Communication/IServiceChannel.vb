' Defines a WCF duplex contract between a client and a service, with sessions required. Connect is
' the only two-way request; every other request is one-way and returns nothing. Any data sent back
' to the client, such as settings, application status or log lines, can therefore arrive only
' through the one-way methods of IServiceChannelCallback.
Imports System.ServiceModel
Imports Landador.McLog


Namespace Communication

    <ServiceContract(Namespace:="http://Landador.Communication", SessionMode:=SessionMode.Required, _
        CallbackContract:=GetType(IServiceChannelCallback))> _
   Public Interface IServiceChannel

        ''' <summary>
        ''' Disconnect is terminating, so the session closes after it and no further calls can be
        ''' made on this channel.
        ''' </summary>
        <OperationContract(IsTerminating:=True, IsOneWay:=True)> _
        Sub Disconnect()

        ''' <summary>
        ''' Connect is two-way, so the caller blocks until the service has handled it, and a
        ''' service-side fault reaches the caller.
        ''' </summary>
        <OperationContract(IsOneWay:=False, IsInitiating:=True)> _
        Sub Connect()

        ''' <summary>
        ''' GetSettings is non-initiating, so it cannot be the first call of a session; Connect must
        ''' come before it.
        ''' </summary>
        <OperationContract(IsOneWay:=True, IsInitiating:=False)> _
        Sub GetSettings()

        <OperationContract(IsOneWay:=True, IsTerminating:=False)> _
        Sub SetSettings(ByVal serviceSetting As ServiceSettings)

        <OperationContract(IsOneWay:=True, IsTerminating:=False)> _
        Sub StartApplication()

        <OperationContract(IsOneWay:=True, IsTerminating:=False)> _
        Sub StopApplication()

        <OperationContract(IsOneWay:=True, IsTerminating:=False)> _
        Sub RefreshApplication()

        <OperationContract(IsOneWay:=True, IsTerminating:=False)> _
        Sub SetAppSettings(ByVal impLog As ImpostazioniLog)
    End Interface

    Public Interface IServiceChannelCallback

        <OperationContract(IsOneWay:=True)> _
        Sub ShutdownRequest()

        <OperationContract(IsOneWay:=True)> _
        Sub ApplicationStatusChange(ByVal isStarted As Boolean, ByVal impLog As ImpostazioniLog)

        <OperationContract(IsOneWay:=True)> _
        Sub SendSettings(ByVal serviceSetting As ServiceSettings)

        <OperationContract(IsOneWay:=True)> _
        Sub SendLog(ByVal str As String, ByVal tipo As Landador.McLog.TipoLog)

    End Interface


End Namespace
