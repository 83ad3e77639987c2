' A System.ComponentModel.License subclass whose key is always "LICENSE"; the private constructor
' means instances come only from the Friend CreateLicense, and Dispose does nothing.
Imports System.ComponentModel

Public Class R_License
    Inherits License

    Public Overrides ReadOnly Property LicenseKey() As String
        Get
            Return "LICENSE"
        End Get
    End Property

    Private Sub New()
        Try
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Public Overrides Sub Dispose()
    End Sub

    Friend Shared Function CreateLicense() As R_License

        Try
            Return New R_License
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
