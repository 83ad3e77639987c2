Imports System.ServiceModel


Namespace R_GolfCalendar
''' <summary>
''' Holiday DTO
''' </summary>
''' <remarks></remarks>
Public Class R_HolidayDTO

    ''' <summary>
    ''' Date of Holiday date
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HolidayDate As Integer

    ''' <summary>
    ''' Holliday date name
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HolidayName As String

End Class
End Namespace
