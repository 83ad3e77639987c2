' A WCF client proxy that implements the pivot-template service contract by passing each call
' unchanged to the channel ClientBase builds. The constructors differ only in how the endpoint is
' found: from configuration by name, with or without an overriding address, or from an explicit
' binding and address. Any fault the service raises reaches the caller as it is.
Option Compare Text
Imports R_Common

Public Class R_PivotServiceClient
    Inherits System.ServiceModel.ClientBase(Of IR_PivotService)
    Implements IR_PivotService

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

    ''' <summary>
    ''' The service receives the same R_PivotPar the caller passed in, and nothing is returned.
    ''' </summary>
    Public Sub Svc_R_DeletePivotTemplate(ByVal poPivotPar As R_Common.R_PivotPar) Implements IR_PivotService.Svc_R_DeletePivotTemplate
        MyBase.Channel.Svc_R_DeletePivotTemplate(poPivotPar)
    End Sub

    Public Function Svc_R_LoadPivotTemplate(ByVal poPivotPar As R_Common.R_PivotPar) As R_Common.R_PivotPar Implements IR_PivotService.Svc_R_LoadPivotTemplate
        Return MyBase.Channel.Svc_R_LoadPivotTemplate(poPivotPar)
    End Function

    ''' <summary>
    ''' The same parameter type is used both as the search filter and as each item in the returned
    ''' list.
    ''' </summary>
    Public Function Svc_R_LoadPivotTemplateList(ByVal poPivotPar As R_Common.R_PivotPar) As List(Of R_Common.R_PivotPar) Implements IR_PivotService.Svc_R_LoadPivotTemplateList
        Return MyBase.Channel.Svc_R_LoadPivotTemplateList(poPivotPar)
    End Function

    ''' <summary>
    ''' pcMode is passed through as a plain string and is not checked on the client side.
    ''' </summary>
    Public Sub Svc_R_SavePivotTemplate(ByVal poPivotPar As R_Common.R_PivotPar, ByVal pcMode As String) Implements IR_PivotService.Svc_R_SavePivotTemplate
        MyBase.Channel.Svc_R_SavePivotTemplate(poPivotPar, pcMode)
    End Sub
End Class
