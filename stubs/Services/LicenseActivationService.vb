' Stand-in for the WCF services the library's clients call (not the real servers): licence activation, which always refuses.
Imports System.ServiceModel
Imports R_Common

Namespace Global.TallaTec.StubServices

    ''' <summary>There is no licence server here: every check is refused.</summary>
    <ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple, IncludeExceptionDetailInFaults:=True)>
    Public Class LicenseActivationService
        Implements IR_LicenseActivationService

        Public Function Svc_R_CheckActivation(ByVal poParameter As R_LicenseActivationDTO) As R_LicenseActivationResult Implements IR_LicenseActivationService.Svc_R_CheckActivation
            Return Refuse("Activation", poParameter)
        End Function

        Public Function Svc_R_CheckLicense(ByVal poParameter As R_LicenseActivationDTO) As R_LicenseActivationResult Implements IR_LicenseActivationService.Svc_R_CheckLicense
            Return Refuse("Licence", poParameter)
        End Function

        Private Shared Function Refuse(ByVal pcWhat As String, ByVal poParameter As R_LicenseActivationDTO) As R_LicenseActivationResult
            Dim lcFor As String = ""
            If poParameter IsNot Nothing Then lcFor = " for application " & poParameter.CAPPLICATION_ID & ", company " & poParameter.CCOMPANY_ID
            Return New R_LicenseActivationResult With {.IsSuccess = False, .Message = pcWhat & " refused" & lcFor & ": no licence server is available"}
        End Function

    End Class

End Namespace
