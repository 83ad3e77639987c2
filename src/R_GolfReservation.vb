' Shows a scrolling list of tee-time rows, one R_Golf2Course control per tee time, each holding a
' left-course and a right-course flight, and turns the rows' clicks, right-clicks, drags, swaps
' and block gestures into this control's own public events with flat parameter structures.
' R_AddFlights loads the whole list: it sets the display mode, asks the host for agents, rebuilds
' the context menu, clears old rows and creates new ones, while R_Update2Course replaces one row
' in place. Row events first store what was clicked in private parameter fields and show only the
' menu items that apply; the later menu click raises the host event from those fields. Selections
' live in the shared _GlobalGolfVariable and are cleared after each action, and the panel's scroll
' position is saved before and restored after every raised event.
Option Compare Text
Imports Telerik.WinControls.UI
Imports R_Common

Partial Public Class R_GolfReservation
    Implements System.ComponentModel.ISupportInitialize

#Region " Declaration "
    ''' <summary>
    ''' Shared state between this control and its rows: display mode, the agent list, and the
    ''' current slot, cell, block and unblock selections that the handlers below read and clear. The
    ''' constructor creates it with a reference back to this control.
    ''' </summary>
    Friend _GlobalGolfVariable As R_IGlobalGolfVariable
    ''' <summary>
    ''' Number of rows that hold at least one slot on either course. R_AddFlights and
    ''' R_Update2Course adjust it, R_RemoveAllFlight resets it, and _OnFlightInfo offers the
    ''' full-day item only while it is zero.
    ''' </summary>
    Private _TotalLifeFlight As Integer
    ''' <summary>
    ''' Rows keyed by tee time, trimmed and upper-cased. The dictionary uses the default ordinal
    ''' comparer, which Option Compare Text does not affect, so every key must be normalised the
    ''' same way before lookup.
    ''' </summary>
    Private _Golf2CourseColl As System.Collections.Generic.Dictionary(Of String, R_Golf2Course)
    ''' <summary>
    ''' When True, right-clicks are handed to the host as R_SlotRightClick or R_CellRightClick
    ''' instead of opening the built-in menu, and the blocking menu offers walk-in items instead of
    ''' new reservations.
    ''' </summary>
    Private _IsRightClickOverwrite As Boolean
    Private _IsSwapWarning As Boolean
    ''' <summary>
    ''' One tooltip instance, given to every row created in R_AddFlights.
    ''' </summary>
    Private _ToolTip As System.Windows.Forms.ToolTip

    ''' <summary>
    ''' Maintenance state of each course, taken from the first DTO in a load that has a flight on
    ''' that side and then stamped onto every later flight on that side. If a new load has no flight
    ''' on one side, the value from the previous load stays.
    ''' </summary>
    Private _IsLeftCourseMaintenance As Boolean
    Private _isRightCourseMaintenance As Boolean

#End Region

#Region "Public Enum"
    ''' <summary>
    ''' Stored in shared state by R_AddFlights; Simple uses a smaller scroll step than Normal (28
    ''' against 54 pixels).
    ''' </summary>
    Public Enum eDisplayMode
        Normal = 1
        Simple = 2
    End Enum
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Caddy-assignment mode: right-click menus show only the show-player and print items, and slot
    ''' right-clicks always open the menu, even when R_IsRightClickOverwrite is on.
    ''' </summary>
    Public Property R_IsCaddyAssignment As Boolean

    ''' <summary>
    ''' Background and font colours per reservation status; the Category attribute groups them
    ''' together in the designer's property grid.
    ''' </summary>
    <System.ComponentModel.Category("Sollania_Color_Status")> _
    Public Property R_ColorReserve As System.Drawing.Color = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(222, Byte), Integer))
    <System.ComponentModel.Category("Sollania_Color_Status")> _
    Public Property R_FontColorReserve As System.Drawing.Color = System.Drawing.Color.Black
    <System.ComponentModel.Category("Sollania_Color_Status")> _
    Public Property R_ColorCheckIn As System.Drawing.Color = System.Drawing.Color.FromArgb(CType(CType(136, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(65, Byte), Integer))
    <System.ComponentModel.Category("Sollania_Color_Status")> _
    Public Property R_FontColorCheckIn As System.Drawing.Color = System.Drawing.Color.Black
    <System.ComponentModel.Category("Sollania_Color_Status")> _
    Public Property R_ColorCheckOut As System.Drawing.Color = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(219, Byte), Integer))
    <System.ComponentModel.Category("Sollania_Color_Status")> _
    Public Property R_FontColorCheckOut As System.Drawing.Color = System.Drawing.Color.Black

    ''' <summary>
    ''' Creates the empty row dictionary, the shared tooltip and the shared state; no rows exist
    ''' until R_AddFlights runs.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        _TotalLifeFlight = 0
        _Golf2CourseColl = New Dictionary(Of String, R_Golf2Course)
        pnlMain.SetAutoScrollMargin(0, 0)
        _IsRightClickOverwrite = False
        _IsSwapWarning = False

        ' Both scroll steps start at 91 pixels; R_AddFlights later changes SmallChange to 28 or
        ' 54, while LargeChange stays 91. The drag auto-scroll timer moves by SmallChange on each
        ' tick.
        pnlMain.VerticalScroll.SmallChange = 91
        pnlMain.VerticalScroll.LargeChange = 91

        _ToolTip = New System.Windows.Forms.ToolTip

        _ToolTip.IsBalloon = True

        'New tooltip will show only after previous one hidden and mouse move over new control 
        _ToolTip.InitialDelay = 100
        _ToolTip.ReshowDelay = 50
        _ToolTip.AutoPopDelay = 5000

        ' The field has no initializer, so it is still Nothing here and a new shared-state object
        ' is always created and bound to this control.
        If _GlobalGolfVariable Is Nothing Then
            _GlobalGolfVariable = New R_GlobalGolfVariable(Me)
        End If
    End Sub

    ''' <summary>
    ''' Called by designer code around property setup; neither method does anything here.
    ''' </summary>
    Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
    End Sub
    Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
    End Sub

#End Region

#Region "Public Property"

    ''' <summary>
    ''' Only stored here. It affects this control's right-click routing at once, but rows receive it
    ''' only through the DTOs copied in the next R_AddFlights or R_Update2Course.
    ''' </summary>
    Public Property R_IsRightClickOverwrite() As Boolean
        Get
            Return _IsRightClickOverwrite
        End Get
        Set(value As Boolean)
            _IsRightClickOverwrite = value
        End Set
    End Property

    Public Property R_IsSwapWarning() As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            _IsSwapWarning = False
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the panel's vertical scroll value in pixels. Setting a value outside the
    ''' scrollbar's Minimum..Maximum raises ArgumentOutOfRangeException. The handlers use it to put
    ''' the view back after raising events.
    ''' </summary>
    Public Property R_ScrollPosition() As Integer
        Get
            Return pnlMain.VerticalScroll.Value
        End Get
        Set(value As Integer)
            pnlMain.VerticalScroll.Value = value
        End Set
    End Property


#End Region


#Region "Flight Process"
    ''' <summary>
    ''' Replaces the flights of one row that is already loaded. A Nothing DTO, or a tee time that
    ''' was not in the last R_AddFlights list, changes nothing and creates no row.
    ''' </summary>
    Public Sub R_Update2Course(ByVal poDTO2Course As R_GolfDTO2Course)

        If poDTO2Course Is Nothing Then
        Else
            ' Normalised exactly like the keys stored in R_AddFlights; Trim and ToUpper in either
            ' order give the same string.
            Dim lcKey As String = poDTO2Course.TeeTime.Trim.ToUpper
            If Not _Golf2CourseColl.ContainsKey(lcKey) Then
                Exit Sub
            End If
            ' The host's DTO is stamped with this control's current modes so the replaced row
            ' behaves like the rows built at load time.
            poDTO2Course._IsCaddyAssignment = R_IsCaddyAssignment
            poDTO2Course._IsRightClickOverwrite = _IsRightClickOverwrite

            ' The maintenance state captured at load time overrides whatever the incoming DTO
            ' carries, so one row cannot disagree with the course label.
            If Not poDTO2Course.LeftFlight Is Nothing Then
                poDTO2Course.LeftFlight.IsMaintenance = _IsLeftCourseMaintenance
            End If

            If Not poDTO2Course.RightFlight Is Nothing Then
                poDTO2Course.RightFlight.IsMaintenance = _isRightCourseMaintenance
            End If

            Dim l2Course As R_Golf2Course = _Golf2CourseColl.Item(lcKey)
            ' The row's old contribution is removed before its flights are replaced and its new
            ' one added after. For example, a row with 3 slots counts 1; after an update leaving
            ' it empty, the total drops by 1 and then gains 0. IIf returns Object, which is
            ' converted back to Integer.
            _TotalLifeFlight -= IIf(l2Course.R_GetSlotCount(R_Golf2Course.eWhichFlight.AllFlight) > 0, 1, 0)
            ' Handlers are detached while the flights are replaced and attached again afterwards,
            ' so the row keeps the single set of subscriptions it got at load.
            _Remove2CourseHandler(l2Course)
            l2Course.R_AddFlight(poDTO2Course)
            _TotalLifeFlight += IIf(l2Course.R_GetSlotCount(R_Golf2Course.eWhichFlight.AllFlight) > 0, 1, 0)
            _Add2CourseHandler(l2Course)
        End If

    End Sub

    ''' <summary>
    ''' Full reload. The order matters: the display mode goes into shared state first, the agents
    ''' are requested before the menu is built so the agent sub-items exist, and the old rows are
    ''' removed before new rows are created in list order.
    ''' </summary>
    Public Sub R_AddFlights(ByVal poDTO2Courses As System.Collections.Generic.List(Of R_GolfDTO2Course), Optional ByVal peDisplayMode As eDisplayMode = eDisplayMode.Normal)
        _GlobalGolfVariable.R_DisplayMode = peDisplayMode
        If peDisplayMode = eDisplayMode.Simple Then
            ' The scroll step roughly follows the row height of the chosen mode: 28 pixels in
            ' Simple mode and 54 in Normal mode.
            pnlMain.VerticalScroll.SmallChange = 28
        Else
            pnlMain.VerticalScroll.SmallChange = 54
        End If

        ' The agent list is emptied and passed to R_LoadAgent subscribers to fill in. If nothing
        ' subscribes, the Blocking item gets no agent sub-items.
        _GlobalGolfVariable.R_Agents.Clear()
        RaiseEvent R_LoadAgent(_GlobalGolfVariable.R_Agents)
        ' A new context menu replaces the previous one on every load.
        _InstantiateContextMenu()
        R_RemoveAllFlight()

        ' These flags make only the first DTO that has a flight on each side set that side's label
        ' and maintenance state.
        Dim lb2CourseLblLeftCourse As Boolean = False
        Dim lb2CourseLblRightCourse As Boolean = False

        For Each po2Course As R_GolfDTO2Course In poDTO2Courses
            po2Course._IsCaddyAssignment = R_IsCaddyAssignment
            po2Course._IsRightClickOverwrite = _IsRightClickOverwrite

            If lb2CourseLblLeftCourse = True Then
                If Not po2Course.LeftFlight Is Nothing Then
                    po2Course.LeftFlight.IsMaintenance = _IsLeftCourseMaintenance
                End If

            Else
                ' The label shows the course name, with " (Maintenance)" added when that first
                ' flight is under maintenance. The left name is trimmed before the suffix is
                ' added; the right name is not.
                If Not po2Course.LeftFlight Is Nothing Then
                    Me.lblLeftCourse.Text = po2Course.LeftFlight.CourseName
                    _IsLeftCourseMaintenance = po2Course.LeftFlight.IsMaintenance
                    If _IsLeftCourseMaintenance Then
                        Me.lblLeftCourse.Text = Me.lblLeftCourse.Text.Trim & " (Maintenance)"
                    End If
                    lb2CourseLblLeftCourse = True
                End If
            End If

            If lb2CourseLblRightCourse = True Then
                If Not po2Course.RightFlight Is Nothing Then
                    po2Course.RightFlight.IsMaintenance = _isRightCourseMaintenance
                End If
            Else
                If Not po2Course.RightFlight Is Nothing Then
                    Me.lblRightCourse.Text = po2Course.RightFlight.CourseName
                    _isRightCourseMaintenance = po2Course.RightFlight.IsMaintenance
                    If _isRightCourseMaintenance Then
                        Me.lblRightCourse.Text = Me.lblRightCourse.Text & " (Maintenance)"
                    End If
                    lb2CourseLblRightCourse = True
                End If
            End If

            ' Each row gets the shared tooltip and the swap-warning setting before its flights are
            ' added.
            Dim l2Course As R_Golf2Course = New R_Golf2Course(Me)
            l2Course._ToolTip = _ToolTip
            l2Course._IsSwapWarning = _IsSwapWarning

            l2Course.R_AddFlight(po2Course)
            ' The row counts toward _TotalLifeFlight only if it has at least one slot after
            ' R_AddFlight.
            _TotalLifeFlight += IIf(l2Course.R_GetSlotCount(R_Golf2Course.eWhichFlight.AllFlight) > 0, 1, 0)
            _Add2CourseHandler(l2Course)
            ' Tee times must be unique within one list: Dictionary.Add raises ArgumentException on
            ' a repeated key, which ends the load partway through.
            _Golf2CourseColl.Add(po2Course.TeeTime.ToUpper.Trim, l2Course)
            pnlMain.Controls.Add(l2Course)
        Next

    End Sub

    ''' <summary>
    ''' Removes every row. The loop runs from the last index down because RemoveAt shifts the later
    ''' controls down by one.
    ''' </summary>
    Public Sub R_RemoveAllFlight()

        Dim lnCount As Integer = pnlMain.Controls.Count
        If (lnCount > 0) Then
            Dim lo2Course As R_Golf2Course
            For llx As Integer = lnCount - 1 To 0 Step -1
                ' The implicit narrowing from Control means pnlMain must hold only R_Golf2Course
                ' rows; any other control here raises InvalidCastException.
                lo2Course = pnlMain.Controls.Item(llx)
                ' Handlers are detached before disposal so this control keeps no subscription on a
                ' row it has thrown away.
                _Remove2CourseHandler(lo2Course)
                lo2Course.R_RemoveFlight(R_Golf2Course.eWhichFlight.AllFlight)

                If _Golf2CourseColl.ContainsKey(lo2Course.R_TeeTime) Then
                    _Golf2CourseColl.Remove(lo2Course.R_TeeTime)
                End If

                pnlMain.Controls.RemoveAt(llx)
                lo2Course.Dispose()
            Next
            lo2Course = Nothing
        End If

        ' This runs even when the panel was already empty, so the count, dictionary and panel are
        ' always left cleared, including any dictionary keys the loop could not match.
        _TotalLifeFlight = 0
        _Golf2CourseColl.Clear()
        pnlMain.Controls.Clear()

    End Sub

#End Region 'Add Flights

#Region " 2Course EventHandler "
    ''' <summary>
    ''' Subscribes this control to the seven row events. The list must stay identical to
    ''' _Remove2CourseHandler, or rows removed later would still hold subscriptions.
    ''' </summary>
    Private Sub _Add2CourseHandler(ByVal po2Course As R_Golf2Course)
        AddHandler po2Course.R_FlightInfo, AddressOf _OnFlightInfo
        AddHandler po2Course.R_FlightButton, AddressOf _OnFlightButton
        AddHandler po2Course.R_CaddyAssignment, AddressOf _OnCaddyAssignment
        AddHandler po2Course.R_DragDropAction, AddressOf _OnDragDropAction
        AddHandler po2Course.R_SwapAction, AddressOf _OnSwapAction
        AddHandler po2Course.R_SlotInfo, AddressOf _OnSlotInfo
        AddHandler po2Course.R_BlockUnblockAction, AddressOf _OnBlockUnBlockAction
    End Sub

    Private Sub _Remove2CourseHandler(ByVal po2Course As R_Golf2Course)
        RemoveHandler po2Course.R_FlightInfo, AddressOf _OnFlightInfo
        RemoveHandler po2Course.R_FlightButton, AddressOf _OnFlightButton
        RemoveHandler po2Course.R_CaddyAssignment, AddressOf _OnCaddyAssignment
        RemoveHandler po2Course.R_DragDropAction, AddressOf _OnDragDropAction
        RemoveHandler po2Course.R_SwapAction, AddressOf _OnSwapAction
        RemoveHandler po2Course.R_SlotInfo, AddressOf _OnSlotInfo
        RemoveHandler po2Course.R_BlockUnblockAction, AddressOf _OnBlockUnBlockAction
    End Sub

#End Region

#Region "Context Menu"

    ''' <summary>
    ''' Declared WithEvents so the Popup and Collapse handlers at the end of the class follow each
    ''' new menu created by _InstantiateContextMenu.
    ''' </summary>
    Private WithEvents _MnuCtxMenuRoom As System.Windows.Forms.ContextMenu
    Private _mnuSlotShowReservation, _mnuSlotShowPlayer, _mnuSlotMoveFlight As System.Windows.Forms.MenuItem
    Private _mnuSlotMovePlayer As System.Windows.Forms.MenuItem
    Private _mnuCellNewRegularReservation, _mnuCellNewHalfDayMorning, _mnuCellNewHalfDayAfternoon, _mnuCellNewHalfDayNight, _mnuCellNewFullDay As System.Windows.Forms.MenuItem
    Private _mnuCellNewRegularReservation9, _mnuCellNewHalfDayMorning9, _mnuCellNewHalfDayAfternoon9, _mnuCellNewHalfDayNight9 As System.Windows.Forms.MenuItem
    Private _mnuRefreshAll As New System.Windows.Forms.MenuItem
    Private _mnuBlocking As New System.Windows.Forms.MenuItem
    Private _mnuUnBlocking As New System.Windows.Forms.MenuItem
    Private _mnuWalkInGuest, _mnuWalkInGuest9 As System.Windows.Forms.MenuItem
    Private _mnuPrint As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Each value is kept in a menu item's Tag and passed back in the host events, so the host
    ''' knows which command was chosen.
    ''' </summary>
    Public Enum eMenuId
        ShowReservation
        ShowPlayer
        MoveFlight
        MovePlayer
        NewRegularReservation
        NewHalfDayMorning
        NewHalfDayAfternoon
        NewHalfDayNight
        NewFullDay
        NewRegularReservation9
        NewHalfDayMorning9
        NewHalfDayAfternoon9
        NewHalfDayNight9
        NewFreeBlock
        RefreshAll
        Blocking
        UnBlocking
        WalkInGuest
        WalkInGuest9
        Print
    End Enum

    ''' <summary>
    ''' Builds one flat menu with all items. Every path that shows it first hides everything through
    ''' _InvisibleMenuItem and then unhides only what applies, so the order here only sets the
    ''' display order.
    ''' </summary>
    Private Sub _InstantiateContextMenu()
        _MnuCtxMenuRoom = New System.Windows.Forms.ContextMenu()
        _mnuSlotShowReservation = _AddMenuItem(_GetResources("_ShowReservation"), eMenuId.ShowReservation)
        _mnuSlotShowPlayer = _AddMenuItem(_GetResources("_ShowPlayer"), eMenuId.ShowPlayer)
        _mnuSlotMoveFlight = _AddMenuItem(_GetResources("_MoveFlight"), eMenuId.MoveFlight)
        _mnuSlotMovePlayer = _AddMenuItem(_GetResources("_MovePlayer"), eMenuId.MovePlayer)

        _mnuCellNewRegularReservation = _AddMenuItem(_GetResources("_NewRegularReservation"), eMenuId.NewRegularReservation)
        _mnuCellNewHalfDayMorning = _AddMenuItem(_GetResources("_NewHalfDayMorning"), eMenuId.NewHalfDayMorning)
        _mnuCellNewHalfDayAfternoon = _AddMenuItem(_GetResources("_NewHalfDayAfternoon"), eMenuId.NewHalfDayAfternoon)
        _mnuCellNewHalfDayNight = _AddMenuItem(_GetResources("_NewHalfDayNight"), eMenuId.NewHalfDayNight)
        _mnuCellNewFullDay = _AddMenuItem(_GetResources("_NewFullDay"), eMenuId.NewFullDay)

        _mnuCellNewRegularReservation9 = _AddMenuItem(_GetResources("_NewRegularReservation9"), eMenuId.NewRegularReservation9)
        _mnuCellNewHalfDayMorning9 = _AddMenuItem(_GetResources("_NewHalfDayMorning9"), eMenuId.NewHalfDayMorning9)
        _mnuCellNewHalfDayAfternoon9 = _AddMenuItem(_GetResources("_NewHalfDayAfternoon9"), eMenuId.NewHalfDayAfternoon9)
        _mnuCellNewHalfDayNight9 = _AddMenuItem(_GetResources("_NewHalfDayNight9"), eMenuId.NewHalfDayNight9)

        _mnuRefreshAll = _AddMenuItem(_GetResources("_Refresh"), eMenuId.RefreshAll)

        _mnuBlocking = _AddMenuItem(_GetResources("_Blocking"), eMenuId.Blocking)
        _mnuUnBlocking = _AddMenuItem(_GetResources("_UnBlocking"), eMenuId.UnBlocking)

        ' Each agent becomes a sub-item of Blocking, with its trimmed name as the caption and its
        ' id in the Tag.
        For Each lo_Agents As R_AgentDTO In _GlobalGolfVariable.R_Agents
            _AddAgentItem(_mnuBlocking, lo_Agents.AgentName.Trim(), lo_Agents.AgentId.Trim())
        Next

        _mnuWalkInGuest = _AddMenuItem(_GetResources("_WalkInGuest"), eMenuId.WalkInGuest)
        _mnuWalkInGuest9 = _AddMenuItem(_GetResources("_WalkInGuest9"), eMenuId.WalkInGuest9)

        _mnuPrint = _AddMenuItem(_GetResources("_Print"), eMenuId.Print)

    End Sub
    ''' <summary>
    ''' Menu captions come from the resource lookup by id, so the texts can change without touching
    ''' this code.
    ''' </summary>
    Private Function _GetResources(pcResourcesId As String) As String
        Return R_Common.R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), pcResourcesId, Nothing, "TallaTec_msgrsc")
    End Function

    ''' <summary>
    ''' The Tag carries the eMenuId that _MenuClick reads back, and every item shares that one click
    ''' handler.
    ''' </summary>
    Private Function _AddMenuItem(ByVal lcCaption As String, ByVal leMenuId As eMenuId) As System.Windows.Forms.MenuItem
        Dim loMnu As System.Windows.Forms.MenuItem = New System.Windows.Forms.MenuItem(lcCaption)
        loMnu.Tag = leMenuId
        _MnuCtxMenuRoom.MenuItems.Add(loMnu)
        AddHandler loMnu.Click, AddressOf _MenuClick
        Return loMnu
    End Function

    ''' <summary>
    ''' Agent sub-items go to _AgentClick instead of _MenuClick, and their Tag holds the agent id
    ''' string rather than an eMenuId.
    ''' </summary>
    Private Sub _AddAgentItem(ByVal loParentMenu As System.Windows.Forms.MenuItem, ByVal lcAgentNm As String, ByVal lcAgentId As String)
        Dim loMnu As System.Windows.Forms.MenuItem = New System.Windows.Forms.MenuItem(lcAgentNm)
        loMnu.Tag = lcAgentId.Trim()
        loParentMenu.MenuItems.Add(loMnu)
        AddHandler loMnu.Click, AddressOf _AgentClick

    End Sub
    ''' <summary>
    ''' Completes a block gesture: every pending block parameter gets the chosen agent id and is
    ''' sent to the host. R_BlockingParameter is a structure, so the loop variable is a copy; the
    ''' copies carrying the agent id go into a new list, and the entries in _BlockParameter stay
    ''' unchanged.
    ''' </summary>
    Private Sub _AgentClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim _lcBlockAgent As New Generic.List(Of R_BlockingParameter)
        Dim lnScrollPosition = pnlMain.VerticalScroll.Value
        ' _BlockParameter is filled by _OnBlockUnBlockAction, which is also the only place that
        ' makes the Blocking item visible, so the list exists whenever an agent can be clicked.
        For Each loParam As R_BlockingParameter In _BlockParameter
            ' sender is typed Object, so Tag is read through late binding.
            loParam.AgentId = sender.tag.ToString().Trim()
            _lcBlockAgent.Add(loParam)
        Next

        RaiseEvent R_BlockingAction(_lcBlockAgent)


        ' Once the host has the list, the pending block parameters are dropped and the
        ' block-selected flights are deselected, so the next gesture starts from nothing.
        _BlockParameter.Clear()
        For Each loSlot As R_GolfFlight In _GlobalGolfVariable.R_BlockSelectedGolfFlights
            loSlot.R_IsFlightSelected = False
        Next
        _GlobalGolfVariable.R_BlockSelectedGolfFlights.Clear()

        Me.R_ScrollPosition = lnScrollPosition

    End Sub
    ''' <summary>
    ''' Hides only the top-level items; agent sub-items stay as they are because they can only be
    ''' seen through Blocking.
    ''' </summary>
    Private Sub _InvisibleMenuItem()
        For Each value As System.Windows.Forms.MenuItem In _MnuCtxMenuRoom.MenuItems
            value.Visible = False
        Next
    End Sub

    ''' <summary>
    ''' Raises the host event for the chosen menu item using the parameters stored by the
    ''' right-click that opened the menu, then clears the cell parameters and selections and
    ''' restores the scroll position.
    ''' </summary>
    Private Sub _MenuClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lnScrollPosition = pnlMain.VerticalScroll.Value

        Dim lcTempCellParameters As Generic.List(Of R_CellParameter)
        ' The Tag holds the eMenuId that _AddMenuItem stored; it is read through late binding and
        ' cast back.
        Select Case CType(sender.tag, eMenuId)
            Case eMenuId.ShowReservation
                RaiseEvent R_SlotMenuClick(eMenuId.ShowReservation, _SlotParameter)
            Case eMenuId.ShowPlayer
                RaiseEvent R_SlotMenuClick(eMenuId.ShowPlayer, _SlotParameter)
            Case eMenuId.MoveFlight
                RaiseEvent R_SlotMenuClick(eMenuId.MoveFlight, _SlotParameter)
            Case eMenuId.MovePlayer
                RaiseEvent R_SlotMenuClick(eMenuId.MovePlayer, _SlotParameter)
            ' For Each over structures gives copies, so setting NumberOfHoles on the loop variable
            ' does not change _CellParameters; the changed copies are collected in a temporary
            ' list instead. That list is cleared right after the event, so subscribers must copy
            ' anything they want to keep.
            Case eMenuId.NewRegularReservation, eMenuId.WalkInGuest
                lcTempCellParameters = New Generic.List(Of R_CellParameter)
                For Each lo As R_CellParameter In _CellParameters
                    lo.NumberOfHoles = R_GolfSlot.eNumberOfHoles.Holes_18
                    lcTempCellParameters.Add(lo)
                Next
                RaiseEvent R_ReservationMenuClick(CType(sender.tag, eMenuId), lcTempCellParameters)
                lcTempCellParameters.Clear()
                ' These commands also end any block selection, since the selected flights have now
                ' been used for a reservation.
                For Each loSlot As R_GolfFlight In _GlobalGolfVariable.R_BlockSelectedGolfFlights
                    loSlot.R_IsFlightSelected = False
                Next
                _GlobalGolfVariable.R_BlockSelectedGolfFlights.Clear()


            ' Here the structure is read by index, changed, and written back by index, so
            ' _CellParameters itself carries 18 holes when it is passed to the host.
            Case eMenuId.NewHalfDayMorning    'Day 18 Hole only
                For lnI As Integer = 0 To _CellParameters.Count - 1
                    Dim lo As R_CellParameter = _CellParameters(lnI)
                    lo.NumberOfHoles = R_GolfSlot.eNumberOfHoles.Holes_18
                    _CellParameters(lnI) = lo
                Next
                RaiseEvent R_ReservationMenuClick(eMenuId.NewHalfDayMorning, _CellParameters)
            Case eMenuId.NewHalfDayAfternoon  'Day 18 Hole only
                For lnI As Integer = 0 To _CellParameters.Count - 1
                    Dim lo As R_CellParameter = _CellParameters(lnI)
                    lo.NumberOfHoles = R_GolfSlot.eNumberOfHoles.Holes_18
                    _CellParameters(lnI) = lo
                Next
                RaiseEvent R_ReservationMenuClick(eMenuId.NewHalfDayAfternoon, _CellParameters)
            Case eMenuId.NewHalfDayNight      'Day 18 Hole only
                For lnI As Integer = 0 To _CellParameters.Count - 1
                    Dim lo As R_CellParameter = _CellParameters(lnI)
                    lo.NumberOfHoles = R_GolfSlot.eNumberOfHoles.Holes_18
                    _CellParameters(lnI) = lo
                Next
                RaiseEvent R_ReservationMenuClick(eMenuId.NewHalfDayNight, _CellParameters)
            Case eMenuId.NewFullDay
                For lnI As Integer = 0 To _CellParameters.Count - 1
                    Dim lo As R_CellParameter = _CellParameters(lnI)
                    lo.NumberOfHoles = R_GolfSlot.eNumberOfHoles.Holes_18
                    _CellParameters(lnI) = lo
                Next
                RaiseEvent R_ReservationMenuClick(eMenuId.NewFullDay, _CellParameters)

            ' Same as the 18-hole case above, but every cell is marked as 9 holes.
            Case eMenuId.NewRegularReservation9 _
                  , eMenuId.WalkInGuest9
                lcTempCellParameters = New Generic.List(Of R_CellParameter)
                For Each lo As R_CellParameter In _CellParameters
                    lo.NumberOfHoles = R_GolfSlot.eNumberOfHoles.Holes_9
                    lcTempCellParameters.Add(lo)
                Next
                RaiseEvent R_ReservationMenuClick(CType(sender.tag, eMenuId), lcTempCellParameters)
                lcTempCellParameters.Clear()
                For Each loSlot As R_GolfFlight In _GlobalGolfVariable.R_BlockSelectedGolfFlights
                    loSlot.R_IsFlightSelected = False
                Next
                _GlobalGolfVariable.R_BlockSelectedGolfFlights.Clear()


            Case eMenuId.NewHalfDayMorning9  'Day 9 Hole only
                For lnI As Integer = 0 To _CellParameters.Count - 1
                    Dim lo As R_CellParameter = _CellParameters(lnI)
                    lo.NumberOfHoles = R_GolfSlot.eNumberOfHoles.Holes_9
                    _CellParameters(lnI) = lo
                Next
                RaiseEvent R_ReservationMenuClick(eMenuId.NewHalfDayMorning9, _CellParameters)
            Case eMenuId.NewHalfDayAfternoon9  'Day 9 Hole only
                For lnI As Integer = 0 To _CellParameters.Count - 1
                    Dim lo As R_CellParameter = _CellParameters(lnI)
                    lo.NumberOfHoles = R_GolfSlot.eNumberOfHoles.Holes_9
                    _CellParameters(lnI) = lo
                Next
                RaiseEvent R_ReservationMenuClick(eMenuId.NewHalfDayAfternoon9, _CellParameters)
            Case eMenuId.NewHalfDayNight9  'Day 9 Hole only
                For lnI As Integer = 0 To _CellParameters.Count - 1
                    Dim lo As R_CellParameter = _CellParameters(lnI)
                    lo.NumberOfHoles = R_GolfSlot.eNumberOfHoles.Holes_9
                    _CellParameters(lnI) = lo
                Next
                RaiseEvent R_ReservationMenuClick(eMenuId.NewHalfDayNight9, _CellParameters)
            Case eMenuId.NewFreeBlock
                For lnI As Integer = 0 To _CellParameters.Count - 1
                    Dim lo As R_CellParameter = _CellParameters(lnI)
                    lo.NumberOfHoles = R_GolfSlot.eNumberOfHoles.Holes_18
                    _CellParameters(lnI) = lo
                Next
                RaiseEvent R_ReservationMenuClick(eMenuId.NewFreeBlock, _CellParameters)

            ' Uses the refresh parameter that the right-click which opened the menu stored last.
            Case eMenuId.RefreshAll
                RaiseEvent R_RefreshMenuClick(eMenuId.RefreshAll, _RefreshParameter)

            ' The shared list itself goes to the host and is cleared right afterwards, so
            ' subscribers must copy it. Blocking is not handled here, because its agent sub-items
            ' go to _AgentClick.
            Case eMenuId.UnBlocking
                RaiseEvent R_BlockingAction(_BlockParameter)
                _BlockParameter.Clear()

                For Each loSlot As R_GolfFlight In _GlobalGolfVariable.R_UnBlockSelectedGolfFlights
                    loSlot.R_IsFlightSelected = False
                Next
                _GlobalGolfVariable.R_UnBlockSelectedGolfFlights.Clear()


            Case eMenuId.Print
                RaiseEvent R_PrintMenuClick(eMenuId.Print, _PrintParameter)

        End Select

        ' The cell parameters are cleared even after being passed to the host, and every selection
        ' is released, so the next right-click starts from nothing.
        If Not _CellParameters Is Nothing Then
            _CellParameters.Clear()
        End If
        _UnselectAndClearOldSelected2Course()
        Me.R_ScrollPosition = lnScrollPosition
    End Sub

    ''' <summary>
    ''' Deselects the right-clicked slot and every selected cell in the shared state, and empties
    ''' both selections.
    ''' </summary>
    Private Sub _UnselectAndClearOldSelected2Course()
        If Not _GlobalGolfVariable.R_SelectedSlotFlight Is Nothing Then
            _GlobalGolfVariable.R_SelectedSlotFlight.R_UnSelectSlot()
            _GlobalGolfVariable.R_SelectedSlotFlight = Nothing
        End If

        If _GlobalGolfVariable.R_SelectedCellFlights.Count > 0 Then
            For Each loFlight As R_GolfFlight In _GlobalGolfVariable.R_SelectedCellFlights
                loFlight.R_UnSelectCell()
            Next
            _GlobalGolfVariable.R_SelectedCellFlights.Clear()
        End If
    End Sub

#End Region

#Region "Event Handler"
    ''' <summary>
    ''' A row's flight button: builds a single cell parameter from the flight, fixed at 18 holes,
    ''' and raises it directly without the context menu or _CellParameters.
    ''' </summary>
    Private Sub _OnFlightButton(ByVal poFlightInfo As R_GolfFlight.C_FlightInfo)

        Dim lnScrollPosition = pnlMain.VerticalScroll.Value

        ' A local structure, so every field the copy below does not set keeps its default.
        Dim lo As R_GolfReservation.R_CellParameter
        lo.Course = poFlightInfo.Course
        lo.CourseName = poFlightInfo.CourseName
        lo.CourseDate = poFlightInfo.CourseDate
        lo.SlotCount = poFlightInfo.SlotCount
        lo.TeeTime = poFlightInfo.TeeTime
        lo.TimeZone = poFlightInfo.TimeZone
        lo.IsDayOff = poFlightInfo.IsDayOff
        lo.IsMaintenance = poFlightInfo.IsMaintenance
        lo.IsCaptainTime = poFlightInfo.IsCaptainTime
        lo.SelectedEmptyCellCount = poFlightInfo.SelectedEmptyCellCount
        lo.NumberOfHoles = R_GolfSlot.eNumberOfHoles.Holes_18
        RaiseEvent R_ReservationButtonClick(lo)
        _UnselectAndClearOldSelected2Course()
        Me.R_ScrollPosition = lnScrollPosition
    End Sub
    ''' <summary>
    ''' Copies the row's caddy and cart figures into the public structure so the host never sees the
    ''' row's own types, then releases selections and restores the scroll position.
    ''' </summary>
    Private Sub _OnCaddyAssignment(ByVal poCaddyAssignmentInfo As R_GolfFlight.C_CaddyAssigmentInfo)
        Dim lnScrollPosition As Integer = pnlMain.VerticalScroll.Value
        Dim lo As R_GolfReservation.R_CaddyAssignmentParameter
        lo.Course = poCaddyAssignmentInfo.Course
        lo.CourseName = poCaddyAssignmentInfo.CourseName
        lo.CourseDate = poCaddyAssignmentInfo.CourseDate
        lo.TeeTime = poCaddyAssignmentInfo.TeeTime
        lo.IsDayOff = poCaddyAssignmentInfo.IsDayOff
        lo.IsCaptainTime = poCaddyAssignmentInfo.IsCaptainTime
        lo.CaddyId = poCaddyAssignmentInfo.CaddyId
        lo.CaddyName = poCaddyAssignmentInfo.CaddyName

        lo.NumberOfCaddy = poCaddyAssignmentInfo.NumberOfCaddy
        lo.NumberOfCart = poCaddyAssignmentInfo.NumberOfCart

        lo.NumberOfPlayer = poCaddyAssignmentInfo.NumberOfPlayer
        lo.NumberOfPlayerCI = poCaddyAssignmentInfo.NumberOfPlayerCI
        lo.NumberOfPlayerCO = poCaddyAssignmentInfo.NumberOfPlayerCO

        lo.NumberOfRequestCaddy = poCaddyAssignmentInfo.NumberOfRequestCaddy
        lo.NumberOfRequestCart = poCaddyAssignmentInfo.NumberOfRequestCart


        RaiseEvent R_CaddyAssignmentButtonClick(lo)
        _UnselectAndClearOldSelected2Course()
        Me.R_ScrollPosition = lnScrollPosition
    End Sub
    ''' <summary>
    ''' Slot right-click: the slot's details are kept in _SlotParameter because the menu item chosen
    ''' later reads them from there.
    ''' </summary>
    Private Sub _OnSlotInfo(ByVal poSlotInfo As R_GolfSlot.C_SlotInfo)
        Dim lnScrollPosition As Integer = pnlMain.VerticalScroll.Value

        _SlotParameter.Course = poSlotInfo.Course
        _SlotParameter.CourseName = poSlotInfo.CourseName
        _SlotParameter.CourseDate = poSlotInfo.CourseDate
        _SlotParameter.HoleSequence = poSlotInfo.HoleSequence
        _SlotParameter.NumberOfHoles = poSlotInfo.NumberOfHoles
        _SlotParameter.ReservationName = poSlotInfo.ReservationName
        _SlotParameter.ReservationNumber = poSlotInfo.ReservationNumber
        _SlotParameter.ReservationStatus = poSlotInfo.ReservationStatus
        _SlotParameter.ReservationType = poSlotInfo.ReservationType
        _SlotParameter.TeeTime = poSlotInfo.TeeTime
        _SlotParameter.IsDayOff = poSlotInfo.IsDayOff
        _SlotParameter.IsMaintenance = poSlotInfo.IsMaintenance
        _SlotParameter.IsCaptainTime = poSlotInfo.IsCaptainTime
        _SlotParameter.PlayerStatus = poSlotInfo.PlayerStatus
        _SlotParameter.PlayerSequence = poSlotInfo.PlayerSequence

        ' With overwrite on and caddy mode off, the host handles the click itself and no menu is
        ' shown. In this branch the selections are not cleared, unlike the cell path in
        ' _OnFlightInfo.
        If _IsRightClickOverwrite And Me.R_IsCaddyAssignment = False Then
            RaiseEvent R_SlotRightClick(_SlotParameter)
            Me.R_ScrollPosition = lnScrollPosition
        Else
            _InvisibleMenuItem()


            ' In caddy mode, only show-player (for Regular reservations) and print are offered,
            ' and the print parameter is set from the slot.
            If Me.R_IsCaddyAssignment = True Then
                If poSlotInfo.ReservationType = R_GolfSlot.eReservationType.Regular Then
                    _mnuSlotShowPlayer.Visible = True
                End If

                _mnuPrint.Visible = True
                _PrintParameter.Course = poSlotInfo.Course
                _PrintParameter.CourseName = poSlotInfo.CourseName
                _PrintParameter.CourseDate = poSlotInfo.CourseDate
                _PrintParameter.TeeTime = poSlotInfo.TeeTime
                _PrintParameter.IsDayOff = poSlotInfo.IsDayOff
                _PrintParameter.IsMaintenance = poSlotInfo.IsMaintenance
                _PrintParameter.IsCaptainTime = poSlotInfo.IsCaptainTime

            Else


                ' Show-reservation is always offered; the player items only for Regular
                ' reservations; moving the flight only when IsSameReservation is set; refresh
                ' always, with its parameter taken from this slot.
                _mnuSlotShowReservation.Visible = True
                If poSlotInfo.ReservationType = R_GolfSlot.eReservationType.Regular Then
                    _mnuSlotShowPlayer.Visible = True
                    _mnuSlotMovePlayer.Visible = True
                End If

                If poSlotInfo.IsSameReservation Then
                    _mnuSlotMoveFlight.Visible = True
                End If


                _mnuRefreshAll.Visible = True
                _RefreshParameter.Course = poSlotInfo.Course
                _RefreshParameter.CourseDate = poSlotInfo.CourseDate
                _RefreshParameter.TeeTime = poSlotInfo.TeeTime
            End If

            ' The menu opens at the current mouse position, converted to the client coordinates of
            ' the form that hosts the panel.
            _MnuCtxMenuRoom.Show(Me.pnlMain.FindForm(), Me.pnlMain.FindForm().PointToClient(System.Windows.Forms.Control.MousePosition))
        End If
    End Sub

    ''' <summary>
    ''' Cell right-click: rebuilds _CellParameters, then either hands them to the host or shows the
    ''' reservation menu.
    ''' </summary>
    Private Sub _OnFlightInfo(ByVal poFlightInfo As R_GolfFlight.C_FlightInfo)

        Dim lnScrollPosition = pnlMain.VerticalScroll.Value
        If _CellParameters Is Nothing Then
            _CellParameters = New Generic.List(Of R_CellParameter)
        Else
            _CellParameters.Clear()
        End If


        Dim lo As R_CellParameter
        ' A positive SelectedEmptyCellCount means cells are selected, so the parameters come from
        ' every flight in the shared cell selection instead of only the clicked flight.
        Dim lbSelectedFlight As Boolean = poFlightInfo.SelectedEmptyCellCount > 0

        If Not lbSelectedFlight Then
            lo.Course = poFlightInfo.Course
            lo.CourseName = poFlightInfo.CourseName
            lo.CourseDate = poFlightInfo.CourseDate
            lo.SlotCount = poFlightInfo.SlotCount
            lo.TeeTime = poFlightInfo.TeeTime
            lo.TimeZone = poFlightInfo.TimeZone
            lo.IsDayOff = poFlightInfo.IsDayOff
            lo.IsMaintenance = poFlightInfo.IsMaintenance
            lo.IsCaptainTime = poFlightInfo.IsCaptainTime
            lo.SelectedEmptyCellCount = poFlightInfo.SelectedEmptyCellCount
            _CellParameters.Add(lo)
        Else
            ' The same structure variable is reused for each flight; Add stores a copy, so the
            ' entries stay independent. NumberOfHoles is never set here, so it keeps its default
            ' until _MenuClick sets it.
            For Each lo_Flight As R_GolfFlight In _GlobalGolfVariable.R_SelectedCellFlights
                lo.Course = lo_Flight.R_Course
                lo.CourseName = lo_Flight.R_CourseName
                lo.CourseDate = lo_Flight.R_CourseDate
                lo.SlotCount = lo_Flight.R_SlotCount
                lo.TeeTime = lo_Flight.R_TeeTime
                lo.TimeZone = lo_Flight.R_TimeZone
                lo.IsDayOff = lo_Flight.R_IsDayOff
                lo.IsMaintenance = lo_Flight.R_IsMaintenance
                lo.IsCaptainTime = lo_Flight.R_IsCaptainTime
                lo.SelectedEmptyCellCount = lo_Flight.R_SelectedCellCount
                _CellParameters.Add(lo)
            Next
        End If

        ' With overwrite on, the host gets the cells and the selection is released immediately;
        ' caddy mode does not matter on this path.
        If _IsRightClickOverwrite Then
            RaiseEvent R_CellRightClick(_CellParameters)
            _UnselectAndClearOldSelected2Course()
            Me.R_ScrollPosition = lnScrollPosition
        Else
            _InvisibleMenuItem()

            ' A flight under maintenance opens no menu at all. _CellParameters stays filled until
            ' the next right-click or menu click.
            If poFlightInfo.IsMaintenance Then
                Exit Sub
            End If

            If Me.R_IsCaddyAssignment = True Then
                _mnuPrint.Visible = True
                _PrintParameter.Course = poFlightInfo.Course
                _PrintParameter.CourseName = poFlightInfo.CourseName
                _PrintParameter.CourseDate = poFlightInfo.CourseDate
                _PrintParameter.TeeTime = poFlightInfo.TeeTime
                _PrintParameter.IsDayOff = poFlightInfo.IsDayOff
                _PrintParameter.IsMaintenance = poFlightInfo.IsMaintenance
                _PrintParameter.IsCaptainTime = poFlightInfo.IsCaptainTime
            Else
                _mnuCellNewRegularReservation.Visible = True
                _mnuCellNewRegularReservation9.Visible = True
                _mnuRefreshAll.Visible = True

                ' The half-day and full-day items apply only to a single unselected cell. For
                ' example, an empty morning flight (SlotCount 0, Morning) offers the 18- and
                ' 9-hole morning items, and a morning flight with one slot offers neither.
                If Not lbSelectedFlight Then
                    If poFlightInfo.SlotCount = 0 AndAlso poFlightInfo.TimeZone = R_GolfFlight.eTimeZone.Morning Then
                        _mnuCellNewHalfDayMorning.Visible = True
                    End If

                    If poFlightInfo.SlotCount = 0 AndAlso poFlightInfo.TimeZone = R_GolfFlight.eTimeZone.Afternoon Then
                        _mnuCellNewHalfDayAfternoon.Visible = True
                    End If

                    If poFlightInfo.SlotCount = 0 AndAlso poFlightInfo.TimeZone = R_GolfFlight.eTimeZone.Night Then
                        _mnuCellNewHalfDayNight.Visible = True
                    End If

                    ' Full day is offered only while no row anywhere holds a slot; one booked row
                    ' makes _TotalLifeFlight 1 and hides it.
                    If _TotalLifeFlight = 0 Then
                        _mnuCellNewFullDay.Visible = True
                    End If

                    If poFlightInfo.SlotCount = 0 AndAlso poFlightInfo.TimeZone = R_GolfFlight.eTimeZone.Morning Then
                        _mnuCellNewHalfDayMorning9.Visible = True
                    End If

                    If poFlightInfo.SlotCount = 0 AndAlso poFlightInfo.TimeZone = R_GolfFlight.eTimeZone.Afternoon Then
                        _mnuCellNewHalfDayAfternoon9.Visible = True
                    End If

                    If poFlightInfo.SlotCount = 0 AndAlso poFlightInfo.TimeZone = R_GolfFlight.eTimeZone.Night Then
                        _mnuCellNewHalfDayNight9.Visible = True
                    End If

                    ' The refresh parameter is updated only for a single cell; after a multi-cell
                    ' right-click, refresh uses whatever an earlier click stored.
                    _RefreshParameter.Course = poFlightInfo.Course
                    _RefreshParameter.CourseDate = poFlightInfo.CourseDate
                    _RefreshParameter.TeeTime = poFlightInfo.TeeTime
                End If


            End If

            _MnuCtxMenuRoom.Show(Me.pnlMain.FindForm(), Me.pnlMain.FindForm().PointToClient(System.Windows.Forms.Control.MousePosition))
        End If
    End Sub

    ''' <summary>
    ''' Turns a row's swap into the public From and To structures and passes the ByRef cancel flag
    ''' through to the host. Selections are released only if the host left the flag False.
    ''' </summary>
    Private Sub _OnSwapAction(ByVal poSwapFromInfo As R_GolfFlight.C_SwapFromInfo, ByVal poSwapToInfo As R_GolfFlight.C_SwapToInfo, ByRef plCancel As Boolean)

        Dim lnScrollPosition As Integer = pnlMain.VerticalScroll.Value

        Dim loSwapFromInfo As R_GolfReservation.R_SwapFromInfo
        loSwapFromInfo.FromFlight.Course = poSwapFromInfo.FromFlight.Course
        loSwapFromInfo.FromFlight.CourseName = poSwapFromInfo.FromFlight.CourseName
        loSwapFromInfo.FromFlight.CourseDate = poSwapFromInfo.FromFlight.CourseDate
        loSwapFromInfo.FromFlight.TeeTime = poSwapFromInfo.FromFlight.TeeTime
        loSwapFromInfo.FromFlight.IsDayOff = poSwapFromInfo.FromFlight.IsDayOff
        loSwapFromInfo.FromFlight.IsMaintenance = poSwapFromInfo.FromFlight.IsMaintenance
        loSwapFromInfo.FromFlight.IsCaptainTime = poSwapFromInfo.FromFlight.IsCaptainTime
        loSwapFromInfo.FromFlight.TimeZone = poSwapFromInfo.FromFlight.TimeZone
        loSwapFromInfo.FromFlight.SlotCount = poSwapFromInfo.FromFlight.SlotCount

        loSwapFromInfo.FromSlots = New Generic.List(Of R_GolfReservation.R_SwapSlot)
        ' One slot structure is reused for both lists; each Add stores a copy, so later
        ' assignments do not change entries already added.
        Dim loSwapSlot As R_GolfReservation.R_SwapSlot
        For Each oFrom As R_GolfSlot.C_SlotInfo In poSwapFromInfo.FromSlots
            loSwapSlot.HoleSequence = oFrom.HoleSequence
            loSwapSlot.NumberOfHoles = oFrom.NumberOfHoles
            loSwapSlot.ReservationName = oFrom.ReservationName
            loSwapSlot.ReservationNumber = oFrom.ReservationNumber
            loSwapSlot.ReservationStatus = oFrom.ReservationStatus
            loSwapSlot.ReservationType = oFrom.ReservationType
            loSwapSlot.PlayerStatus = oFrom.PlayerStatus
            loSwapSlot.PlayerSequence = oFrom.PlayerSequence
            loSwapFromInfo.FromSlots.Add(loSwapSlot)
        Next

        Dim loSwapToInfo As R_GolfReservation.R_SwapToInfo
        loSwapToInfo.ToFlight.Course = poSwapToInfo.ToFlight.Course
        loSwapToInfo.ToFlight.CourseName = poSwapToInfo.ToFlight.CourseName
        loSwapToInfo.ToFlight.CourseDate = poSwapToInfo.ToFlight.CourseDate
        loSwapToInfo.ToFlight.TeeTime = poSwapToInfo.ToFlight.TeeTime
        loSwapToInfo.ToFlight.IsDayOff = poSwapToInfo.ToFlight.IsDayOff
        loSwapToInfo.ToFlight.IsMaintenance = poSwapToInfo.ToFlight.IsMaintenance
        loSwapToInfo.ToFlight.IsCaptainTime = poSwapToInfo.ToFlight.IsCaptainTime
        loSwapToInfo.ToFlight.TimeZone = poSwapToInfo.ToFlight.TimeZone
        loSwapToInfo.ToFlight.SlotCount = poSwapToInfo.ToFlight.SlotCount

        loSwapToInfo.ToSlots = New Generic.List(Of R_GolfReservation.R_SwapSlot)
        For Each oTo As R_GolfSlot.C_SlotInfo In poSwapToInfo.ToSlots
            loSwapSlot.HoleSequence = oTo.HoleSequence
            loSwapSlot.NumberOfHoles = oTo.NumberOfHoles
            loSwapSlot.ReservationName = oTo.ReservationName
            loSwapSlot.ReservationNumber = oTo.ReservationNumber
            loSwapSlot.ReservationStatus = oTo.ReservationStatus
            loSwapSlot.ReservationType = oTo.ReservationType
            loSwapSlot.PlayerStatus = oTo.PlayerStatus
            loSwapSlot.PlayerSequence = oTo.PlayerSequence
            loSwapToInfo.ToSlots.Add(loSwapSlot)
        Next

        ' Subscribers can set plCancel to True to reject the swap; because the value is ByRef, the
        ' row that raised the event sees it too.
        RaiseEvent R_SwapAction(loSwapFromInfo, loSwapToInfo, plCancel)
        If plCancel = False Then
            _UnselectAndClearOldSelected2Course()
        End If

        Me.R_ScrollPosition = lnScrollPosition

    End Sub

    ''' <summary>
    ''' Same translation as _OnSwapAction for a drag and drop, but the drop target carries only its
    ''' flight and no slot list.
    ''' </summary>
    Private Sub _OnDragDropAction(ByVal poDragFromInfo As R_GolfFlight.C_DragFromInfo, ByVal poDropToInfo As R_GolfFlight.C_DropToInfo, ByRef plCancel As Boolean)

        Dim lnScrollPosition As Integer = pnlMain.VerticalScroll.Value
        Dim loDragFromInfo As R_GolfReservation.R_DragFromInfo
        loDragFromInfo.FromFlight.Course = poDragFromInfo.FromFlight.Course
        loDragFromInfo.FromFlight.CourseName = poDragFromInfo.FromFlight.CourseName
        loDragFromInfo.FromFlight.CourseDate = poDragFromInfo.FromFlight.CourseDate
        loDragFromInfo.FromFlight.TeeTime = poDragFromInfo.FromFlight.TeeTime
        loDragFromInfo.FromFlight.IsDayOff = poDragFromInfo.FromFlight.IsDayOff
        loDragFromInfo.FromFlight.IsMaintenance = poDragFromInfo.FromFlight.IsMaintenance
        loDragFromInfo.FromFlight.IsCaptainTime = poDragFromInfo.FromFlight.IsCaptainTime
        loDragFromInfo.FromFlight.TimeZone = poDragFromInfo.FromFlight.TimeZone
        loDragFromInfo.FromFlight.SlotCount = poDragFromInfo.FromFlight.SlotCount

        loDragFromInfo.FromSlots = New Generic.List(Of R_GolfReservation.R_DragDropSlot)
        Dim loFromSlot As R_GolfReservation.R_DragDropSlot
        For Each oFrom As R_GolfSlot.C_SlotInfo In poDragFromInfo.FromSlots
            loFromSlot.HoleSequence = oFrom.HoleSequence
            loFromSlot.NumberOfHoles = oFrom.NumberOfHoles
            loFromSlot.ReservationName = oFrom.ReservationName
            loFromSlot.ReservationNumber = oFrom.ReservationNumber
            loFromSlot.ReservationStatus = oFrom.ReservationStatus
            loFromSlot.ReservationType = oFrom.ReservationType
            loFromSlot.PlayerStatus = oFrom.PlayerStatus
            loFromSlot.PlayerSequence = oFrom.PlayerSequence
            loDragFromInfo.FromSlots.Add(loFromSlot)
        Next

        Dim loToSlot As R_GolfReservation.R_DropToInfo
        loToSlot.ToFlight.Course = poDropToInfo.ToFlight.Course
        loToSlot.ToFlight.CourseName = poDropToInfo.ToFlight.CourseName
        loToSlot.ToFlight.CourseDate = poDropToInfo.ToFlight.CourseDate
        loToSlot.ToFlight.TeeTime = poDropToInfo.ToFlight.TeeTime
        loToSlot.ToFlight.IsDayOff = poDropToInfo.ToFlight.IsDayOff
        loToSlot.ToFlight.IsMaintenance = poDropToInfo.ToFlight.IsMaintenance
        loToSlot.ToFlight.IsCaptainTime = poDropToInfo.ToFlight.IsCaptainTime
        loToSlot.ToFlight.TimeZone = poDropToInfo.ToFlight.TimeZone
        loToSlot.ToFlight.SlotCount = poDropToInfo.ToFlight.SlotCount

        ' A host that cancels keeps the current selection, so the user can retry; otherwise the
        ' selection is released.
        RaiseEvent R_DragDropAction(loDragFromInfo, loToSlot, plCancel)
        If plCancel = False Then
            _UnselectAndClearOldSelected2Course()
        End If

        Me.R_ScrollPosition = lnScrollPosition
    End Sub
    ''' <summary>
    ''' The course, date and tee time the refresh item is offered for, stored by the last slot or
    ''' single-cell right-click.
    ''' </summary>
    Public Structure R_RefreshParameter
        Dim CourseDate As String
        Dim Course As Integer
        Dim TeeTime As String
    End Structure

    ''' <summary>
    ''' One selected or clicked cell. NumberOfHoles is filled in only when a reservation command is
    ''' chosen.
    ''' </summary>
    Public Structure R_CellParameter
        Dim CourseDate As String
        Dim Course As Integer
        Dim CourseName As String
        Dim TeeTime As String
        Dim IsDayOff As Boolean
        Dim IsMaintenance As Boolean
        Dim IsCaptainTime As Boolean
        Dim TimeZone As R_GolfFlight.eTimeZone
        Dim NumberOfHoles As R_GolfSlot.eNumberOfHoles
        Dim SlotCount As Integer
        Dim SelectedEmptyCellCount As Integer
    End Structure


    Public Structure R_CaddyAssignmentParameter
        Dim CourseDate As String
        Dim Course As Integer
        Dim CourseName As String
        Dim TeeTime As String
        Dim IsDayOff As Boolean
        Dim IsCaptainTime As Boolean
        Dim CaddyId As String
        Dim CaddyName As String
        Dim NumberOfPlayer As Integer
        Dim NumberOfRequestCaddy As Integer
        Dim NumberOfRequestCart As Integer
        Dim NumberOfPlayerCI As Integer
        Dim NumberOfPlayerCO As Integer
        Dim NumberOfCaddy As Integer
        Dim NumberOfCart As Integer

    End Structure

    ''' <summary>
    ''' The right-clicked slot, kept in _SlotParameter until a slot menu item is chosen or the host
    ''' handles the click.
    ''' </summary>
    Public Structure R_SlotParameter
        Dim CourseDate As String
        Dim Course As Integer
        Dim CourseName As String
        Dim TeeTime As String
        Dim IsDayOff As Boolean
        Dim IsMaintenance As Boolean
        Dim IsCaptainTime As Boolean
        Dim ReservationName As String
        Dim ReservationNumber As String
        Dim ReservationType As R_GolfSlot.eReservationType
        Dim NumberOfHoles As R_GolfSlot.eNumberOfHoles
        Dim ReservationStatus As R_GolfSlot.eReservationStatus
        Dim HoleSequence As Integer
        Dim PlayerSequence As Integer
        Dim PlayerStatus As R_GolfSlot.ePlayerStatus
    End Structure

    Public Structure R_DragDropFlight
        Dim CourseDate As String
        Dim Course As Integer
        Dim CourseName As String
        Dim TeeTime As String
        Dim TimeZone As R_GolfFlight.eTimeZone
        Dim IsDayOff As Boolean
        Dim IsMaintenance As Boolean
        Dim IsCaptainTime As Boolean
        Dim SlotCount As Integer
    End Structure

    Public Structure R_DragDropSlot
        Dim ReservationName As String
        Dim ReservationNumber As String
        Dim ReservationType As R_GolfSlot.eReservationType
        Dim NumberOfHoles As R_GolfSlot.eNumberOfHoles
        Dim ReservationStatus As R_GolfSlot.eReservationStatus
        Dim HoleSequence As Integer
        Dim PlayerSequence As Integer
        Dim PlayerStatus As R_GolfSlot.ePlayerStatus
    End Structure

    Public Structure R_DragFromInfo
        Dim FromFlight As R_DragDropFlight
        Dim FromSlots As Generic.List(Of R_DragDropSlot)
    End Structure

    Public Structure R_DropToInfo
        Dim ToFlight As R_DragDropFlight
    End Structure

    Public Structure R_SwapFlight
        Dim CourseDate As String
        Dim Course As Integer
        Dim CourseName As String
        Dim TeeTime As String
        Dim TimeZone As R_GolfFlight.eTimeZone
        Dim IsDayOff As Boolean
        Dim IsMaintenance As Boolean
        Dim IsCaptainTime As Boolean
        Dim SlotCount As Integer
    End Structure
    Public Structure R_SwapSlot
        Dim ReservationName As String
        Dim ReservationNumber As String
        Dim ReservationType As R_GolfSlot.eReservationType
        Dim NumberOfHoles As R_GolfSlot.eNumberOfHoles
        Dim ReservationStatus As R_GolfSlot.eReservationStatus
        Dim HoleSequence As Integer
        Dim PlayerSequence As Integer
        Dim PlayerStatus As R_GolfSlot.ePlayerStatus
    End Structure
    Public Structure R_SwapFromInfo
        Dim FromFlight As R_SwapFlight
        Dim FromSlots As Generic.List(Of R_SwapSlot)
    End Structure
    Public Structure R_SwapToInfo
        Dim ToFlight As R_SwapFlight
        Dim ToSlots As Generic.List(Of R_SwapSlot)
    End Structure
    ''' <summary>
    ''' One flight in a block or unblock action. AgentId is set only for unblocking, from the
    ''' flight's own agent, or for blocking after an agent sub-item is clicked.
    ''' </summary>
    Public Structure R_BlockingParameter
        Dim IsBlockAction As Boolean
        Dim AgentId As String
        Dim CourseDate As String
        Dim Course As Integer
        Dim CourseName As String
        Dim TeeTime As String
        Dim TimeZone As R_GolfFlight.eTimeZone
        Dim SlotCount As Integer

    End Structure

    Public Structure R_PrintParameter
        Dim CourseDate As String
        Dim Course As Integer
        Dim CourseName As String
        Dim TeeTime As String
        Dim IsDayOff As Boolean
        Dim IsMaintenance As Boolean
        Dim IsCaptainTime As Boolean
    End Structure

    ''' <summary>
    ''' These fields carry the right-click context over to the later menu click, and each new
    ''' right-click of the same kind overwrites them.
    ''' </summary>
    Private _SlotParameter As R_SlotParameter
    Private _RefreshParameter As R_RefreshParameter
    ''' <summary>
    ''' Stays Nothing until the first block or unblock gesture creates it.
    ''' </summary>
    Private _BlockParameter As Generic.List(Of R_BlockingParameter)
    Private _PrintParameter As R_PrintParameter

    Public Event R_SlotMenuClick(ByVal peMenuId As eMenuId, ByVal poSlotParameter As R_SlotParameter)
    Public Event R_ReservationMenuClick(ByVal peMenuId As eMenuId, ByVal poCellParameters As Generic.List(Of R_CellParameter))
    Public Event R_ReservationButtonClick(ByVal poCellParameter As R_CellParameter)
    Public Event R_CaddyAssignmentButtonClick(ByVal poCaddyAssignmentParameter As R_CaddyAssignmentParameter)
    Public Event R_RefreshMenuClick(ByVal peMenuId As eMenuId, ByVal poRefreshParameter As R_RefreshParameter)

    ''' <summary>
    ''' Subscribers may set plCancel to True to refuse the move, and the refusal is passed back to
    ''' the row.
    ''' </summary>
    Public Event R_DragDropAction(ByVal poDragFromInfo As R_DragFromInfo, ByVal poDropToInfo As R_DropToInfo, ByRef plCancel As Boolean)
    Public Event R_SwapAction(ByVal poSwapFromInfo As R_SwapFromInfo, ByVal poSwapToInfo As R_SwapToInfo, ByRef plCancel As Boolean)
    Public Event R_SlotRightClick(ByVal poSlotParameter As R_SlotParameter)
    Public Event R_CellRightClick(ByVal poCellParameters As Generic.List(Of R_CellParameter))
    ''' <summary>
    ''' Raised by R_AddFlights with an emptied list that subscribers are expected to fill before the
    ''' menu is built.
    ''' </summary>
    Public Event R_LoadAgent(ByVal poAgents As Generic.List(Of R_AgentDTO))
    Public Event R_BlockingAction(ByVal poBlockingParameters As System.Collections.Generic.List(Of R_BlockingParameter))

#End Region

#Region "Blocking/UnBlocking"
    ''' <summary>
    ''' Created on first use by _OnFlightInfo or _OnBlockUnBlockAction, and cleared after every menu
    ''' click.
    ''' </summary>
    Private _CellParameters As Generic.List(Of R_CellParameter)

    Public Event R_PrintMenuClick(ByVal peMenuId As eMenuId, ByVal poPrintParameter As R_PrintParameter)

    ''' <summary>
    ''' A row reports flights selected for blocking or unblocking. The pending parameters are
    ''' rebuilt and a menu matching the action is shown; the host is contacted only when an agent,
    ''' unblock or reservation item is chosen.
    ''' </summary>
    Private Sub _OnBlockUnBlockAction(ByVal plIsBlock As Boolean, ByVal poFlights As Generic.List(Of R_GolfFlight))
        If _BlockParameter Is Nothing Then
            _BlockParameter = New Generic.List(Of R_BlockingParameter)
        Else
            _BlockParameter.Clear()
        End If

        Dim loBlockParameter As R_BlockingParameter
        For Each lo As R_GolfFlight In poFlights
            ' Resetting the structure to its defaults on each pass keeps an agent id from a
            ' previous flight out of a block entry.
            loBlockParameter = Nothing
            loBlockParameter.IsBlockAction = plIsBlock

            ' Unblocking sends the agent already on the flight, while blocking leaves AgentId
            ' empty until _AgentClick fills it in.
            If plIsBlock = False Then
                loBlockParameter.AgentId = lo.R_AgentId
            End If

            loBlockParameter.CourseDate = lo.R_CourseDate
            loBlockParameter.Course = lo.R_Course
            loBlockParameter.CourseName = lo.R_CourseName
            loBlockParameter.TeeTime = lo.R_TeeTime
            loBlockParameter.TimeZone = lo.R_TimeZone
            loBlockParameter.SlotCount = lo.R_SlotCount
            _BlockParameter.Add(loBlockParameter)
        Next

        ' A block selection can also be reserved directly, so cell parameters are built for the
        ' same flights for the reservation items shown below.
        If plIsBlock Then
            If _CellParameters Is Nothing Then
                _CellParameters = New Generic.List(Of R_CellParameter)
            Else
                _CellParameters.Clear()
            End If


            Dim lo As R_CellParameter

            For Each lo_Flight As R_GolfFlight In poFlights
                lo.Course = lo_Flight.R_Course
                lo.CourseName = lo_Flight.R_CourseName
                lo.CourseDate = lo_Flight.R_CourseDate
                lo.SlotCount = lo_Flight.R_SlotCount
                lo.TeeTime = lo_Flight.R_TeeTime
                lo.TimeZone = lo_Flight.R_TimeZone
                lo.IsDayOff = lo_Flight.R_IsDayOff
                lo.IsMaintenance = lo_Flight.R_IsMaintenance
                lo.IsCaptainTime = lo_Flight.R_IsCaptainTime
                ' A fixed count is used for every flight instead of the flight's own selected-cell
                ' count.
                lo.SelectedEmptyCellCount = 4 ' GenericFlight
                _CellParameters.Add(lo)
            Next
        End If

        _InvisibleMenuItem()
        ' Blocking shows the agent list plus either the walk-in items (overwrite on) or the 18-
        ' and 9-hole new-reservation items; unblocking shows only its own item.
        If plIsBlock Then
            _mnuBlocking.Visible = True
            If _IsRightClickOverwrite Then
                _mnuWalkInGuest.Visible = True
                _mnuWalkInGuest9.Visible = True
            Else
                _mnuCellNewRegularReservation.Visible = True
                _mnuCellNewRegularReservation9.Visible = True
            End If
        Else
            _mnuUnBlocking.Visible = True
        End If

        _MnuCtxMenuRoom.Show(Me.pnlMain.FindForm(), Me.pnlMain.FindForm().PointToClient(System.Windows.Forms.Control.MousePosition))

    End Sub

#End Region

#Region "Auto Scrolling When DragDrop"
    ''' <summary>
    ''' The scroll direction for tmrScroll, set by whichever edge panel the drag is over.
    ''' </summary>
    Private _IsUpScroll As Boolean = False

    ''' <summary>
    ''' Moves the view one SmallChange per tick, for example 54 pixels in Normal mode.
    ''' AutoScrollPosition takes a positive offset, and any exception raised while setting it is
    ''' caught and ignored, so ticks carry on.
    ''' </summary>
    Private Sub tmrScroll_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrScroll.Tick
        Try
            If _IsUpScroll Then
                pnlMain.AutoScrollPosition = New Point(0, (pnlMain.VerticalScroll.Value - pnlMain.VerticalScroll.SmallChange))
            Else
                pnlMain.AutoScrollPosition = New Point(0, (pnlMain.VerticalScroll.Value + pnlMain.VerticalScroll.SmallChange))
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' While a drag hovers over the top strip, the timer scrolls up; DragOver fires repeatedly, and
    ''' starting a running timer again does no harm.
    ''' </summary>
    Private Sub pnlUp_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pnlUp.DragOver
        _IsUpScroll = True
        tmrScroll.Enabled = True
        tmrScroll.Start()
    End Sub
    Private Sub pnlDown_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pnlDown.DragOver
        _IsUpScroll = False

        tmrScroll.Enabled = True
        tmrScroll.Start()
    End Sub

    ''' <summary>
    ''' Leaving either strip stops the timer, so scrolling happens only while the drag stays over an
    ''' edge.
    ''' </summary>
    Private Sub pnlDown_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlDown.DragLeave
        tmrScroll.Enabled = False
        tmrScroll.Stop()
    End Sub
    Private Sub pnlUp_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlUp.DragLeave
        tmrScroll.Enabled = False
        tmrScroll.Stop()
    End Sub

#End Region

#Region "Refresh"
    ''' <summary>
    ''' False while the context menu is open; set by the Popup and Collapse handlers below.
    ''' </summary>
    Private llIdle As Boolean = True

    ''' <summary>
    ''' Asks the host to reload, but only when no menu is open, the form is enabled, and no slot,
    ''' cell, block or unblock selection is pending, so a refresh cannot wipe out a gesture in
    ''' progress. The scroll position is put back afterwards.
    ''' </summary>
    Public Sub R_RefreshAll()
        Dim lnScrollPosition = pnlMain.VerticalScroll.Value
        If Not (llIdle AndAlso Me.FindForm.Enabled) Then Exit Sub
        If _GlobalGolfVariable.R_BlockSelectedGolfFlights.Count > 0 OrElse _GlobalGolfVariable.R_UnBlockSelectedGolfFlights.Count > 0 OrElse _GlobalGolfVariable.R_SelectedCellFlights.Count > 0 OrElse IsNothing(_GlobalGolfVariable.R_SelectedSlotFlight) = False Then Exit Sub
        RaiseEvent R_Refresh()
        Me.R_ScrollPosition = lnScrollPosition
    End Sub

    Public Event R_Refresh()

#End Region

#Region "Context Menu Popup/Collapse"
    ''' <summary>
    ''' When the menu closes, refreshing is allowed again and the menu is detached from the form.
    ''' </summary>
    Private Sub _MnuCtxMenuRoom_Collapse(ByVal sender As Object, ByVal e As System.EventArgs) Handles _MnuCtxMenuRoom.Collapse
        llIdle = True
        Me.FindForm.ContextMenu = Nothing
    End Sub

    ''' <summary>
    ''' While the menu is open, R_RefreshAll is blocked and the menu is attached as the form's
    ''' ContextMenu.
    ''' </summary>
    Private Sub _MnuCtxMenuRoom_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles _MnuCtxMenuRoom.Popup
        llIdle = False
        Me.FindForm.ContextMenu = _MnuCtxMenuRoom
    End Sub
#End Region

End Class
