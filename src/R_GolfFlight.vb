' Represents one tee-time flight as a user control with four fixed panels, each holding at most
' one R_GolfSlot, along with the flight's course, date, tee time, time zone, status flags and
' caddy and player counts. Most setters call _DisplayIt, which recomputes whether the action
' button, the drag handle and the flight-select panel are shown or enabled. Selection is shared
' with every other flight through the parent reservation's global variable object, which holds one
' slot-selected flight, a list of cell-selected flights, and two lists of flights picked for
' blocking or unblocking. The handlers here keep those selections mutually exclusive. Clicks,
' button presses, block selections and drag-and-drop are not acted on here; they are packed into
' info structures and raised as events. Swap and drag-drop events carry a cancel flag.
Option Compare Text
Imports System.ComponentModel

Public Class R_GolfFlight

#Region "struct"
    ''' <summary>
    ''' Slot means the R_GolfSlot inside a panel is selected, read through its R_IsSelected. Cell
    ''' means the hosting R_SelectedPanel itself is selected, which is tracked separately from the
    ''' slot it contains.
    ''' </summary>
    Friend Enum eSelectionType
        Slot
        Cell
    End Enum

    ''' <summary>
    ''' None marks a flight without a time zone. _DisplayIt hides the action button for such a
    ''' flight, and DragEnter refuses a drag whose source flight has None.
    ''' </summary>
    Public Enum eTimeZone
        None = 0
        Morning
        Afternoon
        Night
    End Enum

    ''' <summary>
    ''' Snapshot of a flight passed by value in events. SelectedEmptyCellCount carries the count of
    ''' selected cell panels as returned by _GetSelectedSlotOrCellIndex(Cell), or 0 when a
    ''' right-clicked panel is not itself selected.
    ''' </summary>
    Friend Structure C_FlightInfo
        Dim CourseDate As String
        Dim Course As Integer
        Dim CourseName As String
        Dim TeeTime As String
        Dim IsDayOff As Boolean
        Dim IsMaintenance As Boolean
        Dim IsCaptainTime As Boolean
        Dim TimeZone As eTimeZone
        Dim SlotCount As Integer
        Dim SelectedEmptyCellCount As Integer
    End Structure

    ''' <summary>
    ''' Filled only by btnAction_Click in caddy-assignment mode, copying the flight identity and all
    ''' caddy and player counters at the moment of the click.
    ''' </summary>
    Friend Structure C_CaddyAssigmentInfo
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
    ''' Source side of a swap: the dragged flight's snapshot plus C_SlotInfo copies of the slots
    ''' leaving it. These are either all its slots or only the selected ones.
    ''' </summary>
    Friend Structure C_SwapFromInfo

        Dim FromFlight As C_FlightInfo
        Dim FromSlots As List(Of R_GolfSlot.C_SlotInfo)
    End Structure

    ''' <summary>
    ''' Target side of a swap: this flight's snapshot plus copies of the target players that will be
    ''' exchanged, as chosen in the dialog or all non-checked-out players.
    ''' </summary>
    Friend Structure C_SwapToInfo
        Dim ToFlight As C_FlightInfo
        Dim ToSlots As List(Of R_GolfSlot.C_SlotInfo)
    End Structure

    ''' <summary>
    ''' Source side of a plain move, which does not exchange players: the dragged flight's snapshot
    ''' and copies of its selected slots.
    ''' </summary>
    Friend Structure C_DragFromInfo
        Dim FromFlight As C_FlightInfo
        Dim FromSlots As List(Of R_GolfSlot.C_SlotInfo)
    End Structure

    ''' <summary>
    ''' A plain move has no target slots, so only the receiving flight's snapshot is carried.
    ''' </summary>
    Friend Structure C_DropToInfo
        Dim ToFlight As C_FlightInfo
    End Structure

#End Region

#Region "member"
    ''' <summary>
    ''' Owning reservation control. The public constructor sets it; ParentGolfReserv resolves it by
    ''' walking up the parent chain if it is ever Nothing.
    ''' </summary>
    Private _GR As R_GolfReservation
    Friend Event R_SlotInfo(ByVal poSlotInfo As R_GolfSlot.C_SlotInfo)
    Friend Event R_FlightInfo(ByVal poFlightInfo As C_FlightInfo)
    Friend Event R_FlightButton(ByVal poFlightInfo As C_FlightInfo)
    Friend Event R_CaddyAssignment(ByVal poCaddyAssignmentInfo As C_CaddyAssigmentInfo)
    ''' <summary>
    ''' A handler may set plCancel to True. pnlDragDrop_DragDrop then returns immediately after
    ''' raising.
    ''' </summary>
    Friend Event R_DragDropAction(ByVal poDragFromInfo As C_DragFromInfo, ByVal poDropToInfo As C_DropToInfo, ByRef plCancel As Boolean)
    ''' <summary>
    ''' Raised instead of R_DragDropAction when the drop resolves to an exchange. plCancel is
    ''' checked right after raising.
    ''' </summary>
    Friend Event R_SwapAction(ByVal poSwapFromInfo As C_SwapFromInfo, ByVal poSwapToInfo As C_SwapToInfo, ByRef plCancel As Boolean)
    ''' <summary>
    ''' Raised from a right click on the flight-select panel. It passes True with the shared block
    ''' list, or False with the shared unblock list. These are the live global lists, not copies
    ''' made here.
    ''' </summary>
    Friend Event R_BlockUnBlockAction(ByVal plIsBlock As Boolean, ByVal poFlights As List(Of R_GolfFlight))
    Private _CourseDate As String
    Private _Course As Integer
    Private _CourseName As String
    Private _TeeTime As String
    Private _TimeZone As eTimeZone
    Private _IsCaptainTime As Boolean
    Private _IsDayOff As Boolean
    Private _IsMaintenance As Boolean
    ''' <summary>
    ''' Together with _AgentId, this decides the agent background color in _DisplayBlockAgent and
    ''' whether the slot panels paint the agent id strip.
    ''' </summary>
    Private _IsBlock As Boolean
    Private _AgentId As String
    Private _IsRightClickOverwrite As Boolean
    ''' <summary>
    ''' Switches _DisplayIt and btnAction_Click into caddy mode. In this mode the button's
    ''' visibility depends on caddy and check-in counts, and the flight-select panel is always
    ''' disabled.
    ''' </summary>
    Private _IsCaddyAssignment As Boolean
    Private _CaddyId As String = ""
    ''' <summary>
    ''' Each caddy and counter setter below calls _DisplayIt at once. Setting several counters in a
    ''' row therefore redisplays once per assignment, and intermediate combinations are briefly
    ''' shown.
    ''' </summary>
    Public Property CaddyId() As String
        Get
            Return _CaddyId
        End Get
        Set(ByVal pcValue As String)
            _CaddyId = pcValue
            _DisplayIt()
        End Set
    End Property

    Private _CaddyName As String = ""
    Public Property CaddyName() As String
        Get
            Return _CaddyName
        End Get
        Set(ByVal pcValue As String)
            _CaddyName = pcValue
            _DisplayIt()
        End Set
    End Property

    Private _NumberOfPlayer As Integer
    ''' <summary>
    ''' Used with NumberOfPlayerCI in caddy mode. When no caddy is assigned, the button appears only
    ''' once every player is checked in, and at least one player exists.
    ''' </summary>
    Public Property NumberOfPlayer() As Integer
        Get
            Return _NumberOfPlayer
        End Get
        Set(ByVal pcValue As Integer)
            _NumberOfPlayer = pcValue
            _DisplayIt()
        End Set
    End Property

    Private _NumberOfRequestCaddy As Integer
    Public Property NumberOfRequestCaddy() As Integer
        Get
            Return _NumberOfRequestCaddy
        End Get
        Set(ByVal pcValue As Integer)
            _NumberOfRequestCaddy = pcValue
            _DisplayIt()
        End Set
    End Property

    Private _NumberOfRequestCart As Integer
    Public Property NumberOfRequestCart() As Integer
        Get
            Return _NumberOfRequestCart
        End Get
        Set(ByVal pcValue As Integer)
            _NumberOfRequestCart = pcValue
            _DisplayIt()
        End Set
    End Property

    Private _NumberOfPlayerCI As Integer
    ''' <summary>
    ''' Count of checked-in players. It is compared for equality with NumberOfPlayer in _DisplayIt's
    ''' caddy-mode button rule.
    ''' </summary>
    Public Property NumberOfPlayerCI() As Integer
        Get
            Return _NumberOfPlayerCI
        End Get
        Set(ByVal pcValue As Integer)
            _NumberOfPlayerCI = pcValue
            _DisplayIt()
        End Set
    End Property

    Private _NumberOfPlayerCO As Integer
    ''' <summary>
    ''' Checked-out players occupy capacity that cannot be swapped. Drop capacity is 4 minus this
    ''' value. A value of 4 disables the drag handle, and any value above 0 colors the handle pink
    ''' and requires a selected slot before a drag can start.
    ''' </summary>
    Public Property NumberOfPlayerCO() As Integer
        Get
            Return _NumberOfPlayerCO
        End Get
        Set(ByVal pcValue As Integer)
            _NumberOfPlayerCO = pcValue
            _DisplayIt()
        End Set
    End Property

    Private _NumberOfCaddy As Integer
    ''' <summary>
    ''' Any value above 0 disables the drag handle. In caddy mode it also makes the action button
    ''' visible regardless of check-in counts.
    ''' </summary>
    Public Property NumberOfCaddy() As Integer
        Get
            Return _NumberOfCaddy
        End Get
        Set(ByVal pcValue As Integer)
            _NumberOfCaddy = pcValue
            _DisplayIt()
        End Set
    End Property

    Private _NumberOfCart As Integer
    Public Property NumberOfCart() As Integer
        Get
            Return _NumberOfCart
        End Get
        Set(ByVal pcValue As Integer)
            _NumberOfCart = pcValue
            _DisplayIt()
        End Set
    End Property

    ''' <summary>
    ''' Set to True only in DragEnter, once the source passes its checks. It is cleared by MouseDown
    ''' and DragLeave. DragDrop does nothing unless it is True.
    ''' </summary>
    Private _IsValidDragData As Boolean
    ''' <summary>
    ''' Starts True on every valid DragEnter. DragDrop turns it False when no target player ends up
    ''' chosen, which falls back to a plain move raised through R_DragDropAction.
    ''' </summary>
    Private _IsSwapping As Boolean
    ''' <summary>
    ''' True when the source flight had no selected slots. In that case the whole source flight is
    ''' exchanged, and no choose-target dialog is shown.
    ''' </summary>
    Private _IsSwapWoSelected As Boolean
    Private _IsCheckSwapWarning As Boolean
    Friend _IsSwapWarning As Boolean
    ''' <summary>
    ''' Assigned from outside this class. It must be set before any slot panel is hovered, because
    ''' the hover handler calls SetToolTip on it directly.
    ''' </summary>
    Friend _ToolTip As ToolTip
#End Region

#Region "Property Function"

    ''' <summary>
    ''' Lazy accessor used by every global-selection and agent lookup in this class.
    ''' </summary>
    Private ReadOnly Property ParentGolfReserv() As R_GolfReservation
        Get
            If _GR Is Nothing Then
                _GetGolfResvParent(Me)
            End If
            Return _GR
        End Get
    End Property

    ''' <summary>
    ''' Climbs the Parent chain recursively until a control whose exact runtime type is
    ''' R_GolfReservation is found; a subclass would not match. The control must sit inside such a
    ''' reservation, because reaching a Nothing parent fails on the GetType call.
    ''' </summary>
    Private Sub _GetGolfResvParent(ByVal poControl As Control)
        If poControl.GetType.Equals(GetType(R_GolfReservation)) Then
            _GR = CType(poControl, R_GolfReservation)
        Else
            _GetGolfResvParent(poControl.Parent)
        End If
    End Sub

    ''' <summary>
    ''' Private, so it can only be reached by chaining from the public constructor. Every instance
    ''' therefore gets its owning reservation at creation.
    ''' </summary>
    Private Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal poControl As R_GolfReservation)
        Me.New()
        _GR = poControl
        _IsValidDragData = False
        _CourseDate = ""
        _Course = 0
        _CourseName = ""
        _TeeTime = ""
        _TimeZone = eTimeZone.None
        ' Goes through the property rather than the field so that the default white and black
        ' colors are applied and the flight-select panel starts enabled.
        R_IsCaptainTime = False
        Dim lnDefHeight As Integer
        ' Row height comes from the reservation's display mode: 29 pixels for Simple and 70
        ' otherwise. Every inner panel and the button get the same height; the outer selected
        ' panel and the control itself are 2 pixels taller.
        Select Case _GR._GlobalGolfVariable.R_DisplayMode
            Case R_GolfReservation.eDisplayMode.Simple
                lnDefHeight = 29
            Case Else
                lnDefHeight = 70
        End Select

        PnlSlot1.Height = lnDefHeight
        PnlSlot2.Height = lnDefHeight
        PnlSlot3.Height = lnDefHeight
        PnlSlot4.Height = lnDefHeight
        FlowLayoutPanel1.Height = lnDefHeight
        btnAction.Height = lnDefHeight
        pnlDragDrop.Height = lnDefHeight
        Panel1.Height = lnDefHeight
        PnlFlightSelect.Height = lnDefHeight

        R_SelectedPanel1.Height = lnDefHeight + 2
        Me.Height = lnDefHeight + 2
    End Sub

    ''' <summary>
    ''' Changing this color, or the font color below, does not repaint by itself. It takes effect
    ''' the next time R_IsCaptainTime or _DisplayBlockAgent assigns colors.
    ''' </summary>
    Private _ColorCaptain As Color = Color.FromArgb(128, 128, 128)
    <Category("Sollania_Color_Status")> _
    Public Property R_ColorCaptain() As Color
        Get
            Return _ColorCaptain
        End Get
        Set(ByVal value As Color)
            _ColorCaptain = value
        End Set
    End Property

    Private _FontColorCaptain As Color = Color.FromArgb(194, 181, 0)
    <Category("Sollania_Color_Status")> _
    Public Property R_FontColorCaptain() As Color
        Get
            Return _FontColorCaptain
        End Get
        Set(ByVal value As Color)
            _FontColorCaptain = value
        End Set
    End Property


    <Category("Sollania")> _
    Public Property R_IsCaptainTime() As Boolean
        Get
            Return _IsCaptainTime
        End Get
        Set(ByVal pcValue As Boolean)
            _IsCaptainTime = pcValue
            If _IsCaptainTime Then
                Me.BackColor = _ColorCaptain
                Me.ForeColor = _FontColorCaptain
                _PnlFlight_EnableDisable(False)
            Else
                Me.BackColor = Color.White
                Me.ForeColor = Color.Black
                _PnlFlight_EnableDisable(True)
            End If
        End Set
    End Property

    <Category("Sollania")> _
    Public Property R_IsDayOff() As Boolean
        Get
            Return _IsDayOff
        End Get
        Set(ByVal pcValue As Boolean)
            _IsDayOff = pcValue
        End Set
    End Property

    <Category("Sollania")> _
    Public Property R_IsMaintenance() As Boolean
        Get
            Return _IsMaintenance
        End Get
        Set(ByVal pcValue As Boolean)
            _IsMaintenance = pcValue
            _DisplayIt()
        End Set
    End Property

    <Category("Sollania")> _
    Public Property R_CourseDate() As String
        Get
            Return _CourseDate
        End Get
        Set(ByVal pcValue As String)
            _CourseDate = pcValue
        End Set
    End Property

    <Category("Sollania")> _
    Public Property R_Course() As Integer
        Get
            Return _Course
        End Get
        Set(ByVal pcValue As Integer)
            _Course = pcValue
        End Set
    End Property

    Public Property R_CourseName() As String
        Get
            Return _CourseName
        End Get
        Set(ByVal pcValue As String)
            _CourseName = pcValue
        End Set
    End Property

    <Category("Sollania")> _
    Public Property R_TeeTime() As String
        Get
            Return _TeeTime
        End Get
        Set(ByVal pcValue As String)
            _TeeTime = pcValue
        End Set
    End Property

    <Category("Sollania")> _
    Public Property R_TimeZone() As eTimeZone
        Get
            Return _TimeZone
        End Get
        Set(ByVal pcValue As eTimeZone)
            _TimeZone = pcValue
            _DisplayIt()
        End Set
    End Property


    ''' <summary>
    ''' Each panel holds at most one slot, so the result ranges from 0 to 4. For example, slots in
    ''' panels 1 and 3 give 2.
    ''' </summary>
    Public ReadOnly Property R_SlotCount() As Integer
        Get
            Dim lnResult As Integer = 0
            lnResult += Me.PnlSlot1.Controls.Count
            lnResult += Me.PnlSlot2.Controls.Count
            lnResult += Me.PnlSlot3.Controls.Count
            lnResult += Me.PnlSlot4.Controls.Count
            Return lnResult
        End Get
    End Property

    ''' <summary>
    ''' Maps to the outer R_SelectedPanel1, which marks the whole flight for block or unblock. This
    ''' is separate from slot and cell selection.
    ''' </summary>
    Public Property R_IsFlightSelected() As Boolean
        Get
            Return R_SelectedPanel1.R_IsSelected
        End Get
        Set(ByVal pcValue As Boolean)
            R_SelectedPanel1.R_IsSelected = pcValue
        End Set
    End Property

    Public Property R_IsBlock() As Boolean
        Get
            Return _IsBlock
        End Get
        Set(ByVal pcValue As Boolean)
            _IsBlock = pcValue
            _DisplayBlockAgent()
        End Set
    End Property

    Public Property R_AgentId() As String
        Get
            Return _AgentId
        End Get
        Set(ByVal pcValue As String)
            _AgentId = pcValue
            _DisplayBlockAgent()
        End Set
    End Property

    ''' <summary>
    ''' Number of this flight's cell panels whose own R_IsSelected is True.
    ''' </summary>
    Public ReadOnly Property R_SelectedCellCount() As Integer
        Get
            Return _GetSelectedSlotOrCellIndex(eSelectionType.Cell).Count
        End Get
    End Property

    Public Property IsRightClickOverwrite() As Boolean
        Get
            Return _IsRightClickOverwrite
        End Get
        Set(ByVal pcValue As Boolean)
            _IsRightClickOverwrite = pcValue
            _DisplayIt()
        End Set
    End Property

    Public Property IsCaddyAssignment() As Boolean
        Get
            Return _IsCaddyAssignment
        End Get
        Set(ByVal pcValue As Boolean)
            _IsCaddyAssignment = pcValue
            _DisplayIt()
        End Set
    End Property

#End Region

#Region "sub"

#Region "R_Function"

    ''' <summary>
    ''' A Nothing slot or a full flight returns before the Try block, so no redisplay happens in
    ''' that case. Otherwise the slot goes into the first empty panel in order 1 to 4. For example,
    ''' with panels 1 and 3 occupied, it lands in panel 2. The Finally block still runs _DisplayIt
    ''' after the Exit Sub.
    ''' </summary>
    Public Sub R_AddSlot(ByVal poSlot As R_GolfSlot)
        If poSlot Is Nothing OrElse R_SlotCount = 4 Then
            Exit Sub
        End If
        Try
            With Me.PnlSlot1
                If .Controls.Count < 1 Then
                    _BindingControl(1, poSlot)
                    Exit Sub
                End If
            End With

            With Me.PnlSlot2
                If .Controls.Count < 1 Then
                    _BindingControl(2, poSlot)
                    Exit Sub
                End If
            End With

            With Me.PnlSlot3
                If .Controls.Count < 1 Then
                    _BindingControl(3, poSlot)
                    Exit Sub
                End If
            End With

            With Me.PnlSlot4
                If .Controls.Count < 1 Then
                    _BindingControl(4, poSlot)
                    Exit Sub
                End If
            End With

        Catch loEx As Exception
            Throw loEx
        Finally
            _DisplayIt()
        End Try
    End Sub

    ''' <summary>
    ''' Indexes are panel numbers from 1 to 4. Empty panels are skipped, and each removed slot is
    ''' disposed. Only one redisplay happens, after all removals.
    ''' </summary>
    Public Sub R_RemoveSlot(ByVal ParamArray pnIndexes() As Integer)
        For Each lnIndex In pnIndexes
            _UnBindingControl(lnIndex)
        Next
        _DisplayIt()
    End Sub

    ''' <summary>
    ''' Returns Nothing for an empty panel or an index outside 1 to 4. Callers loop 1 to 4 and skip
    ''' the Nothing results.
    ''' </summary>
    Public Function R_GetSlotAt(ByVal pnIndex As Integer) As R_GolfSlot
        Dim loPnl As Panel = Nothing
        Dim loResult As R_GolfSlot = Nothing
        Try
            Select Case pnIndex
                Case 1
                    loPnl = Me.PnlSlot1
                Case 2
                    loPnl = Me.PnlSlot2
                Case 3
                    loPnl = Me.PnlSlot3
                Case 4
                    loPnl = Me.PnlSlot4
            End Select

            If loPnl IsNot Nothing Then
                If loPnl.Controls.Count > 0 Then
                    loResult = CType(loPnl.Controls.Item(0), R_GolfSlot)
                End If
            End If
        Catch loEx As Exception
            Throw loEx
        Finally
            loPnl = Nothing
        End Try
        Return loResult
    End Function

    Public Sub R_UnSelectCell()
        _UnSelectAllSlotOrCell(eSelectionType.Cell)
    End Sub

    Public Sub R_UnSelectSlot()
        _UnSelectAllSlotOrCell(eSelectionType.Slot)
    End Sub

    ''' <summary>
    ''' Clears both kinds of selection in this flight only. The global selection records are left
    ''' untouched.
    ''' </summary>
    Public Sub R_UnSelectAll()
        _UnSelectAllSlotOrCell(eSelectionType.Cell)
        _UnSelectAllSlotOrCell(eSelectionType.Slot)
    End Sub

#End Region

    ''' <summary>
    ''' Color precedence is as follows. A blocked flight with an agent id takes that agent's color,
    ''' matched by trimmed, case-insensitive id, or black with white text if the agent is unknown.
    ''' Otherwise captain colors or plain white apply.
    ''' </summary>
    Private Sub _DisplayBlockAgent()
        If _IsBlock AndAlso Not String.IsNullOrWhiteSpace(_AgentId) Then
            Dim loAgent As R_AgentDTO = ParentGolfReserv._GlobalGolfVariable.R_Agents.
                                        Where(Function(x) x.AgentId.Trim.Equals(_AgentId.Trim, StringComparison.InvariantCultureIgnoreCase)).
                                        FirstOrDefault
            If loAgent IsNot Nothing Then
                Me.BackColor = loAgent.Color
                Me.ForeColor = Color.Black
            Else
                Me.BackColor = Color.Black
                Me.ForeColor = Color.White
            End If
            loAgent = Nothing
        Else
            If _IsCaptainTime Then
                Me.BackColor = _ColorCaptain
                Me.ForeColor = _FontColorCaptain
            Else
                Me.BackColor = Color.White
                Me.ForeColor = Color.Black
            End If
        End If

        ' The slot panels are invalidated so PnlSlot_Paint draws or stops drawing the agent id
        ' strip to match the new block state.
        PnlSlot1.Invalidate()
        PnlSlot2.Invalidate()
        PnlSlot3.Invalidate()
        PnlSlot4.Invalidate()
    End Sub

    ''' <summary>
    ''' For a blocked flight with an agent id, this paints a white strip 12 pixels high across the
    ''' panel. The strip sits at y=8 in Simple mode and y=20 otherwise, with the agent id centered
    ''' in a 100-pixel-wide box starting at x=10. The font, brush and format are created per paint
    ''' and disposed afterwards.
    ''' </summary>
    Private Sub PnlSlot_Paint(sender As Object, e As PaintEventArgs) Handles PnlSlot1.Paint, PnlSlot2.Paint,
        PnlSlot3.Paint, PnlSlot4.Paint
        If _IsBlock AndAlso Not String.IsNullOrWhiteSpace(_AgentId) Then
            Dim lcAgentId As String = _AgentId
            Dim loDefFont As New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
            Dim loBrush As New SolidBrush(Color.Black)
            Dim lnWd As Single = 10
            Dim lnHg As Single = 20
            Dim lnX As Single = 100
            Dim lnLineHg As Single = 12
            Select Case ParentGolfReserv._GlobalGolfVariable.R_DisplayMode
                Case R_GolfReservation.eDisplayMode.Simple
                    lnHg = 8
                Case Else
                    lnHg = 20
            End Select

            Dim loRectangleAgentId As New RectangleF(lnWd, lnHg, lnX, lnLineHg)
            Dim format As New StringFormat()
            format.Alignment = StringAlignment.Center

            ' The cast assumes every handled sender is an R_SelectedPanel, which the four slot
            ' panels are, since other code here also treats them that way.
            e.Graphics.FillRectangle(Brushes.White, 0, lnHg, DirectCast(sender, R_SelectedPanel).Width, lnLineHg)
            e.Graphics.DrawString(lcAgentId, loDefFont, loBrush, loRectangleAgentId, format)
            format.Dispose()
            loBrush.Dispose()
            loDefFont.Dispose()
        End If
    End Sub

    Friend Sub _DisplayIt()
        'Button
        Dim lbShowDragDrop As Boolean = False
        btnAction.Enabled = True
        ' Button rule: it is hidden when there is no time zone or under maintenance. In caddy mode
        ' it is shown when a caddy is assigned, or when there is no caddy and all players are
        ' checked in; for example, 3 players with 3 checked in shows it, and 3 with 2 hides it.
        ' Otherwise it is shown while fewer than 4 slots are filled.
        If _TimeZone = eTimeZone.None OrElse _IsMaintenance Then
            btnAction.Visible = False
        ElseIf _IsCaddyAssignment Then
            Dim llFlag As Boolean = False
            If Me.NumberOfCaddy = 0 AndAlso Me.NumberOfPlayer > 0 AndAlso Me.NumberOfPlayer = Me.NumberOfPlayerCI Then
                llFlag = True
            End If
            If Me.NumberOfCaddy > 0 Then llFlag = True
            btnAction.Visible = llFlag
        Else
            If R_SlotCount = 4 Then
                btnAction.Visible = False
            Else
                btnAction.Visible = True
            End If
        End If

        'Slot
        Dim loPnl As Panel = Nothing
        ' Refreshes every hosted slot and notes whether any slot has a reservation type other than
        ' Regular. One such slot is enough to disable dragging from this flight.
        For lnLoop As Integer = 1 To 4
            Select Case lnLoop
                Case 1
                    loPnl = PnlSlot1
                Case 2
                    loPnl = PnlSlot2
                Case 3
                    loPnl = PnlSlot3
                Case 4
                    loPnl = PnlSlot4
            End Select
            If loPnl.Controls.Count > 0 Then
                CType(loPnl.Controls.Item(0), R_GolfSlot)._DisplayIt()
                If Not CType(loPnl.Controls.Item(0), R_GolfSlot).R_ReservationType = R_GolfSlot.eReservationType.Regular Then
                    lbShowDragDrop = True
                End If
            End If
        Next

        'Drag Drop
        Dim llIsAllowDrag As Boolean = False
        ' Dragging is allowed only when every slot is Regular, no caddy is assigned, and fewer
        ' than 4 players are checked out. The handle turns pink when some players are checked out
        ' and light blue when none are.
        If Not lbShowDragDrop Then
            llIsAllowDrag = True
            If NumberOfCaddy > 0 OrElse NumberOfPlayerCO = 4 Then
                llIsAllowDrag = False
            End If
        End If

        If llIsAllowDrag Then
            pnlDragDrop.Enabled = True
            If NumberOfPlayerCO > 0 Then
                pnlDragDrop.BackColor = Color.LightPink
            Else
                pnlDragDrop.BackColor = Color.LightSkyBlue
            End If
        Else
            pnlDragDrop.Enabled = False
            pnlDragDrop.BackColor = Color.Transparent
        End If

        'PnlFlightSelect
        If _IsCaddyAssignment Then
            ' In caddy-assignment mode, block selection is always unavailable.
            _PnlFlight_EnableDisable(False)
        Else
            ' Enabled only when the flight is not captain time, day off or maintenance, and is
            ' either empty or already blocked. Occupied flights that are not blocked therefore
            ' cannot be picked for blocking.
            If Not R_IsCaptainTime AndAlso Not R_IsDayOff AndAlso Not R_IsMaintenance AndAlso (R_SlotCount = 0 OrElse _IsBlock) Then
                _PnlFlight_EnableDisable(True)
            Else
                _PnlFlight_EnableDisable(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns 1-based panel indexes in ascending order. For example, cells 2 and 4 selected gives
    ''' {2, 4}. In Slot mode, empty panels never count.
    ''' </summary>
    Private Function _GetSelectedSlotOrCellIndex(ByVal peSelectionType As eSelectionType) As List(Of Integer)
        Dim loRes As New List(Of Integer)
        For loop1 As Integer = 1 To 4
            If _IsSelectedSlotOrCell(peSelectionType, loop1) Then
                loRes.Add(loop1)
            End If
        Next
        Return loRes
    End Function

    ''' <summary>
    ''' In Slot mode, this clears the hosted slot's flag and skips empty panels. In Cell mode, it
    ''' clears the panel's own flag whether or not it holds a slot.
    ''' </summary>
    Private Sub _UnSelectAllSlotOrCell(ByVal peSelectionType As eSelectionType)
        Dim loPnl As R_SelectedPanel = Nothing
        Try
            For loop1 As Integer = 1 To 4
                Select Case loop1
                    Case 1
                        loPnl = Me.PnlSlot1
                    Case 2
                        loPnl = Me.PnlSlot2
                    Case 3
                        loPnl = Me.PnlSlot3
                    Case 4
                        loPnl = Me.PnlSlot4
                End Select

                Select Case peSelectionType
                    Case eSelectionType.Slot
                        If loPnl.Controls.Count > 0 Then
                            CType(loPnl.Controls.Item(0), R_GolfSlot).R_IsSelected = False
                        End If
                    Case eSelectionType.Cell
                        loPnl.R_IsSelected = False
                End Select
            Next
        Catch loEx As Exception
            Throw loEx
        Finally
            loPnl = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns False for an index outside 1 to 4, and for an empty panel when asked about Slot
    ''' selection.
    ''' </summary>
    Private Function _IsSelectedSlotOrCell(ByVal peSelectionType As eSelectionType, ByVal pnIndex As Integer) As Boolean
        Dim llRes As Boolean = False
        Dim loPnl As R_SelectedPanel = Nothing
        Try
            Select Case pnIndex
                Case 1
                    loPnl = Me.PnlSlot1
                Case 2
                    loPnl = Me.PnlSlot2
                Case 3
                    loPnl = Me.PnlSlot3
                Case 4
                    loPnl = Me.PnlSlot4
            End Select


            If loPnl IsNot Nothing Then
                Select Case peSelectionType
                    Case eSelectionType.Slot
                        If loPnl.Controls.Count > 0 Then
                            llRes = CType(loPnl.Controls.Item(0), R_GolfSlot).R_IsSelected
                        End If
                    Case eSelectionType.Cell
                        llRes = loPnl.R_IsSelected
                End Select
            End If
        Catch loEx As Exception
            Throw loEx
        Finally
            loPnl = Nothing
        End Try
        Return llRes
    End Function

    ''' <summary>
    ''' pnIndex must be 1 to 4. The slot records its panel index and this flight as its container,
    ''' fills the panel, and gets its info and selection events routed here. _UnBindingControl
    ''' removes exactly these handlers.
    ''' </summary>
    Private Sub _BindingControl(ByVal pnIndex As Integer, ByVal poSlot As R_GolfSlot)
        Dim loPnl As Panel = Nothing
        Try
            Select Case pnIndex
                Case 1
                    loPnl = Me.PnlSlot1
                Case 2
                    loPnl = Me.PnlSlot2
                Case 3
                    loPnl = Me.PnlSlot3
                Case 4
                    loPnl = Me.PnlSlot4
            End Select

            loPnl.Controls.Add(poSlot)
            poSlot.C_Index = pnIndex
            poSlot.C_FlightContainer = Me
            poSlot.Dock = DockStyle.Fill

            AddHandler poSlot.R_ShowInfo, AddressOf Me._OnSlotInfo
            AddHandler poSlot.R_MouseSelectedChanged, AddressOf Me._OnSlotMouseSelectedChanged

        Catch loEx As Exception
            Throw loEx
        Finally
            loPnl = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Detaches the hosted slot, clears its back-references, removes the handlers added by
    ''' _BindingControl, and disposes it. Once removed, a slot cannot be re-added to any flight.
    ''' </summary>
    Private Sub _UnBindingControl(ByVal pnIndex As Object)
        Dim loPnl As Panel = Nothing
        Try
            Select Case pnIndex
                Case 1
                    loPnl = Me.PnlSlot1
                Case 2
                    loPnl = Me.PnlSlot2
                Case 3
                    loPnl = Me.PnlSlot3
                Case 4
                    loPnl = Me.PnlSlot4
            End Select

            If loPnl.Controls.Count <= 0 Then
                Exit Sub
            End If
            Dim loSlot As R_GolfSlot = CType(loPnl.Controls.Item(0), R_GolfSlot)
            loPnl.Controls.Clear()
            loSlot.C_FlightContainer = Nothing
            loSlot.C_Index = 0

            RemoveHandler loSlot.R_ShowInfo, AddressOf Me._OnSlotInfo
            RemoveHandler loSlot.R_MouseSelectedChanged, AddressOf Me._OnSlotMouseSelectedChanged

            loPnl.Controls.Remove(loSlot)
            loSlot.Dispose()
            loSlot = Nothing

        Catch loEx As Exception
            Throw loEx
        Finally
            loPnl = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the global slot-selected flight in step. On deselect, the record is kept while any
    ''' other slot in this flight is still selected, and is cleared only when none remain.
    ''' </summary>
    Public Sub _OnSlotMouseSelectedChanged(ByVal poSender As Object)
        Dim loSlot As R_GolfSlot = CType(poSender, R_GolfSlot)

        If Not loSlot.R_IsSelected Then
            If _GetSelectedSlotOrCellIndex(eSelectionType.Slot).Count > 0 Then
                Exit Sub
            End If 'check is exist selected slot
            ParentGolfReserv._GlobalGolfVariable.R_SelectedSlotFlight = Nothing
        Else
            ' Slot selection and cell selection are exclusive across all flights. Selecting a slot
            ' therefore clears every cell-selected flight and empties that list.
            For Each loGolfFlight In ParentGolfReserv._GlobalGolfVariable.R_SelectedCellFlights
                loGolfFlight.R_UnSelectCell()
            Next
            ParentGolfReserv._GlobalGolfVariable.R_SelectedCellFlights.Clear()
            If ParentGolfReserv._GlobalGolfVariable.R_SelectedSlotFlight IsNot Nothing Then
                ' Compares hash codes to decide whether the recorded flight is this one. If it is
                ' another flight, that flight's slots are unselected so only one flight holds slot
                ' selection at a time.
                If Not ParentGolfReserv._GlobalGolfVariable.R_SelectedSlotFlight.GetHashCode = Me.GetHashCode Then
                    ParentGolfReserv._GlobalGolfVariable.R_SelectedSlotFlight.R_UnSelectSlot()
                    ParentGolfReserv._GlobalGolfVariable.R_SelectedSlotFlight = Me
                End If
            Else
                ParentGolfReserv._GlobalGolfVariable.R_SelectedSlotFlight = Me
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds flight-level data to a slot's info before re-raising it. IsSameReservation is True only
    ''' when every occupied panel has the same reservation number, trimmed and case-insensitive;
    ''' empty panels are ignored. For example, A1, a1 and one empty panel give True, while A1 and B2
    ''' give False.
    ''' </summary>
    Private Sub _OnSlotInfo(ByVal poSlotInfo As R_GolfSlot.C_SlotInfo)
        Dim llIsSameReservation As Boolean = True
        Dim loPnl As Panel = Nothing
        For loop1 As Integer = 1 To 4
            Select Case loop1
                Case 1
                    loPnl = Me.PnlSlot1
                Case 2
                    loPnl = Me.PnlSlot2
                Case 3
                    loPnl = Me.PnlSlot3
                Case 4
                    loPnl = Me.PnlSlot4
            End Select

            If loPnl.Controls.Count > 0 AndAlso
                Not CType(loPnl.Controls.Item(0), R_GolfSlot).R_ReservationNumber.Trim.Equals(poSlotInfo.ReservationNumber.Trim,
                                                                                     StringComparison.InvariantCultureIgnoreCase) Then
                llIsSameReservation = False
                Exit For
            End If
        Next
        poSlotInfo.IsSameReservation = llIsSameReservation

        poSlotInfo.Course = _Course
        poSlotInfo.CourseName = _CourseName
        poSlotInfo.CourseDate = _CourseDate
        poSlotInfo.TeeTime = _TeeTime
        poSlotInfo.IsDayOff = _IsDayOff
        poSlotInfo.IsMaintenance = _IsMaintenance
        poSlotInfo.IsCaptainTime = _IsCaptainTime

        RaiseEvent R_SlotInfo(poSlotInfo)
    End Sub

    ''' <summary>
    ''' Counterpart of _OnSlotMouseSelectedChanged for cells. On deselect, the flight leaves the
    ''' global cell list only when none of its cells remain selected. On select, any slot selection
    ''' is cleared globally and this flight is added to the list once.
    ''' </summary>
    Private Sub PnlSlot_R_MouseSelectedChanged(ByVal poSender As Object) Handles PnlSlot1.R_MouseSelectedChanged,
        PnlSlot2.R_MouseSelectedChanged, PnlSlot3.R_MouseSelectedChanged, PnlSlot4.R_MouseSelectedChanged
        Dim loPnl As R_SelectedPanel = DirectCast(poSender, R_SelectedPanel)
        If Not loPnl.R_IsSelected Then
            If _GetSelectedSlotOrCellIndex(eSelectionType.Cell).Count > 0 Then
                Exit Sub
            End If 'check is exist selected cell
            ParentGolfReserv._GlobalGolfVariable.R_SelectedCellFlights.Remove(Me)
        Else
            If ParentGolfReserv._GlobalGolfVariable.R_SelectedSlotFlight IsNot Nothing Then
                ParentGolfReserv._GlobalGolfVariable.R_SelectedSlotFlight.R_UnSelectSlot()
                ParentGolfReserv._GlobalGolfVariable.R_SelectedSlotFlight = Nothing
            End If
            If ParentGolfReserv._GlobalGolfVariable.R_SelectedCellFlights.Count > 0 Then
                If Not (ParentGolfReserv._GlobalGolfVariable.R_SelectedCellFlights.Contains(Me)) Then
                    ParentGolfReserv._GlobalGolfVariable.R_SelectedCellFlights.Add(Me)
                End If
            Else
                ParentGolfReserv._GlobalGolfVariable.R_SelectedCellFlights.Add(Me)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A right click raises R_FlightInfo with the flight snapshot. SelectedEmptyCellCount is 0 when
    ''' the clicked panel is not selected, and otherwise is the count of selected cells. For
    ''' example, with cells 1 and 2 selected, clicking 2 gives 2 and clicking 3 gives 0.
    ''' </summary>
    Private Sub PnlSlot1_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PnlSlot1.MouseClick,
        PnlSlot2.MouseClick, PnlSlot3.MouseClick, PnlSlot4.MouseClick
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Right
                Dim loPnl As R_SelectedPanel = DirectCast(sender, R_SelectedPanel)
                Dim loInfo As New C_FlightInfo
                loInfo.Course = _Course
                loInfo.CourseName = _CourseName
                loInfo.CourseDate = _CourseDate
                loInfo.TeeTime = _TeeTime
                loInfo.IsDayOff = _IsDayOff
                loInfo.IsMaintenance = _IsMaintenance
                loInfo.IsCaptainTime = _IsCaptainTime
                loInfo.TimeZone = _TimeZone
                loInfo.SlotCount = R_SlotCount
                If Not loPnl.R_IsSelected Then
                    loInfo.SelectedEmptyCellCount = 0
                Else
                    loInfo.SelectedEmptyCellCount = _GetSelectedSlotOrCellIndex(eSelectionType.Cell).Count
                End If
                RaiseEvent R_FlightInfo(loInfo)
        End Select
    End Sub

    ''' <summary>
    ''' Sets empty tooltip text on the hovered panel, so no tooltip text shows for it.
    ''' </summary>
    Private Sub PnlSlot1_MouseHover(sender As Object, e As System.EventArgs) Handles PnlSlot1.MouseHover, PnlSlot2.MouseHover,
        PnlSlot3.MouseHover, PnlSlot4.MouseHover
        _ToolTip.SetToolTip(CType(sender, Control), "")
    End Sub

    Private Sub PnlFlightSelect_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PnlFlightSelect.MouseClick
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                ' Only a plain Ctrl+left click toggles block selection. The comparison is for
                ' Control alone, so Ctrl+Shift does nothing.
                If ModifierKeys = Windows.Forms.Keys.Control Then
                    ' Deselecting removes the flight from whichever list matches its state: the
                    ' unblock list for blocked flights, the block list otherwise.
                    If R_SelectedPanel1.R_IsSelected Then
                        R_SelectedPanel1.R_IsSelected = False
                        If _IsBlock Then
                            ParentGolfReserv._GlobalGolfVariable.R_UnBlockSelectedGolfFlights.Remove(Me)
                        Else
                            ParentGolfReserv._GlobalGolfVariable.R_BlockSelectedGolfFlights.Remove(Me)
                        End If

                        Exit Sub
                    End If
                    ' A blocked flight may join a non-empty unblock list only if every flight
                    ' already there has the same trimmed, case-insensitive agent id. For example,
                    ' flights of agent A followed by a flight of agent B leaves B unselected.
                    If _IsBlock AndAlso ParentGolfReserv._GlobalGolfVariable.R_UnBlockSelectedGolfFlights.Count > 0 Then
                        If ParentGolfReserv._GlobalGolfVariable.R_UnBlockSelectedGolfFlights.
                            Where(Function(x) Not x.R_AgentId.Trim.Equals(R_AgentId.Trim,
                                                        StringComparison.InvariantCultureIgnoreCase)).Count > 0 Then
                            Exit Sub
                        End If
                    End If
                    ' Selecting for block or unblock clears all cell and slot selections
                    ' everywhere first, so at most one selection mode is active.
                    R_SelectedPanel1.R_IsSelected = True
                    For Each loGolfFlight In ParentGolfReserv._GlobalGolfVariable.R_SelectedCellFlights
                        loGolfFlight.R_UnSelectCell()
                    Next
                    ParentGolfReserv._GlobalGolfVariable.R_SelectedCellFlights.Clear()
                    If ParentGolfReserv._GlobalGolfVariable.R_SelectedSlotFlight IsNot Nothing Then
                        ParentGolfReserv._GlobalGolfVariable.R_SelectedSlotFlight.R_UnSelectSlot()
                        ParentGolfReserv._GlobalGolfVariable.R_SelectedSlotFlight = Nothing
                    End If
                    ' Blocked flights go to the unblock list and others to the block list. Adding
                    ' to one list first unselects and empties the other, so the two lists are
                    ' never both populated.
                    If _IsBlock Then
                        If ParentGolfReserv._GlobalGolfVariable.R_BlockSelectedGolfFlights.Count > 0 Then
                            _UnSelectFlight(ParentGolfReserv._GlobalGolfVariable.R_BlockSelectedGolfFlights)
                        End If
                        ParentGolfReserv._GlobalGolfVariable.R_UnBlockSelectedGolfFlights.Add(Me)
                    Else
                        If ParentGolfReserv._GlobalGolfVariable.R_UnBlockSelectedGolfFlights.Count > 0 Then
                            _UnSelectFlight(ParentGolfReserv._GlobalGolfVariable.R_UnBlockSelectedGolfFlights)
                        End If
                        ParentGolfReserv._GlobalGolfVariable.R_BlockSelectedGolfFlights.Add(Me)
                    End If
                End If
            Case Windows.Forms.MouseButtons.Right
                ' Acts only on a flight that is itself selected. If the block list has entries it
                ' wins; the unblock list is used only when the block list is empty.
                If R_IsFlightSelected Then
                    If ParentGolfReserv._GlobalGolfVariable.R_BlockSelectedGolfFlights.Count > 0 Then
                        RaiseEvent R_BlockUnBlockAction(True, ParentGolfReserv._GlobalGolfVariable.R_BlockSelectedGolfFlights)
                    ElseIf ParentGolfReserv._GlobalGolfVariable.R_UnBlockSelectedGolfFlights.Count > 0 Then
                        RaiseEvent R_BlockUnBlockAction(False, ParentGolfReserv._GlobalGolfVariable.R_UnBlockSelectedGolfFlights)
                    End If
                End If
        End Select
    End Sub

    Private Sub _PnlFlight_EnableDisable(ByVal plEnable As Boolean)

        If plEnable Then
            PnlFlightSelect.Enabled = True
            PnlFlightSelect.BackColor = Color.MistyRose
        Else
            PnlFlightSelect.Enabled = False
            PnlFlightSelect.BackColor = Color.Transparent
        End If
    End Sub

    ''' <summary>
    ''' Clears the list that is passed in, which is the shared global list itself, after unselecting
    ''' each flight.
    ''' </summary>
    Private Sub _UnSelectFlight(ByVal loSelectedFlights As List(Of R_GolfFlight))
        For Each Flight As R_GolfFlight In loSelectedFlights
            Flight.R_IsFlightSelected = False
        Next
        loSelectedFlights.Clear()
    End Sub

    ''' <summary>
    ''' In caddy mode, raises R_CaddyAssignment with counters and caddy identity. Otherwise, raises
    ''' R_FlightButton with the flight snapshot and this flight's selected-cell count.
    ''' </summary>
    Private Sub btnAction_Click(sender As Object, e As System.EventArgs) Handles btnAction.Click
        If _IsCaddyAssignment Then
            Dim loInfo As C_CaddyAssigmentInfo
            loInfo.Course = _Course
            loInfo.CourseName = _CourseName
            loInfo.CourseDate = _CourseDate
            loInfo.TeeTime = _TeeTime
            loInfo.IsDayOff = _IsDayOff
            loInfo.IsCaptainTime = _IsCaptainTime

            loInfo.CaddyId = _CaddyId
            loInfo.CaddyName = _CaddyName

            loInfo.NumberOfCaddy = _NumberOfCaddy
            loInfo.NumberOfCart = _NumberOfCart
            loInfo.NumberOfPlayer = _NumberOfPlayer
            loInfo.NumberOfPlayerCI = _NumberOfPlayerCI
            loInfo.NumberOfPlayerCO = _NumberOfPlayerCO
            loInfo.NumberOfRequestCaddy = _NumberOfRequestCaddy
            loInfo.NumberOfRequestCart = _NumberOfRequestCart

            RaiseEvent R_CaddyAssignment(loInfo)
        Else
            Dim loInfo As New C_FlightInfo
            loInfo.Course = _Course
            loInfo.CourseName = _CourseName
            loInfo.CourseDate = _CourseDate
            loInfo.TeeTime = _TeeTime
            loInfo.IsDayOff = _IsDayOff
            loInfo.IsMaintenance = _IsMaintenance
            loInfo.IsCaptainTime = _IsCaptainTime
            loInfo.TimeZone = _TimeZone
            loInfo.SlotCount = R_SlotCount
            loInfo.SelectedEmptyCellCount = _GetSelectedSlotOrCellIndex(eSelectionType.Cell).Count

            RaiseEvent R_FlightButton(loInfo)
        End If
    End Sub

    ''' <summary>
    ''' Starts a move drag that carries this flight as its data. A flight with checked-out players
    ''' must have at least one selected slot before it may be dragged.
    ''' </summary>
    Private Sub pnlDragDrop_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pnlDragDrop.MouseDown
        ' Cleared on this control because the same flag marks, on a target, whether the incoming
        ' drag passed DragEnter.
        _IsValidDragData = False

        If _GetSelectedSlotOrCellIndex(eSelectionType.Slot).Count = 0 AndAlso NumberOfPlayerCO > 0 Then
            Exit Sub
        End If

        pnlDragDrop.DoDragDrop(Me, DragDropEffects.Move)
    End Sub

    ''' <summary>
    ''' The effect defaults to None. If the data cannot be read as an R_GolfFlight, the error is
    ''' swallowed and the drag is simply refused.
    ''' </summary>
    Private Sub pnlDragDrop_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles pnlDragDrop.DragEnter
        Dim loFromFlight As R_GolfFlight = Nothing
        Try
            e.Effect = DragDropEffects.None
            loFromFlight = CType(e.Data.GetData(GetType(R_GolfFlight)), R_GolfFlight)
        Catch ex As Exception

        End Try
        If loFromFlight Is Nothing Then
            Exit Sub
        End If

        ' A drop is accepted only for a move, from a different flight judged by hash code, whose
        ' source has a time zone, onto a target not under maintenance.
        If e.AllowedEffect = DragDropEffects.Move AndAlso
            Not loFromFlight.GetHashCode.Equals(Me.GetHashCode) AndAlso
            loFromFlight.R_TimeZone <> eTimeZone.None AndAlso
            Not _IsMaintenance Then
            e.Effect = DragDropEffects.Move
            _IsValidDragData = True

            _IsSwapping = True
            _IsSwapWoSelected = False
            _IsCheckSwapWarning = False

            ' Selected source slots must fit into the target's swappable capacity of 4 minus its
            ' checked-out players. For example, with 2 checked out, dragging 3 selected slots is
            ' refused with effect None.
            Dim lnFromSelected As Integer = loFromFlight._GetSelectedSlotOrCellIndex(eSelectionType.Slot).Count
            If lnFromSelected > 0 Then
                Dim lnSlot As Integer = R_SlotCount
                Dim lnFromSlot As Integer = loFromFlight.R_SlotCount
                Dim lnMaxSlot As Integer = 4 - NumberOfPlayerCO
                If lnFromSelected > lnMaxSlot Then
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If
            Else
                ' With nothing selected in the source, the drop becomes a whole-flight exchange,
                ' and every source slot is taken later.
                _IsSwapWoSelected = True
            End If

        End If
        loFromFlight = Nothing
    End Sub

    Private Sub pnlDragDrop_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles pnlDragDrop.DragDrop

        Dim loFromSelectedSlots As List(Of R_GolfSlot) = Nothing
        Try

            Dim loFromFlight As R_GolfFlight = Nothing
            If _IsValidDragData Then
                loFromFlight = CType(e.Data.GetData(GetType(R_GolfFlight)), R_GolfFlight)
                loFromSelectedSlots = New List(Of R_GolfSlot)

                ' Collects source slots in panel order: all of them when nothing was selected,
                ' otherwise only the selected ones.
                If _IsSwapping Then
                    For lnLoop As Integer = 1 To 4
                        Dim loFromSlot As R_GolfSlot = loFromFlight.R_GetSlotAt(lnLoop)
                        If loFromSlot IsNot Nothing Then
                            If Not _IsSwapWoSelected AndAlso loFromSlot.R_IsSelected = False Then
                                Continue For
                            End If
                            loFromSelectedSlots.Add(loFromSlot)
                        End If
                    Next

                    'get player in to flight
                    'select player dialog
                    Dim loToPlayers As New List(Of R_GolfSlot)
                    ' Target slots of checked-out players are never offered for exchange. Only the
                    ' remaining players become swap candidates.
                    Dim lnCountOut As Integer = 0
                    For lnLoop As Integer = 1 To 4
                        Dim loToSlot As R_GolfSlot = R_GetSlotAt(lnLoop)
                        If loToSlot IsNot Nothing Then
                            If loToSlot.R_PlayerStatus = R_GolfSlot.ePlayerStatus.CheckOut Then
                                lnCountOut += 1
                            Else
                                loToPlayers.Add(loToSlot)
                            End If
                        End If
                    Next

                    If Not _IsSwapWoSelected Then
                        'klo diisi berarti select player
                        Dim loSelectTarget As New R_GolfChooseSlotTarget
                        ' The minimum is the number of target players that must leave to make
                        ' room: selected minus free capacity. For example, 2 selected onto a
                        ' target with 1 checked out and 3 players gives 2 minus (3 minus 3), which
                        ' is 2.
                        Dim lnMinSelect As Integer = loFromSelectedSlots.Count - ((4 - NumberOfPlayerCO) - loToPlayers.Count)
                        ' The maximum is the room left in the source after its selected slots go:
                        ' 4 minus the slots it keeps, capped at the candidate count. For example,
                        ' a source of 4 with 2 selected gives 2.
                        Dim lnMaxSelect As Integer = 4 - (loFromFlight.R_SlotCount - loFromSelectedSlots.Count)
                        If lnMinSelect < 0 Then
                            lnMinSelect = 0
                        End If

                        If lnMaxSelect > loToPlayers.Count Then
                            lnMaxSelect = loToPlayers.Count
                        End If

                        'kalo jumlah to = 0 gimana? berarti tidak ada swap to
                        If loToPlayers.Count = 0 Then
                            ' With no candidates in the target, nothing can be exchanged. The drop
                            ' falls back to a plain move, and the collected list is emptied for
                            ' the rebuild below.
                            _IsSwapping = False
                            loFromSelectedSlots.Clear()

                        Else
                            With loSelectTarget
                                ._cCaption = R_Common.R_Utility.R_GetMessage("LanreNixResources", "ChooseMinMax",
                                                    Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc")

                                ' The localized caption contains placeholders {1} to {4}, which
                                ' are replaced by the minimum, the maximum, the course number and
                                ' the trimmed tee time.
                                ._cCaption = ._cCaption.Replace("{1}", lnMinSelect.ToString) _
                                .Replace("{2}", lnMaxSelect.ToString) _
                                .Replace("{3}", _Course.ToString) _
                                .Replace("{4}", _TeeTime.Trim)
                                ._cMsgMinValidation = R_Common.R_Utility.R_GetMessage("LanreNixResources", "ChooseMin",
                                                    Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc") & " " & lnMinSelect.ToString
                                ._cMsgMaxValidation = R_Common.R_Utility.R_GetMessage("LanreNixResources", "ChooseMax",
                                                    Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc") & " " & lnMaxSelect.ToString
                                ._nMinSelect = lnMinSelect
                                ._nMaxSelect = lnMaxSelect
                                ' The dialog gets display data for each candidate player. It
                                ' returns its choices by PlayerSequence, not by control reference.
                                ._oPlayers = loToPlayers.Select(Function(x) New R_GolfChooseSlotTarget.InnerPlayer With {.PlayerName = x.R_ReservationName,
                                                                 .PlayerSequence = x.R_PlayerSequence,
                                                                 .PlayerStatus = x.R_PlayerStatus,
                                                                 .RateCode = x.RateCode}).ToList()
                            End With

                            ' Cancelling the dialog aborts the whole drop without raising any
                            ' event. The Finally block still clears the collected list.
                            If loSelectTarget.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
                                loSelectTarget._oPlayers.Clear()
                                loSelectTarget._oSelectedPlayers.Clear()
                                loSelectTarget.Dispose()
                                loSelectTarget = Nothing
                                Exit Sub
                            Else
                                ' Choosing nobody turns the drop into a plain move. Otherwise, the
                                ' candidates are replaced by the chosen players, found by treating
                                ' PlayerSequence as a panel index; sequences with no slot at that
                                ' index are dropped.
                                If loSelectTarget._oSelectedPlayers.Count = 0 Then
                                    _IsSwapping = False
                                    loFromSelectedSlots.Clear()
                                Else
                                    loToPlayers.Clear()
                                    For Each llo In loSelectTarget._oSelectedPlayers
                                        Dim loToSlot As R_GolfSlot = R_GetSlotAt(llo.PlayerSequence)
                                        If loToSlot IsNot Nothing Then
                                            loToPlayers.Add(loToSlot)
                                        End If

                                    Next

                                End If
                                loSelectTarget.Dispose()
                            End If
                        End If
                    End If

                    ' Still swapping here either because the user picked target players, or
                    ' because a whole-flight exchange skipped the dialog with all candidates kept.
                    ' In the latter case ToSlots may be empty.
                    If _IsSwapping Then
                        Dim loFromInfo As C_SwapFromInfo
                        loFromInfo.FromFlight.Course = loFromFlight.R_Course
                        loFromInfo.FromFlight.CourseName = loFromFlight.R_CourseName
                        loFromInfo.FromFlight.CourseDate = loFromFlight.R_CourseDate
                        loFromInfo.FromFlight.TeeTime = loFromFlight.R_TeeTime
                        loFromInfo.FromFlight.IsDayOff = loFromFlight.R_IsDayOff
                        loFromInfo.FromFlight.IsMaintenance = loFromFlight.R_IsMaintenance
                        loFromInfo.FromFlight.IsCaptainTime = loFromFlight.R_IsCaptainTime
                        loFromInfo.FromFlight.TimeZone = loFromFlight.R_TimeZone
                        loFromInfo.FromFlight.SlotCount = loFromFlight.R_SlotCount
                        loFromInfo.FromSlots = New List(Of R_GolfSlot.C_SlotInfo)
                        For Each loSlot In loFromSelectedSlots
                            Dim loSlotInfo As New R_GolfSlot.C_SlotInfo
                            loSlotInfo.HoleSequence = loSlot.R_HoleSequence
                            loSlotInfo.NumberOfHoles = loSlot.R_NumberOfHoles
                            loSlotInfo.ReservationName = loSlot.R_ReservationName
                            loSlotInfo.ReservationNumber = loSlot.R_ReservationNumber
                            loSlotInfo.ReservationStatus = loSlot.R_ReservationStatus
                            loSlotInfo.ReservationType = loSlot.R_ReservationType
                            loSlotInfo.IsSelected = loSlot.R_IsSelected
                            loSlotInfo.PlayerStatus = loSlot.R_PlayerStatus
                            loSlotInfo.PlayerSequence = loSlot.R_PlayerSequence
                            loFromInfo.FromSlots.Add(loSlotInfo)
                        Next

                        Dim loToInfo As C_SwapToInfo
                        loToInfo.ToFlight.Course = _Course
                        loToInfo.ToFlight.CourseName = _CourseName
                        loToInfo.ToFlight.CourseDate = _CourseDate
                        loToInfo.ToFlight.TeeTime = _TeeTime
                        loToInfo.ToFlight.IsDayOff = _IsDayOff
                        loToInfo.ToFlight.IsMaintenance = _IsMaintenance
                        loToInfo.ToFlight.IsCaptainTime = _IsCaptainTime
                        loToInfo.ToFlight.TimeZone = _TimeZone
                        loToInfo.ToFlight.SlotCount = R_SlotCount

                        loToInfo.ToSlots = New List(Of R_GolfSlot.C_SlotInfo)
                        For Each loSlot In loToPlayers
                            Dim loSlotInfo As New R_GolfSlot.C_SlotInfo
                            loSlotInfo.HoleSequence = loSlot.R_HoleSequence
                            loSlotInfo.NumberOfHoles = loSlot.R_NumberOfHoles
                            loSlotInfo.ReservationName = loSlot.R_ReservationName
                            loSlotInfo.ReservationNumber = loSlot.R_ReservationNumber
                            loSlotInfo.ReservationStatus = loSlot.R_ReservationStatus
                            loSlotInfo.ReservationType = loSlot.R_ReservationType
                            loSlotInfo.IsSelected = loSlot.R_IsSelected
                            loSlotInfo.PlayerStatus = loSlot.R_PlayerStatus
                            loSlotInfo.PlayerSequence = loSlot.R_PlayerSequence
                            loToInfo.ToSlots.Add(loSlotInfo)
                        Next

                        Dim llIsCancel As Boolean = False
                        ' After this event the plain-move block is skipped, because _IsSwapping is
                        ' still True, whether or not the handler cancels.
                        RaiseEvent R_SwapAction(loFromInfo, loToInfo, llIsCancel)
                        If llIsCancel Then
                            Exit Sub
                        End If

                    End If
                End If

                ' Reached only on the fallback path. There the list was emptied, so it is rebuilt
                ' from the source's currently selected slots, which are always occupied and so
                ' never Nothing.
                If Not _IsSwapping Then
                    For Each lnIdx In loFromFlight._GetSelectedSlotOrCellIndex(eSelectionType.Slot)
                        loFromSelectedSlots.Add(loFromFlight.R_GetSlotAt(lnIdx))
                    Next

                    Dim loFromExtInfo As C_DragFromInfo
                    loFromExtInfo.FromFlight.Course = loFromFlight.R_Course
                    loFromExtInfo.FromFlight.CourseName = loFromFlight.R_CourseName
                    loFromExtInfo.FromFlight.CourseDate = loFromFlight.R_CourseDate
                    loFromExtInfo.FromFlight.TeeTime = loFromFlight.R_TeeTime
                    loFromExtInfo.FromFlight.IsDayOff = loFromFlight.R_IsDayOff
                    loFromExtInfo.FromFlight.IsMaintenance = loFromFlight.R_IsMaintenance
                    loFromExtInfo.FromFlight.IsCaptainTime = loFromFlight.R_IsCaptainTime
                    loFromExtInfo.FromFlight.TimeZone = loFromFlight.R_TimeZone
                    loFromExtInfo.FromFlight.SlotCount = loFromFlight.R_SlotCount
                    loFromExtInfo.FromSlots = New List(Of R_GolfSlot.C_SlotInfo)
                    For Each loSlot In loFromSelectedSlots
                        Dim loSlotInfo As New R_GolfSlot.C_SlotInfo
                        loSlotInfo.HoleSequence = loSlot.R_HoleSequence
                        loSlotInfo.NumberOfHoles = loSlot.R_NumberOfHoles
                        loSlotInfo.ReservationName = loSlot.R_ReservationName
                        loSlotInfo.ReservationNumber = loSlot.R_ReservationNumber
                        loSlotInfo.ReservationStatus = loSlot.R_ReservationStatus
                        loSlotInfo.ReservationType = loSlot.R_ReservationType
                        loSlotInfo.IsSelected = loSlot.R_IsSelected
                        loSlotInfo.PlayerStatus = loSlot.R_PlayerStatus
                        loSlotInfo.PlayerSequence = loSlot.R_PlayerSequence
                        loFromExtInfo.FromSlots.Add(loSlotInfo)
                    Next

                    Dim loToExtInfo As C_DropToInfo
                    loToExtInfo.ToFlight.Course = _Course
                    loToExtInfo.ToFlight.CourseName = _CourseName
                    loToExtInfo.ToFlight.CourseDate = _CourseDate
                    loToExtInfo.ToFlight.TeeTime = _TeeTime
                    loToExtInfo.ToFlight.IsDayOff = _IsDayOff
                    loToExtInfo.ToFlight.IsMaintenance = _IsMaintenance
                    loToExtInfo.ToFlight.IsCaptainTime = _IsCaptainTime
                    loToExtInfo.ToFlight.TimeZone = _TimeZone
                    loToExtInfo.ToFlight.SlotCount = R_SlotCount

                    Dim llIsCancel As Boolean = False
                    ' Raised with no target slots. The receiving side is described only by the
                    ' flight snapshot.
                    RaiseEvent R_DragDropAction(loFromExtInfo, loToExtInfo, llIsCancel)
                    If llIsCancel Then
                        Exit Sub
                    End If

                End If

            End If



        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on every exit path, including dialog cancel and event cancel, so the temporary
            ' slot list never outlives the drop.
            If loFromSelectedSlots IsNot Nothing Then
                loFromSelectedSlots.Clear()
                loFromSelectedSlots = Nothing
            End If
        End Try
    End Sub

    Private Sub pnlDragDrop_DragLeave(sender As Object, e As System.EventArgs) Handles pnlDragDrop.DragLeave
        ' Resetting here keeps a validation from one hover from carrying into a later drag that
        ' never passed DragEnter.
        _IsValidDragData = False
    End Sub

#End Region

End Class
