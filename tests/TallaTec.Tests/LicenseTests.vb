Imports System.ComponentModel
Imports System.Reflection
Imports R_Common
Imports TallaTec

''' <summary>S4: licence activation against the stand-in, which always refuses. S9: R_LicenseProvider lets the components be created at run time.</summary>
Public Class LicenseTests

    Public Sub New()
        TestSession.StartServices()
    End Sub

    <Fact>
    Public Sub ActivationAndLicenceChecksAreRefusedAndReported()
        Dim loActivation = R_LicenseActivationClient.R_CheckActivation("TALLATEC", "C001")
        Assert.False(loActivation.IsSuccess)
        Assert.Equal("Activation refused for application TALLATEC, company C001: no licence server is available", loActivation.Message)

        Dim loLicence = R_LicenseActivationClient.R_CheckLicense("TALLATEC", "C002")
        Assert.False(loLicence.IsSuccess)
        Assert.Contains("company C002", loLicence.Message)
    End Sub

    <Fact>
    Public Sub ComponentsCarryingTheProviderAreCreatedAtRunTime()
        ' The conductor validates in BeginInit and keeps the licence it was granted.
        Using loConductor As New R_Conductor()
            loConductor.BeginInit()
            Dim loLicense = DirectCast(GetType(R_Conductor).GetField("loLicense", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(loConductor), License)
            Assert.Equal("LICENSE", loLicense.LicenseKey)
        End Using
        Using loConductorGrid As New R_ConductorGrid()
            loConductorGrid.BeginInit()
        End Using

        ' A data button validates when initialised; its font is set only after a granted check.
        Using loButton As New R_Edit()
            loButton.BeginInit()
            loButton.EndInit()
            Assert.Equal(9.0F, loButton.Font.Size)
            Assert.True(loButton.Font.Bold)
        End Using

        ' The grid validates in its constructor, before its defaults.
        Using loGrid As New R_RadGridView()
            Assert.True(loGrid.EnableAlternatingRowColor)
        End Using
        Using loForm As New R_FormBase()
            Assert.NotNull(loForm)
        End Using
    End Sub

End Class
