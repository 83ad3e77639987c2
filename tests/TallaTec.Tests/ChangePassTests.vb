Imports R_Common
Imports TallaTec

''' <summary>S3: the ChangePass dialog checks the entries and the company's policy, then updates through the security-policy service.
''' C001's policy: length 6, age 1 day, history 3, a letter and a number, not the user id.</summary>
Public Class ChangePassTests

    ''' <summary>What a host hands the dialog in its normal mode (read late-bound: UserId and CompId).</summary>
    Public Class LoginInfo
        Public Property UserId As String
        Public Property CompId As String
    End Class

    Public Sub New()
        TestSession.StartServices()
    End Sub

    ''' <summary>Fills the three boxes, clicks OK and returns the errors shown (ErrNo, text) and the message boxes' texts.</summary>
    Private Shared Function Submit(ByVal poForm As ChangePass, ByVal pcOld As String, ByVal pcNew As String, ByVal pcRepeat As String,
                                   Optional ByVal paMessages As List(Of String) = Nothing) As List(Of R_Error)
        Dim laErrors As New List(Of R_Error)
        poForm.txtOld.Text = pcOld
        poForm.txtNew.Text = pcNew
        poForm.txtRepeat.Text = pcRepeat
        Using mb = Modal.MessageBoxes(DialogResult.OK)
            Using m = Modal.Errors(laErrors, Function(x) x)
                NoUIContext()
                poForm.btnOK.PerformClick()
            End Using
            If paMessages IsNot Nothing Then paMessages.AddRange(mb.Texts)
        End Using
        Return laErrors
    End Function

    ''' <summary>Under Mono a synchronous service call made while the thread's context is the WinForms one (after a
    ''' form was shown) sometimes never completes until its timeout; the calls of these tests run without it.</summary>
    Private Shared Sub NoUIContext()
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
    End Sub

    Private Shared Function Open(ByVal pcUser As String) As ChangePass
        Dim loForm As New ChangePass()
        NoUIContext()
        loForm._InitFromMaster(New LoginInfo With {.UserId = pcUser, .CompId = "C001"}, R_eFormModel.Detail, Nothing)
        loForm.Show()
        Return loForm
    End Function

    <Fact>
    Public Sub ChangeWithTheOldPasswordUpdatesItAndTheNextChangeWaitsADay()
        Dim laMessages As New List(Of String)
        Using loForm = Open("CHGUSER")
            Assert.True(loForm.txtOld.Visible)
            Assert.Empty(Submit(loForm, "chg1pass", "renewed7", "renewed7", laMessages))
            Assert.Equal({"The password has been changed."}, laMessages)
            Assert.Equal(DialogResult.OK, loForm.DialogResult)
        End Using
        R_SecurityPolicyClient.R_LoginValidation("C001", "CHGUSER", "renewed7")
        Assert.Throws(Of R_Exception)(Sub() R_SecurityPolicyClient.R_LoginValidation("C001", "CHGUSER", "chg1pass"))

        ' Changed today: the minimum age of one day refuses another change.
        Using loForm = Open("CHGUSER")
            Dim laErrors = Submit(loForm, "renewed7", "another8", "another8")
            Assert.Equal({"EFC029"}, laErrors.Select(Function(x) x.ErrNo))
            Assert.Equal("The password can be changed only 1 days after the last change.", laErrors(0).ErrDescp.Trim)
            Assert.NotEqual(DialogResult.OK, loForm.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub UserIdPaddedByTheHostIsTrimmedForTheNewPassword()
        Using loForm = Open("PADUSER   ")
            Assert.Empty(Submit(loForm, "pad1pass", "renewed9", "renewed9"))
        End Using
        R_SecurityPolicyClient.R_LoginValidation("C001", "PADUSER", "renewed9")
    End Sub

    <Fact>
    Public Sub RequiredEntriesComeFirst()
        Using loForm = Open("ADMIN")
            Assert.Equal({"efc024", "efc025", "efc026"}, Submit(loForm, "", "", "").Select(Function(x) x.ErrNo))
            Dim laErrors = Submit(loForm, "admin123", "abc123", "abc124")
            Assert.Equal({"efc027"}, laErrors.Select(Function(x) x.ErrNo))
            Assert.Equal("The new password and its repetition do not match.", laErrors(0).ErrDescp.Trim)
            ' A policy rule is not checked while an entry is missing.
            Assert.Equal({"efc024"}, Submit(loForm, "", "ab", "ab").Select(Function(x) x.ErrNo))
        End Using
    End Sub

    <Fact>
    Public Sub PolicyRulesLengthHistoryAndComplexity()
        Using loForm = Open("ADMIN")
            Dim laErrors = Submit(loForm, "admin123", "ab1", "ab1")
            Assert.Equal({"EFC028"}, laErrors.Select(Function(x) x.ErrNo))
            Assert.Equal("The password must have at least 6 characters.", laErrors(0).ErrDescp.Trim)
            ' The current password is in the history of the last 3.
            laErrors = Submit(loForm, "admin123", "admin123", "admin123")
            Assert.Equal({"EFC030"}, laErrors.Select(Function(x) x.ErrNo))
            Assert.Equal("The password must differ from the last 3 passwords.", laErrors(0).ErrDescp.Trim)
            Assert.Equal({"efc031"}, Submit(loForm, "admin123", "123456", "123456").Select(Function(x) x.ErrNo))
            Assert.Equal({"efc034"}, Submit(loForm, "admin123", "abcdefg", "abcdefg").Select(Function(x) x.ErrNo))
            Assert.Equal({"efc036"}, Submit(loForm, "admin123", "xADMIN9", "xADMIN9").Select(Function(x) x.ErrNo))
            ' A wrong old password is refused by the service; the dialog stays open.
            laErrors = Submit(loForm, "notmine", "good2pass", "good2pass")
            Assert.Equal({"SEC03"}, laErrors.Select(Function(x) x.ErrNo))
            Assert.NotEqual(DialogResult.OK, loForm.DialogResult)
        End Using
        R_SecurityPolicyClient.R_LoginValidation("C001", "ADMIN", "admin123")
    End Sub

End Class
