''' <summary>
''' Holds selection state, an agent list and a display mode for one R_GolfReservation control. Other
''' code reaches this state only through R_IGlobalGolfVariable, because every implementing property
''' here is private. Building an instance stores it in the control's _GlobalGolfVariable field, so
''' construction is what attaches the state to the control. The three lists are created once with
''' the object and exposed read-only, so callers change their contents and never replace them. Only
''' the display mode and the selected slot flight can be reassigned.
''' </summary>
Public Class R_GlobalGolfVariable
    Implements R_IGlobalGolfVariable

    ''' <summary>
    ''' Being private, this constructor leaves the public one as the only way to create an instance,
    ''' so every instance is registered on a control.
    ''' </summary>
    Private Sub New()

    End Sub

    Public Sub New(poControl As R_GolfReservation)
        ' Plain assignment: a later instance built for the same control replaces the earlier one
        ' in that field.
        poControl._GlobalGolfVariable = Me
    End Sub


    ''' <summary>
    ''' These lists are created with the object and never reassigned, so a list reference handed out
    ''' through the interface keeps pointing at the live list.
    ''' </summary>
    Private _BlockSelectedGolfFlights As New List(Of R_GolfFlight)
    Private _UnBlockSelectedGolfFlights As New List(Of R_GolfFlight)
    Private _Agents As New List(Of R_AgentDTO)
    Private _DisplayMode As R_GolfReservation.eDisplayMode
    ''' <summary>
    ''' Stays Nothing until it is set through the interface.
    ''' </summary>
    Private _SelectedSlotFlight As R_GolfFlight
    Private _SelectedCellFlights As New List(Of R_GolfFlight)


    Private ReadOnly Property _R_BlockSelectedGolfFlights As List(Of R_GolfFlight) Implements R_IGlobalGolfVariable.R_BlockSelectedGolfFlights
        Get
            Return _BlockSelectedGolfFlights
        End Get
    End Property

    Private ReadOnly Property _R_UnBlockSelectedGolfFlights As List(Of R_GolfFlight) Implements R_IGlobalGolfVariable.R_UnBlockSelectedGolfFlights
        Get
            Return _UnBlockSelectedGolfFlights
        End Get
    End Property

    Private ReadOnly Property _R_Agents As List(Of R_AgentDTO) Implements R_IGlobalGolfVariable.R_Agents
        Get
            Return _Agents
        End Get
    End Property

    Private Property _R_DisplayMode As R_GolfReservation.eDisplayMode Implements R_IGlobalGolfVariable.R_DisplayMode
        Get
            Return _DisplayMode
        End Get
        Set(value As R_GolfReservation.eDisplayMode)
            _DisplayMode = value
        End Set
    End Property

    Private Property _R_SelectedSlotFlight As R_GolfFlight Implements R_IGlobalGolfVariable.R_SelectedSlotFlight
        Get
            Return _SelectedSlotFlight
        End Get
        Set(value As R_GolfFlight)
            _SelectedSlotFlight = value
        End Set
    End Property

    Private ReadOnly Property _R_SelectedCellFlights As List(Of R_GolfFlight) Implements R_IGlobalGolfVariable.R_SelectedCellFlights
        Get
            Return _SelectedCellFlights
        End Get
    End Property
End Class
