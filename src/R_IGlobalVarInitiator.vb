''' <summary>
''' Declares setters that initialise application-wide settings: cultures and number and date
''' formats, keys, user, company and program ids, rounding, licence, security policy and broadcast.
''' It also includes one login validation entry point. Each setting has its own method, and no call
''' order is imposed by the interface.
''' </summary>
Public Interface R_IGlobalVarInitiator

    ''' <summary>
    ''' UI, menu and report language each take their own eCulture, so they can differ.
    ''' </summary>
    Sub Set_CultureUI(ByVal peCulture As R_Common.eCulture)
    Sub Set_CultureFormat(ByVal poNumberFormat As Globalization.NumberFormatInfo, poDateTimeFormat As Globalization.DateTimeFormatInfo)
    Sub Set_EncryptKey(ByVal pcEncryptKey As String)
    Sub Set_MenuProgramAccessDTOList(ByVal poMenuProgramAccessDTOList As Object)
    Sub Set_CrystalKey(ByVal pcCrystalKey As String)
    Sub Set_TemporaryPath(ByVal pcPath As String)
    ''' <summary>
    ''' Although named Get, this is a Sub and returns nothing to the caller.
    ''' </summary>
    Sub Get_LoginValidation(ByVal poParam As R_Common.R_SecurityPolicyParameterDTO, ByVal pcCompId As String, ByVal pcUserId As String, ByVal pcPassword As String)
    Sub Set_SecurityParameter(ByVal poParam As R_Common.R_SecurityPolicyParameterDTO)
    ''' <summary>
    ''' Takes no argument, so the implementation obtains the id itself.
    ''' </summary>
    Sub Set_ComputerId()
    Sub Set_ReportLanguage(ByVal peCulture As R_Common.eCulture)
    Sub Set_Broadcast(ByVal plBroadcast As Boolean)
    ''' <summary>
    ''' The method is one of R_eRoundingMethod Up, Down or UpDown.
    ''' </summary>
    Sub Set_Rounding(ByVal piRoundingPlaces As Integer, ByVal pcRoundingMethod As R_eRoundingMethod)
    Sub Set_FlagSaveConfirm(ByVal plFlag As Boolean)
    Sub Set_UserId(ByVal pcUserId As String)
    Sub Set_UserName(ByVal pcUserName As String)
    Sub Set_CompId(ByVal pcCompId As String)
    Sub Set_PrgId(ByVal pcPrgId As String)
    Sub Set_License(ByVal pcLicenseMode As String, ByVal piLicenseNumber As Integer)
    Sub Set_CultureList(ByVal pcCultureList As String)
    Sub Set_ApplicationID(ByVal pcAppID As String)
    Sub Set_CultureMenu(ByVal peCulture As R_Common.eCulture)

End Interface
