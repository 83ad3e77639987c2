Imports R_Common
Imports TallaTec

''' <summary>S2: login under the security policy through R_SecurityPolicyClient against the stand-in service (seeds in stubs/Services/users.xml).</summary>
Public Class SecurityPolicyTests

    Public Sub New()
        TestSession.StartServices()
    End Sub

    Private Shared Function Policy(ByVal pcName As String) As R_SecurityPolicyParameterDTO
        Return New R_SecurityPolicyParameterDTO With {.cSecurityAndAccountPolicy = pcName}
    End Function

    Private Shared Function LoginError(ByVal poParam As R_SecurityPolicyParameterDTO, ByVal pcComp As String, ByVal pcUser As String, ByVal pcPassword As String) As R_Exception
        Return Assert.Throws(Of R_Exception)(Function() R_SecurityPolicyClient.R_SecurityPolicyLogin(poParam, pcComp, pcUser, pcPassword))
    End Function

    <Fact>
    Public Sub LoginUnderTheInstalledPolicyChecksTheHashedPassword()
        Dim loParam = R_SecurityPolicyClient.R_GetSecurityPolicyParameter()
        Assert.Equal("default", loParam.cSecurityAndAccountPolicy)

        Assert.False(R_SecurityPolicyClient.R_SecurityPolicyLogin(loParam, "C001", "ADMIN", "wrong"))
        Assert.True(R_SecurityPolicyClient.R_SecurityPolicyLogin(loParam, "C001", "ADMIN", "admin123"))
    End Sub

    <Fact>
    Public Sub PolicyNoneSkipsLockoutAndPasswordAge()
        ' NEWUSER never set a password: under "none" no dialog opens and failures are not counted.
        Using m = Modal.Forms(Of ChangePass)()
            For lnTry As Integer = 1 To 4
                Assert.False(R_SecurityPolicyClient.R_SecurityPolicyLogin(Policy("none"), "C001", "NEWUSER", "bad"))
            Next
            Assert.True(R_SecurityPolicyClient.R_SecurityPolicyLogin(Policy("None"), "C001", "NEWUSER", "welcome1"))
            Assert.Empty(m.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub ThresholdLocksTheAccountForItsDurationUntilReset()
        Dim loParam = Policy("default")
        Try
            For lnTry As Integer = 1 To 3
                Assert.False(R_SecurityPolicyClient.R_SecurityPolicyLogin(loParam, "C001", "LOCKUSER", "bad"))
            Next
            ' Locked now: even the right password is refused with EFC038 and the duration in minutes.
            Dim loEx = LoginError(loParam, "C001", "LOCKUSER", "lock1pass")
            Assert.Equal("EFC038", loEx.ErrorList.Single().ErrNo)
            Assert.Equal("The account is locked. Try again in 15 minutes.", loEx.ErrorList.Single().ErrDescp.Trim)
            Assert.Throws(Of R_Exception)(Sub() R_SecurityPolicyClient.R_LoginValidation(loParam, "C001", "LOCKUSER", "lock1pass"))
        Finally
            R_SecurityPolicyClient.R_ResetAccountLockoutDuration("C001", "LOCKUSER", "default")
        End Try
        Assert.True(R_SecurityPolicyClient.R_SecurityPolicyLogin(loParam, "C001", "LOCKUSER", "lock1pass"))
    End Sub

    <Fact>
    Public Sub UnknownUserGivesEfc037()
        Dim loEx = LoginError(Policy("default"), "C001", "NOBODY", "x")
        Assert.Equal("The security policy of the user was not found.", loEx.ErrorList.Single().ErrDescp.Trim)
    End Sub

    <Fact>
    Public Sub NeverSetPasswordOpensChangePassInResetModeAndCancelGivesEfc039()
        Dim llReset As Boolean
        Using m = Modal.Forms(Of ChangePass)(Sub(f) llReset = f.txtNew.Visible AndAlso Not f.txtOld.Visible)
            Dim loEx = LoginError(Policy("default"), "C001", "NEWUSER", "welcome1")
            Assert.Equal("The password must be changed before logging in.", loEx.ErrorList.Single().ErrDescp.Trim)
            Assert.Single(m.Seen)
        End Using
        Assert.True(llReset)
    End Sub

    <Fact>
    Public Sub ExpiredPasswordIsChangedInTheDialogAndTheLoginGoesOn()
        ' C002's passwords expire after 90 days; OLDUSER's was set in 2020.
        Dim loSeen As New List(Of Form)
        Dim laErrors As New List(Of String)
        Using mb = Modal.MessageBoxes(DialogResult.OK), me1 = Modal.Errors(laErrors, Function(x) x.ErrNo & " " & x.ErrDescp)
            Using m As New Modal(Function(f)
                                     Dim loForm = TryCast(f, ChangePass)
                                     If loForm Is Nothing Then Return False
                                     loForm.txtNew.Text = "fresh2pass"
                                     loForm.txtRepeat.Text = "fresh2pass"
                                     ' Under Mono a service call made under the WinForms context sometimes waits for its timeout.
                                     Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
                                     loForm.btnOK.PerformClick()
                                     ' Refused: cancel, so that the login ends.
                                     If loForm.DialogResult <> DialogResult.OK Then loForm.Close()
                                     loSeen.Add(f)
                                     Return True
                                 End Function)
                Dim llLogin As Boolean
                Dim loFailure = Record.Exception(Sub() llLogin = R_SecurityPolicyClient.R_SecurityPolicyLogin(Policy("default"), "C002", "OLDUSER", "oldpass1"))
                Assert.Empty(laErrors)
                Assert.Null(loFailure)
                Assert.True(llLogin)
            End Using
            Assert.Equal({"The password has been changed."}, mb.Texts)
        End Using
        Assert.Single(loSeen)
        ' The new password is in force, and no longer expired: no dialog this time.
        Using m = Modal.Forms(Of ChangePass)()
            Assert.True(R_SecurityPolicyClient.R_SecurityPolicyLogin(Policy("default"), "C002", "OLDUSER", "fresh2pass"))
            Assert.False(R_SecurityPolicyClient.R_SecurityPolicyLogin(Policy("default"), "C002", "OLDUSER", "oldpass1"))
            Assert.Empty(m.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub LoginValidationFaultsOnABadLoginAlsoThroughTheGlobalVarInitiator()
        R_SecurityPolicyClient.R_LoginValidation("C001", "ADMIN", "admin123")
        Dim loEx = Assert.Throws(Of R_Exception)(Sub() R_SecurityPolicyClient.R_LoginValidation(Policy("default"), "C001", "ADMIN", "bad"))
        Assert.Equal("SEC05", loEx.ErrorList.Single().ErrNo)

        Dim loInit As R_IGlobalVarInitiator = New R_GlobalVar()
        loInit.Get_LoginValidation(Policy("default"), "C001", "USER1", "user1pass")
        loEx = Assert.Throws(Of R_Exception)(Sub() loInit.Get_LoginValidation(Policy("default"), "C009", "USER1", "user1pass"))
        Assert.Equal("Invalid company, user or password", loEx.ErrorList.Single().ErrDescp)
    End Sub

End Class
