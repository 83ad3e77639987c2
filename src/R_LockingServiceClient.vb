' WCF proxy for IR_LockingService built on ClientBase. The constructors hand an endpoint name,
' address or binding to ClientBase. Each method passes its parameter through Channel and returns
' the server's R_StructureLockResult.
Imports System.ServiceModel
Imports R_Common

Public Class R_LockingServiceClient
    Inherits ClientBase(Of IR_LockingService)
    Implements IR_LockingService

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
    ''' Takes the same R_UnlockPar as Svc_R_Unlock and returns an R_StructureLockResult.
    ''' </summary>
    Public Function Svc_R_GetLockBy(ByVal poUnlockPar As R_Common.R_UnlockPar) As R_Common.R_StructureLockResult Implements R_Common.IR_LockingService.Svc_R_GetLockBy
        Return Me.Channel.Svc_R_GetLockBy(poUnlockPar)
    End Function

    Public Function Svc_R_Lock(ByVal poLockPar As R_Common.R_LockPar) As R_Common.R_StructureLockResult Implements R_Common.IR_LockingService.Svc_R_Lock
        Return Me.Channel.Svc_R_Lock(poLockPar)
    End Function

    Public Function Svc_R_Unlock(ByVal poUnlockPar As R_Common.R_UnlockPar) As R_Common.R_StructureLockResult Implements R_Common.IR_LockingService.Svc_R_Unlock
        Return Me.Channel.Svc_R_Unlock(poUnlockPar)
    End Function

End Class
