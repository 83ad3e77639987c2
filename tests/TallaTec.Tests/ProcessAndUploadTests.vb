Imports System.ComponentModel
Imports System.IO
Imports R_Common
Imports TallaTec
Imports Telerik.WinControls.UI

''' <summary>S5: upload and process through R_ProcessAndUploadClient against the stand-in service (3 steps; records containing "ERROR" are rejected).</summary>
Public Class ProcessAndUploadTests

    ''' <summary>A host form's parts: a worker, a bar and a label, and the client's events as they arrive.</summary>
    Private Class Host
        Implements IDisposable

        Public ReadOnly Form As New Form()
        Public ReadOnly Worker As New BackgroundWorker()
        Public ReadOnly Bar As New RadProgressBar()
        Public ReadOnly Label As New RadLabel()
        Public ReadOnly Values As New List(Of Integer)
        Public ReadOnly Completed As New List(Of Tuple(Of String, eProcessResultMode))
        Public ReadOnly Errors As New List(Of Tuple(Of String, R_Exception))
        Public WithEvents Client As R_ProcessAndUploadClient

        Public Sub New(Optional ByVal plWorker As Boolean = True)
            Form.Controls.Add(Bar)
            Form.Controls.Add(Label)
            Form.Show()
            AddHandler Bar.ValueChanged, Sub() Values.Add(Bar.Value1)
            Client = New R_ProcessAndUploadClient(If(plWorker, Worker, Nothing), Bar, Label)
        End Sub

        Private Sub Client_ProcessComplete(pcKeyGuid As String, peMode As eProcessResultMode) Handles Client.ProcessComplete
            Completed.Add(Tuple.Create(pcKeyGuid, peMode))
        End Sub

        Private Sub Client_ProcessError(pcKeyGuid As String, ex As R_Exception) Handles Client.ProcessError
            Errors.Add(Tuple.Create(pcKeyGuid, ex))
        End Sub

        ''' <summary>Pumps the form's messages until the run has ended (and the worker, if any, is done).</summary>
        Public Sub WaitEnd()
            Dim ldLimit = Date.Now.AddSeconds(20)
            Do While (Completed.Count + Errors.Count = 0 OrElse Worker.IsBusy) AndAlso Date.Now < ldLimit
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
            ' Late completion events of the same run.
            For lnI As Integer = 1 To 20
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Worker.Dispose()
            Form.Dispose()
        End Sub
    End Class

    Public Sub New()
        TestSession.StartServices()
    End Sub

    Private Shared Function TempFile(ByVal paLines As IEnumerable(Of String)) As String
        Dim lcPath As String = Path.Combine(Path.GetTempPath(), "tallatec-upload-" & Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllLines(lcPath, paLines)
        Return lcPath
    End Function

    Private Shared Function Par(ByVal pcPath As String, ByVal pcFile As String) As R_UploadPar
        Return New R_UploadPar With {.COMPANY_ID = "C001", .USER_ID = "ADMIN", .FilePath = pcPath, .ClassName = "Upload.Customer", .File = pcFile}
    End Function

    <Fact>
    Public Sub ProcessFileUploadsInChunksAndReportsProgressToTheEnd()
        ' Over 50 KB, so it goes up in several chunks that the service joins in order.
        Dim laLines = Enumerable.Range(1, 3000).Select(Function(i) "CUST" & i.ToString("00000") & ";Customer number " & i).ToList()
        Dim lcPath = TempFile(laLines)
        Try
            Using loHost As New Host()
                Dim lcKey = loHost.Client.R_ProcessFile(Par(lcPath, "customers.txt"), 3)
                loHost.WaitEnd()

                Assert.Equal({Tuple.Create(lcKey, eProcessResultMode.None)}, loHost.Completed)
                Assert.Empty(loHost.Errors)
                Assert.Equal(100, loHost.Bar.Value1)
                Assert.Equal("100%", loHost.Bar.Text)
                Assert.Equal(loHost.Values.OrderBy(Function(x) x), loHost.Values)
                Assert.StartsWith("Completed: 3000 records", loHost.Label.Text)
                Assert.Equal(File.ReadAllBytes(lcPath), File.ReadAllBytes(Path.Combine(TestSession.OutFolder, "uploads", lcKey, "customers.txt")))

                Dim loStatus = loHost.Client.R_MonitoringProcess(New R_UploadAndProcessKey With {.KEY_GUID = lcKey})
                Assert.Equal({3, 1}, {loStatus.IStep, loStatus.lFinish})
                Assert.Empty(loHost.Client.R_GetErrorProcess(New R_UploadAndProcessKey With {.KEY_GUID = lcKey}))
            End Using
        Finally
            File.Delete(lcPath)
        End Try
    End Sub

    <Fact>
    Public Sub RejectedRecordsCancelTheRunAndTheirErrorsComeBackOverSeveralPages()
        ' 120 rejected records: three pages of 50.
        Dim laLines = Enumerable.Range(1, 130).Select(Function(i) If(i Mod 13 = 0, "GOOD" & i, "ERROR" & i)).ToList()
        Dim lcPath = TempFile(laLines)
        Try
            Using loHost As New Host()
                Dim lcKey = loHost.Client.R_ProcessFile(Par(lcPath, "bad.txt"), 3)
                loHost.WaitEnd()

                Assert.Equal({Tuple.Create(lcKey, eProcessResultMode.Cancel)}, loHost.Completed)
                Assert.StartsWith("Cancelled: 120 of 130", loHost.Label.Text)
                Dim loKey As New R_UploadAndProcessKey With {.COMPANY_ID = "C001", .USER_ID = "ADMIN", .KEY_GUID = lcKey}
                Dim laErrors = loHost.Client.R_GetErrorProcess(loKey)
                Assert.Equal(120, laErrors.Count)
                Assert.Equal(Enumerable.Range(1, 120), laErrors.Select(Function(x) x.SeqNo))
                Assert.Equal("Record 129 rejected: ERROR129", laErrors.Last().ErrorMessage)
                Assert.False(Directory.Exists(Path.Combine(TestSession.OutFolder, "uploads", lcKey)))
            End Using
        Finally
            File.Delete(lcPath)
        End Try
    End Sub

    <Fact>
    Public Sub BatchProcessUploadsTheSerialisedObject()
        Using loHost As New Host()
            Dim loPar As New R_BatchParameter With {.COMPANY_ID = "C001", .USER_ID = "ADMIN", .ClassName = "Batch.Prices",
                                                    .BigObject = New List(Of String) From {"A;10", "B;20", "C;30", "D;40"}}
            Dim lcKey = loHost.Client.R_BatchProcess(loPar, 3)
            loHost.WaitEnd()
            Assert.Equal({Tuple.Create(lcKey, eProcessResultMode.None)}, loHost.Completed)
            Assert.StartsWith("Completed: 4 records", loHost.Label.Text)
            Assert.True(File.Exists(Path.Combine(TestSession.OutFolder, "uploads", lcKey, "batch.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub WithoutAWorkerTheServiceCompletionIsTheEvent()
        Dim lcPath = TempFile({"ONE", "TWO"})
        Try
            Using loHost As New Host(False)
                Dim lcKey = loHost.Client.R_ProcessFile(Par(lcPath, "two.txt"), 3)
                loHost.WaitEnd()
                Assert.Equal({Tuple.Create(lcKey, eProcessResultMode.None)}, loHost.Completed)
                ' No worker: nothing polls, so bar and label stay as they were.
                Assert.Equal({0, 0}, {loHost.Bar.Value1, loHost.Label.Text.Length})
            End Using
        Finally
            File.Delete(lcPath)
        End Try
    End Sub

    <Fact>
    Public Sub AttachFileIsProcessedBeforeItReturns()
        Dim lcPath = TempFile({"attachment body"})
        Try
            Using loHost As New Host()
                loHost.Client.R_AttachFile(Par(lcPath, "note.txt"))
                Dim lcSaved = Directory.GetFiles(Path.Combine(TestSession.OutFolder, "uploads"), "note.txt", SearchOption.AllDirectories)
                Assert.Contains(lcSaved, Function(x) File.ReadAllText(x) = File.ReadAllText(lcPath))
                Assert.Empty(loHost.Completed)
            End Using
        Finally
            File.Delete(lcPath)
        End Try
    End Sub

    <Fact>
    Public Sub EmptyPathIsEfc003AndAnEmptyUploadIsAProcessError()
        Using loHost As New Host()
            Dim loEx = Assert.Throws(Of R_Exception)(Function() loHost.Client.R_ProcessFile(Par("", "x.txt"), 3))
            Assert.Equal("efc003", loEx.ErrorList.Single().ErrNo)
            Assert.Equal("The file was not found: []", loEx.ErrorList.Single().ErrDescp.Trim)
            loEx = Assert.Throws(Of R_Exception)(Sub() loHost.Client.R_AttachFile(Par(Nothing, "x.txt")))
            Assert.Equal("efc003", loEx.ErrorList.Single().ErrNo)
            Assert.Throws(Of R_Exception)(Sub() loHost.Client.R_AttachFile(Par(Path.Combine(Path.GetTempPath(), "tallatec-no-such-file.txt"), "x.txt")))

            ' An empty file sends no chunk: the service faults and the client raises ProcessError.
            Dim lcPath = TempFile({})
            Try
                Dim lcKey = loHost.Client.R_ProcessFile(Par(lcPath, "empty.txt"), 3)
                loHost.WaitEnd()
                Assert.Equal(lcKey, loHost.Errors.Single().Item1)
                Assert.Equal("UPL03", loHost.Errors.Single().Item2.ErrorList.Single().ErrNo)
            Finally
                File.Delete(lcPath)
            End Try
        End Using
    End Sub

End Class
