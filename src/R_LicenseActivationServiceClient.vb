' WCF proxy for IR_LicenseActivationService built on ClientBase. The constructors pass an endpoint
' configuration name, address or binding straight to ClientBase. Each service method forwards its
' DTO through Channel and returns the server's result unchanged.
Imports System.ServiceModel
Imports R_Common

Public Class R_LicenseActivationServiceClient
    Inherits ClientBase(Of IR_LicenseActivationService)
    Implements IR_LicenseActivationService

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
    ''' Calls are synchronous, and communication errors reach the caller as exceptions, which
    ''' R_LicenseActivationClient catches.
    ''' </summary>
    Public Function Svc_R_CheckActivation(ByVal poParameter As R_Common.R_LicenseActivationDTO) As R_Common.R_LicenseActivationResult Implements R_Common.IR_LicenseActivationService.Svc_R_CheckActivation
        Return Me.Channel.Svc_R_CheckActivation(poParameter)
    End Function

    Public Function Svc_R_CheckLicense(ByVal poParameter As R_Common.R_LicenseActivationDTO) As R_Common.R_LicenseActivationResult Implements R_Common.IR_LicenseActivationService.Svc_R_CheckLicense
        Return Me.Channel.Svc_R_CheckLicense(poParameter)
    End Function

End Class
