''' <summary>
''' One tee-time row with two flights; CourseDate and TeeTime stay strings, unparsed here.
''' </summary>
Public Class R_GolfDTO2Course
    Public CourseDate As String
    Public TeeTime As String
    Public TimeZone As R_GolfFlight.eTimeZone

    Public IsDayOff As Boolean 'untuk checklist yang menyatkan Course ini berarti libur
    Public IsCaptainTime As Boolean 'untuk bisa set HariLibur per course yang berlaku pada 2 jam tersebut

    Public LeftFlight As R_GolfDTOFlight
    Public RightFlight As R_GolfDTOFlight

    Public IsAdditionalTeeTime As Boolean = False
    Public _IsRightClickOverwrite As Boolean
    Public _IsCaddyAssignment As Boolean
End Class
