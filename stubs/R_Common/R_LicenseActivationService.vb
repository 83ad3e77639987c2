' Replacement for the maker's R_Common library (not the original): the licence activation service contract and its data contracts.
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace Global.R_Common

    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_LicenseActivationDTO
        <DataMember()> Public Property CAPPLICATION_ID As String
        <DataMember()> Public Property CCOMPANY_ID As String
    End Class

    ''' <summary>Answer of a licence or activation check: granted or not, and why.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_LicenseActivationResult
        <DataMember()> Public Property IsSuccess As Boolean
        <DataMember()> Public Property Message As String
    End Class

    <ServiceContract()>
    Public Interface IR_LicenseActivationService
        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Function Svc_R_CheckActivation(ByVal poParameter As R_LicenseActivationDTO) As R_LicenseActivationResult

        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Function Svc_R_CheckLicense(ByVal poParameter As R_LicenseActivationDTO) As R_LicenseActivationResult
    End Interface

End Namespace
