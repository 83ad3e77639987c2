Imports System.ServiceModel


Namespace R_GolfCalendar
''' <summary>
''' Available DTO
''' </summary>
''' <remarks></remarks>
Public Class R_AvailableDTO

    ''' <summary>
    ''' Date of available 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AvailableDate As Integer

    ''' <summary>
    ''' Flag to show if reserved
    ''' </summary>
    ''' <remarks></remarks>

    Public Property Reserved As Integer


    ''' <summary>
    ''' Flag to show if available
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Available As Integer

End Class
End Namespace
