' Client-side calls that ask the license activation service whether an application and company are
' activated or licensed. Each call gets a proxy from R_ServiceClientWrapper for the path in
' C_ServiceName and sends an R_LicenseActivationDTO holding both ids. Any failure is gathered into
' one R_Exception, which ThrowExceptionIfErrors handles after the call.
Imports R_Common
Imports System.ServiceModel

Public Class R_LicenseActivationClient
    Const C_ServiceName As String = "Helper/R_LicenseActivationService.svc"

    ''' <summary>
    ''' The generic fault is caught before FaultException, its base class, so the service's own
    ''' exception list is kept; any other error is added whole. loCls stays Nothing when the call
    ''' fails.
    ''' </summary>
    Public Shared Function R_CheckActivation(ByVal pcApplicationId As String, ByVal pcCompanyId As String) As R_LicenseActivationResult
        Dim lcRtn As New R_Exception()
        Dim loClient As R_LicenseActivationServiceClient
        Dim loActivationDTO As R_LicenseActivationDTO
        Dim loCls As R_LicenseActivationResult = Nothing
        loClient = R_ServiceClientWrapper.R_GetServiceClient(Of IR_LicenseActivationService, R_LicenseActivationServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        loActivationDTO = New R_LicenseActivationDTO()

        Try
            loActivationDTO.CAPPLICATION_ID = pcApplicationId
            loActivationDTO.CCOMPANY_ID = pcCompanyId

            loCls = loClient.Svc_R_CheckActivation(loActivationDTO)

        Catch ex As FaultException(Of R_ServiceExceptions)
            lcRtn.ErrorList.AddRange(ex.Detail.Exceptions) 'tambah error ke R_Exception

        Catch ex As FaultException
            lcRtn.Add(ex) 'tambah error ke R_Exception

        Catch ex As Exception
            lcRtn.Add(ex) 'tambah error ke R_Exception
        End Try

        lcRtn.ThrowExceptionIfErrors()

        Return loCls

    End Function 'R_CheckActivation  

    ''' <summary>
    ''' Same flow as R_CheckActivation, calling Svc_R_CheckLicense instead.
    ''' </summary>
    Public Shared Function R_CheckLicense(ByVal pcApplicationId As String, ByVal pcCompanyId As String) As R_LicenseActivationResult
        Dim lcRtn As New R_Exception()
        Dim loClient As R_LicenseActivationServiceClient
        Dim loActivationDTO As R_LicenseActivationDTO
        Dim loCls As R_LicenseActivationResult = Nothing
        loClient = R_ServiceClientWrapper.R_GetServiceClient(Of IR_LicenseActivationService, R_LicenseActivationServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        loActivationDTO = New R_LicenseActivationDTO()

        Try
            loActivationDTO.CAPPLICATION_ID = pcApplicationId
            loActivationDTO.CCOMPANY_ID = pcCompanyId

            loCls = loClient.Svc_R_CheckLicense(loActivationDTO)

        Catch ex As FaultException(Of R_ServiceExceptions)
            lcRtn.ErrorList.AddRange(ex.Detail.Exceptions) 'tambah error ke R_Exception

        Catch ex As FaultException
            lcRtn.Add(ex) 'tambah error ke R_Exception

        Catch ex As Exception
            lcRtn.Add(ex) ' tambah error ke R_Exception
        End Try

        lcRtn.ThrowExceptionIfErrors()

        Return loCls

    End Function ' R_checklicense

End Class
