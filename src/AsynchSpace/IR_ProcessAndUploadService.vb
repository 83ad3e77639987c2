' Declares a WCF service contract for uploading data, deleting an upload, processing an upload
' command, monitoring a process and reading its error entries. The five synchronous operations
' each declare R_ServiceExceptions as their fault type, so service failures reach clients as typed
' faults. Processing can also be called through a Begin/End pair.
Imports R_Common

Namespace AsynchSpace
''' <summary>
''' ConfigurationName must match the contract name used in the client endpoint configuration.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
 System.ServiceModel.ServiceContractAttribute(ConfigurationName:="AsynchSpace.IR_ProcessAndUploadService")>
Public Interface IR_ProcessAndUploadService
    <System.ServiceModel.OperationContractAttribute(),
     System.ServiceModel.FaultContract(GetType(R_Common.R_ServiceExceptions))>
    Sub Svc_R_DeleteUpload(ByVal poData As R_Common.R_UploadData)
    <System.ServiceModel.OperationContractAttribute(),
     System.ServiceModel.FaultContract(GetType(R_Common.R_ServiceExceptions))>
    Sub Svc_R_UploadData(ByVal poData As R_Common.R_UploadData)
    ''' <summary>
    ''' Monitoring and error lookup are both keyed by the same R_UploadAndProcessKey type.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(),
System.ServiceModel.FaultContract(GetType(R_Common.R_ServiceExceptions))>
    Function Svc_R_MonitoringProcess(ByVal poMonitorParam As R_Common.R_UploadAndProcessKey) As R_Common.R_MonitoringReturn
    <System.ServiceModel.OperationContractAttribute(),
     System.ServiceModel.FaultContract(GetType(R_Common.R_ServiceExceptions))>
    Function Svc_R_GetErrorProcess(ByVal poErrorStatusParam As R_Common.R_UploadAndProcessKey) As System.Collections.Generic.List(Of R_Common.R_ErrorStatusReturn)
    ''' <summary>
    ''' The explicit Action and ReplyAction equal those on BeginSvc_R_ProcessData, so WCF maps the
    ''' synchronous and asynchronous forms to one operation.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IR_ProcessAndUploadService/Svc_R_ProcessData", ReplyAction:="http://tempuri.org/IR_ProcessAndUploadService/Svc_R_ProcessDataResponse"),
     System.ServiceModel.FaultContract(GetType(R_Common.R_ServiceExceptions), Action:="http://tempuri.org/IR_ProcessAndUploadService/Svc_R_ProcessDataR_ServiceExceptionsFault", Name:="R_ServiceExceptions", [Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Sub Svc_R_ProcessData(ByVal podata As R_Common.R_UploadCommand)

    <System.ServiceModel.OperationContractAttribute(AsyncPattern:=True, Action:="http://tempuri.org/IR_ProcessAndUploadService/Svc_R_ProcessData", ReplyAction:="http://tempuri.org/IR_ProcessAndUploadService/Svc_R_ProcessDataResponse")>
    Function BeginSvc_R_ProcessData(ByVal podata As R_Common.R_UploadCommand, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
    ''' <summary>
    ''' Takes the IAsyncResult returned by BeginSvc_R_ProcessData and completes that call.
    ''' </summary>
    Sub EndSvc_R_ProcessData(ByVal result As System.IAsyncResult)
End Interface
End Namespace
