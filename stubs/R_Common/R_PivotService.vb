' Replacement for the maker's R_Common library (not the original): the pivot template service contract and R_PivotPar.
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace Global.R_Common

    ''' <summary>One pivot template of a company, user and program; OTEMPLATE_DATA is the saved layout.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_PivotPar
        <DataMember()> Public Property CCOMPANY_ID As String
        <DataMember()> Public Property CUSER_ID As String
        <DataMember()> Public Property CPROGRAM_ID As String
        <DataMember()> Public Property CTEMPLATE_ID As String
        <DataMember()> Public Property LTEMPLATE_BROADCAST As Boolean
        <DataMember()> Public Property OTEMPLATE_DATA As Byte()
        <DataMember()> Public Property CBY As String
    End Class

    <ServiceContract()>
    Public Interface IR_PivotService
        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Function Svc_R_LoadPivotTemplateList(ByVal poPivotPar As R_PivotPar) As List(Of R_PivotPar)

        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Function Svc_R_LoadPivotTemplate(ByVal poPivotPar As R_PivotPar) As R_PivotPar

        ' pcMode: "ADD", "EDIT" or "INITPIVOT".
        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Sub Svc_R_SavePivotTemplate(ByVal poPivotPar As R_PivotPar, ByVal pcMode As String)

        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Sub Svc_R_DeletePivotTemplate(ByVal poPivotPar As R_PivotPar)
    End Interface

End Namespace
