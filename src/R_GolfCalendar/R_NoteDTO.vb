Imports System.ServiceModel


Namespace R_GolfCalendar
''' <summary>
''' Note DTO
''' </summary>
''' <remarks></remarks>
Public Class R_NoteDTO

    ''' <summary>
    ''' Date of Note date
    ''' </summary>
    ''' <remarks></remarks>
    Public Property NoteDate As Integer

    ''' <summary>
    ''' Note text
    ''' </summary>
    ''' <remarks></remarks>
    Public Property NoteText As String

End Class
End Namespace
