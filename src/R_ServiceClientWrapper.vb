' Creates typed WCF clients whose binding and endpoint behaviors come from named configuration
' entries and whose address is a shared base URL plus a service name. R_GetServiceClient picks a
' binding from the client type and builds the address, then creates the client through its
' (Binding, EndpointAddress) constructor and attaches the configured behaviors.
' R_CloseServiceClient is the matching step after the calls, choosing Abort or Close by the
' client's state.
Imports System.ServiceModel
Imports R_Common
Imports System.ServiceModel.Channels
''' <summary>
''' Membuat Service Client
''' </summary>
Public Class R_ServiceClientWrapper
    Private Const RegularBindingConfigName As String = "RegularBinding"
    Private Const StreamingBindingConfigName As String = "StreamingBinding"
    Private Const EndPointBehaviorConfigName As String = "DefaultEndPointBehavior"

    Private Shared Function R_GetAddress(ByVal pcServiceName As String) As EndpointAddress
        ' No separator is inserted: with a base URL ending in "/" and a name of " Orders.svc ",
        ' the address is that base followed directly by "Orders.svc".
        Return New EndpointAddress(R_GlobalVar.R_GetServiceUrl("R_DefaultServiceUrl") & pcServiceName.Trim)
    End Function

    ''' <summary>
    ''' Each case builds a BasicHttpBinding from a named binding section in configuration, so the
    ''' section's settings (timeouts, sizes, transfer mode) apply.
    ''' </summary>
    Private Shared Function R_GetBinding(ByVal peServiceClientType As e_ServiceClientType) As Binding
        Dim loBinding As Binding = Nothing
        Select Case peServiceClientType
            Case e_ServiceClientType.RegularService
                loBinding = New BasicHttpBinding(RegularBindingConfigName)
            Case e_ServiceClientType.StreamingService
                loBinding = New BasicHttpBinding(StreamingBindingConfigName)
        End Select
        Return loBinding
    End Function

    ''' <summary>
    ''' Mengambil Service Client
    ''' </summary>
    Public Shared Function R_GetServiceClient(Of TInterface As Class, TClient As ClientBase(Of TInterface))(ByVal peServiceClientType As e_ServiceClientType, ByVal pcServiceName As String) As TClient
        Dim loBinding As Binding = R_GetBinding(peServiceClientType)
        Dim loEndpointServiceAddress As EndpointAddress = R_GetAddress(pcServiceName)
        ' TClient must have a public constructor taking a Binding and an EndpointAddress, or
        ' CreateInstance throws.
        Dim loClient As TClient = Activator.CreateInstance(GetType(TClient), loBinding, loEndpointServiceAddress)
        Dim loEndPointBehavior As List(Of System.ServiceModel.Description.IEndpointBehavior) = R_Utility._GetEndPointBehavior(EndPointBehaviorConfigName)
        For Each loBehavior As System.ServiceModel.Description.IEndpointBehavior In loEndPointBehavior
            ' The behavior collection is keyed by type and rejects a second behavior of the same
            ' type, so a type already on the endpoint keeps its existing instance.
            If Not loClient.Endpoint.Behaviors.Contains(loBehavior.GetType) Then
                loClient.Endpoint.Behaviors.Add(loBehavior)
            End If
        Next
        Return loClient
    End Function

    ''' <summary>
    ''' Closes a client after its calls, or aborts it when it is faulted, since Close throws then.
    ''' </summary>
    Friend Shared Sub R_CloseServiceClient(ByVal poClient As ICommunicationObject)
        If poClient.State = CommunicationState.Faulted Then
            poClient.Abort()
        Else
            poClient.Close()
        End If
    End Sub

End Class
