Imports TallaTec

''' <summary>S1: record lock and unlock through R_LockingClient against the stand-in locking service.</summary>
Public Class LockingClientTests

    Public Sub New()
        TestSession.StartServices()
    End Sub

    <Fact>
    Public Sub SecondUserIsRefusedUntilTheHolderUnlocks()
        Dim lcKey As String = "CUST|" & Guid.NewGuid().ToString()
        Assert.True(R_LockingClient.R_Lock(New R_Common.R_LockPar With {.RecordKey = lcKey, .UserId = "ADMIN"}).IsSuccess)

        Dim loRefused = R_LockingClient.R_Lock(New R_Common.R_LockPar With {.RecordKey = lcKey, .UserId = "USER1"})
        Assert.False(loRefused.IsSuccess)
        Assert.Equal("Locking by ADMIN", loRefused.Exception.ErrorList(0).ErrDescp)

        Assert.False(R_LockingClient.R_Unlock(New R_Common.R_UnlockPar With {.RecordKey = lcKey, .UserId = "USER1"}).IsSuccess)
        Assert.True(R_LockingClient.R_Unlock(New R_Common.R_UnlockPar With {.RecordKey = lcKey, .UserId = "ADMIN"}).IsSuccess)
        Assert.True(R_LockingClient.R_Lock(New R_Common.R_LockPar With {.RecordKey = lcKey, .UserId = "USER1"}).IsSuccess)
        Assert.True(R_LockingClient.R_Unlock(New R_Common.R_UnlockPar With {.RecordKey = lcKey, .UserId = "USER1"}).IsSuccess)
    End Sub

    <Fact>
    Public Sub RefusedUnlockAndFaultsComeBackInTheResult()
        Dim lcKey As String = "CUST|" & Guid.NewGuid().ToString()
        Dim loFree = R_LockingClient.R_Unlock(New R_Common.R_UnlockPar With {.RecordKey = lcKey, .UserId = "ADMIN"})
        Assert.False(loFree.IsSuccess)
        Assert.Equal({"01"}, loFree.Exception.ErrorList.Select(Function(x) x.ErrNo))

        ' The service's fault detail is collected, not thrown.
        Dim loFault = R_LockingClient.R_Lock(New R_Common.R_LockPar With {.RecordKey = "", .UserId = "ADMIN"})
        Assert.False(loFault.IsSuccess)
        Assert.Single(loFault.Exception.ErrorList)

        ' Success leaves Exception unset.
        Dim loGranted = R_LockingClient.R_Lock(New R_Common.R_LockPar With {.RecordKey = lcKey, .UserId = "ADMIN"})
        Assert.True(loGranted.IsSuccess)
        Assert.Null(loGranted.Exception)
        Assert.True(R_LockingClient.R_Unlock(New R_Common.R_UnlockPar With {.RecordKey = lcKey, .UserId = "ADMIN"}).IsSuccess)
    End Sub

End Class
