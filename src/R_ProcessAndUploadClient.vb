' Uploads a serialized object or a file's bytes to the processing service in numbered chunks under
' a fresh key, then asks the service to process them. When a BackgroundWorker was supplied,
' R_BatchProcess and R_ProcessFile set the shared fields and start the worker, whose loop polls
' R_MonitoringProcess until the service reports a finish flag and feeds the optional progress bar
' and label. The outcome is raised as ProcessComplete or ProcessError, from the async completion
' handler when there is no worker and from the worker's completion handler otherwise. Each public
' method collects exceptions into an R_Exception and rethrows them through ThrowExceptionIfErrors
' after its Try block.
Option Compare Text

Imports System.ComponentModel
Imports Telerik.WinControls.UI
Imports R_Common
Imports TallaTec.AsynchSpace.EventManager
Imports R_Common.System.Data.Common
Imports R_Common.System.ServiceModel
Imports TallaTec.R_ServiceClientWrapper
Imports TallaTec.AsynchSpace
Imports HelperStreamExtensionLibrary
Imports R_ExceptionHandler

Public Class R_ProcessAndUploadClient

    ''' <summary>
    ''' Carries one progress report's values into the lambdas that are marshalled to the form
    ''' thread.
    ''' </summary>
    Private Class R_WorkerResult
        Public ProgressChangedEventArgs As ProgressChangedEventArgs
        Public ProgressMessage As String
    End Class

    Const C_ServiceName As String = "Helper/R_ProcessAndUploadService.svc"

    'if on process
    Private _IsProcess As Boolean
    ''' <summary>
    ''' Step count treated as 100 percent, so the reported percentage is IStep / _FinalStep * 100;
    ''' it must be non-zero, since dividing by zero gives infinity or NaN and converting that to the
    ''' Integer percentage fails.
    ''' </summary>
    Private _FinalStep As Integer
    Private WithEvents _BackgroundWorker As BackgroundWorker

    Private WithEvents _ProgressBar As RadProgressBar
    Private _Label As RadLabel
    ''' <summary>
    ''' Key of the run the worker is tracking, used by RunWorkerCompleted, which has no other way to
    ''' learn which run finished.
    ''' </summary>
    Private _KeyGUID As String

    ''' <summary>
    ''' Finish flag copied from the last monitoring result; RunWorkerCompleted maps 1 to
    ''' eProcessResultMode.None and 9 to Cancel, and raises nothing for any other value.
    ''' </summary>
    Private _CompleteStatus As Integer

    Private Const CHUNK_SIZE As Integer = 50 * 1024 'in bytes
    Private Const ERROR_PAGE_Size As Integer = 50

    ''' <summary>
    ''' Any of the three arguments may be Nothing; without a worker no polling happens, and every
    ''' use of the bar or label is guarded.
    ''' </summary>
    Public Sub New(poBackgroundWorker As BackgroundWorker,
                   poProgressBar As RadProgressBar,
                   poLabel As RadLabel)
        Me._BackgroundWorker = poBackgroundWorker
        Me._ProgressBar = poProgressBar
        Me._Label = poLabel

        If Me._Label IsNot Nothing Then
            Me._Label.AutoSize = True
        End If
    End Sub

    Public Event ProcessComplete(pcKeyGuid As String, poProcessResultMode As eProcessResultMode)
    Public Event ProcessError(pcKeyGuid As String, ex As R_Exception)

    ''' <summary>
    ''' Fetches all error rows for a run in pages of 50, passing the page request to the service
    ''' packed into KEY_GUID as "key|page|size".
    ''' </summary>
    Public Function R_GetErrorProcess(poErrorStatusParam As R_UploadAndProcessKey) As List(Of R_ErrorStatusReturn)
        Dim lcRtn As List(Of R_ErrorStatusReturn)
        Dim lcException As New R_Exception
        Dim loServiceClient As R_ProcessAndUploadServiceClient

        Dim lcKeyGuid As String
        Dim lcTotalPage As Integer
        Dim lcTotalPageReal As Integer
        Dim lcSeqNo As Integer = 0
        Dim lcCounter As Integer
        Dim lcReturn As List(Of R_ErrorStatusReturn)

        loServiceClient = R_ServiceClientWrapper.R_GetServiceClient(Of IR_ProcessAndUploadService, R_ProcessAndUploadServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)
        lcKeyGuid = poErrorStatusParam.KEY_GUID

        Try
            lcRtn = New List(Of R_ErrorStatusReturn)
            ' Page 0 with size 0 is a probe whose first row's SeqNo is taken as the total number
            ' of error rows.
            poErrorStatusParam.KEY_GUID = lcKeyGuid.Trim + "|0|0"
            lcReturn = loServiceClient.Svc_R_GetErrorProcess(poErrorStatusParam)
            If lcReturn.Count > 0 Then
                lcSeqNo = lcReturn.First.SeqNo
                ' For example, a SeqNo of 120 gives 120 / 50 = 2.4, rounded up to 3 pages,
                ' requested as pages 1, 2 and 3.
                lcTotalPage = Math.Ceiling(lcSeqNo / 50)

                For lcCounter = 1 To lcTotalPage
                    ' The caller's parameter object is modified here and keeps the last page's
                    ' packed key after the call returns.
                    poErrorStatusParam.KEY_GUID = lcKeyGuid.Trim + "|" + lcCounter.ToString.Trim + "|" + ERROR_PAGE_Size.ToString.Trim
                    lcReturn = loServiceClient.Svc_R_GetErrorProcess(poErrorStatusParam)
                    lcRtn.AddRange(lcReturn.ToArray())
                Next
            End If
        Catch ex As Exception
            lcException.Add(ex)
        End Try

        lcException.ThrowExceptionIfErrors()

        Return lcRtn
    End Function

    Public Function R_MonitoringProcess(poMonitorParam As R_UploadAndProcessKey) As R_MonitoringReturn

        Dim lcException As New R_Exception
        Dim lcRtn As R_MonitoringReturn

        Dim loServiceClient As R_ProcessAndUploadServiceClient = R_ServiceClientWrapper.R_GetServiceClient(Of IR_ProcessAndUploadService, R_ProcessAndUploadServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)
        Try
            lcRtn = loServiceClient.Svc_R_MonitoringProcess(poMonitorParam)
        Catch ex As Exception
            lcException.Add(ex)
        End Try

        lcException.ThrowExceptionIfErrors()

        Return lcRtn
    End Function

    ''' <summary>
    ''' Returns the new run key at once; processing continues on the service, and when a worker
    ''' exists the UI is updated while polling.
    ''' </summary>
    Public Function R_BatchProcess(poBatchParameter As R_BatchParameter, pnFinalStep As Integer) As String
        Dim lcException As New R_Exception
        Dim loServiceClient As R_ProcessAndUploadServiceClient = R_ServiceClientWrapper.R_GetServiceClient(Of IR_ProcessAndUploadService, R_ProcessAndUploadServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        Dim loUploadCommand As R_UploadCommand = New R_UploadCommand
        Dim loUploadData As R_UploadData = New R_UploadData

        Try
            loUploadData.Key.COMPANY_ID = poBatchParameter.COMPANY_ID
            loUploadData.Key.USER_ID = poBatchParameter.USER_ID
            ' The "N" format gives 32 hex digits with no hyphens; the same key names every chunk,
            ' the process command and the async UserState.
            loUploadData.Key.KEY_GUID = Guid.NewGuid().ToString("N")

            ' With no BigObject no chunks are sent and only the process command goes to the
            ' service.
            If Not poBatchParameter.BigObject Is Nothing Then
                Dim alist = New ArrayList()

                Dim lcByteData() As Byte
                lcByteData = R_Common.R_Utility.Serialize(poBatchParameter.BigObject)


                ' Each slice is paired with its zero-based position, so if Slices yields three
                ' pieces they are sent with SEQ_NO 0, 1 and 2.
                For Each chunk As Tuple(Of Integer, Byte()) In lcByteData.Slices(CHUNK_SIZE).Select(Function(x, i) Tuple.Create(i, x))
                    alist.Add(chunk)
                Next

                ' One R_UploadData instance is reused for every chunk, and each upload call
                ' returns before the next chunk is assigned, so the chunks go out one by one and
                ' in order.
                For Each item As Tuple(Of Integer, Byte()) In alist

                    loUploadData.SEQ_NO = item.Item1
                    loUploadData.DATA = item.Item2

                    loServiceClient.Svc_R_UploadData(loUploadData)
                Next
            End If

            ' The handler is attached before the async call so the completion cannot be missed.
            AddHandler loServiceClient.Svc_R_ProcessDataCompleted, AddressOf ProcessDataCompleted

            loUploadCommand.Key = loUploadData.Key
            loUploadCommand.UploadType = eUploadType.BinaryChunkBatch
            loUploadCommand.ClassName = poBatchParameter.ClassName
            loUploadCommand.UserParameters = poBatchParameter.UserParameters

            ' KEY_GUID is passed as the user state, which is how ProcessDataCompleted knows which
            ' run finished.
            loServiceClient.Svc_R_ProcessDataAsync(loUploadCommand, loUploadData.Key.KEY_GUID)

            ' These fields must be set before RunWorkerAsync, because DoWork reads them as soon as
            ' it starts.
            If Me._BackgroundWorker IsNot Nothing Then
                Me._IsProcess = True
                Me._FinalStep = pnFinalStep
                Me._KeyGUID = loUploadData.Key.KEY_GUID
                Me._CompleteStatus = 0

                If _ProgressBar IsNot Nothing Then
                    _ProgressBar.Maximum = 100
                End If

                If _Label IsNot Nothing Then
                    _Label.Text = "Processing Start...."
                End If

                With Me._BackgroundWorker
                    .WorkerReportsProgress = True
                    .WorkerSupportsCancellation = True
                    ' The key is the worker's argument; DoWork casts it back to
                    ' R_UploadAndProcessKey for each monitoring call.
                    .RunWorkerAsync(loUploadData.Key)
                End With
            End If

        Catch ex As Exception
            lcException.Add(ex)
        End Try

        lcException.ThrowExceptionIfErrors()

        Return loUploadData.Key.KEY_GUID
    End Function

    ''' <summary>
    ''' Same flow as R_BatchProcess, but the bytes come from the file at FilePath and the command
    ''' also carries File, with upload type BinaryChunk.
    ''' </summary>
    Public Function R_ProcessFile(poUploadParameter As R_UploadPar, pnFinalStep As Integer) As String
        Dim lcException As New R_Exception
        Dim loServiceClient As R_ProcessAndUploadServiceClient = R_ServiceClientWrapper.R_GetServiceClient(Of IR_ProcessAndUploadService, R_ProcessAndUploadServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        Dim loUploadCommand As R_UploadCommand = New R_UploadCommand
        Dim loUploadData As R_UploadData = New R_UploadData

        Try

            Dim alist = New ArrayList()

            Dim lcByteData() As Byte
            ' An empty path records the EFC003 error and skips the upload, the command and the
            ' worker.
            If String.IsNullOrEmpty(poUploadParameter.FilePath) Then
                lcException.Add(R_ExternalException.R_GetClassError("EFC003", , , "[" & Trim(poUploadParameter.FilePath) & "]"))

            Else
                lcByteData = R_Common.R_Utility.GetByteFromFile(poUploadParameter.FilePath)

                For Each chunk As Tuple(Of Integer, Byte()) In lcByteData.Slices(CHUNK_SIZE).Select(Function(x, i) Tuple.Create(i, x))
                    alist.Add(chunk)
                Next

                loUploadData.Key.COMPANY_ID = poUploadParameter.COMPANY_ID
                loUploadData.Key.USER_ID = poUploadParameter.USER_ID

                loUploadData.Key.KEY_GUID = Guid.NewGuid().ToString("N")

                For Each item As Tuple(Of Integer, Byte()) In alist

                    loUploadData.SEQ_NO = item.Item1
                    loUploadData.DATA = item.Item2

                    loServiceClient.Svc_R_UploadData(loUploadData)
                Next

                AddHandler loServiceClient.Svc_R_ProcessDataCompleted, AddressOf ProcessDataCompleted

                loUploadCommand.Key = loUploadData.Key
                loUploadCommand.UploadType = eUploadType.BinaryChunk
                loUploadCommand.ClassName = poUploadParameter.ClassName
                loUploadCommand.File = poUploadParameter.File
                loUploadCommand.UserParameters = poUploadParameter.UserParameters

                loServiceClient.Svc_R_ProcessDataAsync(loUploadCommand, loUploadData.Key.KEY_GUID)

                If Me._BackgroundWorker IsNot Nothing Then
                    Me._IsProcess = True
                    Me._FinalStep = pnFinalStep
                    Me._KeyGUID = loUploadData.Key.KEY_GUID
                    Me._CompleteStatus = 0

                    If _ProgressBar IsNot Nothing Then
                        _ProgressBar.Maximum = 100
                    End If

                    If _Label IsNot Nothing Then
                        _Label.Text = "Processing Start...."
                    End If

                    With Me._BackgroundWorker
                        .WorkerReportsProgress = True
                        .WorkerSupportsCancellation = True
                        .RunWorkerAsync(loUploadData.Key)
                    End With
                End If
            End If

        Catch ex As Exception
            lcException.Add(ex)
        End Try

        lcException.ThrowExceptionIfErrors()

        Return loUploadData.Key.KEY_GUID

    End Function

    ''' <summary>
    ''' Uploads the file in chunks exactly as R_ProcessFile does, but sends the BinaryAttachChunk
    ''' command synchronously, so no completion handler, worker or event is involved.
    ''' </summary>
    Public Sub R_AttachFile(poUploadParameter As R_UploadPar)
        Dim lcException As New R_Exception
        Dim loServiceClient As R_ProcessAndUploadServiceClient = R_ServiceClientWrapper.R_GetServiceClient(Of IR_ProcessAndUploadService, R_ProcessAndUploadServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        Dim loUploadCommand As R_UploadCommand = New R_UploadCommand
        Dim loUploadData As R_UploadData = New R_UploadData

        Try

            Dim alist = New ArrayList()

            Dim lcByteData() As Byte
            If String.IsNullOrEmpty(poUploadParameter.FilePath) Then
                lcException.Add(R_ExternalException.R_GetClassError("EFC003", , , "[" & Trim(poUploadParameter.FilePath) & "]"))

            Else
                lcByteData = R_Common.R_Utility.GetByteFromFile(poUploadParameter.FilePath)

                For Each chunk As Tuple(Of Integer, Byte()) In lcByteData.Slices(CHUNK_SIZE).Select(Function(x, i) Tuple.Create(i, x))
                    alist.Add(chunk)
                Next

                loUploadData.Key.COMPANY_ID = poUploadParameter.COMPANY_ID
                loUploadData.Key.USER_ID = poUploadParameter.USER_ID

                loUploadData.Key.KEY_GUID = Guid.NewGuid().ToString("N")

                For Each item As Tuple(Of Integer, Byte()) In alist

                    loUploadData.SEQ_NO = item.Item1
                    loUploadData.DATA = item.Item2

                    loServiceClient.Svc_R_UploadData(loUploadData)
                Next

                loUploadCommand.Key = loUploadData.Key
                loUploadCommand.UploadType = eUploadType.BinaryAttachChunk
                loUploadCommand.ClassName = poUploadParameter.ClassName
                loUploadCommand.File = poUploadParameter.File
                loUploadCommand.UserParameters = poUploadParameter.UserParameters

                loServiceClient.Svc_R_ProcessData(loUploadCommand)
            End If

        Catch ex As Exception
            lcException.Add(ex)
        End Try

        lcException.ThrowExceptionIfErrors()

    End Sub

    ''' <summary>
    ''' Handles the end of Svc_R_ProcessDataAsync; e.UserState holds the run key given in that call.
    ''' </summary>
    Private Sub ProcessDataCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
        If e.Error IsNot Nothing Then
            ' Clearing the flag stops the worker's polling loop after its current pass, so a
            ' failed run does not keep being monitored.
            Me._IsProcess = False
            Dim lcException As New R_Exception

            lcException.Add(e.Error)

            RaiseEvent ProcessError(e.UserState, lcException)
        Else
            ' When a worker exists, success is reported later by RunWorkerCompleted from the
            ' polled finish flag, so nothing is raised here.
            If Me._BackgroundWorker Is Nothing Then
                RaiseEvent ProcessComplete(e.UserState, eProcessResultMode.None)
            End If


        End If

    End Sub

    ''' <summary>
    ''' Runs on the worker thread and polls the service in a loop with no delay until lFinish is
    ''' positive or ProcessDataCompleted clears _IsProcess.
    ''' </summary>
    Private Sub _BackgroundWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles _BackgroundWorker.DoWork
        Dim lcException As New R_Exception
        Dim loCurrentStatus As R_MonitoringReturn
        Dim loModel As R_UploadAndProcessKey

        Try
            While _IsProcess
                loCurrentStatus = Me.R_MonitoringProcess(If(e.Argument Is Nothing, loModel, CType(e.Argument, R_UploadAndProcessKey)))
                ' For example, IStep 3 with _FinalStep 4 gives 75, and IStep 1 with _FinalStep 3
                ' gives 33.33, which becomes 33 when converted to the Integer percentage.
                _BackgroundWorker.ReportProgress(loCurrentStatus.IStep / Me._FinalStep * 100, loCurrentStatus.ProcessStatus)
                If loCurrentStatus.lFinish > 0 Then
                    _IsProcess = False
                End If
            End While

            If loCurrentStatus IsNot Nothing Then
                ' Saved so RunWorkerCompleted, which runs after this method returns, can choose
                ' which event to raise.
                Me._CompleteStatus = loCurrentStatus.lFinish

                ' A run that finishes before reaching the final step still shows a full bar with
                ' its last status message.
                If loCurrentStatus.IStep < Me._FinalStep Then
                    _BackgroundWorker.ReportProgress(100, loCurrentStatus.ProcessStatus)
                End If
            End If

        Catch ex As Exception
            lcException.Add(ex)
        End Try

        ' An exception thrown here is captured by the BackgroundWorker and arrives as e.Error in
        ' RunWorkerCompleted.
        lcException.ThrowExceptionIfErrors()
    End Sub

    ''' <summary>
    ''' Shows the percentage on the bar and the status text on the label, marshalling through Invoke
    ''' when called off the control's thread.
    ''' </summary>
    Private Sub _BackgroundWorker_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles _BackgroundWorker.ProgressChanged
        Dim loResult = New R_WorkerResult()
        loResult.ProgressChangedEventArgs = e

        Dim lcException As New R_Exception

        Try
            'Update value on form thread
            If Me._ProgressBar IsNot Nothing Then
                If Me._ProgressBar.InvokeRequired Then
                    Me._ProgressBar.Invoke(New Action(Sub() Me._ProgressBar.Value1 = loResult.ProgressChangedEventArgs.ProgressPercentage))
                    Me._ProgressBar.Invoke(New Action(Sub() Me._ProgressBar.Text = loResult.ProgressChangedEventArgs.ProgressPercentage.ToString() + "%"))
                Else
                    Me._ProgressBar.Value1 = loResult.ProgressChangedEventArgs.ProgressPercentage
                    Me._ProgressBar.Text = loResult.ProgressChangedEventArgs.ProgressPercentage.ToString() + "%"
                End If
            End If

            If Me._Label IsNot Nothing Then
                ' A Nothing or empty status clears the label instead of leaving the previous
                ' message.
                If String.IsNullOrEmpty(e.UserState) Then
                    loResult.ProgressMessage = ""
                Else
                    loResult.ProgressMessage = e.UserState.ToString
                End If

                'Update value on form thread
                If Me._Label.InvokeRequired Then
                    Me._Label.Invoke(New Action(Sub() Me._Label.Text = loResult.ProgressMessage))
                Else
                    Me._Label.Text = loResult.ProgressMessage
                End If
            End If
        Catch ex As Exception
            lcException.Add(ex)
        End Try

        lcException.ThrowExceptionIfErrors()
    End Sub

    ''' <summary>
    ''' Cancellation without an error raises no event; an error raises ProcessError for the tracked
    ''' key; otherwise the saved finish flag decides the ProcessComplete mode.
    ''' </summary>
    Private Sub _BackgroundWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles _BackgroundWorker.RunWorkerCompleted
        Dim lnResult As Integer

        If e.Cancelled = True Or e.Error IsNot Nothing Then
            lnResult = 1
        Else
            lnResult = 0
        End If

        If lnResult <> 0 Then
            If e.Error IsNot Nothing Then
                Dim lcException = New R_Exception()
                lcException.Add(e.Error)
                RaiseEvent ProcessError(Me._KeyGUID, lcException)
            End If
        Else
            Select Case Me._CompleteStatus
                Case 1
                    RaiseEvent ProcessComplete(Me._KeyGUID, eProcessResultMode.None)
                Case 9
                    RaiseEvent ProcessComplete(Me._KeyGUID, eProcessResultMode.Cancel)
            End Select
        End If

    End Sub
End Class
