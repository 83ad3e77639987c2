' Replacement for the maker's R_Common library (not the original): the security policy service contract and its data contracts.
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace Global.R_Common

    ''' <summary>The installation's policy setting: "none" or the name of the policy in force.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_SecurityPolicyParameterDTO
        <DataMember()> Public Property cSecurityAndAccountPolicy As String
        <DataMember()> Public Property lChooseCompanyAtLoginPage As Boolean
    End Class

    ''' <summary>One user's policy and state. Dates are "yyyy-MM-dd HH:mm:ss" texts, cLastUpdatePassword "yyyyMMdd".</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_SecurityPolicyDTO
        <DataMember()> Public Property CCOMPANY_ID As String
        <DataMember()> Public Property CUSER_ID As String
        <DataMember()> Public Property cSecurityAndAccountPolicy As String
        <DataMember()> Public Property lChooseCompanyAtLoginPage As Boolean
        <DataMember()> Public Property cCurrentDate As String

        ' Lockout after failed logons.
        <DataMember()> Public Property LACCOUNT_LOCKOUT_THRESHOLD As Boolean
        <DataMember()> Public Property IACCOUNT_LOCKOUT_THRESHOLD As Integer
        <DataMember()> Public Property nFailedAttempt As Integer
        <DataMember()> Public Property cFailedAttemptDate As String
        <DataMember()> Public Property LRESET_ACCOUNT_LOCKOUT_THRESHOLD As Boolean
        <DataMember()> Public Property IRESET_ACCOUNT_LOCKOUT_THRESHOLD As Integer
        <DataMember()> Public Property LACCOUNT_LOCKOUT_DURATION As Boolean
        <DataMember()> Public Property IACCOUNT_LOCKOUT_DURATION As Integer
        <DataMember()> Public Property cAccountLockoutDate As String

        ' Password age and history.
        <DataMember()> Public Property cLastUpdatePassword As String
        <DataMember()> Public Property cNextUpdatePassword As String
        <DataMember()> Public Property LMINIMUM_PASSWORD_LENGTH As Boolean
        <DataMember()> Public Property IMINIMUM_PASSWORD_LENGTH As Integer
        <DataMember()> Public Property LMINIMUM_PASSWORD_AGE As Boolean
        <DataMember()> Public Property IMINIMUM_PASSWORD_AGE As Integer
        <DataMember()> Public Property LENFORCE_PASSWORD_HISTORY As Boolean
        <DataMember()> Public Property IENFORCE_PASSWORD_HISTORY As Integer

        ' Complexity.
        <DataMember()> Public Property LCOMPLEXITY As Boolean
        <DataMember()> Public Property LINCLUDE_LETTER As Boolean
        <DataMember()> Public Property LINCLUDE_UPPERCASE As Boolean
        <DataMember()> Public Property LINCLUDE_LOWERCASE As Boolean
        <DataMember()> Public Property LINCLUDE_NUMBER As Boolean
        <DataMember()> Public Property LINCLUDE_SPECIAL_CHARACTER As Boolean
        <DataMember()> Public Property LCANNOT_CONTAIN_USER_ID As Boolean
    End Class

    <ServiceContract()>
    Public Interface IR_SecurityPolicyService
        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Function Svc_R_GetSecurityPolicyParameter() As R_SecurityPolicyParameterDTO

        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Function Svc_R_GetSecurityPolicy(ByVal poParameter As R_SecurityPolicyDTO) As R_SecurityPolicyDTO

        ' pcHashPassword is R_Utility.HashPassword(password, user).
        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Function Svc_R_SecurityPolicyLogon(ByVal poParameter As R_SecurityPolicyDTO, ByVal pcHashPassword As String) As Boolean

        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Function Svc_R_CheckPasswordHistory(ByVal pcCompanyId As String, ByVal pcUserId As String, ByVal pcHashPassword As String, ByVal pcSecurityAndAccountPolicy As String) As Boolean

        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Function Svc_R_GetCurrentDate() As String

        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Sub Svc_R_ResetAccountLockoutThreshold(ByVal pcCompanyId As String, ByVal pcUserId As String, ByVal pcSecurityAndAccountPolicy As String)

        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Sub Svc_R_ResetAccountLockoutDuration(ByVal pcCompanyId As String, ByVal pcUserId As String, ByVal pcSecurityAndAccountPolicy As String)

        ' pcHashCurrentPassword is empty when no current password is checked (reset).
        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Sub Svc_R_UpdatePassword(ByVal poParameter As R_SecurityPolicyDTO, ByVal pcHashPassword As String, ByVal pcHashCurrentPassword As String)

        ' pcPassword is the plain password; a bad login is a fault.
        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Sub Svc_R_LoginValidation(ByVal poParam As R_SecurityPolicyParameterDTO, ByVal pcCompId As String, ByVal pcUserId As String, ByVal pcPassword As String)
    End Interface

End Namespace
