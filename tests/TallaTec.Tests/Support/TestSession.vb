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
    ''' or else on a free one (R_DefaultServiceUrl is then pointed at it). Returns the service url.
    ''' </summary>
    Public Function StartServices() As String
        SyncLock _oLock
            If _cServiceUrl IsNot Nothing Then Return _cServiceUrl
            InitGlobals()
            Dim loMap As New ExeConfigurationFileMap With {.ExeConfigFilename = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile}
            Dim loConfig = ConfigurationManager.OpenMappedExeConfiguration(loMap, ConfigurationUserLevel.None)
            Dim loUri As New Uri(loConfig.AppSettings.Settings("R_DefaultServiceUrl").Value)
            Dim lnPort As Integer = loUri.Port
            If Not IsFree(lnPort) Then
                lnPort = FreePort()
                loConfig.AppSettings.Settings("R_DefaultServiceUrl").Value = "http://127.0.0.1:" & lnPort & "/"
                loConfig.Save()
                ConfigurationManager.RefreshSection("appSettings")
                ' R_GlobalVar keeps the first url it read; an earlier test may have read the configured one.
                GetType(TallaTec.R_GlobalVar).GetField("_DefaultServiceUrl", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
            End If
            Dim lcBin As String = AppDomain.CurrentDomain.BaseDirectory
            TallaTec.StubServices.Program.Start(lnPort, OutFolder, IO.Path.Combine(lcBin, "users.xml"))
            _cServiceUrl = "http://127.0.0.1:" & lnPort & "/"
            Return _cServiceUrl
        End SyncLock
    End Function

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
