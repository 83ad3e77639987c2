Imports R_Common

''' <summary>
''' Plain field container for one course flight. It holds the course identity and maintenance flag,
''' four player slots, block and agent data, and caddy assignment. It also holds counters for
''' players, checked-in and checked-out players, and requested and assigned caddies and carts.
''' </summary>
Public Class R_GolfDTOFlight
    Public Course As Integer
    Public CourseName As String
    Public IsMaintenance As Boolean

    ''' <summary>
    ''' Four fixed slot fields rather than a collection; each stays Nothing until assigned.
    ''' </summary>
    Public Slot1 As R_GolfDTOSlot
    Public Slot2 As R_GolfDTOSlot
    Public Slot3 As R_GolfDTOSlot
    Public Slot4 As R_GolfDTOSlot

    Public IsBlock As Boolean
    Public AgentId As String
    Public IsCadyRequest As Boolean
    Public IsGolfCartRequest As Boolean

    Public CaddyId As String
    Public CaddyName As String

    Public NumberOfPlayer As Integer
    Public NumberOfRequestCaddy As Integer
    Public NumberOfRequestCart As Integer
    Public NumberOfPlayerCI As Integer
    Public NumberOfPlayerCO As Integer
    Public NumberOfCaddy As Integer
    Public NumberOfCart As Integer
End Class
