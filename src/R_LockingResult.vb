' Outcome of a lock or unlock call; Exception is set only when errors were collected.
Imports R_Common

Public Class R_LockingResult
    Public Property IsSuccess As Boolean
    Public Property Exception As R_Exception
End Class
