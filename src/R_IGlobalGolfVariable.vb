''' <summary>
''' Exposes golf reservation state: display mode, one selected slot flight, and read-only lists of
''' selected, block, unblock flights and agents.
''' </summary>
Friend Interface R_IGlobalGolfVariable
    Property R_DisplayMode() As R_GolfReservation.eDisplayMode
    Property R_SelectedSlotFlight() As R_GolfFlight
    ReadOnly Property R_SelectedCellFlights() As List(Of R_GolfFlight)
    ReadOnly Property R_BlockSelectedGolfFlights() As List(Of R_GolfFlight)
    ReadOnly Property R_UnBlockSelectedGolfFlights() As List(Of R_GolfFlight)
    ReadOnly Property R_Agents() As List(Of R_AgentDTO)


End Interface
