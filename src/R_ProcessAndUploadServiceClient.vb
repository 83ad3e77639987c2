' A WCF client proxy for a processing and upload service contract: each synchronous and Begin/End
' member forwards directly to the channel that ClientBase opens. The event-based path for
' processing runs from Svc_R_ProcessDataAsync through InvokeAsync to OnBeginSvc_R_ProcessData,
' then OnEndSvc_R_ProcessData, and finally OnSvc_R_ProcessDataCompleted, which raises the
' completed event. The endpoint and binding come from whichever constructor is used.
Option Compare Text
Option Strict On
Option Explicit On

Imports R_Common

Public Class R_ProcessAndUploadServiceClient
    Inherits System.ServiceModel.ClientBase(Of TallaTec.AsynchSpace.IR_ProcessAndUploadService)
    Implements TallaTec.AsynchSpace.IR_ProcessAndUploadService

    ''' <summary>
    ''' Raised once per Svc_R_ProcessDataAsync call. It carries only the error, the cancelled flag
    ''' and the caller's user state, because the operation returns no value.
    ''' </summary>
    Public Event Svc_R_ProcessDataCompleted As EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)

    ''' <summary>
    ''' Takes the endpoint for this contract from the application configuration instead of from
    ''' arguments.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    ''' <summary>
    ''' Builds the client from a binding and an address given in code, without reading
    ''' configuration.
    ''' </summary>
    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub

    Public Sub Svc_R_DeleteUpload(ByVal poData As R_Common.R_UploadData) Implements TallaTec.AsynchSpace.IR_ProcessAndUploadService.Svc_R_DeleteUpload
        ' Accessing Channel opens the channel on first use. Failures from the service or transport
        ' surface here as exceptions to the caller.
        MyBase.Channel.Svc_R_DeleteUpload(poData)
    End Sub

    Public Sub Svc_R_UploadData(ByVal poData As R_Common.R_UploadData) Implements TallaTec.AsynchSpace.IR_ProcessAndUploadService.Svc_R_UploadData
        MyBase.Channel.Svc_R_UploadData(poData)
    End Sub

    Public Sub Svc_R_ProcessData(ByVal podata As R_Common.R_UploadCommand) Implements TallaTec.AsynchSpace.IR_ProcessAndUploadService.Svc_R_ProcessData
        MyBase.Channel.Svc_R_ProcessData(podata)
    End Sub

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Function BeginSvc_R_ProcessData(ByVal podata As R_Common.R_UploadCommand, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements TallaTec.AsynchSpace.IR_ProcessAndUploadService.BeginSvc_R_ProcessData
        Return MyBase.Channel.BeginSvc_R_ProcessData(podata, callback, asyncState)
    End Function

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Sub EndSvc_R_ProcessData(ByVal result As System.IAsyncResult) Implements TallaTec.AsynchSpace.IR_ProcessAndUploadService.EndSvc_R_ProcessData
        MyBase.Channel.EndSvc_R_ProcessData(result)
    End Sub

    ''' <summary>
    ''' Called by InvokeAsync with the array built in Svc_R_ProcessDataAsync. Index 0 must hold the
    ''' R_UploadCommand, or the CType cast throws.
    ''' </summary>
    Private Function OnBeginSvc_R_ProcessData(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Dim podata As R_Common.R_UploadCommand = CType(inValues(0), R_Common.R_UploadCommand)
        Return Me.BeginSvc_R_ProcessData(podata, callback, asyncState)
    End Function

    ''' <summary>
    ''' Returns Nothing because the operation has no outputs, so no result values reach the
    ''' completion callback.
    ''' </summary>
    Private Function OnEndSvc_R_ProcessData(ByVal result As System.IAsyncResult) As Object()
        Me.EndSvc_R_ProcessData(result)
        Return Nothing
    End Function

    Private Sub OnSvc_R_ProcessDataCompleted(ByVal state As Object)
        ' Reads the event's backing field so the arguments are converted only when a handler is
        ' attached.
        If (Not (Me.Svc_R_ProcessDataCompletedEvent) Is Nothing) Then
            Dim e As System.ServiceModel.ClientBase(Of TallaTec.AsynchSpace.IR_ProcessAndUploadService).InvokeAsyncCompletedEventArgs = CType(state, System.ServiceModel.ClientBase(Of TallaTec.AsynchSpace.IR_ProcessAndUploadService).InvokeAsyncCompletedEventArgs)
            ' Narrows ClientBase's InvokeAsyncCompletedEventArgs to plain AsyncCompletedEventArgs.
            ' Its results array is dropped, since nothing can be returned.
            RaiseEvent Svc_R_ProcessDataCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
        End If
    End Sub

    Public Sub Svc_R_ProcessDataAsync(ByVal podata As R_Common.R_UploadCommand)
        ' Passes Nothing as user state, so handlers cannot tell concurrent calls apart.
        Me.Svc_R_ProcessDataAsync(podata, Nothing)
    End Sub

    Public Sub Svc_R_ProcessDataAsync(ByVal podata As R_Common.R_UploadCommand, ByVal userState As Object)
        ' In VB, (0) is the upper bound, so this array has exactly one slot.
        Dim inValues(0) As Object
        inValues(0) = podata
        ' InvokeAsync starts the call through the Begin delegate and finishes it through the End
        ' delegate. It then posts the completion callback to the synchronization context captured
        ' when this line runs.
        Me.InvokeAsync(New System.ServiceModel.ClientBase(Of TallaTec.AsynchSpace.IR_ProcessAndUploadService).BeginOperationDelegate(AddressOf Me.OnBeginSvc_R_ProcessData), inValues, New System.ServiceModel.ClientBase(Of TallaTec.AsynchSpace.IR_ProcessAndUploadService).EndOperationDelegate(AddressOf Me.OnEndSvc_R_ProcessData), New System.Threading.SendOrPostCallback(AddressOf Me.OnSvc_R_ProcessDataCompleted), userState)
    End Sub

    ''' <summary>
    ''' Blocks until the service returns the error-status list for the given key.
    ''' </summary>
    Public Function Svc_R_GetErrorProcess(ByVal poErrorStatusParam As R_Common.R_UploadAndProcessKey) As System.Collections.Generic.List(Of R_Common.R_ErrorStatusReturn) Implements TallaTec.AsynchSpace.IR_ProcessAndUploadService.Svc_R_GetErrorProcess
        Return MyBase.Channel.Svc_R_GetErrorProcess(poErrorStatusParam)
    End Function

    ''' <summary>
    ''' Blocks until the service returns the monitoring state for the given key.
    ''' </summary>
    Public Function Svc_R_MonitoringProcess(ByVal poMonitorParam As R_Common.R_UploadAndProcessKey) As R_Common.R_MonitoringReturn Implements TallaTec.AsynchSpace.IR_ProcessAndUploadService.Svc_R_MonitoringProcess
        Return MyBase.Channel.Svc_R_MonitoringProcess(poMonitorParam)
    End Function

End Class
