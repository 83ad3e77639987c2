' Stand-in for the WCF services the library's clients call (not the real servers): security policy, users and passwords, seeded from users.xml.
Imports System.Globalization
Imports System.ServiceModel
Imports System.Xml.Linq
Imports R_Common

Namespace Global.TallaTec.StubServices

    ''' <summary>Users with hashed passwords, a policy per company, failed-logon counting, lockout and password history (in memory).</summary>
    <ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple, IncludeExceptionDetailInFaults:=True)>
    Public Class SecurityPolicyService
        Implements IR_SecurityPolicyService

        Private Const C_DateFormat As String = "yyyy-MM-dd HH:mm:ss"

        Private Class UserState
            Public CompanyId As String
            Public UserId As String
            Public HashPassword As String
            Public LastUpdatePassword As String
            Public FailedAttempt As Integer
            Public FailedAttemptDate As String
            Public AccountLockoutDate As String
            ' Newest first; the current password is the first.
            Public History As New List(Of String)
        End Class

        Private ReadOnly _Parameter As New R_SecurityPolicyParameterDTO
        Private ReadOnly _Policies As New Dictionary(Of String, XElement)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _Users As New Dictionary(Of String, UserState)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal pcUsersFile As String)
            Dim loRoot As XElement = XDocument.Load(pcUsersFile).Root
            _Parameter.cSecurityAndAccountPolicy = If(CStr(loRoot.Attribute("policy")), "none")
            _Parameter.lChooseCompanyAtLoginPage = If(CType(loRoot.Attribute("chooseCompanyAtLoginPage"), Boolean?), False)
            For Each loPolicy As XElement In loRoot.Elements("policy")
                _Policies(CStr(loPolicy.Attribute("company"))) = loPolicy
            Next
            For Each loUser As XElement In loRoot.Elements("user")
                Dim loState As New UserState With {.CompanyId = CStr(loUser.Attribute("company")), .UserId = CStr(loUser.Attribute("id")),
                                                   .LastUpdatePassword = CStr(loUser.Attribute("lastUpdatePassword"))}
                loState.HashPassword = R_Utility.HashPassword(CStr(loUser.Attribute("password")), loState.UserId)
                loState.History.Add(loState.HashPassword)
                _Users(UserKey(loState.CompanyId, loState.UserId)) = loState
            Next
        End Sub

        Public Function Svc_R_GetSecurityPolicyParameter() As R_SecurityPolicyParameterDTO Implements IR_SecurityPolicyService.Svc_R_GetSecurityPolicyParameter
            Return _Parameter
        End Function

        ' The company's policy with the user's state; Nothing for an unknown user or a company without policy.
        Public Function Svc_R_GetSecurityPolicy(ByVal poParameter As R_SecurityPolicyDTO) As R_SecurityPolicyDTO Implements IR_SecurityPolicyService.Svc_R_GetSecurityPolicy
            If poParameter Is Nothing Then Throw Fault("SEC01", "A parameter is required")
            Dim loPolicy As XElement = Nothing
            If Not _Policies.TryGetValue(If(poParameter.CCOMPANY_ID, "").Trim, loPolicy) Then Return Nothing
            SyncLock _Users
                Dim loUser As UserState = FindUser(poParameter.CCOMPANY_ID, poParameter.CUSER_ID)
                If loUser Is Nothing Then Return Nothing
                Dim loResult As New R_SecurityPolicyDTO With {
                    .CCOMPANY_ID = loUser.CompanyId, .CUSER_ID = loUser.UserId,
                    .cSecurityAndAccountPolicy = poParameter.cSecurityAndAccountPolicy,
                    .lChooseCompanyAtLoginPage = poParameter.lChooseCompanyAtLoginPage,
                    .cCurrentDate = ServerNow(),
                    .nFailedAttempt = loUser.FailedAttempt, .cFailedAttemptDate = loUser.FailedAttemptDate,
                    .cAccountLockoutDate = loUser.AccountLockoutDate,
                    .cLastUpdatePassword = loUser.LastUpdatePassword}
                With loResult
                    .IACCOUNT_LOCKOUT_THRESHOLD = Number(loPolicy, "accountLockoutThreshold")
                    .LACCOUNT_LOCKOUT_THRESHOLD = .IACCOUNT_LOCKOUT_THRESHOLD > 0
                    .IRESET_ACCOUNT_LOCKOUT_THRESHOLD = Number(loPolicy, "resetAccountLockoutThreshold")
                    .LRESET_ACCOUNT_LOCKOUT_THRESHOLD = .IRESET_ACCOUNT_LOCKOUT_THRESHOLD > 0
                    .IACCOUNT_LOCKOUT_DURATION = Number(loPolicy, "accountLockoutDuration")
                    .LACCOUNT_LOCKOUT_DURATION = .IACCOUNT_LOCKOUT_DURATION > 0
                    .IMINIMUM_PASSWORD_LENGTH = Number(loPolicy, "minimumPasswordLength")
                    .LMINIMUM_PASSWORD_LENGTH = .IMINIMUM_PASSWORD_LENGTH > 0
                    .IMINIMUM_PASSWORD_AGE = Number(loPolicy, "minimumPasswordAge")
                    .LMINIMUM_PASSWORD_AGE = .IMINIMUM_PASSWORD_AGE > 0
                    .IENFORCE_PASSWORD_HISTORY = Number(loPolicy, "enforcePasswordHistory")
                    .LENFORCE_PASSWORD_HISTORY = .IENFORCE_PASSWORD_HISTORY > 0
                    .LCOMPLEXITY = Flag(loPolicy, "complexity")
                    .LINCLUDE_LETTER = Flag(loPolicy, "includeLetter")
                    .LINCLUDE_UPPERCASE = Flag(loPolicy, "includeUppercase")
                    .LINCLUDE_LOWERCASE = Flag(loPolicy, "includeLowercase")
                    .LINCLUDE_NUMBER = Flag(loPolicy, "includeNumber")
                    .LINCLUDE_SPECIAL_CHARACTER = Flag(loPolicy, "includeSpecialCharacter")
                    .LCANNOT_CONTAIN_USER_ID = Flag(loPolicy, "cannotContainUserId")
                    Dim lnMaximumAge As Integer = Number(loPolicy, "maximumPasswordAge")
                    If lnMaximumAge > 0 AndAlso Not String.IsNullOrEmpty(loUser.LastUpdatePassword) Then
                        .cNextUpdatePassword = Date.ParseExact(loUser.LastUpdatePassword, "yyyyMMdd", CultureInfo.InvariantCulture).AddDays(lnMaximumAge).ToString("yyyyMMdd", CultureInfo.InvariantCulture)
                    End If
                End With
                Return loResult
            End SyncLock
        End Function

        ''' <summary>True when the hash matches. Under a policy a locked account is refused, a wrong password
        ''' counts as a failed attempt and the threshold'th failure locks the account.</summary>
        Public Function Svc_R_SecurityPolicyLogon(ByVal poParameter As R_SecurityPolicyDTO, ByVal pcHashPassword As String) As Boolean Implements IR_SecurityPolicyService.Svc_R_SecurityPolicyLogon
            If poParameter Is Nothing Then Throw Fault("SEC01", "A parameter is required")
            SyncLock _Users
                Dim loUser As UserState = FindUser(poParameter.CCOMPANY_ID, poParameter.CUSER_ID)
                If loUser Is Nothing Then Return False
                Dim llPolicy As Boolean = Not String.Equals(poParameter.cSecurityAndAccountPolicy, "none", StringComparison.OrdinalIgnoreCase)
                Dim lnThreshold As Integer = 0
                If llPolicy Then lnThreshold = Number(FindPolicy(loUser.CompanyId), "accountLockoutThreshold")

                If lnThreshold > 0 AndAlso loUser.FailedAttempt >= lnThreshold Then Return False
                If String.Equals(loUser.HashPassword, pcHashPassword, StringComparison.OrdinalIgnoreCase) Then
                    loUser.FailedAttempt = 0
                    loUser.FailedAttemptDate = Nothing
                    loUser.AccountLockoutDate = Nothing
                    Return True
                End If
                If llPolicy Then
                    loUser.FailedAttempt += 1
                    loUser.FailedAttemptDate = ServerNow()
                    If lnThreshold > 0 AndAlso loUser.FailedAttempt >= lnThreshold Then loUser.AccountLockoutDate = ServerNow()
                End If
                Return False
            End SyncLock
        End Function

        ' True when the hash is one of the user's last N passwords (N from the company's policy).
        Public Function Svc_R_CheckPasswordHistory(ByVal pcCompanyId As String, ByVal pcUserId As String, ByVal pcHashPassword As String, ByVal pcSecurityAndAccountPolicy As String) As Boolean Implements IR_SecurityPolicyService.Svc_R_CheckPasswordHistory
            If String.Equals(pcSecurityAndAccountPolicy, "none", StringComparison.OrdinalIgnoreCase) Then Return False
            SyncLock _Users
                Dim loUser As UserState = GetUser(pcCompanyId, pcUserId)
                Dim lnCount As Integer = Number(FindPolicy(loUser.CompanyId), "enforcePasswordHistory")
                Return loUser.History.Take(lnCount).Any(Function(x) String.Equals(x, pcHashPassword, StringComparison.OrdinalIgnoreCase))
            End SyncLock
        End Function

        Public Function Svc_R_GetCurrentDate() As String Implements IR_SecurityPolicyService.Svc_R_GetCurrentDate
            Return ServerNow()
        End Function

        Public Sub Svc_R_ResetAccountLockoutThreshold(ByVal pcCompanyId As String, ByVal pcUserId As String, ByVal pcSecurityAndAccountPolicy As String) Implements IR_SecurityPolicyService.Svc_R_ResetAccountLockoutThreshold
            SyncLock _Users
                Dim loUser As UserState = GetUser(pcCompanyId, pcUserId)
                loUser.FailedAttempt = 0
                loUser.FailedAttemptDate = Nothing
            End SyncLock
        End Sub

        Public Sub Svc_R_ResetAccountLockoutDuration(ByVal pcCompanyId As String, ByVal pcUserId As String, ByVal pcSecurityAndAccountPolicy As String) Implements IR_SecurityPolicyService.Svc_R_ResetAccountLockoutDuration
            SyncLock _Users
                Dim loUser As UserState = GetUser(pcCompanyId, pcUserId)
                loUser.FailedAttempt = 0
                loUser.FailedAttemptDate = Nothing
                loUser.AccountLockoutDate = Nothing
            End SyncLock
        End Sub

        ' With a current hash given, it must match the stored one. The new hash goes into the history.
        Public Sub Svc_R_UpdatePassword(ByVal poParameter As R_SecurityPolicyDTO, ByVal pcHashPassword As String, ByVal pcHashCurrentPassword As String) Implements IR_SecurityPolicyService.Svc_R_UpdatePassword
            If poParameter Is Nothing Then Throw Fault("SEC01", "A parameter is required")
            If String.IsNullOrEmpty(pcHashPassword) Then Throw Fault("SEC04", "The new password is required")
            SyncLock _Users
                Dim loUser As UserState = GetUser(poParameter.CCOMPANY_ID, poParameter.CUSER_ID)
                If Not String.IsNullOrEmpty(pcHashCurrentPassword) AndAlso Not String.Equals(loUser.HashPassword, pcHashCurrentPassword, StringComparison.OrdinalIgnoreCase) Then
                    Throw Fault("SEC03", "The current password is not correct")
                End If
                loUser.HashPassword = pcHashPassword
                loUser.History.Insert(0, pcHashPassword)
                loUser.LastUpdatePassword = Date.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture)
                loUser.FailedAttempt = 0
                loUser.FailedAttemptDate = Nothing
                loUser.AccountLockoutDate = Nothing
            End SyncLock
        End Sub

        ' Plain password; an unknown user, a wrong password or a locked account is a fault.
        Public Sub Svc_R_LoginValidation(ByVal poParam As R_SecurityPolicyParameterDTO, ByVal pcCompId As String, ByVal pcUserId As String, ByVal pcPassword As String) Implements IR_SecurityPolicyService.Svc_R_LoginValidation
            SyncLock _Users
                Dim loUser As UserState = FindUser(pcCompId, pcUserId)
                If loUser Is Nothing OrElse Not String.Equals(loUser.HashPassword, R_Utility.HashPassword(pcPassword, pcUserId), StringComparison.OrdinalIgnoreCase) Then
                    Throw Fault("SEC05", "Invalid company, user or password")
                End If
                Dim llPolicy As Boolean = poParam Is Nothing OrElse Not String.Equals(poParam.cSecurityAndAccountPolicy, "none", StringComparison.OrdinalIgnoreCase)
                Dim lnThreshold As Integer = If(llPolicy, Number(FindPolicy(loUser.CompanyId), "accountLockoutThreshold"), 0)
                If lnThreshold > 0 AndAlso loUser.FailedAttempt >= lnThreshold Then Throw Fault("SEC06", "The account of " & loUser.UserId & " is locked")
            End SyncLock
        End Sub

        Private Shared Function ServerNow() As String
            Return Date.Now.ToString(C_DateFormat, CultureInfo.InvariantCulture)
        End Function

        Private Shared Function UserKey(ByVal pcCompanyId As String, ByVal pcUserId As String) As String
            Return If(pcCompanyId, "").Trim & "|" & If(pcUserId, "").Trim
        End Function

        Private Function FindUser(ByVal pcCompanyId As String, ByVal pcUserId As String) As UserState
            Dim loUser As UserState = Nothing
            _Users.TryGetValue(UserKey(pcCompanyId, pcUserId), loUser)
            Return loUser
        End Function

        Private Function GetUser(ByVal pcCompanyId As String, ByVal pcUserId As String) As UserState
            Dim loUser As UserState = FindUser(pcCompanyId, pcUserId)
            If loUser Is Nothing Then Throw Fault("SEC02", "Unknown user " & pcUserId & " of company " & pcCompanyId)
            Return loUser
        End Function

        Private Function FindPolicy(ByVal pcCompanyId As String) As XElement
            Dim loPolicy As XElement = Nothing
            _Policies.TryGetValue(pcCompanyId, loPolicy)
            Return loPolicy
        End Function

        Private Shared Function Number(ByVal poPolicy As XElement, ByVal pcName As String) As Integer
            If poPolicy Is Nothing OrElse poPolicy.Attribute(pcName) Is Nothing Then Return 0
            Return CInt(poPolicy.Attribute(pcName))
        End Function

        Private Shared Function Flag(ByVal poPolicy As XElement, ByVal pcName As String) As Boolean
            If poPolicy Is Nothing OrElse poPolicy.Attribute(pcName) Is Nothing Then Return False
            Return CBool(poPolicy.Attribute(pcName))
        End Function

    End Class

End Namespace
