Imports System.ServiceModel
Imports R_Common

''' <summary>
''' WCF proxy for IR_SecurityPolicyService. The constructors forward to ClientBase unchanged.
''' </summary>
Public Class R_SecurityPolicyServiceClient
    Inherits ClientBase(Of IR_SecurityPolicyService)
    Implements IR_SecurityPolicyService

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(ByVal binding As Channels.Binding, ByVal remoteAddress As EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub

    ''' <summary>
    ''' Each method passes its parameters straight to the channel.
    ''' </summary>
    Public Function Svc_R_GetSecurityPolicyParameter() As R_Common.R_SecurityPolicyParameterDTO Implements R_Common.IR_SecurityPolicyService.Svc_R_GetSecurityPolicyParameter
        Return Me.Channel.Svc_R_GetSecurityPolicyParameter()
    End Function

    Public Function Svc_R_GetSecurityPolicy(ByVal poParameter As R_Common.R_SecurityPolicyDTO) As R_Common.R_SecurityPolicyDTO Implements R_Common.IR_SecurityPolicyService.Svc_R_GetSecurityPolicy
        Return Me.Channel.Svc_R_GetSecurityPolicy(poParameter)
    End Function

    Public Function Svc_R_SecurityPolicyLogon(ByVal poParameter As R_Common.R_SecurityPolicyDTO, ByVal pcHashPassword As String) As Boolean Implements R_Common.IR_SecurityPolicyService.Svc_R_SecurityPolicyLogon
        Return Me.Channel.Svc_R_SecurityPolicyLogon(poParameter, pcHashPassword)
    End Function

    Public Function Svc_R_CheckPasswordHistory(ByVal pcCompanyId As String, ByVal pcUserId As String, ByVal pcHashPassword As String, ByVal pcSecurityAndAccountPolicy As String) As Boolean Implements R_Common.IR_SecurityPolicyService.Svc_R_CheckPasswordHistory
        Return Me.Channel.Svc_R_CheckPasswordHistory(pcCompanyId, pcUserId, pcHashPassword, pcSecurityAndAccountPolicy)
    End Function

    Public Function Svc_R_GetCurrentDate() As String Implements R_Common.IR_SecurityPolicyService.Svc_R_GetCurrentDate
        Return Me.Channel.Svc_R_GetCurrentDate()
    End Function

    Public Sub Svc_R_ResetAccountLockoutThreshold(ByVal pcCompanyId As String, ByVal pcUserId As String, ByVal pcSecurityAndAccountPolicy As String) Implements R_Common.IR_SecurityPolicyService.Svc_R_ResetAccountLockoutThreshold
        Me.Channel.Svc_R_ResetAccountLockoutThreshold(pcCompanyId, pcUserId, pcSecurityAndAccountPolicy)
    End Sub

    Public Sub Svc_R_ResetAccountLockoutDuration(ByVal pcCompanyId As String, ByVal pcUserId As String, ByVal pcSecurityAndAccountPolicy As String) Implements R_Common.IR_SecurityPolicyService.Svc_R_ResetAccountLockoutDuration
        Me.Channel.Svc_R_ResetAccountLockoutDuration(pcCompanyId, pcUserId, pcSecurityAndAccountPolicy)
    End Sub

    Public Sub Svc_R_UpdatePassword(ByVal poParameter As R_Common.R_SecurityPolicyDTO, ByVal pcHashPassword As String, ByVal pcHashCurrentPassword As String) Implements R_Common.IR_SecurityPolicyService.Svc_R_UpdatePassword
        Me.Channel.Svc_R_UpdatePassword(poParameter, pcHashPassword, pcHashCurrentPassword)
    End Sub

    Public Sub Svc_R_LoginValidation(ByVal poParam As R_Common.R_SecurityPolicyParameterDTO, ByVal pcCompId As String, ByVal pcUserId As String, ByVal pcPassword As String) Implements R_Common.IR_SecurityPolicyService.Svc_R_LoginValidation
        Me.Channel.Svc_R_LoginValidation(poParam, pcCompId, pcUserId, pcPassword)
    End Sub

End Class
