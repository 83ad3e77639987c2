' Stand-in for the WCF services the library's clients call (not the real servers): the console host.
Imports System.IO
Imports System.ServiceModel
Imports System.Xml

Namespace Global.TallaTec.StubServices

    ''' <summary>
    ''' Usage: TallaTec.StubServices.exe port [out folder] [users file].
    ''' Hosts each service at http://127.0.0.1:port/Helper/R_[Name]Service.svc until the process is stopped.
    ''' </summary>
    Public Module Program

        Public Function Main(ByVal args As String()) As Integer
            Dim lnPort As Integer = 8731
            If args.Length > 0 AndAlso Not Integer.TryParse(args(0), lnPort) Then
                Console.Error.WriteLine("usage: TallaTec.StubServices.exe port [out folder] [users file]")
                Return 2
            End If
            Dim lcAppDir As String = AppDomain.CurrentDomain.BaseDirectory
            Dim lcOutFolder As String = If(args.Length > 1, args(1), Path.Combine(lcAppDir, "out"))
            Dim lcUsersFile As String = If(args.Length > 2, args(2), Path.Combine(lcAppDir, "users.xml"))
            Start(lnPort, lcOutFolder, lcUsersFile)
            ' Runs until the process is stopped.
            Threading.Thread.Sleep(Threading.Timeout.Infinite)
            Return 0
        End Function


        ''' <summary>Opens every service at http://127.0.0.1:port/Helper/ (also used in-process by the tests).</summary>
        Public Function Start(ByVal lnPort As Integer, ByVal lcOutFolder As String, ByVal lcUsersFile As String) As List(Of ServiceHost)
            Directory.CreateDirectory(lcOutFolder)
            Dim lcBase As String = "http://127.0.0.1:" & lnPort.ToString & "/Helper/"
            Dim laHosts As New List(Of ServiceHost)
            laHosts.Add(Open(New LockingService(), GetType(R_Common.IR_LockingService), lcBase & "R_LockingService.svc"))
            laHosts.Add(Open(New SecurityPolicyService(lcUsersFile), GetType(R_Common.IR_SecurityPolicyService), lcBase & "R_SecurityPolicyService.svc"))
            laHosts.Add(Open(New LicenseActivationService(), GetType(R_Common.IR_LicenseActivationService), lcBase & "R_LicenseActivationService.svc"))
            laHosts.Add(Open(New ProcessAndUploadService(lcOutFolder), GetType(Global.AsynchSpace.IR_ProcessAndUploadService), lcBase & "R_ProcessAndUploadService.svc"))
            laHosts.Add(Open(New PivotService(), GetType(R_Common.IR_PivotService), lcBase & "R_PivotService.svc"))
            laHosts.Add(Open(New EmailEngineService(lcOutFolder), GetType(R_Common.IR_EmailEngineService), lcBase & "R_EmailEngineService.svc"))

            Console.WriteLine("Stand-in services listening at " & lcBase & " (out folder " & lcOutFolder & ")")
            Return laHosts
        End Function

        ' One host per service, on a single shared instance (the services keep their state in it).
        Private Function Open(ByVal poService As Object, ByVal poContract As Type, ByVal pcAddress As String) As ServiceHost
            Dim loHost As New ServiceHost(poService, New Uri(pcAddress))
            loHost.AddServiceEndpoint(poContract, CreateBinding(), "")
            loHost.Open()
            Return loHost
        End Function

        ' Plain basicHttpBinding with room for the chunks and layouts the clients send.
        Private Function CreateBinding() As BasicHttpBinding
            Dim loBinding As New BasicHttpBinding()
            loBinding.MaxReceivedMessageSize = Integer.MaxValue
            loBinding.MaxBufferSize = Integer.MaxValue
            loBinding.ReaderQuotas = XmlDictionaryReaderQuotas.Max
            Return loBinding
        End Function

        ''' <summary>The fault the clients catch: FaultException(Of R_ServiceExceptions) with one error.</summary>
        Public Function Fault(ByVal pcErrNo As String, ByVal pcText As String) As FaultException(Of R_Common.R_ServiceExceptions)
            Dim loDetail As New R_Common.R_ServiceExceptions()
            loDetail.Exceptions.Add(New R_Common.R_Error(pcErrNo, pcText))
            Return New FaultException(Of R_Common.R_ServiceExceptions)(loDetail, pcText)
        End Function

    End Module

End Namespace
