Imports System.Configuration
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' What a host program does at start, shared by the tests: the session globals through
''' R_IGlobalVarInitiator, and the stand-in services on a loopback port.
''' </summary>
Public Module TestSession

    Private ReadOnly _oLock As New Object
    Private _cServiceUrl As String
    Private _lGlobals As Boolean

    ''' <summary>Company, user and cultures of the test session (en-US), set once; the thread's cultures on every call.</summary>
    Public Sub InitGlobals()
        NoWinFormsContext()
        SyncLock _oLock
            ' xunit runs tests on several threads: each gets the session's cultures.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Threading.Thread.CurrentThread.CurrentUICulture = Threading.Thread.CurrentThread.CurrentCulture
            If _lGlobals Then Return
            Dim loInit As TallaTec.R_IGlobalVarInitiator = New TallaTec.R_GlobalVar()
            loInit.Set_CompId("C001")
            loInit.Set_UserId("ADMIN")
            loInit.Set_UserName("Administrator")
            loInit.Set_PrgId("TEST01")
            loInit.Set_CultureUI(R_Common.eCulture.English)
            Dim loCulture As New Globalization.CultureInfo("en-US")
            loInit.Set_CultureFormat(loCulture.NumberFormat, loCulture.DateTimeFormat)
            loInit.Set_ReportLanguage(R_Common.eCulture.English)
            loInit.Set_TemporaryPath(IO.Path.GetTempPath())
            _lGlobals = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Starts the stand-in services in this process, once, on the configured port when it is free
    ''' or else on a free one. Returns the service url.
    ''' </summary>
    Public Function StartServices() As String
        NoWinFormsContext()
        SyncLock _oLock
            If _cServiceUrl IsNot Nothing Then Return _cServiceUrl
            InitGlobals()
            Dim lnPort As Integer = New Uri(ConfigurationManager.AppSettings("R_DefaultServiceUrl")).Port
            If Not IsFree(lnPort) Then lnPort = FreePort()
            Dim lcBin As String = AppDomain.CurrentDomain.BaseDirectory
            ' A host opened under a WinForms context would dispatch its calls to this (blocked) thread.
            Dim loContext = Threading.SynchronizationContext.Current
            Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
            Try
                TallaTec.StubServices.Program.Start(lnPort, OutFolder, IO.Path.Combine(lcBin, "users.xml"))
            Finally
                Threading.SynchronizationContext.SetSynchronizationContext(loContext)
            End Try
            _cServiceUrl = "http://127.0.0.1:" & lnPort & "/"
            ' R_GlobalVar.R_GetServiceUrl answers from the url it keeps once read: it is pointed at this host.
            GetType(TallaTec.R_GlobalVar).GetField("_DefaultServiceUrl", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, _cServiceUrl)
            Return _cServiceUrl
        End SyncLock
    End Function

    ''' <summary>
    ''' Under Mono a blocking service call made on a thread that runs the WinForms synchronization
    ''' context may never complete, so the tests' threads run without it (as the example does).
    ''' </summary>
    Private Sub NoWinFormsContext()
        WindowsFormsSynchronizationContext.AutoInstall = False
        ' The library's clients are not closed; each keeps a connection to the host.
        ServicePointManager.DefaultConnectionLimit = 1000
        If TypeOf Threading.SynchronizationContext.Current Is WindowsFormsSynchronizationContext Then Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
    End Sub

    ''' <summary>Where the stand-in services write uploads and e-mails.</summary>
    Public ReadOnly Property OutFolder As String
        Get
            Return IO.Path.Combine(IO.Path.GetTempPath(), "tallatec-tests-out")
        End Get
    End Property

    Private Function IsFree(ByVal pnPort As Integer) As Boolean
        Try
            Dim loListener As New TcpListener(IPAddress.Loopback, pnPort)
            loListener.Start()
            loListener.Stop()
            Return True
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Private Function FreePort() As Integer
        Dim loListener As New TcpListener(IPAddress.Loopback, 0)
        loListener.Start()
        Dim lnPort As Integer = CType(loListener.LocalEndpoint, IPEndPoint).Port
        loListener.Stop()
        Return lnPort
    End Function

End Module
