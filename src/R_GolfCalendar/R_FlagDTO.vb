Imports System.ServiceModel


Namespace R_GolfCalendar
''' <summary>
''' Flagging DTO
''' </summary>
''' <remarks></remarks>
Public Class R_FlagDTO

    ''' <summary>
    ''' Date of flag date
    ''' </summary>
    ''' <remarks></remarks>
    Public Property FlagDate As Integer

    ''' <summary>
    ''' Full maintenance flag
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IsFullMaintenance As Boolean

    ''' <summary>
    ''' Day off flag
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IsDayOff As Boolean

End Class
End Namespace
