' Uploads an email's attachment and embedded files to a remote email service in chunks, then asks
' the service to process the message that refers to them. R_SaveEmail reads each file into bytes,
' gives it a fresh key, sends its pieces through Svc_R_EmailEngineLoadData, and records that key
' with the file's id, name and extension. Only after all files are sent does it call
' Svc_R_EmailEngineProcessData with the message and both lists, returning that call's string.
' R_EmailEngineServiceClient forwards both calls over the WCF channel.
Imports R_Common
Imports HelperStreamExtensionLibrary

Public Class R_EmailEngineClient
    Private Const C_ServiceName As String = "Helper/R_EmailEngineService.svc"
    ''' <summary>
    ''' 204800 bytes is 200 KB per piece; a larger value means fewer but bigger service calls per
    ''' file.
    ''' </summary>
    Private Const CHUNK_SIZE As Integer = 204800 'sent as KB
    Public Function R_SaveEmail(ByVal poEmailPar As R_EmailEngineFrontPar) As String
        Dim llRtn As String
        ' Failures are collected here and raised once at EndProgress instead of escaping from
        ' inside the loops.
        Dim loEx As New R_Exception
        Dim lcFileContent As Byte()
        Dim larrBackFile As New List(Of R_EmailEngineBackFile)
        Dim larrBackEmbedded As New List(Of R_EmailEngineBackFile)
        Dim loParSendFile As R_EmailEngineDataPar
        Dim loResult As ArrayList
        Dim loEmailServiceClient As R_EmailEngineServiceClient

        loEmailServiceClient = R_ServiceClientWrapper.R_GetServiceClient(Of IR_EmailEngineService, R_EmailEngineServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)
        ' One data parameter is reused for every chunk of every file; its Key, SEQ_NO and DATA are
        ' overwritten before each send.
        loParSendFile = New R_EmailEngineDataPar
        Dim loCommandPar As New R_EmailEngineCommandPar

        Try
            loResult = New ArrayList

            If poEmailPar.Attachments IsNot Nothing Then
                For Each loRecFile As R_EmailEngineFrontFile In poEmailPar.Attachments
                    ' A blank path stops the whole save: the error is recorded and control jumps
                    ' to EndProgress, so the process call is skipped even though earlier files'
                    ' chunks were already sent.
                    If String.IsNullOrEmpty(loRecFile.FilePath) Then
                        loEx.Add(R_ExternalException.R_GetClassError("EFC003", "", "", "[" & loRecFile.FilePath & "]"))
                        GoTo EndProgress
                    End If

                    lcFileContent = R_Common.R_Utility.GetByteFromFile(loRecFile.FilePath)

                    loParSendFile.Key.COMPANY_ID = poEmailPar.COMPANY_ID
                    loParSendFile.Key.USER_ID = poEmailPar.USER_ID
                    ' A new key per file keeps its chunks apart from those of other files in the
                    ' same save.
                    loParSendFile.Key.KEY_GUID = Guid.NewGuid().ToString("N") 'digunakan jika menggunakan satu proses untuk mengirimkan banyak file

                    loResult.Clear()
                    ' Pairs each piece with its zero-based position; if Slices yields CHUNK_SIZE
                    ' pieces, a 500000-byte file goes as SEQ_NO 0, 1 and 2 holding 204800, 204800
                    ' and 90400 bytes.
                    For Each loTempTuple In lcFileContent.Slices(Of Byte)(CHUNK_SIZE, False).Select(Function(x, i) Tuple.Create(i, x))
                        loResult.Add(loTempTuple)
                    Next

                    For Each loTempTuple As Tuple(Of Integer, Byte()) In loResult
                        loParSendFile.SEQ_NO = loTempTuple.Item1
                        loParSendFile.DATA = loTempTuple.Item2
                        ' Chunks go in ascending SEQ_NO order, one call each, before the file's
                        ' entry is recorded.
                        loEmailServiceClient.Svc_R_EmailEngineLoadData(loParSendFile)
                    Next

                    ' Links the file's id, name and extension to the key its chunks were sent
                    ' under.
                    larrBackFile.Add(New R_EmailEngineBackFile() With {
                                     .Key = loParSendFile.Key,
                                     .FileId = loRecFile.FileId,
                                     .FileName = loRecFile.FileName,
                                     .FileExtension = loRecFile.FileExtension
                                     })
                Next
            End If

            ' Embedded files follow the same upload steps as attachments but are listed
            ' separately.
            If poEmailPar.Embeddeds IsNot Nothing Then
                For Each loRecFile As R_EmailEngineFrontFile In poEmailPar.Embeddeds
                    If String.IsNullOrEmpty(loRecFile.FilePath) Then
                        loEx.Add(R_ExternalException.R_GetClassError("EFC003", "", "", "[" & loRecFile.FilePath & "]"))
                        GoTo EndProgress
                    End If

                    lcFileContent = R_Common.R_Utility.GetByteFromFile(loRecFile.FilePath)

                    loParSendFile.Key.COMPANY_ID = poEmailPar.COMPANY_ID
                    loParSendFile.Key.USER_ID = poEmailPar.USER_ID
                    loParSendFile.Key.KEY_GUID = Guid.NewGuid().ToString("N") 'digunakan jika menggunakan satu proses untuk mengirimkan banyak file

                    loResult.Clear()
                    For Each loTempTuple In lcFileContent.Slices(Of Byte)(CHUNK_SIZE, False).Select(Function(x, i) Tuple.Create(i, x))
                        loResult.Add(loTempTuple)
                    Next

                    For Each loTempTuple As Tuple(Of Integer, Byte()) In loResult
                        loParSendFile.SEQ_NO = loTempTuple.Item1
                        loParSendFile.DATA = loTempTuple.Item2
                        loEmailServiceClient.Svc_R_EmailEngineLoadData(loParSendFile)
                    Next

                    larrBackEmbedded.Add(New R_EmailEngineBackFile() With {
                                         .Key = loParSendFile.Key,
                                         .FileId = loRecFile.FileId,
                                         .FileName = loRecFile.FileName,
                                         .FileExtension = loRecFile.FileExtension
                                         })
                Next
            End If

            loCommandPar.COMPANY_ID = poEmailPar.COMPANY_ID
            loCommandPar.PROGRAM_ID = poEmailPar.PROGRAM_ID
            loCommandPar.USER_ID = poEmailPar.USER_ID

            loCommandPar.Message = poEmailPar.Message
            loCommandPar.Attachments = larrBackFile
            loCommandPar.Embeddeds = larrBackEmbedded

            ' Any exception from reading a file or calling the service is caught below and
            ' surfaces only through ThrowExceptionIfErrors.
            llRtn = loEmailServiceClient.Svc_R_EmailEngineProcessData(loCommandPar)

        Catch ex As Exception
            loEx.Add(ex)
        End Try
EndProgress:
        loEx.ThrowExceptionIfErrors()
        Return llRtn
    End Function

End Class

''' <summary>
''' Each constructor passes its arguments straight to ClientBase, and each operation forwards to the
''' channel unchanged.
''' </summary>
Public Class R_EmailEngineServiceClient : Inherits System.ServiceModel.ClientBase(Of R_Common.IR_EmailEngineService) : Implements R_Common.IR_EmailEngineService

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

    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub

    Public Sub Svc_R_EmailEngineLoadData(poData As R_Common.R_EmailEngineDataPar) Implements R_Common.IR_EmailEngineService.Svc_R_EmailEngineLoadData
        MyBase.Channel.Svc_R_EmailEngineLoadData(poData)
    End Sub

    Public Function Svc_R_EmailEngineProcessData(podata As R_Common.R_EmailEngineCommandPar) As String Implements R_Common.IR_EmailEngineService.Svc_R_EmailEngineProcessData
        Return MyBase.Channel.Svc_R_EmailEngineProcessData(podata)
    End Function

End Class
