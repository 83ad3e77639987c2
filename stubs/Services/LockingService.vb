' Stand-in for the WCF services the library's clients call (not the real servers): record locking, in memory.
Imports System.ServiceModel
Imports R_Common

Namespace Global.TallaTec.StubServices

    ''' <summary>One lock per record key, held by one user until that user releases it.</summary>
    <ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple, IncludeExceptionDetailInFaults:=True)>
    Public Class LockingService
        Implements IR_LockingService

        ' Record key -> user holding it.
        Private ReadOnly _Locks As New Dictionary(Of String, String)

        Public Function Svc_R_Lock(ByVal poLockPar As R_LockPar) As R_StructureLockResult Implements IR_LockingService.Svc_R_Lock
            Dim lcKey As String = RecordKey(poLockPar?.RecordKey, poLockPar?.UserId)
            Dim lcUser As String = poLockPar.UserId.Trim
            SyncLock _Locks
                Dim lcHolder As String = Nothing
                If _Locks.TryGetValue(lcKey, lcHolder) AndAlso Not SameUser(lcHolder, lcUser) Then
                    Return New R_StructureLockResult With {.IsSuccess = False, .LockBy = lcHolder, .Message = "Record " & lcKey & " is locked by " & lcHolder}
                End If
                _Locks(lcKey) = lcUser
                Return New R_StructureLockResult With {.IsSuccess = True, .LockBy = lcUser, .Message = ""}
            End SyncLock
        End Function

        Public Function Svc_R_Unlock(ByVal poUnlockPar As R_UnlockPar) As R_StructureLockResult Implements IR_LockingService.Svc_R_Unlock
            Dim lcKey As String = RecordKey(poUnlockPar?.RecordKey, poUnlockPar?.UserId)
            Dim lcUser As String = poUnlockPar.UserId.Trim
            SyncLock _Locks
                Dim lcHolder As String = Nothing
                If Not _Locks.TryGetValue(lcKey, lcHolder) Then
                    Return New R_StructureLockResult With {.IsSuccess = False, .LockBy = "", .Message = "Record " & lcKey & " is not locked"}
                End If
                If Not SameUser(lcHolder, lcUser) Then
                    Return New R_StructureLockResult With {.IsSuccess = False, .LockBy = lcHolder, .Message = "Record " & lcKey & " is locked by " & lcHolder & ", not by " & lcUser}
                End If
                _Locks.Remove(lcKey)
                Return New R_StructureLockResult With {.IsSuccess = True, .LockBy = "", .Message = ""}
            End SyncLock
        End Function

        ' Names the holder ("" when the record is free).
        Public Function Svc_R_GetLockBy(ByVal poUnlockPar As R_UnlockPar) As R_StructureLockResult Implements IR_LockingService.Svc_R_GetLockBy
            If poUnlockPar Is Nothing OrElse String.IsNullOrWhiteSpace(poUnlockPar.RecordKey) Then Throw Fault("LCK01", "RecordKey is required")
            SyncLock _Locks
                Dim lcHolder As String = Nothing
                If _Locks.TryGetValue(poUnlockPar.RecordKey.Trim, lcHolder) Then
                    Return New R_StructureLockResult With {.IsSuccess = True, .LockBy = lcHolder, .Message = ""}
                End If
                Return New R_StructureLockResult With {.IsSuccess = True, .LockBy = "", .Message = "Record " & poUnlockPar.RecordKey.Trim & " is not locked"}
            End SyncLock
        End Function

        ' Both names are required; a missing one is a fault.
        Private Shared Function RecordKey(ByVal pcRecordKey As String, ByVal pcUserId As String) As String
            If String.IsNullOrWhiteSpace(pcRecordKey) Then Throw Fault("LCK01", "RecordKey is required")
            If String.IsNullOrWhiteSpace(pcUserId) Then Throw Fault("LCK02", "UserId is required")
            Return pcRecordKey.Trim
        End Function

        Private Shared Function SameUser(ByVal pcA As String, ByVal pcB As String) As Boolean
            Return String.Equals(pcA, pcB, StringComparison.OrdinalIgnoreCase)
        End Function

    End Class

End Namespace
