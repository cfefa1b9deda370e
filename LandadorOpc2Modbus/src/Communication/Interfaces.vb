' Declares a duplex WCF contract that requires a session: the client calls IServiceChannel, and
' the service answers through IServiceChannelCallback on the same session. Connect is the only
' request-reply operation, and every other operation and every callback is one-way, so settings,
' status and log text reach the client only as callback calls.
Namespace Communication
<ServiceModel.ServiceContract(Namespace:="http://Landador.Communication", CallbackContract:=GetType(IServiceChannelCallback), SessionMode:=ServiceModel.SessionMode.Required)>
Public Interface IServiceChannel
    <ServiceModel.OperationContract(IsInitiating:=True, IsOneWay:=False)>
    Sub Connect()
    ''' <summary>
    ''' This operation is terminating, so the session closes when it runs and no further calls go
    ''' over it.
    ''' </summary>
    <ServiceModel.OperationContract(IsTerminating:=True, IsOneWay:=True)>
    Sub Disconnect()

    ''' <summary>
    ''' This operation is not initiating, so the service refuses it unless Connect has already
    ''' opened the session.
    ''' </summary>
    <ServiceModel.OperationContract(IsInitiating:=False, IsOneWay:=True)>
    Sub GetSettings()
    <ServiceModel.OperationContract(IsTerminating:=False, IsOneWay:=True)>
    Sub SetSettings(ByVal serviceSetting As ServiceSettings)

    <ServiceModel.OperationContract(IsTerminating:=False, IsOneWay:=True)>
    Sub StartApplication()
    <ServiceModel.OperationContract(IsTerminating:=False, IsOneWay:=True)>
    Sub StopApplication()
    <ServiceModel.OperationContract(IsTerminating:=False, IsOneWay:=True)>
    Sub RefreshApplication()

    <ServiceModel.OperationContract(IsTerminating:=False, IsOneWay:=True)>
    Sub SetAppSettings(ByVal impLog As Landador.McLog.ImpostazioniLog)
End Interface

Public Interface IServiceChannelCallback
    <ServiceModel.OperationContract(IsOneWay:=True)>
    Sub ShutdownRequest()
    <ServiceModel.OperationContract(IsOneWay:=True)>
    Sub ApplicationStatusChange(ByVal isStarted As Boolean, ByVal impLog As Landador.McLog.ImpostazioniLog)
    <ServiceModel.OperationContract(IsOneWay:=True)>
    Sub SendSettings(ByVal serviceSetting As ServiceSettings)
    <ServiceModel.OperationContract(IsOneWay:=True)>
    Sub SendLog(ByVal str As String, ByVal tipo As Landador.McLog.TipoLog)
End Interface
End Namespace
