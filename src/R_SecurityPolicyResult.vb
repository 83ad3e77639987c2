Imports R_Common

''' <summary>
''' Carries the outcome of an operation as a success flag plus an R_Exception holding its collected
''' errors. Both properties are plain fields with no defaults beyond the language's.
''' </summary>
Public Class R_SecurityPolicyResult
    Private _IsSuccess As Boolean
    Private _Exception As R_Exception

    Public Property IsSuccess() As Boolean
        Get
            Return _IsSuccess
        End Get
        Set(ByVal value As Boolean)
            _IsSuccess = value
        End Set
    End Property
    Public Property Exception() As R_Exception
        Get
            Return _Exception
        End Get
        Set(ByVal value As R_Exception)
            _Exception = value
        End Set
    End Property

End Class
