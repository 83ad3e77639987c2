Imports R_Common

''' <summary>
''' Plain field container for one slot's reservation, rate and player data, typed by the enums of
''' R_GolfSlot.
''' </summary>
Public Class R_GolfDTOSlot

    Public ReservationName As String
    Public ReservationType As R_GolfSlot.eReservationType
    Public ReservationNumber As String

    Public NumberOfHoles As R_GolfSlot.eNumberOfHoles
    Public ReservationStatus As R_GolfSlot.eReservationStatus

    Public HoleSequence As Integer
    Public PlayerSequence As Integer
    Public PlayerStatus As R_GolfSlot.ePlayerStatus

    Public AgentId As String
    Public PlayerType As R_GolfSlot.ePlayerType
    Public PassportNo As String
    Public RateCode As String
    Public RateName As String

    Public RateType As R_GolfSlot.eRateType

    ''' <summary>
    ''' These three start as empty strings, whereas the other String fields start as Nothing.
    ''' </summary>
    Public MemberId As String = ""
    Public PlayerFirstName As String = ""
    Public PlayerLastName As String = ""
    Public DiscountCardNo As String
    Public ReservedBy As String

    Public EventName As String
    Public IsCadyRequest As Boolean
End Class
