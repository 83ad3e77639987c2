' Stand-in for the WCF services the library's clients call (not the real servers): upload in chunks and processing with progress and errors.
Imports System.IO
Imports System.ServiceModel
Imports System.Text
Imports System.Threading
Imports R_Common
Imports AsynchSpace

Namespace Global.TallaTec.StubServices

    ''' <summary>
    ''' Chunks are kept per KEY_GUID and joined in SEQ_NO order. Processing runs in three steps
    ''' (1 join, 2 check the records, 3 save), so a caller's final step is 3. A record is a line of an
    ''' uploaded file or an item of a batch object; a record containing "ERROR" is rejected. With rejected
    ''' records the process ends cancelled (lFinish 9) and saves nothing; otherwise it ends complete
    ''' (lFinish 1) and the data is saved as out/uploads/KEY_GUID/File. An attachment has no records.
    ''' </summary>
    <ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple, IncludeExceptionDetailInFaults:=True)>
    Public Class ProcessAndUploadService
        Implements IR_ProcessAndUploadService

        ' Pause after each step, so that monitoring sees the process running.
        Private Const C_StepPause As Integer = 300

        Private ReadOnly _OutFolder As String
        Private ReadOnly _Chunks As New Dictionary(Of String, SortedDictionary(Of Integer, Byte()))
        Private ReadOnly _Status As New Dictionary(Of String, R_MonitoringReturn)
        Private ReadOnly _Errors As New Dictionary(Of String, List(Of R_ErrorStatusReturn))

        Public Sub New(ByVal pcOutFolder As String)
            _OutFolder = pcOutFolder
        End Sub

        Public Sub Svc_R_UploadData(ByVal poData As R_UploadData) Implements IR_ProcessAndUploadService.Svc_R_UploadData
            Dim lcKey As String = KeyOf(poData?.Key)
            If poData.DATA Is Nothing Then Throw Fault("UPL02", "Chunk " & poData.SEQ_NO & " of " & lcKey & " has no data")
            SyncLock _Chunks
                If Not _Chunks.ContainsKey(lcKey) Then _Chunks(lcKey) = New SortedDictionary(Of Integer, Byte())
                _Chunks(lcKey)(poData.SEQ_NO) = poData.DATA
            End SyncLock
        End Sub

        Public Sub Svc_R_DeleteUpload(ByVal poData As R_UploadData) Implements IR_ProcessAndUploadService.Svc_R_DeleteUpload
            Dim lcKey As String = KeyOf(poData?.Key)
            SyncLock _Chunks
                _Chunks.Remove(lcKey)
                _Status.Remove(lcKey)
                _Errors.Remove(lcKey)
            End SyncLock
        End Sub

        ''' <summary>Joins the chunks (a fault when there are none), then runs the other steps: an attachment
        ''' before returning, a file or batch on a background task, because the Mono WCF host answers one call
        ''' at a time and monitoring must be answered while it runs.</summary>
        Public Sub Svc_R_ProcessData(ByVal podata As R_UploadCommand) Implements IR_ProcessAndUploadService.Svc_R_ProcessData
            Dim lcKey As String = KeyOf(podata?.Key)
            Dim laData As Byte()
            SyncLock _Chunks
                _Errors(lcKey) = New List(Of R_ErrorStatusReturn)
                If Not _Chunks.ContainsKey(lcKey) Then
                    SetStatus(lcKey, 0, "No data uploaded", 9)
                    AddError(lcKey, "No data uploaded for " & lcKey)
                    Throw Fault("UPL03", "No data uploaded for " & lcKey)
                End If
                laData = _Chunks(lcKey).Values.SelectMany(Function(x) x).ToArray()
                _Chunks.Remove(lcKey)
                SetStatus(lcKey, 1, "Joined " & laData.Length & " bytes", 0)
            End SyncLock

            If podata.UploadType = eUploadType.BinaryAttachChunk Then
                RunSteps(lcKey, podata, laData)
            Else
                Task.Factory.StartNew(Sub() RunSteps(lcKey, podata, laData))
            End If
        End Sub

        ' Steps 2 (check the records) and 3 (save, or cancel when records were rejected); a failure ends cancelled with its error listed.
        Private Sub RunSteps(ByVal pcKey As String, ByVal poCommand As R_UploadCommand, ByVal paData As Byte())
            Try
                Thread.Sleep(C_StepPause)
                Dim laRecords As List(Of String) = Records(poCommand.UploadType, paData)
                SetStatus(pcKey, 2, "Checking " & laRecords.Count & " records", 0)
                For lnIndex As Integer = 0 To laRecords.Count - 1
                    If laRecords(lnIndex).IndexOf("ERROR", StringComparison.OrdinalIgnoreCase) >= 0 Then
                        AddError(pcKey, "Record " & (lnIndex + 1) & " rejected: " & laRecords(lnIndex).Trim)
                    End If
                Next
                Thread.Sleep(C_StepPause)

                Dim lnErrors As Integer = ErrorsOf(pcKey).Count
                If lnErrors > 0 Then
                    SetStatus(pcKey, 3, "Cancelled: " & lnErrors & " of " & laRecords.Count & " records rejected", 9)
                    Exit Sub
                End If
                Dim lcFolder As String = Path.Combine(_OutFolder, "uploads", Path.GetFileName(pcKey))
                Directory.CreateDirectory(lcFolder)
                Dim lcFile As String = If(String.IsNullOrWhiteSpace(poCommand.File), If(poCommand.UploadType = eUploadType.BinaryChunkBatch, "batch.xml", "upload.dat"), Path.GetFileName(poCommand.File.Trim))
                File.WriteAllBytes(Path.Combine(lcFolder, lcFile), paData)
                SetStatus(pcKey, 3, "Completed: " & laRecords.Count & " records, " & paData.Length & " bytes saved", 1)
            Catch ex As Exception
                AddError(pcKey, ex.Message)
                SetStatus(pcKey, 3, "Cancelled: " & ex.Message, 9)
                ' An attachment runs inside the call, so its caller gets the fault.
                If poCommand.UploadType = eUploadType.BinaryAttachChunk Then Throw Fault("UPL05", ex.Message)
            End Try
        End Sub

        ' The asynchronous form of the same operation: the work runs on a task.
        Public Function BeginSvc_R_ProcessData(ByVal podata As R_UploadCommand, ByVal callback As AsyncCallback, ByVal asyncState As Object) As IAsyncResult Implements IR_ProcessAndUploadService.BeginSvc_R_ProcessData
            Dim loTask As Task = Task.Factory.StartNew(Sub(x) Svc_R_ProcessData(podata), asyncState)
            If callback IsNot Nothing Then loTask.ContinueWith(Sub(t) callback(t))
            Return loTask
        End Function

        Public Sub EndSvc_R_ProcessData(ByVal result As IAsyncResult) Implements IR_ProcessAndUploadService.EndSvc_R_ProcessData
            DirectCast(result, Task).GetAwaiter().GetResult()
        End Sub

        ' Step, status and finish flag; a key not started yet answers step 0, not finished.
        Public Function Svc_R_MonitoringProcess(ByVal poMonitorParam As R_UploadAndProcessKey) As R_MonitoringReturn Implements IR_ProcessAndUploadService.Svc_R_MonitoringProcess
            Dim lcKey As String = KeyOf(poMonitorParam)
            SyncLock _Chunks
                Dim loStatus As R_MonitoringReturn = Nothing
                If _Status.TryGetValue(lcKey, loStatus) Then
                    Return New R_MonitoringReturn With {.IStep = loStatus.IStep, .ProcessStatus = loStatus.ProcessStatus, .lFinish = loStatus.lFinish}
                End If
                Return New R_MonitoringReturn With {.IStep = 0, .ProcessStatus = "Waiting", .lFinish = 0}
            End SyncLock
        End Function

        ''' <summary>KEY_GUID "guid|0|0" gives one row whose SeqNo is the number of errors;
        ''' "guid|page|size" gives that page (from 1); a plain guid gives all rows.</summary>
        Public Function Svc_R_GetErrorProcess(ByVal poErrorStatusParam As R_UploadAndProcessKey) As List(Of R_ErrorStatusReturn) Implements IR_ProcessAndUploadService.Svc_R_GetErrorProcess
            Dim laParts As String() = If(poErrorStatusParam.KEY_GUID, "").Split("|"c)
            Dim loKey As R_UploadAndProcessKey = poErrorStatusParam
            loKey.KEY_GUID = laParts(0)
            Dim laErrors As List(Of R_ErrorStatusReturn) = ErrorsOf(KeyOf(loKey))
            If laParts.Length < 3 Then Return laErrors
            Dim lnPage, lnSize As Integer
            If Not Integer.TryParse(laParts(1), lnPage) OrElse Not Integer.TryParse(laParts(2), lnSize) OrElse lnPage < 0 OrElse lnSize < 0 Then
                Throw Fault("UPL04", "Bad error page request " & poErrorStatusParam.KEY_GUID)
            End If
            If lnPage = 0 Then Return New List(Of R_ErrorStatusReturn) From {New R_ErrorStatusReturn With {.SeqNo = laErrors.Count, .ErrorMessage = laErrors.Count & " errors"}}
            Return laErrors.Skip((lnPage - 1) * lnSize).Take(lnSize).ToList()
        End Function

        ' A file's records are its text lines (a last empty line is not one); a batch object's records are its items.
        Private Shared Function Records(ByVal peType As eUploadType, ByVal paData As Byte()) As List(Of String)
            Select Case peType
                Case eUploadType.BinaryChunk
                    Dim lcText As String = Encoding.UTF8.GetString(paData)
                    Dim laLines As List(Of String) = lcText.Replace(vbCrLf, vbLf).Split(ChrW(10)).ToList()
                    If laLines.Count > 0 AndAlso laLines(laLines.Count - 1) = "" Then laLines.RemoveAt(laLines.Count - 1)
                    Return laLines
                Case eUploadType.BinaryChunkBatch
                    Using loStream As New MemoryStream(paData)
                        Try
                            Dim loObject As Object = New Runtime.Serialization.NetDataContractSerializer().Deserialize(loStream)
                            If TypeOf loObject Is IEnumerable AndAlso Not TypeOf loObject Is String Then Return CType(loObject, IEnumerable).Cast(Of Object)().Select(Function(x) Convert.ToString(x)).ToList()
                            Return New List(Of String) From {Convert.ToString(loObject)}
                        Catch ex As Runtime.Serialization.SerializationException
                            ' A type this host does not know: the items of its serialised form.
                            loStream.Position = 0
                            Return XElement.Load(loStream).Elements().Select(Function(x) x.Value).ToList()
                        End Try
                    End Using
                Case Else
                    Return New List(Of String)
            End Select
        End Function

        Private Sub SetStatus(ByVal pcKey As String, ByVal pnStep As Integer, ByVal pcText As String, ByVal pnFinish As Integer)
            SyncLock _Chunks
                _Status(pcKey) = New R_MonitoringReturn With {.IStep = pnStep, .ProcessStatus = pcText, .lFinish = pnFinish}
            End SyncLock
        End Sub

        Private Sub AddError(ByVal pcKey As String, ByVal pcText As String)
            SyncLock _Chunks
                If Not _Errors.ContainsKey(pcKey) Then _Errors(pcKey) = New List(Of R_ErrorStatusReturn)
                _Errors(pcKey).Add(New R_ErrorStatusReturn With {.SeqNo = _Errors(pcKey).Count + 1, .ErrorMessage = pcText})
            End SyncLock
        End Sub

        Private Function ErrorsOf(ByVal pcKey As String) As List(Of R_ErrorStatusReturn)
            SyncLock _Chunks
                Dim laErrors As List(Of R_ErrorStatusReturn) = Nothing
                If _Errors.TryGetValue(pcKey, laErrors) Then Return laErrors.ToList()
                Return New List(Of R_ErrorStatusReturn)
            End SyncLock
        End Function

        ' The guid names one upload (company and user are not needed to find it).
        Private Shared Function KeyOf(ByVal poKey As R_UploadAndProcessKey?) As String
            If Not poKey.HasValue OrElse String.IsNullOrWhiteSpace(poKey.Value.KEY_GUID) Then Throw Fault("UPL01", "KEY_GUID is required")
            Return poKey.Value.KEY_GUID.Trim
        End Function

    End Class

End Namespace
