' Asks the locking service to lock or unlock a record and reports the outcome as an
' R_LockingResult rather than throwing. Both methods get a proxy for C_ServiceName and treat a
' server answer with IsSuccess False as error "01". Faults are collected as in the other service
' clients, and Finally copies any collected errors onto the result with IsSuccess False.
Imports R_Common
Imports System.ServiceModel

Public Class R_LockingClient
    Const C_ServiceName As String = "Helper/R_LockingService.svc"

    Public Shared Function R_Lock(ByVal poLockPar As R_Common.R_LockPar) As R_LockingResult
        Dim lcRtn As New R_Exception()
        Dim loClient As R_LockingServiceClient
        Dim loCls As R_Common.R_StructureLockResult
        loClient = R_ServiceClientWrapper.R_GetServiceClient(Of IR_LockingService, R_LockingServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        ' IsSuccess starts False and is set True only after a successful answer.
        Dim loResult As New R_LockingResult() With {.IsSuccess = False}
        Try
            loCls = loClient.Svc_R_Lock(poLockPar)

            If Not loCls.IsSuccess Then
                ' The answer names the lock holder; for example, LockBy "ABC  " gives "Locking by
                ' ABC".
                lcRtn.Add("01", "Locking by " & loCls.LockBy.Trim)
                ' Exit Try skips the success flag but still runs Finally.
                Exit Try
            End If

            loResult.IsSuccess = True
        Catch ex As FaultException(Of R_ServiceExceptions)
            lcRtn.ErrorList.AddRange(ex.Detail.Exceptions)

        Catch ex As FaultException
            lcRtn.Add(ex)

        Catch ex As Exception
            lcRtn.Add(ex)

        Finally
            ' Exceptions from the call end here, so a caller checks IsSuccess and Exception
            ' instead of catching.
            If lcRtn.Haserror Then
                loResult.IsSuccess = False
                loResult.Exception = lcRtn
            End If
        End Try

        Return loResult

    End Function

    Public Shared Function R_Unlock(ByVal poUnlockPar As R_Common.R_UnlockPar) As R_LockingResult
        Dim lcRtn As New R_Exception()
        Dim loClient As R_LockingServiceClient
        Dim loCls As R_Common.R_StructureLockResult
        loClient = R_ServiceClientWrapper.R_GetServiceClient(Of IR_LockingService, R_LockingServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        Dim loResult As New R_LockingResult() With {.IsSuccess = False}
        Try
            loCls = loClient.Svc_R_Unlock(poUnlockPar)

            If Not loCls.IsSuccess Then
                ' For unlock, the server's trimmed Message becomes the error text.
                lcRtn.Add("01", loCls.Message.Trim)
                Exit Try
            End If

            loResult.IsSuccess = True
        Catch ex As FaultException(Of R_ServiceExceptions)
            lcRtn.ErrorList.AddRange(ex.Detail.Exceptions)

        Catch ex As FaultException
            lcRtn.Add(ex)

        Catch ex As Exception
            lcRtn.Add(ex)

        Finally
            If lcRtn.Haserror Then
                loResult.IsSuccess = False
                loResult.Exception = lcRtn
            End If
        End Try

        Return loResult

    End Function
End Class
