Imports System.ServiceModel


Namespace R_GolfCalendar
''' <summary>
''' Percentage color DTO
''' </summary>
''' <remarks></remarks>
Public Class R_AvailableColorDTO
    ''' <summary>
    ''' Percentage of accupancy
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PercentageOfAccupancy As Integer

    ''' <summary>
    ''' The color paired with the occupancy percentage above.
    ''' </summary>
    Public Property PercentageColor As Color
End Class
End Namespace
