Imports LanreNixResources
Imports R_Common

Public Class R_ExternalException

    Public Const EFC001 As String = "EFC001"
    Public Const EFC002 As String = "EFC002"
    Public Const EFC003 As String = "EFC003"
    Public Const EFC004 As String = "EFC004"
    Public Const EFC005 As String = "EFC005"

    Friend Shared Function R_GetClassError(ByVal pcClassErrNo As String, Optional ByVal pcClassErrDtNo As String = "", Optional ByVal pcPrefix As String = "", Optional ByVal pcSufix As String = "") As R_Error
        Dim lcErrNo As String
        Dim lcErrDesc As String
        Dim loException As R_Error
        Dim lcAssemblyName As String = "LanreNix"

        Try
            lcErrNo = pcClassErrNo.ToLower
            lcErrDesc = R_Utility.R_GetMessage(GetType(Resources_Dummy_Class), lcErrNo, Threading.Thread.CurrentThread.CurrentUICulture, lcAssemblyName)

            If String.IsNullOrEmpty(lcErrDesc) Then
                lcErrDesc = "N/A"
            End If

            lcErrDesc = pcPrefix.Trim & " " & lcErrDesc & " " & pcSufix.Trim

            loException = New R_Error(lcErrNo, lcErrDesc)

            If Not String.IsNullOrEmpty(pcClassErrDtNo) Then
                lcErrNo = pcClassErrDtNo.ToLower
                lcErrDesc = R_Utility.R_GetMessage(GetType(R_ExternalException), lcErrNo, Threading.Thread.CurrentThread.CurrentUICulture, lcAssemblyName)

                If String.IsNullOrEmpty(lcErrDesc) Then
                    lcErrDesc = "N/A"
                End If

                loException.ErrorDetails.Add(New R_ErrorDetail(lcErrNo, lcErrDesc))
            End If


        Catch ex As Exception
            lcErrDesc = "Exception Error: " + ex.Message
            loException = New R_Error(pcClassErrNo, lcErrDesc)
        End Try

        Return loException
    End Function

End Class
