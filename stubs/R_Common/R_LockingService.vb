' Replacement for the maker's R_Common library (not the original): the locking service contract and its data contracts.
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace Global.R_Common

    ''' <summary>Asks for a lock on one record for one user (both filled by the caller).</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_LockPar
        <DataMember()> Public Property RecordKey As String
        <DataMember()> Public Property UserId As String
    End Class

    ''' <summary>Asks to release (or to name the holder of) the lock on one record for one user.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_UnlockPar
        <DataMember()> Public Property RecordKey As String
        <DataMember()> Public Property UserId As String
    End Class

    ''' <summary>Answer of the locking service: success, the holder of the lock, and a message when refused.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_StructureLockResult
        <DataMember()> Public Property IsSuccess As Boolean
        <DataMember()> Public Property LockBy As String
        <DataMember()> Public Property Message As String
    End Class

    <ServiceContract()>
    Public Interface IR_LockingService
        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Function Svc_R_Lock(ByVal poLockPar As R_LockPar) As R_StructureLockResult

        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Function Svc_R_Unlock(ByVal poUnlockPar As R_UnlockPar) As R_StructureLockResult

        <OperationContract(), FaultContract(GetType(R_ServiceExceptions))>
        Function Svc_R_GetLockBy(ByVal poUnlockPar As R_UnlockPar) As R_StructureLockResult
    End Interface

End Namespace
