Option Compare Text

Imports System.ServiceModel
Imports R_Common
Imports System.Globalization
Imports System.Windows.Forms

Public Class R_SecurityPolicyClient

    ''' <summary>
    ''' Relative service path passed to R_ServiceClientWrapper by every method here, so all calls in
    ''' this class go to the same security-policy service endpoint.
    ''' </summary>
    Const C_ServiceName As String = "Helper/R_SecurityPolicyService.svc"

    ''' <summary>
    ''' Runs the client side of a login. It fetches the user's policy, applies the lockout timing
    ''' rules and calls the logon service with a hashed password. It then forces a password change
    ''' dialog when the password is due or has never been set. Errors from every step are collected
    ''' in loEx and raised together at the end instead of returning a partial result.
    ''' </summary>
    Public Shared Function R_SecurityPolicyLogin(ByVal poSecurityPolicyParameter As R_SecurityPolicyParameterDTO,
                                                  ByVal pcCompanyId As String, ByVal pcUserId As String,
                                                  ByVal pcPassword As String) As Boolean
        Dim loEx As New R_Exception
        Dim loClient As R_SecurityPolicyServiceClient
        Dim loResult As Boolean
        Dim ldNextUpdatePassword As DateTime
        Dim lcStartDate As DateTime
        Dim lcFailAttempLogin As DateTime
        Dim lcStartDateLocked As DateTime

        ' The client is created outside the Try, so a failure here escapes directly instead of
        ' being collected in loEx.
        loClient = R_ServiceClientWrapper.R_GetServiceClient(Of R_Common.IR_SecurityPolicyService, R_SecurityPolicyServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)
        ' Nothing assigned to a Boolean is False, which is what is returned if the logon call is
        ' never reached.
        loResult = Nothing

        Try

            Dim loTempResult As R_SecurityPolicyDTO = Nothing

            ' Option Compare Text makes this comparison case-insensitive, so "NONE" or "None" also
            ' skip the policy checks.
            If poSecurityPolicyParameter.cSecurityAndAccountPolicy <> "none" Then
                Dim loParam As New R_SecurityPolicyDTO

                loParam.CCOMPANY_ID = pcCompanyId
                loParam.CUSER_ID = pcUserId
                loParam.lChooseCompanyAtLoginPage = poSecurityPolicyParameter.lChooseCompanyAtLoginPage
                loParam.cSecurityAndAccountPolicy = poSecurityPolicyParameter.cSecurityAndAccountPolicy
                loTempResult = R_GetSecurityPolicy(loParam)
                ' A missing policy record stops the login with error EFC037, which the outer
                ' handler turns into a collected error.
                If loTempResult Is Nothing Then
                    Throw New Exception(R_ExternalException.R_GetClassError("EFC037").ErrDescp)
                End If
                ' The caller's identity and options overwrite whatever the service returned, so
                ' the reset calls, the logon call and the password dialog all work with the values
                ' entered at login.
                loTempResult.CCOMPANY_ID = pcCompanyId

                loTempResult.CUSER_ID = pcUserId
                loTempResult.lChooseCompanyAtLoginPage = poSecurityPolicyParameter.lChooseCompanyAtLoginPage
                loTempResult.cSecurityAndAccountPolicy = poSecurityPolicyParameter.cSecurityAndAccountPolicy

                ' Falls back to the local clock when the service gives no current date, using the
                ' same format so the parse below succeeds.
                If loTempResult.cCurrentDate Is Nothing Then
                    loTempResult.cCurrentDate = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
                End If

                lcStartDate = DateTime.ParseExact(loTempResult.cCurrentDate, "yyyy-MM-dd HH:mm:ss", CultureInfo.CurrentCulture)
                With loTempResult
                    ' The lockout rules apply only once failed attempts reach the threshold. With
                    ' a threshold of 3, nFailedAttempt 3 enters this branch and 2 does not.
                    If .LACCOUNT_LOCKOUT_THRESHOLD Then
                        If .nFailedAttempt >= .IACCOUNT_LOCKOUT_THRESHOLD Then
                            If .LRESET_ACCOUNT_LOCKOUT_THRESHOLD Then
                                If .cFailedAttemptDate IsNot Nothing Then
                                    lcFailAttempLogin = DateTime.ParseExact(.cFailedAttemptDate, "yyyy-MM-dd HH:mm:ss", CultureInfo.CurrentCulture)

                                    ' Example: last failure at 10:00, now 10:30,
                                    ' IRESET_ACCOUNT_LOCKOUT_THRESHOLD 30 gives 30 >= 30, so the
                                    ' reset is requested on the service. The local DTO keeps its
                                    ' old values.
                                    If DateDiff(DateInterval.Minute, lcFailAttempLogin, lcStartDate) >= .IRESET_ACCOUNT_LOCKOUT_THRESHOLD Then
                                        R_ResetAccountLockoutThreshold(.CCOMPANY_ID, .CUSER_ID, .cSecurityAndAccountPolicy)
                                    End If
                                End If
                            End If


                            If .LACCOUNT_LOCKOUT_DURATION Then
                                If Not String.IsNullOrWhiteSpace(.cAccountLockoutDate) Then
                                    lcStartDateLocked = DateTime.ParseExact(.cAccountLockoutDate, "yyyy-MM-dd HH:mm:ss", CultureInfo.CurrentCulture)

                                    ' Still inside the lockout window: lockout at 10:00, now
                                    ' 10:10, duration 15 gives 10 < 15. EFC038 is recorded with 15
                                    ' in its message, and Exit Try skips the logon call entirely,
                                    ' leaving loResult False.
                                    If DateDiff(DateInterval.Minute, lcStartDateLocked, lcStartDate) < .IACCOUNT_LOCKOUT_DURATION Then
                                        loEx.Add("EFC038", String.Format(R_ExternalException.R_GetClassError("EFC038").ErrDescp, .IACCOUNT_LOCKOUT_DURATION.ToString))

                                        Exit Try
                                    Else
                                        ' The window has passed, so the lockout is cleared on the
                                        ' service before the logon attempt.
                                        R_ResetAccountLockoutDuration(.CCOMPANY_ID, .CUSER_ID, .cSecurityAndAccountPolicy)
                                    End If
                                End If
                            End If
                        End If
                    End If


                    ' Runs whether or not the threshold branch was taken, so a lockout date left
                    ' from earlier is cleared once its duration is over. The comparison is strict,
                    ' so at exactly 15 of 15 minutes this block does not reset.
                    If .LACCOUNT_LOCKOUT_DURATION Then
                        If Not String.IsNullOrWhiteSpace(.cAccountLockoutDate) Then
                            lcStartDateLocked = DateTime.ParseExact(.cAccountLockoutDate, "yyyy-MM-dd HH:mm:ss", CultureInfo.CurrentCulture)

                            If DateDiff(DateInterval.Minute, lcStartDateLocked, lcStartDate) > .IACCOUNT_LOCKOUT_DURATION Then
                                R_ResetAccountLockoutDuration(.CCOMPANY_ID, .CUSER_ID, .cSecurityAndAccountPolicy)
                            End If
                        End If
                    End If
                End With

            End If


            ' With no policy, only company, user and the policy marker are sent, and the lockout
            ' and password-age checks are skipped.
            If poSecurityPolicyParameter.cSecurityAndAccountPolicy = "none" Then
                loTempResult = New R_SecurityPolicyDTO

                loTempResult.CCOMPANY_ID = pcCompanyId

                loTempResult.CUSER_ID = pcUserId
                loTempResult.cSecurityAndAccountPolicy = "none"
            End If

            ' The password is hashed together with the user id before it leaves the client, and
            ' the returned flag becomes the method result. The password-age checks below run after
            ' this call whatever the flag's value.
            loResult = loClient.Svc_R_SecurityPolicyLogon(loTempResult, R_Utility.HashPassword(pcPassword, pcUserId))
            If poSecurityPolicyParameter.cSecurityAndAccountPolicy <> "none" Then
                With loTempResult
                    If .cNextUpdatePassword IsNot Nothing Then
                        Try
                            ' Converts an eight-digit yyyyMMdd value to the full timestamp format
                            ' at midnight of that day. If the value is already in the full format,
                            ' this parse fails, the empty Catch ignores it, and the value is left
                            ' as it was for the next parse.
                            .cNextUpdatePassword = DateTime.ParseExact(.cNextUpdatePassword, "yyyyMMdd", CultureInfo.CurrentCulture).ToString("yyyy-MM-dd HH:mm:ss")
                        Catch ex As Exception

                        End Try
                        ' A value in neither format throws here and ends the login through the
                        ' outer handler.
                        ldNextUpdatePassword = DateTime.ParseExact(.cNextUpdatePassword, "yyyy-MM-dd HH:mm:ss", CultureInfo.CurrentCulture)
                        ' The change is due when the next-update time is at or before the current
                        ' date. CDate reads cCurrentDate with the current culture.
                        If ldNextUpdatePassword <= CDate(.cCurrentDate) Then
                            Dim R_CHPWD As New ChangePass

                            ' The dialog receives the same DTO, so it works with the company, user
                            ' and policy set above.
                            R_CHPWD._InitFromMaster(loTempResult, R_eFormModel.Detail, Nothing, Nothing)
                            Try
                                ' Cancelling the forced change fails the login with EFC039. The
                                ' rethrow lands in the outer Catch, so the error is collected
                                ' rather than propagated directly.
                                If R_CHPWD.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                                    Throw New Exception(R_ExternalException.R_GetClassError("EFC039").ErrDescp)
                                End If
                            Catch ex As Exception
                                Throw ex
                            End Try
                        End If
                    End If

                    ' A password that was never updated also requires a change. This check is
                    ' independent of the due-date check above, so both dialogs can appear in one
                    ' login.
                    If .cLastUpdatePassword Is Nothing Then
                        Dim R_CHPWD As New ChangePass

                        R_CHPWD._InitFromMaster(loTempResult, R_eFormModel.Detail, Nothing, Nothing)
                        Try
                            If R_CHPWD.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                                Throw New Exception(R_ExternalException.R_GetClassError("EFC039").ErrDescp)
                            End If
                        Catch ex As Exception
                            Throw ex
                        End Try
                    End If
                End With
            End If

        Catch ex As FaultException(Of R_ServiceExceptions)
            ' Fault details carry the service's own error list, which is merged in as is. This
            ' handler must stay before the plain FaultException one, because the generic fault
            ' type derives from it.
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As FaultException
            loEx.Add(ex)
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        loEx.ThrowExceptionIfErrors()

        Return loResult
    End Function

    ''' <summary>
    ''' Fetches the global policy parameters whose cSecurityAndAccountPolicy decides whether login
    ''' runs the lockout and password-age rules. Unlike most methods here, it also shows a message
    ''' box for non-service faults before collecting them, so a failure can interrupt the user
    ''' interactively.
    ''' </summary>
    Public Shared Function R_GetSecurityPolicyParameter() As R_Common.R_SecurityPolicyParameterDTO
        Dim loEx As New R_Exception
        Dim loClient As R_SecurityPolicyServiceClient
        Dim loResult As R_SecurityPolicyParameterDTO

        loClient = R_ServiceClientWrapper.R_GetServiceClient(Of R_Common.IR_SecurityPolicyService, R_SecurityPolicyServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)
        loResult = Nothing

        Try
            loResult = loClient.Svc_R_GetSecurityPolicyParameter()
        Catch ex As FaultException(Of R_ServiceExceptions)
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As FaultException
            loEx.Add(ex)
            MsgBox(ex.Message)
        Catch ex As Exception
            loEx.Add(ex)
            MsgBox(ex.Message)
        End Try

        loEx.ThrowExceptionIfErrors()

        Return loResult
    End Function

    ''' <summary>
    ''' Returns the per-user policy the service finds for the given company and user.
    ''' R_SecurityPolicyLogin treats Nothing as a missing policy.
    ''' </summary>
    Public Shared Function R_GetSecurityPolicy(ByVal poParameter As R_SecurityPolicyDTO) As R_Common.R_SecurityPolicyDTO
        Dim loEx As New R_Exception
        Dim loClient As R_SecurityPolicyServiceClient
        Dim loResult As R_SecurityPolicyDTO

        loClient = R_ServiceClientWrapper.R_GetServiceClient(Of R_Common.IR_SecurityPolicyService, R_SecurityPolicyServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)
        loResult = Nothing

        Try
            loResult = loClient.Svc_R_GetSecurityPolicy(poParameter)
        Catch ex As FaultException(Of R_ServiceExceptions)
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As FaultException
            loEx.Add(ex)
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        loEx.ThrowExceptionIfErrors()

        Return loResult
    End Function

    ''' <summary>
    ''' Takes a password that is already hashed, since nothing is hashed here. The service's Boolean
    ''' answer is returned unchanged.
    ''' </summary>
    Public Shared Function R_CheckPasswordHistory(ByVal pcCompanyId As String, ByVal pcUserId As String,
                                                  ByVal pcHashPassword As String, ByVal pcSecurityAndAccountPolicy As String) As Boolean
        Dim loEx As New R_Exception
        Dim loClient As R_SecurityPolicyServiceClient
        Dim loResult As Boolean

        loClient = R_ServiceClientWrapper.R_GetServiceClient(Of R_Common.IR_SecurityPolicyService, R_SecurityPolicyServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        Try
            loResult = loClient.Svc_R_CheckPasswordHistory(pcCompanyId, pcUserId, pcHashPassword, pcSecurityAndAccountPolicy)
        Catch ex As FaultException(Of R_ServiceExceptions)
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As FaultException
            loEx.Add(ex)
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        loEx.ThrowExceptionIfErrors()

        Return loResult
    End Function

    ''' <summary>
    ''' Returns the service's current date string. Login parses such values with the yyyy-MM-dd
    ''' HH:mm:ss pattern.
    ''' </summary>
    Public Shared Function R_GetCurrentDate() As String
        Dim loEx As New R_Exception
        Dim loClient As R_SecurityPolicyServiceClient
        Dim loResult As String

        loClient = R_ServiceClientWrapper.R_GetServiceClient(Of R_Common.IR_SecurityPolicyService, R_SecurityPolicyServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        Try
            loResult = loClient.Svc_R_GetCurrentDate
        Catch ex As FaultException(Of R_ServiceExceptions)
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As FaultException
            loEx.Add(ex)
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        loEx.ThrowExceptionIfErrors()

        Return loResult
    End Function

    ''' <summary>
    ''' Asks the service to reset the lockout threshold state. R_SecurityPolicyLogin calls it once
    ''' the reset interval after the last failed attempt has passed.
    ''' </summary>
    Public Shared Sub R_ResetAccountLockoutThreshold(ByVal pcCompanyId As String, ByVal pcUserId As String, ByVal pcSecurityAndAccountPolicy As String)
        Dim loEx As New R_Exception
        Dim loClient As R_SecurityPolicyServiceClient

        loClient = R_ServiceClientWrapper.R_GetServiceClient(Of R_Common.IR_SecurityPolicyService, R_SecurityPolicyServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        Try
            loClient.Svc_R_ResetAccountLockoutThreshold(pcCompanyId, pcUserId, pcSecurityAndAccountPolicy)
        Catch ex As FaultException(Of R_ServiceExceptions)
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As FaultException
            loEx.Add(ex)
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        loEx.ThrowExceptionIfErrors()
    End Sub

    ''' <summary>
    ''' Asks the service to end an account lockout. It is called from login once the lockout
    ''' duration has elapsed.
    ''' </summary>
    Public Shared Sub R_ResetAccountLockoutDuration(ByVal pcCompanyId As String, ByVal pcUserId As String, ByVal pcSecurityAndAccountPolicy As String)
        Dim loEx As New R_Exception
        Dim loClient As R_SecurityPolicyServiceClient

        loClient = R_ServiceClientWrapper.R_GetServiceClient(Of R_Common.IR_SecurityPolicyService, R_SecurityPolicyServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        Try
            loClient.Svc_R_ResetAccountLockoutDuration(pcCompanyId, pcUserId, pcSecurityAndAccountPolicy)
        Catch ex As FaultException(Of R_ServiceExceptions)
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As FaultException
            loEx.Add(ex)
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        loEx.ThrowExceptionIfErrors()
    End Sub

    ''' <summary>
    ''' Both passwords arrive already hashed, and the DTO identifies the company, user and policy
    ''' for the update.
    ''' </summary>
    Public Shared Sub R_UpdatePassword(ByVal poParameter As R_Common.R_SecurityPolicyDTO, ByVal pcHashPassword As String, ByVal pcHashCurrentPassword As String)
        Dim loEx As New R_Exception
        Dim loClient As R_SecurityPolicyServiceClient

        loClient = R_ServiceClientWrapper.R_GetServiceClient(Of R_Common.IR_SecurityPolicyService, R_SecurityPolicyServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        Try
            loClient.Svc_R_UpdatePassword(poParameter, pcHashPassword, pcHashCurrentPassword)
        Catch ex As FaultException(Of R_ServiceExceptions)
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As FaultException
            loEx.Add(ex)
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        loEx.ThrowExceptionIfErrors()
    End Sub

    ''' <summary>
    ''' Validates a login on the service with the parameters supplied. The password is passed as
    ''' given, without hashing here.
    ''' </summary>
    Public Shared Sub R_LoginValidation(ByVal poParam As R_SecurityPolicyParameterDTO, ByVal pcCompId As String, ByVal pcUserId As String, ByVal pcPassword As String)
        Dim loEx As New R_Exception
        Dim loClient As R_SecurityPolicyServiceClient

        loClient = R_ServiceClientWrapper.R_GetServiceClient(Of R_Common.IR_SecurityPolicyService, R_SecurityPolicyServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)
        Try
            loClient.Svc_R_LoginValidation(poParam, pcCompId, pcUserId, pcPassword)
        Catch ex As FaultException(Of R_ServiceExceptions)
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As FaultException
            loEx.Add(ex)
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        loEx.ThrowExceptionIfErrors()
    End Sub

    ''' <summary>
    ''' Same validation, but it fetches the policy parameters first. A failure there, including any
    ''' message box it shows, is caught by the handlers below and raised again through this method's
    ''' own loEx.
    ''' </summary>
    Public Shared Sub R_LoginValidation(ByVal pcCompId As String, ByVal pcUserId As String, ByVal pcPassword As String)
        Dim loEx As New R_Exception
        Dim loClient As R_SecurityPolicyServiceClient

        loClient = R_ServiceClientWrapper.R_GetServiceClient(Of R_Common.IR_SecurityPolicyService, R_SecurityPolicyServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)
        Try
            loClient.Svc_R_LoginValidation(R_GetSecurityPolicyParameter(), pcCompId, pcUserId, pcPassword)
        Catch ex As FaultException(Of R_ServiceExceptions)
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As FaultException
            loEx.Add(ex)
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        loEx.ThrowExceptionIfErrors()
    End Sub

End Class
