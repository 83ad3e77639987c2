Imports System.Globalization
Imports System.Threading
Imports R_Common
Imports TallaTec

''' <summary>F16: session globals set through R_IGlobalVarInitiator reach R_Context and the thread; R_GetServiceUrl reads appSettings.</summary>
Public Class GlobalVarTests

    Public Sub New()
        TestSession.InitGlobals()
    End Sub

    Private Shared Function Context(ByVal pcKey As String) As Object
        Return R_Context._GetInternalContext(pcKey)
    End Function

    <Fact>
    Public Sub InitiatorSetsTheSessionValuesTheContextAndTheThreadCultures()
        Dim loUICulture = Thread.CurrentThread.CurrentUICulture
        Dim loCulture = Thread.CurrentThread.CurrentCulture
        Dim loMenu = Context("CULTURE_MENU")
        Dim loInit As R_IGlobalVarInitiator = New R_GlobalVar()
        Try
            loInit.Set_CompId("C777")
            loInit.Set_UserId("TESTER")
            loInit.Set_PrgId("PRG99")
            Assert.Equal({"C777", "TESTER", "PRG99"}, {R_GlobalVar.CompId, R_GlobalVar.UserId, R_GlobalVar.PrgId})
            Assert.Equal({"C777", "TESTER", "PRG99"}, {Context("COMPANY_ID"), Context("USER_ID"), Context("PROGRAM_ID")})

            loInit.Set_CultureUI(eCulture.Indonesian)
            Assert.Equal("id-ID", Thread.CurrentThread.CurrentUICulture.Name)
            Assert.Equal("id", Context("CULTURE"))

            ' The formats go onto the UI culture, which becomes the thread's culture.
            Dim loJapanese As New CultureInfo("ja-JP")
            loInit.Set_CultureFormat(loJapanese.NumberFormat, loJapanese.DateTimeFormat)
            Assert.Equal("id-ID", Thread.CurrentThread.CurrentCulture.Name)
            Assert.Equal(loJapanese.DateTimeFormat.ShortDatePattern, Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern)
            Assert.Equal(loJapanese.DateTimeFormat.ShortDatePattern, Context("CULTURE_FORMAT_ShortDate"))
            Assert.Equal(loJapanese.NumberFormat.NumberDecimalSeparator, Context("CULTURE_FORMAT_DecimalSeparator"))
            Assert.Same(R_GlobalVar.CultureFormat, Thread.CurrentThread.CurrentCulture)

            ' The menu culture is a context value only.
            loInit.Set_CultureMenu(eCulture.Japanese)
            Assert.Equal("ja", Context("CULTURE_MENU"))
            Assert.Equal("id-ID", R_GlobalVar.CultureUI.Name)

            ' A key that cannot be set is EFC004, its text read from the message resources.
            Dim loEx = Assert.Throws(Of R_Exception)(Sub() loInit.Set_CrystalKey(Nothing))
            Assert.Equal("efc004", loEx.ErrorList.Single().ErrNo)
            Assert.Equal("The report key could not be set.", loEx.ErrorList.Single().ErrDescp.Trim)
        Finally
            loInit.Set_CompId("C001")
            loInit.Set_UserId("ADMIN")
            loInit.Set_PrgId("TEST01")
            loInit.Set_CultureUI(eCulture.English)
            Dim loEnglish As New CultureInfo("en-US")
            loInit.Set_CultureFormat(loEnglish.NumberFormat, loEnglish.DateTimeFormat)
            R_Context._SetInternalContext("CULTURE_MENU", loMenu)
            Thread.CurrentThread.CurrentUICulture = loUICulture
            Thread.CurrentThread.CurrentCulture = loCulture
        End Try
    End Sub

    ''' <summary>Reads service urls in an application domain of its own, with its own configuration file.</summary>
    Public Class UrlProbe
        Inherits MarshalByRefObject

        Public Function Read(ByVal pcName As String) As String
            Return R_GlobalVar.R_GetServiceUrl(pcName)
        End Function
    End Class

    <Fact>
    Public Sub ServiceUrlComesFromAppSettingsEndingInASlash()
        Dim lcConfig As String = IO.Path.Combine(IO.Path.GetTempPath(), "tallatec-url-" & Guid.NewGuid().ToString("N") & ".config")
        IO.File.WriteAllText(lcConfig, "<?xml version=""1.0""?><configuration><appSettings>" &
                             "<add key=""R_DefaultServiceUrl"" value="" http://127.0.0.1:8799/app "" />" &
                             "<add key=""R_OtherServiceUrl"" value=""http://127.0.0.1:8798/other/"" />" &
                             "</appSettings></configuration>")
        Dim loDomain = AppDomain.CreateDomain("url-probe", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = lcConfig})
        Try
            Dim loProbe = DirectCast(loDomain.CreateInstanceAndUnwrap(GetType(UrlProbe).Assembly.FullName, GetType(UrlProbe).FullName), UrlProbe)
            Assert.Equal("http://127.0.0.1:8799/app/", loProbe.Read("R_DefaultServiceUrl"))
            Assert.Equal("http://127.0.0.1:8798/other/", loProbe.Read(" R_OtherServiceUrl "))
            Assert.Equal("", loProbe.Read("R_NoSuchServiceUrl"))
        Finally
            AppDomain.Unload(loDomain)
            IO.File.Delete(lcConfig)
        End Try
    End Sub

End Class
