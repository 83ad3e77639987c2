' Runs a change-password dialog. On opening it records the user, company and policy setting,
' either from a passed security policy object (which also hides the old-password field) or from a
' late-bound caller object plus a policy parameter fetched from the client. On OK it gathers every
' input and policy error into one exception. It fetches the user's policy details only when the
' policy setting is not "none", and saves hashed passwords only if nothing failed. Whether the
' old-password field is visible decides both whether it is required and whether its hash goes with
' the update.
Option Compare Text
Imports R_Common
Imports LanreNixResources

Public Class ChangePass

#Region "Private Variables"
    Private _cUserId As String
    Private _cCompanyId As String
    ''' <summary>
    ''' Compared with "none" in the OK handler; under Option Compare Text that comparison ignores
    ''' case, so "NONE" also skips the policy checks.
    ''' </summary>
    Private _cSecurityAndAccountPolicy As Object
    ''' <summary>
    ''' Set by each OK click that looks up the policy. If it is still Nothing at save time, a
    ''' minimal object with only the ids and the policy setting is built instead.
    ''' </summary>
    Private _oSecurityPolicyDTO As R_Common.R_SecurityPolicyDTO = Nothing
#End Region

    ''' <summary>
    ''' A Nothing parameter leaves all three fields unset; any other parameter picks one of two
    ''' sources for the user, company and policy setting.
    ''' </summary>
    Private Sub ChangePass_R_Init_From_Master(poParameter As Object) Handles Me.R_Init_From_Master
        If poParameter IsNot Nothing Then
            ' When a policy object is passed, the old-password label and field are hidden, and
            ' btnOK_Click then neither requires nor sends the old password.
            If TypeOf (poParameter) Is R_Common.R_SecurityPolicyDTO Then
                Me.R_RadLabel1.Visible = False
                Me.txtOld.Visible = False

                With DirectCast(poParameter, R_Common.R_SecurityPolicyDTO)
                    _cUserId = .CUSER_ID
                    _cCompanyId = .CCOMPANY_ID
                    _cSecurityAndAccountPolicy = .cSecurityAndAccountPolicy
                End With
            Else
                ' Late-bound access: the object must expose UserId and CompId at run time, and
                ' here the policy setting comes from the client instead of from the caller.
                _cUserId = poParameter.UserId
                _cCompanyId = poParameter.CompId
                Dim loSecurityPolicyParameterDTO As R_Common.R_SecurityPolicyParameterDTO = R_SecurityPolicyClient.R_GetSecurityPolicyParameter()
                _cSecurityAndAccountPolicy = loSecurityPolicyParameterDTO.cSecurityAndAccountPolicy
            End If
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim llValid As Boolean = False
        ' All checks add to this one exception so the user sees every problem at once instead of
        ' one per click.
        Dim loException As New R_Exception

        Try
            If Me.txtOld.Visible Then
                If String.IsNullOrEmpty(txtOld.Text) Then
                    loException.Add(R_ExternalException.R_GetClassError("EFC024", "", "", ""))
                End If
            End If

            If String.IsNullOrEmpty(txtNew.Text) Then
                loException.Add(R_ExternalException.R_GetClassError("EFC025", "", "", ""))
            End If

            If String.IsNullOrEmpty(txtRepeat.Text) Then
                loException.Add(R_ExternalException.R_GetClassError("EFC026", "", "", ""))
            End If

            ' String.Equals is an ordinal, case-sensitive comparison and is not affected by Option
            ' Compare Text. It also compares the untrimmed text, although only the trimmed text is
            ' hashed later.
            If Not txtNew.Text.Equals(txtRepeat.Text) Then
                loException.Add(R_ExternalException.R_GetClassError("EFC027", "", "", ""))
            End If

            If Not loException.Haserror Then
                If _cSecurityAndAccountPolicy <> "none" Then
                    'Get Security Detail Info
                    Dim loSecurityPolicyDTO As New R_Common.R_SecurityPolicyDTO
                    ' The trimmed ids and the setting are sent to fetch the policy, then set again
                    ' on the returned object because that object is later passed to
                    ' R_UpdatePassword.
                    loSecurityPolicyDTO.CCOMPANY_ID = _cCompanyId.Trim
                    loSecurityPolicyDTO.CUSER_ID = _cUserId.Trim
                    loSecurityPolicyDTO.cSecurityAndAccountPolicy = _cSecurityAndAccountPolicy
                    _oSecurityPolicyDTO = R_SecurityPolicyClient.R_GetSecurityPolicy(loSecurityPolicyDTO)
                    If _oSecurityPolicyDTO IsNot Nothing Then
                        _oSecurityPolicyDTO.CCOMPANY_ID = _cCompanyId.Trim
                        _oSecurityPolicyDTO.CUSER_ID = _cUserId.Trim
                        _oSecurityPolicyDTO.cSecurityAndAccountPolicy = _cSecurityAndAccountPolicy
                    End If

                    'Validate new password with security policy
                    If _oSecurityPolicyDTO IsNot Nothing Then
                        With _oSecurityPolicyDTO
                            If .LMINIMUM_PASSWORD_LENGTH Then
                                ' The length is counted after trimming, so with a minimum of 8 the
                                ' entry " abc1234 " (7 characters once trimmed) fails because 8 >
                                ' 7.
                                If .IMINIMUM_PASSWORD_LENGTH > txtNew.Text.Trim.Length Then
                                    loException.Add("EFC028", String.Format(R_ExternalException.R_GetClassError("EFC028", "", "", "").ErrDescp, .IMINIMUM_PASSWORD_LENGTH.ToString))
                                End If
                            End If
                            If .LMINIMUM_PASSWORD_AGE Then
                                If Not String.IsNullOrWhiteSpace(.cLastUpdatePassword) Then
                                    ' The last-change value must be in yyyyMMdd form. If the
                                    ' minimum age is 3 and the password was changed 1 day before
                                    ' the current date, 3 > 1 and the error is added; a blank
                                    ' last-change value skips this check.
                                    If .IMINIMUM_PASSWORD_AGE > DateDiff(DateInterval.Day, DateTime.ParseExact(.cLastUpdatePassword, "yyyyMMdd", System.Globalization.CultureInfo.CurrentUICulture), CDate(.cCurrentDate)) Then
                                        loException.Add("EFC029", String.Format(R_ExternalException.R_GetClassError("EFC029", "", "", "").ErrDescp, .IMINIMUM_PASSWORD_AGE.ToString))
                                    End If
                                End If
                            End If
                            If .LENFORCE_PASSWORD_HISTORY Then
                                ' The candidate is hashed the same way as on save (trimmed text,
                                ' lowercased user id), so the history lookup compares like with
                                ' like; a True result means the password was used before.
                                If R_SecurityPolicyClient.R_CheckPasswordHistory(.CCOMPANY_ID, .CUSER_ID, R_Utility.HashPassword(txtNew.Text.Trim, .CUSER_ID.ToLower), .cSecurityAndAccountPolicy) Then
                                    loException.Add("EFC030", String.Format(R_ExternalException.R_GetClassError("EFC030", "", "", "").ErrDescp, .IENFORCE_PASSWORD_HISTORY.ToString))
                                End If
                            End If

                            If .LCOMPLEXITY Then
                                Dim llCheckValid As Boolean = True
                                Dim llLetters As Boolean = False
                                Dim llUpperCase As Boolean = False
                                Dim llLowerCase As Boolean = False
                                Dim llNumbers As Boolean = False
                                Dim llSpecialCharacter As Boolean = False
                                Dim llContainingUserID As Boolean = False

                                'check condition to password
                                For Each lcLetter As String In txtNew.Text.Trim
                                    If Char.IsLetter(lcLetter) Then llLetters = True
                                    If Char.IsUpper(lcLetter) Then llUpperCase = True
                                    If Char.IsLower(lcLetter) Then llLowerCase = True
                                    If Char.IsNumber(lcLetter) Then llNumbers = True
                                    If Not Char.IsLetterOrDigit(lcLetter) Then llSpecialCharacter = True
                                Next

                                ' String.Contains matches the exact case only, so the user id
                                ' typed in another case is not detected.
                                llContainingUserID = txtNew.Text.Trim.Contains(.CUSER_ID)

                                ' Each enabled rule adds its own error independently, so a
                                ' password missing both a number and an uppercase letter reports
                                ' both.
                                If .LINCLUDE_LETTER AndAlso Not llLetters Then
                                    llCheckValid = llCheckValid And False
                                    loException.Add(R_ExternalException.R_GetClassError("EFC031", "", "", ""))
                                End If

                                If .LINCLUDE_UPPERCASE AndAlso Not llUpperCase Then
                                    llCheckValid = llCheckValid And False
                                    loException.Add(R_ExternalException.R_GetClassError("EFC032", "", "", ""))
                                End If

                                If .LINCLUDE_LOWERCASE AndAlso Not llLowerCase Then
                                    llCheckValid = llCheckValid And False
                                    loException.Add(R_ExternalException.R_GetClassError("EFC033", "", "", ""))
                                End If

                                If .LINCLUDE_NUMBER AndAlso Not llNumbers Then
                                    llCheckValid = llCheckValid And False
                                    loException.Add(R_ExternalException.R_GetClassError("EFC034", "", "", ""))
                                End If

                                If .LINCLUDE_SPECIAL_CHARACTER AndAlso Not llSpecialCharacter Then
                                    llCheckValid = llCheckValid And False
                                    loException.Add(R_ExternalException.R_GetClassError("EFC035", "", "", ""))
                                End If

                                If .LCANNOT_CONTAIN_USER_ID AndAlso llContainingUserID Then
                                    llCheckValid = llCheckValid And False
                                    loException.Add(R_ExternalException.R_GetClassError("EFC036", "", "", ""))
                                End If
                            End If
                        End With
                    End If

                End If
            End If

            ' Nothing is saved if any validation, policy check or lookup added an error.
            If Not loException.Haserror Then
                ' Reached when the policy is "none" or the lookup returned Nothing; these ids are
                ' not trimmed, unlike the ones used for the lookup.
                If _oSecurityPolicyDTO Is Nothing Then
                    _oSecurityPolicyDTO = New R_Common.R_SecurityPolicyDTO
                    _oSecurityPolicyDTO.cSecurityAndAccountPolicy = _cSecurityAndAccountPolicy
                    _oSecurityPolicyDTO.CCOMPANY_ID = _cCompanyId
                    _oSecurityPolicyDTO.CUSER_ID = _cUserId
                End If
                ' The visible old-password field means its hash is sent for verification; in the
                ' reset path an empty string is passed instead.
                If Me.txtOld.Visible Then
                    R_SecurityPolicyClient.R_UpdatePassword(_oSecurityPolicyDTO, R_Utility.HashPassword(txtNew.Text.Trim, _cUserId.Trim.ToLower), R_Utility.HashPassword(txtOld.Text.Trim, _cUserId.Trim.ToLower))
                Else
                    R_SecurityPolicyClient.R_UpdatePassword(_oSecurityPolicyDTO, R_Utility.HashPassword(txtNew.Text.Trim, _cUserId.Trim.ToLower), "")
                End If

                R_RadMessageBox.Show(R_Utility.R_GetMessage(GetType(Resources_Dummy_Class), "ChangePassSuccess", Nothing, "TallaTec_msgrsc"))
                ' Setting DialogResult closes a modally shown form and reports success to the
                ' caller.
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            ' Exceptions from client calls or parsing join the validation errors and are shown
            ' through the same display below.
            loException.Add(ex)
        End Try

        If loException.Haserror Then
            R_DisplayException(loException)
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Closes without setting DialogResult, so the caller sees no OK result.
        Me.Close()
    End Sub

End Class
