' Replacement for the maker's R_Common library (not the original): the data contracts of the process-and-upload service (contract in src/AsynchSpace/IR_ProcessAndUploadService.vb).
Imports System.Runtime.Serialization

Namespace Global.R_Common

    ''' <summary>How an uploaded key is processed by the service.</summary>
    Public Enum eUploadType
        BinaryChunk
        BinaryChunkBatch
        BinaryAttachChunk
    End Enum

    ''' <summary>How a process ended, as the client reports it.</summary>
    Public Enum eProcessResultMode
        None
        Cancel
    End Enum

    ''' <summary>Names one upload: company, user and the key shared by its chunks. A value type, so each copy keeps its own key.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Structure R_UploadAndProcessKey
        <DataMember()> Public COMPANY_ID As String
        <DataMember()> Public USER_ID As String
        <DataMember()> Public KEY_GUID As String
    End Structure

    ''' <summary>One chunk of an upload; chunks of a key are joined in SEQ_NO order.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_UploadData
        <DataMember()> Public Key As R_UploadAndProcessKey
        <DataMember()> Public SEQ_NO As Integer
        <DataMember()> Public DATA As Byte()
    End Class

    ''' <summary>Starts the processing of an uploaded key.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_UploadCommand
        <DataMember()> Public Key As R_UploadAndProcessKey
        <DataMember()> Public Property UploadType As eUploadType
        ' Server-side class that processes the data.
        <DataMember()> Public Property ClassName As String
        ' Name of the uploaded file.
        <DataMember()> Public Property File As String
        <DataMember()> Public Property UserParameters As Dictionary(Of String, String)
    End Class

    ''' <summary>Caller's parameters of a file upload (R_ProcessFile, R_AttachFile).</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_UploadPar
        <DataMember()> Public Property COMPANY_ID As String
        <DataMember()> Public Property USER_ID As String
        <DataMember()> Public Property FilePath As String
        <DataMember()> Public Property ClassName As String
        <DataMember()> Public Property File As String
        <DataMember()> Public Property UserParameters As Dictionary(Of String, String)
    End Class

    ''' <summary>Caller's parameters of a batch (R_BatchProcess): BigObject is serialised and uploaded.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_BatchParameter
        <DataMember()> Public Property COMPANY_ID As String
        <DataMember()> Public Property USER_ID As String
        <DataMember()> Public Property ClassName As String
        <DataMember()> Public Property UserParameters As Dictionary(Of String, String)
        Public Property BigObject As Object
    End Class

    ''' <summary>Progress of a process: step reached, status text, lFinish 0 running, 1 complete, 9 cancelled.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_MonitoringReturn
        <DataMember()> Public Property IStep As Integer
        <DataMember()> Public Property ProcessStatus As String
        <DataMember()> Public Property lFinish As Integer
    End Class

    ''' <summary>One error row of a process. In the total-only answer ("guid|0|0") SeqNo holds the error count.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_ErrorStatusReturn
        <DataMember()> Public Property SeqNo As Integer
        <DataMember()> Public Property ErrorMessage As String
    End Class

End Namespace
