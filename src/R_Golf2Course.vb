' Shows one tee time row with a left and a right flight panel, built from a R_GolfDTO2Course by
' R_AddFlight. R_AddFlight first empties both panels through R_RemoveFlight. Then, for each side
' not under maintenance, it builds a R_GolfFlight with up to four R_GolfSlot children via
' _GetFlight and _GetSlot, wires the flight's events and docks it in its panel. Events raised by
' the child flights are re-raised unchanged through this control's own events, so outer code
' subscribes once per row. Caddy and cart request state for each side is kept in the L_ and R_
' fields and drawn as small markers when pnlTeeTime repaints.
Imports R_Common
Imports Telerik.WinControls
Imports Telerik.WinControls.UI

Public Class R_Golf2Course

#Region "Public Enum"
    ''' <summary>
    ''' Chooses which panel an operation targets. Every Select in this class treats AllFlight as the
    ''' left panel plus the right panel.
    ''' </summary>
    Public Enum eWhichFlight
        LeftFlight = 1
        RightFlight
        AllFlight
    End Enum
#End Region

#Region "Private Variable"

    ''' <summary>
    ''' Owning reservation control, handed to every flight and slot created here. The public
    ''' constructor sets it, and the parent walk in ParentGolfReserv runs only while it is still
    ''' Nothing.
    ''' </summary>
    Private _GR As R_GolfReservation
    Private _TeeTime As String
    ''' <summary>
    ''' Taken from the DTO on each R_AddFlight call and read only by pnlTeeTime_Paint to pick the
    ''' background colour.
    ''' </summary>
    Private _IsAdditionalTeeTime As Boolean
    ''' <summary>
    ''' Copied into each new flight by _GetFlight, so a change made after R_AddFlight reaches the
    ''' flights only when the row is rebuilt.
    ''' </summary>
    Friend _IsSwapWarning As Boolean
    ''' <summary>
    ''' The same ToolTip reference is handed to every flight and slot built by this row.
    ''' </summary>
    Friend _ToolTip As ToolTip

#End Region

#Region "Custom Event"

    ''' <summary>
    ''' Outer code receives child flight events through these, re-raised by the proxy handlers
    ''' further down with the same arguments.
    ''' </summary>
    Friend Event R_SlotInfo(ByVal poSlotInfo As R_GolfSlot.C_SlotInfo)
    Friend Event R_FlightInfo(ByVal poFlightInfo As R_GolfFlight.C_FlightInfo)
    Friend Event R_FlightButton(ByVal poFlightInfo As R_GolfFlight.C_FlightInfo)
    Friend Event R_CaddyAssignment(ByVal poCaddyAssignmentInfo As R_GolfFlight.C_CaddyAssigmentInfo)
    ''' <summary>
    ''' The cancel flag is ByRef along the whole chain, so an outer handler that sets it to True
    ''' passes that value back to the flight that raised the event.
    ''' </summary>
    Friend Event R_DragDropAction(ByVal poDragFromInfo As R_GolfFlight.C_DragFromInfo, ByVal poDropToInfo As R_GolfFlight.C_DropToInfo, ByRef plCancel As Boolean)
    Friend Event R_SwapAction(ByVal poSwapFromInfo As R_GolfFlight.C_SwapFromInfo, ByVal poSwapToInfo As R_GolfFlight.C_SwapToInfo, ByRef plCancel As Boolean)
    Friend Event R_BlockUnBlockAction(ByVal plIsBlock As Boolean, ByVal poFlights As List(Of R_GolfFlight))

#End Region

#Region "Property"

    ''' <summary>
    ''' Resolves the owning R_GolfReservation lazily; when _GR is already set by the public
    ''' constructor, it is returned without walking the parents.
    ''' </summary>
    Private ReadOnly Property ParentGolfReserv As R_GolfReservation
        Get
            If (_GR Is Nothing) Then
                _GetGolfResvParent(Me)
            End If

            Return _GR
        End Get
    End Property

    ''' <summary>
    ''' Climbs the Parent chain recursively until it reaches a control whose exact type is
    ''' R_GolfReservation. The test compares types for equality rather than using TypeOf, so a
    ''' derived type does not match.
    ''' </summary>
    Private Sub _GetGolfResvParent(ByVal poControl As Control)
        If (poControl.GetType.Equals(GetType(R_GolfReservation))) Then
            _GR = CType(poControl, R_GolfReservation)
        Else
            _GetGolfResvParent(poControl.Parent)
        End If
    End Sub

    ''' <summary>
    ''' mengambil jumlah slot pada bagian kiri dan atau kanan
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property R_GetSlotCount(ByVal peWhichFlight As eWhichFlight)
        Get
            ' Adds R_SlotCount from the flight in each chosen panel, and an empty panel adds 0.
            ' For example, with 4 slots on the left and 2 on the right, AllFlight gives 6,
            ' LeftFlight gives 4 and RightFlight gives 2. The property has no As clause, so
            ' callers receive the Integer as Object.
            Dim lcResult As Integer = 0
            ''ambil bagian kiri
            Select Case peWhichFlight
                Case eWhichFlight.LeftFlight, eWhichFlight.AllFlight
                    ' R_AddFlight clears the panel before adding a single flight, so the flight is
                    ' read at index 0.
                    If (pnlLeftFlight.Controls.Count > 0) Then
                        lcResult += CType(pnlLeftFlight.Controls(0), R_GolfFlight).R_SlotCount
                    End If
            End Select

            ''ambil bagian kanan
            Select Case peWhichFlight
                Case eWhichFlight.RightFlight, eWhichFlight.AllFlight
                    If (pnlRightFlight.Controls.Count > 0) Then
                        lcResult += CType(pnlRightFlight.Controls(0), R_GolfFlight).R_SlotCount
                    End If
            End Select

            Return lcResult
        End Get
    End Property

    ''' <summary>
    ''' property yang menyimpan object tee time
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property R_TeeTime() As String
        Get
            Return Me._TeeTime
        End Get
        Set(ByVal value As String)
            Me._TeeTime = value
            ' Setting the property also refreshes the visible label, so callers need not touch
            ' lblTeeTime themselves.
            Me.lblTeeTime.Text = value
        End Set
    End Property
#End Region

#Region "Public Function and Sub"

    ''' <summary>
    ''' menambahkan flight ke kiri atau kanan
    ''' </summary>
    ''' <param name="poFlight2Course">flight 2 course</param>
    ''' <remarks></remarks>
    Public Sub R_AddFlight(ByVal poFlight2Course As R_GolfDTO2Course)
        Dim loFlight As R_GolfFlight

        ' A Nothing DTO returns early and leaves the current flights, label and markers exactly as
        ' they were.
        If (poFlight2Course Is Nothing) Then
            Exit Sub
        End If

        ' Tee time and the additional flag are stored even when no flight gets built, so the label
        ' and background still follow the DTO.
        Me.R_TeeTime = poFlight2Course.TeeTime
        Me._IsAdditionalTeeTime = poFlight2Course.IsAdditionalTeeTime

        ''remove flight
        Me.R_RemoveFlight(eWhichFlight.AllFlight)

        Me.L_IsCadyRequest = False
        Me.L_IsGolfCartRequest = False
        Me.L_NumberOfCaddy = 0
        Me.L_NumberOfCart = 0
        Me.R_IsCadyRequest = False
        Me.R_IsGolfCartRequest = False
        Me.R_NumberOfCaddy = 0
        Me.R_NumberOfCart = 0

        ' With TimeZone None, neither side gets a flight: both panels stay empty and their request
        ' fields stay cleared.
        If (Not poFlight2Course.TimeZone = R_GolfFlight.eTimeZone.None) Then
            ''left flight
            If (Not poFlight2Course.LeftFlight.IsMaintenance) Then
                ' A maintenance side gets no flight at all, and R_GetSlotCount reports 0 for it.
                ' The caddy and count values set below on the flight are also copied onto each of
                ' its slots inside _GetFlight.
                loFlight = Me._GetFlight(poFlight2Course, poFlight2Course.LeftFlight)
                loFlight.IsCaddyAssignment = poFlight2Course._IsCaddyAssignment
                loFlight.IsRightClickOverwrite = poFlight2Course._IsRightClickOverwrite
                loFlight.CaddyId = poFlight2Course.LeftFlight.CaddyId
                loFlight.CaddyName = poFlight2Course.LeftFlight.CaddyName
                loFlight.NumberOfCaddy = poFlight2Course.LeftFlight.NumberOfCaddy
                loFlight.NumberOfCart = poFlight2Course.LeftFlight.NumberOfCart
                loFlight.NumberOfPlayer = poFlight2Course.LeftFlight.NumberOfPlayer
                loFlight.NumberOfPlayerCI = poFlight2Course.LeftFlight.NumberOfPlayerCI
                loFlight.NumberOfPlayerCO = poFlight2Course.LeftFlight.NumberOfPlayerCO
                loFlight.NumberOfRequestCaddy = poFlight2Course.LeftFlight.NumberOfRequestCaddy
                loFlight.NumberOfRequestCart = poFlight2Course.LeftFlight.NumberOfRequestCart

                ' Handlers are wired before the flight joins the panel. _RemoveFlight detaches the
                ' same seven handlers, so the two lists must stay in step when an event is added.
                Me._AddFlight(loFlight)

                Me.pnlLeftFlight.Controls.Add(loFlight)

                ' The L_ and R_ request fields are cleared above and set in these two blocks. A
                ' side skipped on this call (no time zone, or maintenance) stays cleared, so
                ' pnlTeeTime_Paint draws no marker for it.
                Me.L_IsCadyRequest = poFlight2Course.LeftFlight.IsCadyRequest
                Me.L_IsGolfCartRequest = poFlight2Course.LeftFlight.IsGolfCartRequest
                Me.L_NumberOfCaddy = poFlight2Course.LeftFlight.NumberOfCaddy
                Me.L_NumberOfCart = poFlight2Course.LeftFlight.NumberOfCart
            End If

            ''right flight
            If (Not poFlight2Course.RightFlight.IsMaintenance) Then
                ' Mirrors the left side exactly, filling pnlRightFlight and the R_ request fields
                ' instead.
                loFlight = Me._GetFlight(poFlight2Course, poFlight2Course.RightFlight)
                loFlight.IsCaddyAssignment = poFlight2Course._IsCaddyAssignment
                loFlight.IsRightClickOverwrite = poFlight2Course._IsRightClickOverwrite
                loFlight.CaddyId = poFlight2Course.RightFlight.CaddyId
                loFlight.CaddyName = poFlight2Course.RightFlight.CaddyName
                loFlight.NumberOfCaddy = poFlight2Course.RightFlight.NumberOfCaddy
                loFlight.NumberOfCart = poFlight2Course.RightFlight.NumberOfCart
                loFlight.NumberOfPlayer = poFlight2Course.RightFlight.NumberOfPlayer
                loFlight.NumberOfPlayerCI = poFlight2Course.RightFlight.NumberOfPlayerCI
                loFlight.NumberOfPlayerCO = poFlight2Course.RightFlight.NumberOfPlayerCO
                loFlight.NumberOfRequestCaddy = poFlight2Course.RightFlight.NumberOfRequestCaddy
                loFlight.NumberOfRequestCart = poFlight2Course.RightFlight.NumberOfRequestCart

                Me._AddFlight(loFlight)

                Me.pnlRightFlight.Controls.Add(loFlight)

                Me.R_IsCadyRequest = poFlight2Course.RightFlight.IsCadyRequest
                Me.R_IsGolfCartRequest = poFlight2Course.RightFlight.IsGolfCartRequest
                Me.R_NumberOfCaddy = poFlight2Course.RightFlight.NumberOfCaddy
                Me.R_NumberOfCart = poFlight2Course.RightFlight.NumberOfCart
            End If
        End If

        ' Invalidate makes pnlTeeTime_Paint run again with the new background and request fields.
        Me.pnlTeeTime.Invalidate()
    End Sub

    ''' <summary>
    ''' menghilangkan flight yang ada di kiri atau kanan
    ''' </summary>
    ''' <param name="peWhichFlight"></param>
    ''' <remarks></remarks>
    Public Sub R_RemoveFlight(ByVal peWhichFlight As eWhichFlight)

        ' The request fields are not reset here, so markers drawn by pnlTeeTime_Paint remain until
        ' R_AddFlight sets the fields again.
        Select Case peWhichFlight
            Case eWhichFlight.LeftFlight
                Me._RemoveFlight(Me.pnlLeftFlight)
            Case eWhichFlight.RightFlight
                Me._RemoveFlight(Me.pnlRightFlight)
            Case eWhichFlight.AllFlight
                Me._RemoveFlight(Me.pnlLeftFlight)
                Me._RemoveFlight(Me.pnlRightFlight)
        End Select

        Me.pnlTeeTime.Invalidate()
    End Sub

    ''' <summary>
    ''' unselect all
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub R_UnSelectAll()

        ' Forwards to the flight in each panel and skips any panel that is empty.
        If (Me.pnlLeftFlight.Controls.Count > 0) Then
            CType(Me.pnlLeftFlight.Controls(0), R_GolfFlight).R_UnSelectAll()
        End If

        If (Me.pnlRightFlight.Controls.Count > 0) Then
            CType(Me.pnlRightFlight.Controls(0), R_GolfFlight).R_UnSelectAll()
        End If
    End Sub

#End Region

#Region "Private Function and Sub"

    ''' <summary>
    ''' menambahkan flight
    ''' </summary>
    ''' <param name="poFlight">flight yang akan ditambahkan</param>
    ''' <remarks></remarks>
    Private Sub _AddFlight(ByVal poFlight As R_GolfFlight)

        ' Subscribes this row to all seven flight events so each can be re-raised through the
        ' proxy handlers; no other setup of the flight happens here.
        AddHandler poFlight.R_FlightInfo, AddressOf Me._OnFlightInfo
        AddHandler poFlight.R_FlightButton, AddressOf Me._OnFlightButton
        AddHandler poFlight.R_CaddyAssignment, AddressOf Me._OnCaddyAssignment
        AddHandler poFlight.R_DragDropAction, AddressOf Me._OnDragDropAction
        AddHandler poFlight.R_SwapAction, AddressOf Me._OnSwapAction
        AddHandler poFlight.R_SlotInfo, AddressOf Me._OnSlotInfo
        AddHandler poFlight.R_BlockUnBlockAction, AddressOf Me._OnBlockUnBlockAction

    End Sub

    ''' <summary>
    ''' menghilangkan flight yang ada di panel
    ''' </summary>
    ''' <param name="poPanel"></param>
    ''' <remarks></remarks>
    Private Sub _RemoveFlight(ByVal poPanel As Panel)
        Dim loFlight As R_GolfFlight

        ''cek poPanel
        If (poPanel.Controls.Count > 0) Then
            ' The flight's slots 1 to 4 are removed before its handlers are detached and the
            ' flight is disposed, and only then is the panel emptied.
            loFlight = CType(poPanel.Controls(0), R_GolfFlight)

            loFlight.R_RemoveSlot(1, 2, 3, 4)

            ' Detaching these handlers stops the disposed flight's event delegates from still
            ' pointing back to this row.
            RemoveHandler loFlight.R_FlightInfo, AddressOf Me._OnFlightInfo
            RemoveHandler loFlight.R_FlightButton, AddressOf Me._OnFlightButton
            RemoveHandler loFlight.R_CaddyAssignment, AddressOf Me._OnCaddyAssignment
            RemoveHandler loFlight.R_DragDropAction, AddressOf Me._OnDragDropAction
            RemoveHandler loFlight.R_SwapAction, AddressOf Me._OnSwapAction
            RemoveHandler loFlight.R_SlotInfo, AddressOf Me._OnSlotInfo
            RemoveHandler loFlight.R_BlockUnBlockAction, AddressOf Me._OnBlockUnBlockAction

            poPanel.Controls.Remove(loFlight)
            loFlight.Dispose()
            loFlight = Nothing

            poPanel.Controls.Clear()
        End If

    End Sub

#Region "Event Handler Proxy"

    ''' <summary>
    ''' proxy ke slot
    ''' </summary>
    ''' <param name="poSlotInfo"></param>
    ''' <remarks></remarks>
    Private Sub _OnSlotInfo(ByVal poSlotInfo As R_GolfSlot.C_SlotInfo)
        ' This proxy and the six below only re-raise their arguments unchanged; none of them
        ' filters or alters anything.
        RaiseEvent R_SlotInfo(poSlotInfo)
    End Sub

    ''' <summary>
    ''' event handler ke atas lagi
    ''' </summary>
    ''' <param name="poFlightInfo"></param>
    ''' <remarks></remarks>
    Private Sub _OnFlightInfo(ByVal poFlightInfo As R_GolfFlight.C_FlightInfo)
        RaiseEvent R_FlightInfo(poFlightInfo)
    End Sub

    ''' <summary>
    ''' event handler ke atas lagi
    ''' </summary>
    ''' <param name="poFlightInfo"></param>
    ''' <remarks></remarks>
    Private Sub _OnFlightButton(ByVal poFlightInfo As R_GolfFlight.C_FlightInfo)
        RaiseEvent R_FlightButton(poFlightInfo)
    End Sub

    ''' <summary>
    ''' event handler ke atas lagi
    ''' </summary>
    ''' <param name="poCaddyAssignmentInfo"></param>
    ''' <remarks></remarks>
    Private Sub _OnCaddyAssignment(ByVal poCaddyAssignmentInfo As R_GolfFlight.C_CaddyAssigmentInfo)
        RaiseEvent R_CaddyAssignment(poCaddyAssignmentInfo)
    End Sub

    ''' <summary>
    ''' event handler ke atas lagi
    ''' </summary>
    ''' <param name="poDragFromInfo"></param>
    ''' <param name="poDropToInfo"></param>
    ''' <param name="plCancel"></param>
    ''' <remarks></remarks>
    Private Sub _OnDragDropAction(ByVal poDragFromInfo As R_GolfFlight.C_DragFromInfo, ByVal poDropToInfo As R_GolfFlight.C_DropToInfo, ByRef plCancel As Boolean)
        RaiseEvent R_DragDropAction(poDragFromInfo, poDropToInfo, plCancel)
    End Sub

    ''' <summary>
    ''' event handller ke atas lagi
    ''' </summary>
    ''' <param name="poSwapFromInfo"></param>
    ''' <param name="poSwapToInfo"></param>
    ''' <param name="plCancel"></param>
    ''' <remarks></remarks>
    Private Sub _OnSwapAction(ByVal poSwapFromInfo As R_GolfFlight.C_SwapFromInfo, ByVal poSwapToInfo As R_GolfFlight.C_SwapToInfo, ByRef plCancel As Boolean)
        RaiseEvent R_SwapAction(poSwapFromInfo, poSwapToInfo, plCancel)
    End Sub


    ''' <summary>
    ''' event handler ke atas lagi
    ''' </summary>
    ''' <param name="plIsBlock"></param>
    ''' <param name="poFlights"></param>
    ''' <remarks></remarks>
    Private Sub _OnBlockUnBlockAction(ByVal plIsBlock As Boolean, ByVal poFlights As List(Of R_GolfFlight))
        RaiseEvent R_BlockUnBlockAction(plIsBlock, poFlights)
    End Sub

#End Region

    ''' <summary>
    ''' get flight
    ''' </summary>
    ''' <param name="poFlight2Course"></param>
    ''' <param name="poDTOFlight"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _GetFlight(ByVal poFlight2Course As R_GolfDTO2Course, ByVal poDTOFlight As R_GolfDTOFlight) As R_GolfFlight
        ' Builds the flight against the _GR field directly rather than ParentGolfReserv, so it
        ' depends on the public constructor having set _GR.
        Dim loGolfFlight As New R_GolfFlight(Me._GR)
        Dim loGolfSlot1 As R_GolfSlot

        With loGolfFlight
            ._ToolTip = Me._ToolTip
            ._IsSwapWarning = Me._IsSwapWarning

            ''parentnya
            If (Not poFlight2Course Is Nothing) Then
                .R_CourseDate = poFlight2Course.CourseDate
                .R_TeeTime = poFlight2Course.TeeTime
                .R_TimeZone = poFlight2Course.TimeZone
                .R_IsDayOff = poFlight2Course.IsDayOff
                .R_IsCaptainTime = poFlight2Course.IsCaptainTime
            End If

            ''flightnya
            If (Not poDTOFlight Is Nothing) Then
                .R_Course = poDTOFlight.Course
                .R_CourseName = poDTOFlight.CourseName
                .R_IsMaintenance = poDTOFlight.IsMaintenance
                .R_IsBlock = poDTOFlight.IsBlock
                .R_AgentId = poDTOFlight.AgentId

                ' When called from R_AddFlight this test always passes, because maintenance sides
                ' are skipped before _GetFlight is called.
                If (Not .R_IsMaintenance) Then
                    ' Slots 1 to 4 are added in order and any that is Nothing is skipped, so a DTO
                    ' with only Slot1 and Slot3 gives a flight with two slots. Each slot receives
                    ' the flight-level caddy and player counts rather than values of its own.
                    If (Not poDTOFlight.Slot1 Is Nothing) Then
                        loGolfSlot1 = Me._GetSlot(poDTOFlight.Slot1)
                        loGolfFlight.R_AddSlot(loGolfSlot1)
                        loGolfSlot1.IsCaddyAssignment = poFlight2Course._IsCaddyAssignment
                        loGolfSlot1.CaddyId = poDTOFlight.CaddyId
                        loGolfSlot1.CaddyName = poDTOFlight.CaddyName
                        loGolfSlot1.NumberOfCaddy = poDTOFlight.NumberOfCaddy
                        loGolfSlot1.NumberOfCart = poDTOFlight.NumberOfCart
                        loGolfSlot1.NumberOfPlayer = poDTOFlight.NumberOfPlayer
                        loGolfSlot1.NumberOfPlayerCI = poDTOFlight.NumberOfPlayerCI
                        loGolfSlot1.NumberOfPlayerCO = poDTOFlight.NumberOfPlayerCO
                        loGolfSlot1.NumberOfRequestCaddy = poDTOFlight.NumberOfRequestCaddy
                        loGolfSlot1.NumberOfRequestCart = poDTOFlight.NumberOfRequestCart
                    End If

                    If (Not poDTOFlight.Slot2 Is Nothing) Then
                        loGolfSlot1 = Me._GetSlot(poDTOFlight.Slot2)
                        loGolfFlight.R_AddSlot(loGolfSlot1)
                        loGolfSlot1.IsCaddyAssignment = poFlight2Course._IsCaddyAssignment
                        loGolfSlot1.CaddyId = poDTOFlight.CaddyId
                        loGolfSlot1.CaddyName = poDTOFlight.CaddyName
                        loGolfSlot1.NumberOfCaddy = poDTOFlight.NumberOfCaddy
                        loGolfSlot1.NumberOfCart = poDTOFlight.NumberOfCart
                        loGolfSlot1.NumberOfPlayer = poDTOFlight.NumberOfPlayer
                        loGolfSlot1.NumberOfPlayerCI = poDTOFlight.NumberOfPlayerCI
                        loGolfSlot1.NumberOfPlayerCO = poDTOFlight.NumberOfPlayerCO
                        loGolfSlot1.NumberOfRequestCaddy = poDTOFlight.NumberOfRequestCaddy
                        loGolfSlot1.NumberOfRequestCart = poDTOFlight.NumberOfRequestCart
                    End If

                    If (Not poDTOFlight.Slot3 Is Nothing) Then
                        loGolfSlot1 = Me._GetSlot(poDTOFlight.Slot3)
                        loGolfFlight.R_AddSlot(loGolfSlot1)
                        loGolfSlot1.IsCaddyAssignment = poFlight2Course._IsCaddyAssignment
                        loGolfSlot1.CaddyId = poDTOFlight.CaddyId
                        loGolfSlot1.CaddyName = poDTOFlight.CaddyName
                        loGolfSlot1.NumberOfCaddy = poDTOFlight.NumberOfCaddy
                        loGolfSlot1.NumberOfCart = poDTOFlight.NumberOfCart
                        loGolfSlot1.NumberOfPlayer = poDTOFlight.NumberOfPlayer
                        loGolfSlot1.NumberOfPlayerCI = poDTOFlight.NumberOfPlayerCI
                        loGolfSlot1.NumberOfPlayerCO = poDTOFlight.NumberOfPlayerCO
                        loGolfSlot1.NumberOfRequestCaddy = poDTOFlight.NumberOfRequestCaddy
                        loGolfSlot1.NumberOfRequestCart = poDTOFlight.NumberOfRequestCart
                    End If

                    If (Not poDTOFlight.Slot4 Is Nothing) Then
                        loGolfSlot1 = Me._GetSlot(poDTOFlight.Slot4)
                        loGolfFlight.R_AddSlot(loGolfSlot1)
                        loGolfSlot1.IsCaddyAssignment = poFlight2Course._IsCaddyAssignment
                        loGolfSlot1.CaddyId = poDTOFlight.CaddyId
                        loGolfSlot1.CaddyName = poDTOFlight.CaddyName
                        loGolfSlot1.NumberOfCaddy = poDTOFlight.NumberOfCaddy
                        loGolfSlot1.NumberOfCart = poDTOFlight.NumberOfCart
                        loGolfSlot1.NumberOfPlayer = poDTOFlight.NumberOfPlayer
                        loGolfSlot1.NumberOfPlayerCI = poDTOFlight.NumberOfPlayerCI
                        loGolfSlot1.NumberOfPlayerCO = poDTOFlight.NumberOfPlayerCO
                        loGolfSlot1.NumberOfRequestCaddy = poDTOFlight.NumberOfRequestCaddy
                        loGolfSlot1.NumberOfRequestCart = poDTOFlight.NumberOfRequestCart
                    End If
                End If
            End If

            ' Fill docking sizes the flight to its panel, whose height the constructor sets from
            ' the display mode.
            .Dock = DockStyle.Fill

        End With

        Return loGolfFlight
    End Function

    ''' <summary>
    ''' for gsa i
    ''' </summary>
    ''' <param name="poDTOSlot"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _GetSlot(ByVal poDTOSlot As R_GolfDTOSlot) As R_GolfSlot
        ' Copies the reservation, player and rate fields from the DTO slot onto a new R_GolfSlot
        ' tied to _GR. The caddy and count fields are not set here; _GetFlight assigns them after
        ' the slot is added.
        Dim loGolfSlot As New R_GolfSlot(Me._GR)

        ''get golf slot
        With poDTOSlot

            With loGolfSlot
                ._ToolTip = Me._ToolTip
                .R_HoleSequence = poDTOSlot.HoleSequence
                .R_NumberOfHoles = poDTOSlot.NumberOfHoles
                .R_ReservationName = poDTOSlot.ReservationName
                .R_ReservationNumber = poDTOSlot.ReservationNumber
                .R_ReservationStatus = poDTOSlot.ReservationStatus
                .R_ReservationType = poDTOSlot.ReservationType
                .R_PlayerStatus = poDTOSlot.PlayerStatus
                .R_PlayerSequence = poDTOSlot.PlayerSequence
                .R_AgentId = poDTOSlot.AgentId
                .R_PlayerType = poDTOSlot.PlayerType
                ._PassportNo = poDTOSlot.PassportNo
                .RateCode = poDTOSlot.RateCode
                ._RateName = poDTOSlot.RateName
                ._RateType = poDTOSlot.RateType
                ._DiscountCardNo = poDTOSlot.DiscountCardNo
                ._ReservedBy = poDTOSlot.ReservedBy
                ._EventName = poDTOSlot.EventName
                ._MemberId = poDTOSlot.MemberId
                ._PlayerFirstName = poDTOSlot.PlayerFirstName
                ._PlayerLastName = poDTOSlot.PlayerLastName
                .IsCadyRequest = poDTOSlot.IsCadyRequest

            End With

        End With

        Return loGolfSlot
    End Function

    ''' <summary>
    ''' Sets the background colour, then draws up to four 10x10 markers along y=34, but only in
    ''' Normal display mode. The left caddy circle sits at x=4, the left cart square at x=18, the
    ''' right caddy circle at x=40 and the right cart square at x=54.
    ''' </summary>
    Private Sub pnlTeeTime_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles pnlTeeTime.Paint

        Dim DrawSolidBrushRedL As System.Drawing.Brush
        Dim LDrawSolidBrushRedSqr As System.Drawing.Brush
        Dim LDrawSolidBrushRed As System.Drawing.Brush
        Dim DrawSolidBrushRedR As System.Drawing.Brush

        ''SET COLOR BACKGROUND IF ADDITIONAL TEETIME
        If Me._IsAdditionalTeeTime = True Then
            ' An additional tee time is shown on silver; every other row uses the fixed light
            ' blue-grey.
            pnlTeeTime.BackColor = System.Drawing.Color.Silver
        Else
            pnlTeeTime.BackColor = System.Drawing.Color.FromArgb(211, 215, 238)
        End If

        ' Goes through ParentGolfReserv so the display mode is read from the owning reservation's
        ' global settings.
        If ParentGolfReserv._GlobalGolfVariable.R_DisplayMode = R_GolfReservation.eDisplayMode.Normal Then
            ' Red marks a request and green marks a count above zero. The count test runs second,
            ' so green wins when both hold: L_IsCadyRequest True with L_NumberOfCaddy 2 gives a
            ' green circle, while True with 0 gives red.
            If L_IsCadyRequest = True OrElse L_NumberOfCaddy > 0 Then
                If L_IsCadyRequest = True Then
                    LDrawSolidBrushRed = System.Drawing.Brushes.Red
                End If

                If L_NumberOfCaddy > 0 Then
                    LDrawSolidBrushRed = System.Drawing.Brushes.Green
                End If
            End If

            If R_IsCadyRequest = True OrElse R_NumberOfCaddy > 0 Then
                If R_IsCadyRequest = True Then
                    DrawSolidBrushRedR = System.Drawing.Brushes.Red
                End If

                If R_NumberOfCaddy > 0 Then
                    DrawSolidBrushRedR = System.Drawing.Brushes.Green
                End If
            End If

            If L_IsGolfCartRequest = True OrElse L_NumberOfCart > 0 Then
                If L_IsGolfCartRequest = True Then
                    LDrawSolidBrushRedSqr = System.Drawing.Brushes.Red
                End If

                If L_NumberOfCart > 0 Then
                    LDrawSolidBrushRedSqr = System.Drawing.Brushes.Green
                End If
            End If

            ' DrawSolidBrushRedL holds the right side's cart brush, used for the square at x=54.
            If R_IsGolfCartRequest = True OrElse R_NumberOfCart > 0 Then
                If R_IsGolfCartRequest = True Then
                    DrawSolidBrushRedL = System.Drawing.Brushes.Red
                End If

                If R_NumberOfCart > 0 Then
                    DrawSolidBrushRedL = System.Drawing.Brushes.Green
                End If
            End If

            ' Each draw repeats the condition that chose its brush, so a brush is used only after
            ' one of the branches above has assigned it.
            If L_IsCadyRequest = True OrElse L_NumberOfCaddy > 0 Then
                e.Graphics.FillEllipse(LDrawSolidBrushRed, New Rectangle(4, 34, 10, 10))
            End If

            If L_IsGolfCartRequest = True OrElse L_NumberOfCart > 0 Then
                e.Graphics.FillRectangle(LDrawSolidBrushRedSqr, New Rectangle(18, 34, 10, 10))
            End If

            If R_IsCadyRequest = True OrElse R_NumberOfCaddy > 0 Then
                e.Graphics.FillEllipse(DrawSolidBrushRedR, New Rectangle(40, 34, 10, 10))
            End If

            If R_IsGolfCartRequest = True OrElse R_NumberOfCart > 0 Then
                e.Graphics.FillRectangle(DrawSolidBrushRedL, New Rectangle(54, 34, 10, 10))
            End If
        End If
    End Sub

#End Region

#Region "Private variable"
    ''' <summary>
    ''' These L_ fields hold the left side's state and the R_ fields below hold the right side's,
    ''' filled from LeftFlight and RightFlight in R_AddFlight; here R_ means right, unlike the
    ''' public R_ members.
    ''' </summary>
    Private L_IsCadyRequest As Boolean
    Private L_IsGolfCartRequest As Boolean
    Private L_NumberOfCaddy As Integer
    Private L_NumberOfCart As Integer

    Private R_IsCadyRequest As Boolean
    Private R_IsGolfCartRequest As Boolean
    Private R_NumberOfCaddy As Integer
    Private R_NumberOfCart As Integer

#End Region

#Region "Constructor/Destructor"
    ''' <summary>
    ''' Kept private so a row is built only through the public constructor with its owner; that
    ''' constructor chains here for designer initialisation.
    ''' </summary>
    Private Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal poControl As R_GolfReservation)
        'Call Private New
        Me.New()

        Me._GR = poControl

        ' Height follows the display mode: 33 in Simple and 74 in every other mode. It is applied
        ' to the row and both flight panels, so docked flights fill the same height.
        Select Case _GR._GlobalGolfVariable.R_DisplayMode
            Case R_GolfReservation.eDisplayMode.Simple
                Me.Height = 33
                pnlLeftFlight.Height = 33
                pnlRightFlight.Height = 33
            Case Else
                Me.Height = 74
                pnlLeftFlight.Height = 74
                pnlRightFlight.Height = 74
        End Select

    End Sub

#End Region

End Class
