' Component license provider whose GetLicense returns R_License.CreateLicense() at both design
' time and run time. At design time it first calls R_Utility._GetProperBehavior(True). Any
' exception is shown in a message box, and Nothing is returned.
Imports System.ComponentModel
Imports R_Common

Public Class R_LicenseProvider
    Inherits LicenseProvider

    Public Overrides Function GetLicense(context As LicenseContext, type As Type, instance As Object, allowExceptions As Boolean) As License
        Try
            If (context.UsageMode = LicenseUsageMode.Designtime) Then
                R_Common.R_Utility._GetProperBehavior(True)
                Return R_License.CreateLicense()
            Else
                Return R_License.CreateLicense()
            End If

        Catch ex As Exception
            MsgBox(ex.Message.Trim)
        End Try
        Return Nothing
    End Function

End Class
