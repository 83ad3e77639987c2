' Keeps process-wide session settings in shared fields behind read-only shared properties, writing
' them only through the instance Set_/Get_ methods that implement R_IGlobalVarInitiator. Because
' the fields are shared, any instance used as initiator changes the values every reader sees.
' Several setters also copy the value into R_Context under a fixed key (COMPANY_ID, USER_ID,
' PROGRAM_ID, CULTURE, CRYSTALKEY, COMPUTER_ID and others), so code reading the context sees the
' same value. The culture setters change the calling thread's cultures, so they affect only that
' thread. Setters that can fail collect the error in an R_Exception and raise it after their try
' block.
Option Compare Text

Imports R_Common


Public Class R_GlobalVar
    Implements R_IGlobalVarInitiator

    ''' <summary>
    ''' Set True by R_DeployUtility.R_InitFromLauncher; R_DynamicLoadObject reads it to decide
    ''' whether a missing DLL is downloaded before loading.
    ''' </summary>
    Friend Shared __IsRunFromLauncher As Boolean = False 'agar untuk dll indurect tidak perlu lakukan authentikasi
    Friend Shared __InitPivot As Boolean = False 'tabcontainerform, finishbutton

#Region "R_EncryptKey - Data Decryption"
    ''' <summary>
    ''' Nothing until Set_EncryptKey is called; stored exactly as given.
    ''' </summary>
    Private Shared _EncryptKey As String
    Public Shared ReadOnly Property EncryptKey() As String
        Get
            Return _EncryptKey
        End Get
    End Property

    Public Sub Set_EncryptKey(ByVal pcEncryptKey As String) Implements R_IGlobalVarInitiator.Set_EncryptKey
        _EncryptKey = pcEncryptKey
    End Sub
#End Region

#Region "R_MenuProgramAccessDTOList - Challange - Password"
    ''' <summary>
    ''' Typed as Object, so it is stored and returned without any inspection or conversion.
    ''' </summary>
    Private Shared _loProgramAccessDTOList As Object
    Public Shared ReadOnly Property ProgramAccessDTOList() As Object 'R_CommonDTO.R_MenuProgramAccessDTOList
        Get
            Return _loProgramAccessDTOList
        End Get
    End Property
    Protected Sub Set_MenuProgramAccessDTOList(ByVal poMenuProgramAccessDTOList As Object) Implements R_IGlobalVarInitiator.Set_MenuProgramAccessDTOList
        _loProgramAccessDTOList = poMenuProgramAccessDTOList
    End Sub
#End Region

#Region "R_CrystalKey - Data Access"
    Private Shared _lcCrystalKey As String
    Public Shared ReadOnly Property CrystalKey() As String
        Get
            Return _lcCrystalKey
        End Get
    End Property
    ''' <summary>
    ''' A Nothing key makes ToString throw, which is caught and replaced by error EFC004; the
    ''' original exception is not kept.
    ''' </summary>
    Protected Sub Set_CrystalKey(ByVal pcCrystalKey As String) Implements R_IGlobalVarInitiator.Set_CrystalKey
        Dim loErrorList As New R_Exception

        Try
            ' The same trimmed value goes to the field and to the CRYSTALKEY context entry.
            _lcCrystalKey = pcCrystalKey.ToString().Trim()
            R_Context._SetInternalContext("CRYSTALKEY", pcCrystalKey.ToString().Trim())
        Catch
            loErrorList.Add(R_ExternalException.R_GetClassError("EFC004", "", "", ""))
        End Try

        'Throw the error here if any error exists
        loErrorList.ThrowExceptionIfErrors()

    End Sub
#End Region

#Region "R_CultureFormat, R_CultureList, R_CultureUI - Culture/Localisation"
    Public Shared ReadOnly Property CultureUI() As Globalization.CultureInfo
        Get
            Return System.Threading.Thread.CurrentThread.CurrentUICulture
        End Get
    End Property

    Public Shared ReadOnly Property CultureFormat() As Globalization.CultureInfo
        Get
            Return System.Threading.Thread.CurrentThread.CurrentCulture
        End Get
    End Property
    Protected Sub Set_CultureFormat(ByVal poNumberFormat As Globalization.NumberFormatInfo, ByVal poDateTimeFormat As Globalization.DateTimeFormatInfo) Implements R_IGlobalVarInitiator.Set_CultureFormat
        ' Takes the UI culture object, overwrites its number and date formats and installs it as
        ' CurrentCulture, so the UI culture must be set by Set_CultureUI first for the formats to
        ' sit on the right language.
        Dim laCI As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        laCI.NumberFormat = poNumberFormat
        laCI.DateTimeFormat = poDateTimeFormat

        System.Threading.Thread.CurrentThread.CurrentCulture = laCI

        ' Separators and patterns are copied into the context as plain strings, so readers of
        ' R_Context need no CultureInfo.
        R_Common.R_Context._SetInternalContext("CULTURE_FORMAT_DecimalSeparator", poNumberFormat.NumberDecimalSeparator)
        R_Common.R_Context._SetInternalContext("CULTURE_FORMAT_GroupSeparator", poNumberFormat.NumberGroupSeparator)
        R_Common.R_Context._SetInternalContext("CULTURE_FORMAT_LongDate", poDateTimeFormat.LongDatePattern)
        R_Common.R_Context._SetInternalContext("CULTURE_FORMAT_ShortDate", poDateTimeFormat.ShortDatePattern)
        R_Common.R_Context._SetInternalContext("CULTURE_FORMAT_LongTime", poDateTimeFormat.LongTimePattern)
        R_Common.R_Context._SetInternalContext("CULTURE_FORMAT_ShortTime", poDateTimeFormat.ShortTimePattern)

    End Sub

    Protected Sub Set_CultureUI(ByVal peCulture As R_Common.eCulture) Implements R_IGlobalVarInitiator.Set_CultureUI
        Dim loEx As New R_Exception

        Try
            ' The culture from R_GetCulture is turned into a name and built into a new
            ' CultureInfo; any failure, such as an unknown name, becomes error EFC001.
            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(R_Culture.R_GetCulture(peCulture).ToString())

            ' The context holds the id from R_GetCultureId, not the culture name used above.
            R_Context._SetInternalContext("CULTURE", R_Culture.R_GetCultureId(peCulture))

        Catch ex As Exception
            loEx.Add(R_ExternalException.R_GetClassError("EFC001", "", "", ""))
        End Try

        loEx.ThrowExceptionIfErrors()
    End Sub
    

    Protected Sub Set_CultureList(ByVal pcCultureList As String) Implements R_IGlobalVarInitiator.Set_CultureList
        Dim laElements() As String = pcCultureList.Split(",")
        Dim lcCulture As String

        ' Only a list with more than one element is stored: "id-ID,en-US" gives two entries, while
        ' "en-US" or "" leaves _CultureList unchanged. Elements are not trimmed, so "a, b" stores
        ' " b".
        If laElements.Length > 1 Then
            _CultureList = New ArrayList
            For Each lcCulture In laElements
                _CultureList.Add(lcCulture)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes only the CULTURE_MENU context entry; no shared field holds it here.
    ''' </summary>
    Public Sub Set_CultureMenu(ByVal peCulture As R_Common.eCulture) Implements R_IGlobalVarInitiator.Set_CultureMenu
        R_Common.R_Context._SetInternalContext("CULTURE_MENU", R_Culture.R_GetCultureId(peCulture))

    End Sub

    Private Shared _CultureList As ArrayList
    Private Shared _lcReportLanguage As R_Common.eCulture

    Public Shared ReadOnly Property ReportLanguage() As R_Common.eCulture
        Get
            Return _lcReportLanguage
        End Get
    End Property

    Public Sub Set_ReportLanguage(ByVal peCulture As R_Common.eCulture) Implements R_IGlobalVarInitiator.Set_ReportLanguage
        _lcReportLanguage = peCulture
    End Sub
#End Region


#Region "Service Url"

    ''' <summary>
    ''' Cache for the default service URL, filled on the first successful lookup of that key.
    ''' </summary>
    Private Shared _DefaultServiceUrl As String = Nothing


    Public Shared Function R_GetServiceUrl(Optional ByVal pcServiceName As String = "R_DefaultServiceUrl") As String
        Dim lcServiceUrl As String = ""

        Try
            ' The key match is case-insensitive, so "r_defaultserviceurl" also uses the cache; an
            ' empty cache falls through to the configuration.
            If pcServiceName.Equals("R_DefaultServiceUrl", StringComparison.InvariantCultureIgnoreCase) = True AndAlso Not String.IsNullOrEmpty(_DefaultServiceUrl) Then
                Return _DefaultServiceUrl
            End If
            lcServiceUrl = System.Configuration.ConfigurationManager.AppSettings.Item(pcServiceName.Trim).Trim

            lcServiceUrl += IIf(Right(lcServiceUrl, 1) = "/", "", "/")

            If pcServiceName.Equals("R_DefaultServiceUrl", StringComparison.InvariantCultureIgnoreCase) = True Then
                _DefaultServiceUrl = lcServiceUrl
            End If

        Catch ex As Exception
            ' Failures are not cached, so the next call reads the configuration again.
            lcServiceUrl = ""
        End Try

        Return lcServiceUrl
    End Function

#End Region

#Region "Temporary Path"
    Private Shared _lcTempPath As String

    Public Shared ReadOnly Property TemporaryPath() As Object
        Get
            Return _lcTempPath
        End Get
    End Property

    Protected Sub Set_TemporaryPath(ByVal pcPath As String) Implements R_IGlobalVarInitiator.Set_TemporaryPath
        _lcTempPath = pcPath
    End Sub
#End Region

#Region "R_SecurityParameter"
    ''' <summary>
    ''' Only passes the values to R_SecurityPolicyClient.R_LoginValidation; nothing is stored, and
    ''' its exception is re-raised through R_Exception.
    ''' </summary>
    Protected Sub Get_LoginValidation(ByVal poParam As R_Common.R_SecurityPolicyParameterDTO, ByVal pcCompId As String, ByVal pcUserId As String, ByVal pcPassword As String) Implements R_IGlobalVarInitiator.Get_LoginValidation
        Dim loErrorList As New R_Exception

        Try
            R_SecurityPolicyClient.R_LoginValidation(poParam, pcCompId, pcUserId, pcPassword)
        Catch ex As Exception
            loErrorList.Add(ex)
        End Try

        loErrorList.ThrowExceptionIfErrors()
    End Sub

    Private Shared _oSecurityParam As R_SecurityPolicyParameterDTO
    Public Shared ReadOnly Property SecurityParameter() As R_SecurityPolicyParameterDTO
        Get
            Return _oSecurityParam
        End Get
    End Property
    Protected Sub Set_SecurityParameter(ByVal poParam As R_SecurityPolicyParameterDTO) Implements R_IGlobalVarInitiator.Set_SecurityParameter
        _oSecurityParam = poParam
    End Sub

#End Region

#Region "R_ApplicationID"
    Private Shared _lcAppID As String
    Public Shared ReadOnly Property ApplicationID() As String
        Get
            Return _lcAppID
        End Get
    End Property

    Public Sub Set_ApplicationID(ByVal pcAppID As String) Implements R_IGlobalVarInitiator.Set_ApplicationID
        _lcAppID = pcAppID
    End Sub
#End Region
#Region "ComputerID"
    ''' <summary>
    ''' The machine name from My.Computer.Name goes into COMPUTER_ID; any failure becomes error
    ''' EFC005.
    ''' </summary>
    Public Sub Set_ComputerId() Implements R_IGlobalVarInitiator.Set_ComputerId
        Dim loErrorList As New R_Exception

        Try
            R_Common.R_Context._SetInternalContext("COMPUTER_ID", My.Computer.Name)
        Catch
            loErrorList.Add(R_ExternalException.R_GetClassError("EFC005", "", "", ""))
        End Try

        'Throw the error here if any error exists
        loErrorList.ThrowExceptionIfErrors()
    End Sub
#End Region

#Region "R_Broadcast"
    Private Shared _Broadcast As Boolean
    Public Shared ReadOnly Property Broadcast() As R_Common.eCulture
        Get
            Return _Broadcast
        End Get
    End Property

    Public Sub Set_Broadcast(ByVal plBroadcast As Boolean) Implements R_IGlobalVarInitiator.Set_Broadcast
        _Broadcast = plBroadcast
    End Sub
#End Region
#Region "Rounding Places and Method"
    Private Shared _iRoundingPlaces As Integer
    ''' <summary>
    ''' Rounding is UpDown with 0 places until Set_Rounding is called.
    ''' </summary>
    Private Shared _cRoundingMethod As R_eRoundingMethod = R_eRoundingMethod.UpDown

    Public Shared ReadOnly Property RoundingPlaces() As Integer
        Get
            Return _iRoundingPlaces
        End Get
    End Property

    Public Shared ReadOnly Property RoundingMethod() As R_eRoundingMethod
        Get
            Return _cRoundingMethod
        End Get
    End Property

    ''' <summary>
    ''' Values are stored unchecked, so a negative place count is kept as given.
    ''' </summary>
    Public Sub Set_Rounding(ByVal piRoundingPlaces As Integer, ByVal pcRoundingMethod As R_eRoundingMethod) Implements R_IGlobalVarInitiator.Set_Rounding
        _iRoundingPlaces = piRoundingPlaces
        _cRoundingMethod = pcRoundingMethod

    End Sub
#End Region

#Region "R_Flag Save Confirmation"
    Private Shared _lFlagSaveConfirm As Boolean
    Public Shared ReadOnly Property FlagSaveConfirmation() As Boolean
        Get
            Return _lFlagSaveConfirm
        End Get
    End Property

    Public Sub Set_FlagSaveConfirm(ByVal plFlag As Boolean) Implements R_IGlobalVarInitiator.Set_FlagSaveConfirm
        _lFlagSaveConfirm = plFlag
    End Sub
#End Region

#Region "R_CompId"
    Private Shared _CompId As String
    Public Shared ReadOnly Property CompId() As String
        Get
            Return _CompId
        End Get
    End Property

    ''' <summary>
    ''' The field is assigned before the context write, so if that write fails _CompId already holds
    ''' the new value while the error is raised.
    ''' </summary>
    Public Sub Set_CompId(ByVal pcCompId As String) Implements R_IGlobalVarInitiator.Set_CompId
        Dim loErrorList As New R_Exception

        Try
            _CompId = pcCompId
            R_Context._SetInternalContext("COMPANY_ID", pcCompId)
        Catch ex As Exception
            loErrorList.Add(ex)
        End Try

        loErrorList.ThrowExceptionIfErrors()
    End Sub
#End Region

#Region "R_UserId"
    Private Shared _UserId As String
    Public Shared ReadOnly Property UserId() As String
        Get
            Return _UserId
        End Get
    End Property

    ''' <summary>
    ''' Same order as Set_CompId: the field is updated first, then USER_ID in the context, and any
    ''' failure is raised afterwards.
    ''' </summary>
    Public Sub Set_UserId(ByVal pcUserId As String) Implements R_IGlobalVarInitiator.Set_UserId
        Dim loErrorList As New R_Exception

        Try
            _UserId = pcUserId
            R_Context._SetInternalContext("USER_ID", pcUserId)
        Catch ex As Exception
            loErrorList.Add(ex)
        End Try

        loErrorList.ThrowExceptionIfErrors()
    End Sub
#End Region

#Region "R_UserName"
    Private Shared _UserName As String
    Public Shared ReadOnly Property UserName() As String
        Get
            Return _UserName
        End Get
    End Property

    ''' <summary>
    ''' Same pattern for USER_NAME: the field is set before the context write, so a failed write
    ''' leaves them out of step.
    ''' </summary>
    Public Sub Set_UserName(ByVal pcUserName As String) Implements R_IGlobalVarInitiator.Set_UserName
        Dim loErrorList As New R_Exception

        Try
            _UserName = pcUserName
            R_Context._SetInternalContext("USER_NAME", pcUserName)
        Catch ex As Exception
            loErrorList.Add(ex)
        End Try

        loErrorList.ThrowExceptionIfErrors()
    End Sub
#End Region

#Region "R_PrgId"
    Private Shared _PrgId As String
    Public Shared ReadOnly Property PrgId() As String
        Get
            Return _PrgId
        End Get
    End Property

    ''' <summary>
    ''' Same pattern for PROGRAM_ID: the field is set first, then the context, and errors are raised
    ''' after the try.
    ''' </summary>
    Public Sub Set_PrgId(ByVal pcPrgId As String) Implements R_IGlobalVarInitiator.Set_PrgId
        Dim loErrorList As New R_Exception

        Try
            _PrgId = pcPrgId
            R_Context._SetInternalContext("PROGRAM_ID", pcPrgId)
        Catch ex As Exception
            loErrorList.Add(ex)
        End Try

        loErrorList.ThrowExceptionIfErrors()
    End Sub
#End Region

#Region "R_License"
    Private Shared _cLicenseMode As String
    Private Shared _iLicenseNumber As Integer

    Public Shared ReadOnly Property LicenseMode() As String
        Get
            Return _cLicenseMode
        End Get
    End Property

    Public Shared ReadOnly Property LicenseNumber() As Integer
        Get
            Return _iLicenseNumber
        End Get
    End Property

    ''' <summary>
    ''' Mode and number are stored together without validation and have no context entry.
    ''' </summary>
    Public Sub Set_License(ByVal pcLicenseMode As String, ByVal piLicenseNumber As Integer) Implements R_IGlobalVarInitiator.Set_License
        _cLicenseMode = pcLicenseMode
        _iLicenseNumber = piLicenseNumber
    End Sub
#End Region
End Class
