' Replacement for the maker's R_Common library (not the original): the e-mail engine service contract and its data contracts.
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace Global.R_Common

    ''' <summary>The message itself; addresses are ";"-separated.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_EmailEngineMessage
        <DataMember()> Public Property EMAIL_FROM As String
        <DataMember()> Public Property EMAIL_TO As String
        <DataMember()> Public Property EMAIL_CC As String
        <DataMember()> Public Property EMAIL_BCC As String
        <DataMember()> Public Property EMAIL_SUBJECT As String
        <DataMember()> Public Property EMAIL_BODY As String
        <DataMember()> Public Property FLAG_HTML As Boolean
    End Class

    ''' <summary>A file on the client side: path to read and the name it gets in the message.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_EmailEngineFrontFile
        <DataMember()> Public Property FilePath As String
        <DataMember()> Public Property FileId As String
        <DataMember()> Public Property FileName As String
        <DataMember()> Public Property FileExtension As String
    End Class

    ''' <summary>An uploaded file on the service side, found by its upload key.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_EmailEngineBackFile
        <DataMember()> Public Property Key As R_UploadAndProcessKey
        <DataMember()> Public Property FileId As String
        <DataMember()> Public Property FileName As String
        <DataMember()> Public Property FileExtension As String
    End Class

    ''' <summary>What the e-mail form hands to R_EmailEngineClient.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_EmailEngineFrontPar
        <DataMember()> Public Property COMPANY_ID As String
        <DataMember()> Public Property USER_ID As String
        <DataMember()> Public Property PROGRAM_ID As String
        <DataMember()> Public Property Message As New R_EmailEngineMessage
        <DataMember()> Public Property Attachments As List(Of R_EmailEngineFrontFile)
        <DataMember()> Public Property Embeddeds As List(Of R_EmailEngineFrontFile)
    End Class

    ''' <summary>One chunk of a file; chunks of a key are joined in SEQ_NO order.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_EmailEngineDataPar
        <DataMember()> Public Key As R_UploadAndProcessKey
        <DataMember()> Public SEQ_NO As Integer
        <DataMember()> Public DATA As Byte()
    End Class

    ''' <summary>Submits a message whose files were uploaded before.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_EmailEngineCommandPar
        <DataMember()> Public Property COMPANY_ID As String
        <DataMember()> Public Property USER_ID As String
        <DataMember()> Public Property PROGRAM_ID As String
        <DataMember()> Public Property Message As R_EmailEngineMessage
        <DataMember()> Public Property Attachments As List(Of R_EmailEngineBackFile)
        <DataMember()> Public Property Embeddeds As List(Of R_EmailEngineBackFile)
    End Class

    <ServiceContract()>
    Public Interface IR_EmailEngineService
        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Sub Svc_R_EmailEngineLoadData(ByVal poData As R_EmailEngineDataPar)

        ' Returns the id of the message written.
        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Function Svc_R_EmailEngineProcessData(ByVal podata As R_EmailEngineCommandPar) As String
    End Interface

End Namespace
