' Displays one slot on a golf reservation board as a tile, showing a booking or a single player.
' Most property setters store a value and then call _DisplayIt, which rebuilds every label and
' picks the tile's back and fore colours from the current status. OnPaint draws the overlays that
' labels cannot show, a red request dot and a dotted selection frame, so the setters for those two
' flags only invalidate. Mouse events on the transparent top panel toggle selection with
' Ctrl+left-click, send a C_SlotInfo snapshot on right-click, and build a two-column tooltip on
' hover, which the popup and draw handlers measure and render. Board-wide state, such as display
' mode, status colours and the selected flight lists, is read from the owning R_GolfReservation.
Option Compare Text
Imports System.ComponentModel
Imports TallaTec.R_GolfReservation
Imports System.Windows

Public Class R_GolfSlot
#Region "Structure & Enumeration"
    ''' <summary>
    ''' Snapshot passed to R_ShowInfo listeners. The right-click handler fills only the reservation
    ''' and player fields, so CourseDate, Course, CourseName, TeeTime and the three day flags keep
    ''' their default values when the snapshot comes from this class.
    ''' </summary>
    Friend Structure C_SlotInfo
        Public CourseDate As String
        Public Course As Integer
        Public CourseName As String
        Public TeeTime As String
        Public IsDayOff As Boolean
        Public IsMaintenance As Boolean
        Public IsCaptainTime As Boolean

        Public ReservationName As String
        Public ReservationType As eReservationType
        Public ReservationNumber As String
        Public NumberOfHoles As R_GolfSlot.eNumberOfHoles
        Public ReservationStatus As R_GolfSlot.eReservationStatus
        Public IsSelected As Boolean
        Public HoleSequence As Integer
        Public IsSameReservation As Boolean
        Public PlayerSequence As Integer
        Public PlayerStatus As R_GolfSlot.ePlayerStatus
    End Structure

    ''' <summary>
    ''' Each member's value equals its hole count, so a cast to Integer gives 9 or 18 directly.
    ''' </summary>
    Public Enum eNumberOfHoles
        Holes_9 = 9
        Holes_18 = 18
    End Enum
    ''' <summary>
    ''' Numbering starts at 1, so the default value 0 of an uninitialised field is not a member. The
    ''' public constructor sets Regular explicitly.
    ''' </summary>
    Public Enum eReservationType
        Regular = 1
        Morning
        Afternoon
        Night
        FullDay
        FreeBlock
    End Enum
    ''' <summary>
    ''' None means no booking. _DisplayIt then leaves the reservation name and number labels empty
    ''' and uses the None colours.
    ''' </summary>
    Public Enum eReservationStatus
        None
        Reserve
        CheckIn
        CheckOut
    End Enum

    ''' <summary>
    ''' For Regular reservations, this status rather than eReservationStatus chooses the tile
    ''' colour. In caddy-assignment mode it also appends the RV, CI or CO suffix.
    ''' </summary>
    Public Enum ePlayerStatus
        None
        Reserve
        CheckIn
        CheckOut
    End Enum
    Public Enum ePlayerType
        None
        Guest
        Member
        DiscountCard
    End Enum

    Public Enum eRateType
        Regular
        GroupFixed
        DiscCard
        ByPlayer
    End Enum
#End Region

#Region "Variable"
    ''' <summary>
    ''' Owning board. It is set by the public constructor and read through ParentGolfReserv, which
    ''' can still locate it by walking up the parent chain.
    ''' </summary>
    Private _GR As R_GolfReservation
    ''' <summary>
    ''' Raised on right-click of an unselected tile, with a snapshot of the slot's reservation and
    ''' player state.
    ''' </summary>
    Friend Event R_ShowInfo(ByVal poSlotInfo As C_SlotInfo)
    ''' <summary>
    ''' Raised after a Ctrl+left-click has toggled _IsSelected, with this tile as the sender.
    ''' </summary>
    Friend Event R_MouseSelectedChanged(ByVal poSender As Object)
    Private _ReservationName As String
    Private _ReservationType As eReservationType
    Private _ReservationNumber As String
    Private _NumberOfHoles As eNumberOfHoles
    ''' <summary>
    ''' This initial Reserve value is overwritten with None by the public constructor. It only lasts
    ''' for an instance built without that constructor.
    ''' </summary>
    Private _ReservationStatus As eReservationStatus = R_GolfSlot.eReservationStatus.Reserve

    Private _IsSelected As Boolean
    Private _HoleSequence As Integer
    Private _FlightContainer As R_GolfFlight
    Private _Index As Integer
    Private _PlayerSequence As Integer
    ''' <summary>
    ''' Together with _ReservationType, this decides which status drives the colour in _DisplayIt.
    ''' </summary>
    Private _PlayerStatus As ePlayerStatus = R_GolfSlot.ePlayerStatus.None
    Private _PlayerType As ePlayerType = R_GolfSlot.ePlayerType.None
    Private _AgentId As String
    ''' <summary>
    ''' The hover handler calls SetToolTip on this object, so it must be assigned before the pointer
    ''' rests on the panel.
    ''' </summary>
    Friend _ToolTip As ToolTip
    ''' <summary>
    ''' These Friend fields are written directly, with no setter. Labels that depend on _PassportNo
    ''' or _EventName show the new value only after the next _DisplayIt call.
    ''' </summary>
    Friend _PassportNo As String
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, because _DisplayIt and the tooltip call Trim
    ''' on it unconditionally.
    ''' </summary>
    Private _RateCode As String = ""
    Friend _RateName As String
    Friend _RateType As eRateType
    Friend _MemberId As String
    Friend _PlayerFirstName As String
    Friend _PlayerLastName As String
    Friend _DiscountCardNo As String
    Friend _ReservedBy As String
    Friend _EventName As String


    Private _IsCadyRequest As Boolean
    Private _IsCaddyAssignment As Boolean

    Private _CaddyId As String
    Private _CaddyName As String

    Private _NumberOfPlayer As Integer
    Private _NumberOfRequestCaddy As Integer
    Private _NumberOfRequestCart As Integer
    Private _NumberOfPlayerCI As Integer
    Private _NumberOfPlayerCO As Integer
    Private _NumberOfCaddy As Integer
    Private _NumberOfCart As Integer


    ''' <summary>
    ''' The None colours are never replaced from the board. Only the reserve, check-in and check-out
    ''' back colours are copied in the constructor.
    ''' </summary>
    Private _ColorNone As Color = Color.White
    Private _FontColorNone As Color = Color.Black

    ''' <summary>
    ''' These defaults apply until the public constructor overwrites them with the board's status
    ''' colours.
    ''' </summary>
    Private _ColorReserve As Color = Color.FromArgb(235, 241, 222)
    Private _FontColorReserve As Color = Color.Black

    Private _ColorCheckIn As Color = Color.FromArgb(136, 244, 65)
    Private _FontColorCheckIn As Color = Color.Black

    Private _ColorCheckOut As Color = Color.FromArgb(242, 220, 219)
    Private _FontColorCheckOut As Color = Color.Black

#End Region
#Region "Reference"
    ''' <summary>
    ''' Resolves the owner lazily. When _GR is Nothing, it searches the ancestors once and caches
    ''' the result for later calls.
    ''' </summary>
    Private ReadOnly Property ParentGolfReserv As R_GolfReservation
        Get
            If _GR Is Nothing Then
                _GetGolfResvParent(Me)
            End If
            Return _GR
        End Get
    End Property
    ''' <summary>
    ''' Recursively climbs Parent links until a control whose runtime type is exactly
    ''' R_GolfReservation is found. Because GetType().Equals is used, a subclass of
    ''' R_GolfReservation does not match.
    ''' </summary>
    Private Sub _GetGolfResvParent(ByVal poControl As Windows.Forms.Control)
        If poControl.GetType().Equals(GetType(R_GolfReservation)) Then
            _GR = poControl
        Else
            _GetGolfResvParent(poControl.Parent)
        End If
    End Sub
#End Region

#Region "Property"

    ''' <summary>
    ''' Rate code shown in lblPlayerType, except in caddy-assignment mode, and used in the tooltip's
    ''' rate line.
    ''' </summary>
    Friend Property RateCode As String
        Get
            Return _RateCode
        End Get
        Set(ByVal pcValue As String)
            _RateCode = pcValue
            Call _DisplayIt()
        End Set
    End Property

    ''' <summary>
    ''' Only the OnPaint dot depends on this flag, so the setter repaints without rebuilding labels.
    ''' The dot appears only when IsCaddyAssignment is also True.
    ''' </summary>
    Public Property IsCadyRequest As Boolean
        Get
            Return _IsCadyRequest
        End Get
        Set(ByVal value As Boolean)
            _IsCadyRequest = value
            Me.Invalidate(False)
        End Set
    End Property

    ''' <summary>
    ''' Switches the tile between booking mode and caddy-assignment mode. This changes what
    ''' lblAgentId, lblPlayerType and lblReservationNo show.
    ''' </summary>
    Public Property IsCaddyAssignment As Boolean
        Get
            Return _IsCaddyAssignment
        End Get
        Set(ByVal value As Boolean)
            _IsCaddyAssignment = value
            Call _DisplayIt()
        End Set
    End Property

    Public Property CaddyId As String
        Get
            Return _CaddyId
        End Get
        Set(value As String)
            _CaddyId = value
            Call _DisplayIt()
        End Set
    End Property
    Public Property CaddyName As String
        Get
            Return _CaddyName
        End Get
        Set(value As String)
            _CaddyName = value
            Call _DisplayIt()
        End Set
    End Property

    Public Property NumberOfPlayer As Integer
        Get
            Return _NumberOfPlayer
        End Get
        Set(ByVal pnValue As Integer)
            _NumberOfPlayer = pnValue
            Call _DisplayIt()
        End Set
    End Property

    Public Property NumberOfRequestCaddy As Integer
        Get
            Return _NumberOfRequestCaddy
        End Get
        Set(ByVal pnValue As Integer)
            _NumberOfRequestCaddy = pnValue
            Call _DisplayIt()
        End Set
    End Property

    Public Property NumberOfRequestCart As Integer
        Get
            Return _NumberOfRequestCart
        End Get
        Set(ByVal pnValue As Integer)
            _NumberOfRequestCart = pnValue
            Call _DisplayIt()
        End Set
    End Property

    Public Property NumberOfPlayerCI As Integer
        Get
            Return _NumberOfPlayerCI
        End Get
        Set(ByVal pnValue As Integer)
            _NumberOfPlayerCI = pnValue
            Call _DisplayIt()
        End Set
    End Property

    Public Property NumberOfPlayerCO As Integer
        Get
            Return _NumberOfPlayerCO
        End Get
        Set(ByVal pnValue As Integer)
            _NumberOfPlayerCO = pnValue
            Call _DisplayIt()
        End Set
    End Property
    Public Property NumberOfCaddy As Integer
        Get
            Return _NumberOfCaddy
        End Get
        Set(ByVal pnValue As Integer)
            _NumberOfCaddy = pnValue
            Call _DisplayIt()
        End Set
    End Property

    Public Property NumberOfCart As Integer
        Get
            Return _NumberOfCart
        End Get
        Set(ByVal pnValue As Integer)
            _NumberOfCart = pnValue
            Call _DisplayIt()
        End Set
    End Property


    ''' <summary>
    ''' Runs the designer setup only. The public constructor chains to it so that the labels exist
    ''' before defaults and heights are applied.
    ''' </summary>
    Private Sub New()
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Needs a non-null board. It reads the board's display mode and status colours immediately, so
    ''' they must already be set up.
    ''' </summary>
    Public Sub New(ByVal poControl As R_GolfReservation)
        Me.New()

        _GR = poControl
        ' Resets booking and player state to empty values. No _DisplayIt call follows, so the
        ' labels keep their designer text until a display-triggering setter runs.
        _ReservationStatus = R_GolfSlot.eReservationStatus.None
        _ReservationName = ""
        _ReservationType = R_GolfSlot.eReservationType.Regular
        _ReservationNumber = ""
        _NumberOfHoles = R_GolfSlot.eNumberOfHoles.Holes_9
        _HoleSequence = 0
        _FlightContainer = Nothing
        _PlayerStatus = R_GolfSlot.ePlayerStatus.None
        _PlayerSequence = 0

        ' Simple mode gives a compact tile 28 pixels high. Every other mode gives 70, and the
        ' inner panel and the tile are kept the same height.
        Select Case _GR._GlobalGolfVariable.R_DisplayMode
            Case R_GolfReservation.eDisplayMode.Simple
                Me.Panel1.Height = 28
                Me.Height = 28
            Case Else
                Me.Panel1.Height = 70
                Me.Height = 70
        End Select

        ' Only back colours are copied. Font colours keep their Black defaults unless set through
        ' the R_FontColor* properties.
        _ColorCheckIn = _GR.R_ColorCheckIn
        _ColorCheckOut = _GR.R_ColorCheckOut
        _ColorReserve = _GR.R_ColorReserve
    End Sub
    ''' <summary>
    ''' The colour setters do not redraw. A new colour appears only after the next _DisplayIt call,
    ''' triggered by any display-related setter.
    ''' </summary>
    <Category("Sollania_Color_Status")>
    Public Property R_ColorReserve As Color
        Get
            Return _ColorReserve
        End Get
        Set(ByVal value As Color)
            _ColorReserve = value
        End Set
    End Property
    <Category("Sollania_Color_Status")>
    Public Property R_FontColorReserve As Color
        Get
            Return _FontColorReserve
        End Get
        Set(ByVal value As Color)
            _FontColorReserve = value
        End Set
    End Property

    <Category("Sollania_Color_Status")>
    Public Property R_ColorCheckIn As Color
        Get
            Return _ColorCheckIn
        End Get
        Set(ByVal value As Color)
            _ColorCheckIn = value
        End Set
    End Property
    <Category("Sollania_Color_Status")>
    Public Property R_FontColorCheckIn As Color
        Get
            Return _FontColorCheckIn
        End Get
        Set(ByVal value As Color)
            _FontColorCheckIn = value
        End Set
    End Property

    <Category("Sollania_Color_Status")>
    Public Property R_ColorCheckOut As Color
        Get
            Return _ColorCheckOut
        End Get
        Set(ByVal value As Color)
            _ColorCheckOut = value
        End Set
    End Property

    <Category("Sollania_Color_Status")>
    Public Property R_FontColorCheckOut As Color
        Get
            Return _FontColorCheckOut
        End Get
        Set(ByVal value As Color)
            _FontColorCheckOut = value
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_ReservationName As String
        Get
            Return _ReservationName
        End Get
        Set(ByVal value As String)
            _ReservationName = value
            Call _DisplayIt()
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_ReservationNumber As String
        Get
            Return _ReservationNumber
        End Get
        Set(ByVal value As String)
            _ReservationNumber = value
            Call _DisplayIt()
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_ReservationType As eReservationType
        Get
            Return _ReservationType
        End Get
        Set(ByVal value As eReservationType)
            _ReservationType = value
            Call _DisplayIt()
        End Set
    End Property
    <Category("Sollania")>
    Public Property R_NumberOfHoles As eNumberOfHoles
        Get
            Return _NumberOfHoles
        End Get
        Set(ByVal value As eNumberOfHoles)
            _NumberOfHoles = value
            Call _DisplayIt()
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_ReservationStatus As eReservationStatus
        Get
            Return _ReservationStatus
        End Get
        Set(ByVal value As eReservationStatus)
            _ReservationStatus = value
            Call _DisplayIt()
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_HoleSequence As Integer
        Get
            Return _HoleSequence
        End Get
        Set(ByVal value As Integer)
            _HoleSequence = value
            Call _DisplayIt()
        End Set
    End Property
    <Category("Sollania")>
    Public Property R_PlayerSequence As Integer
        Get
            Return _PlayerSequence
        End Get
        Set(ByVal value As Integer)
            _PlayerSequence = value
            Call _DisplayIt()
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_PlayerStatus As ePlayerStatus
        Get
            Return _PlayerStatus
        End Get
        Set(ByVal value As ePlayerStatus)
            _PlayerStatus = value
            Call _DisplayIt()
        End Set
    End Property
    <Category("Sollania")>
    Public Property R_PlayerType As ePlayerType
        Get
            Return _PlayerType
        End Get
        Set(ByVal value As ePlayerType)
            _PlayerType = value
            Call _DisplayIt()
        End Set
    End Property

    ''' <summary>
    ''' Selection is drawn only by OnPaint, so the setter invalidates instead of calling _DisplayIt.
    ''' Setting it here raises no R_MouseSelectedChanged.
    ''' </summary>
    <Category("Sollania")>
    Public Property R_IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(ByVal value As Boolean)
            _IsSelected = value
            Me.Invalidate(False)
        End Set
    End Property
    <Category("Sollania_Container")>
    Public Property C_FlightContainer As R_GolfFlight
        Get
            Return _FlightContainer
        End Get
        Set(ByVal value As R_GolfFlight)
            _FlightContainer = value
            Call _DisplayIt()
        End Set
    End Property

    ''' <summary>
    ''' Stored only. Changing it does not affect the display.
    ''' </summary>
    <Category("Sollania_Container")>
    Friend Property C_Index As Integer
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            _Index = value
        End Set
    End Property

    Public Property R_AgentId As String
        Get
            Return _AgentId
        End Get
        Set(ByVal pcValue As String)
            _AgentId = pcValue
            Call _DisplayIt()
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Recomputes every label and the back and fore colours from the current fields. It is
    ''' idempotent, so setters can call it after each change.
    ''' </summary>
    Friend Sub _DisplayIt()
        ' An empty caddy name or agent id leaves lblAgentId with its previous text instead of
        ' clearing it.
        If _IsCaddyAssignment Then
            If Not String.IsNullOrWhiteSpace(_CaddyName) Then
                lblAgentId.Text = _CaddyName
            End If
        Else
            If Not String.IsNullOrWhiteSpace(_AgentId) Then
                lblAgentId.Text = _AgentId
            End If
        End If

        ' The rate code label is hidden in caddy-assignment mode and shows the trimmed rate code
        ' otherwise.
        If _IsCaddyAssignment Then
            lblPlayerType.Visible = False
        Else
            lblPlayerType.Visible = True
            lblPlayerType.Text = _RateCode.Trim
        End If

        ' Regular reservations are coloured per player. Every other reservation type is coloured
        ' by the booking's overall status.
        If R_ReservationType = R_GolfSlot.eReservationType.Regular Then
            Select Case R_PlayerStatus
                Case R_GolfSlot.ePlayerStatus.None
                    Me.BackColor = _ColorNone
                    Me.ForeColor = _FontColorNone
                Case R_GolfSlot.ePlayerStatus.Reserve
                    Me.BackColor = _ColorReserve
                    Me.ForeColor = _FontColorReserve


                Case R_GolfSlot.ePlayerStatus.CheckIn
                    Me.BackColor = _ColorCheckIn
                    Me.ForeColor = _FontColorCheckIn

                Case R_GolfSlot.ePlayerStatus.CheckOut
                    Me.BackColor = _ColorCheckOut
                    Me.ForeColor = _FontColorCheckOut

            End Select
        Else
            ' Any other reservation type takes its colour from the reservation status, so all
            ' players of such a booking share one colour.
            Select Case R_ReservationStatus
                Case R_GolfSlot.eReservationStatus.None
                    Me.BackColor = _ColorNone
                    Me.ForeColor = _FontColorNone
                Case R_GolfSlot.eReservationStatus.Reserve
                    Me.BackColor = _ColorReserve
                    Me.ForeColor = _FontColorReserve


                Case R_GolfSlot.eReservationStatus.CheckIn
                    Me.BackColor = _ColorCheckIn
                    Me.ForeColor = _FontColorCheckIn

                Case R_GolfSlot.eReservationStatus.CheckOut
                    Me.BackColor = _ColorCheckOut
                    Me.ForeColor = _FontColorCheckOut

            End Select
        End If

        ' Cleared first, so that a tile whose status returns to None does not keep an old name.
        Me.lblReservationName.Text = ""
        If R_ReservationStatus <> R_GolfSlot.eReservationStatus.None Then
            Me.lblReservationName.Text = _ReservationName.Trim
        End If

        ' Cleared first, so that a Nothing or whitespace passport number leaves the label blank.
        Me.lblPassportNo.Text = ""
        If Not String.IsNullOrWhiteSpace(_PassportNo) Then
            Me.lblPassportNo.Text = _PassportNo.Trim
        End If

        ' Both branches build this label by appending to an empty start. Example in caddy mode:
        ' passport "P1", 9 holes and CheckIn give "P1 (9) CI".
        Me.lblReservationNo.Text = ""
        ' In caddy mode, the passport number takes the place of the reservation number, followed
        ' by hole count and player status.
        If _IsCaddyAssignment Then
            If Not String.IsNullOrWhiteSpace(_PassportNo) Then
                Me.lblReservationNo.Text = _PassportNo.Trim & " ("
            End If

            ' The hole count and closing ") " are appended even when the passport is blank, so the
            ' label then starts without a passport number.
            Select Case R_NumberOfHoles
                Case R_GolfSlot.eNumberOfHoles.Holes_9
                    Me.lblReservationNo.Text += "9"

                Case R_GolfSlot.eNumberOfHoles.Holes_18
                    Me.lblReservationNo.Text += "18"

            End Select
            Me.lblReservationNo.Text += ") "

            ' Status None adds no suffix, so the label ends with ") ".
            If R_PlayerStatus <> R_GolfSlot.ePlayerStatus.None Then
                Select Case R_PlayerStatus
                    Case R_GolfSlot.ePlayerStatus.Reserve
                        Me.lblReservationNo.Text += "RV"
                    Case R_GolfSlot.ePlayerStatus.CheckIn
                        Me.lblReservationNo.Text += "CI"
                    Case R_GolfSlot.ePlayerStatus.CheckOut
                        Me.lblReservationNo.Text += "CO"
                End Select
            End If

        Else
            ' Booking mode: number, then a type letter, then holes. Example: number "A12",
            ' Morning, 18 holes, HoleSequence 10 gives "A12 (" then "M", "18", "-10" and ")",
            ' which is "A12 (M18-10)".
            If R_ReservationStatus <> R_GolfSlot.eReservationStatus.None Then
                Me.lblReservationNo.Text = _ReservationNumber.Trim & " ("
            End If

            ' One letter per reservation type: R, M, A, N, F, B. An empty tile gets no letter
            ' because of the status check.
            If R_ReservationStatus <> R_GolfSlot.eReservationStatus.None Then
                Select Case R_ReservationType
                    Case R_GolfSlot.eReservationType.Regular
                        Me.lblReservationNo.Text += "R"

                    Case R_GolfSlot.eReservationType.Morning
                        Me.lblReservationNo.Text += "M"

                    Case R_GolfSlot.eReservationType.Afternoon
                        Me.lblReservationNo.Text += "A"

                    Case R_GolfSlot.eReservationType.Night
                        Me.lblReservationNo.Text += "N"

                    Case R_GolfSlot.eReservationType.FullDay
                        Me.lblReservationNo.Text += "F"

                    Case R_GolfSlot.eReservationType.FreeBlock
                        Me.lblReservationNo.Text += "B"
                End Select
            End If

            ' A 9-hole booking never shows a start hole. Example: "A12", Regular, 9 holes gives
            ' "A12 (R9)".
            If R_ReservationStatus <> R_GolfSlot.eReservationStatus.None Then
                Select Case R_NumberOfHoles
                    Case R_GolfSlot.eNumberOfHoles.Holes_9
                        Me.lblReservationNo.Text += "9"

                    Case R_GolfSlot.eNumberOfHoles.Holes_18
                        Me.lblReservationNo.Text += "18"


                        ' The start hole is shown only for 18-hole bookings with a positive sequence.
                        ' The closing bracket is added for every booked tile.
                        If R_ReservationStatus <> R_GolfSlot.eReservationStatus.None AndAlso Me.R_HoleSequence > 0 Then
                            Me.lblReservationNo.Text += "-" & Me.R_HoleSequence.ToString.Trim
                        End If

                End Select
                ' Runs for every booked tile regardless of hole count, which balances the "("
                ' added above.
                Me.lblReservationNo.Text += ")"
            End If
        End If


        ' Reset on each call, so that a cleared event name empties the label.
        Me.lblReservationType.Text = ""
        If Not String.IsNullOrWhiteSpace(_EventName) Then
            lblReservationType.Text = _EventName.Trim
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the tooltip text from current fields on every hover. Each line is "label&lt;Tab&gt;
    ''' : value", with lines joined by line feeds and no trailing feed, so the popup and draw
    ''' handlers see exactly two columns.
    ''' </summary>
    Private Sub R_TransparentPanel1_MouseHover(sender As Object, e As EventArgs) Handles R_TransparentPanel1.MouseHover
        Dim lcToolTips = ""
        Dim lcRateType As String = ""
        Select Case _RateType
            Case eRateType.Regular
                lcRateType = "Regular"
            Case eRateType.GroupFixed
                lcRateType = "Group Fixed"
            Case eRateType.DiscCard
                lcRateType = "Discount Card"
            Case eRateType.ByPlayer
                lcRateType = "By Player"
        End Select
        ' The passport, member, discount card and name lines appear only for Regular reservations.
        ' A Regular tile gets eight lines, while any other type gets four: rate, rate type,
        ' reserved by and event.
        If _ReservationType = eReservationType.Regular Then
            lcToolTips += R_Common.R_Utility.R_GetMessage("LanreNixResources", "TT_PassportNo", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc").Trim & vbTab & " : " & If(_PassportNo, "").Trim & vbLf
        End If

        ' Labels are localised resource strings looked up by key for the current UI culture.
        ' Missing values are shown as empty through If(x, "").
        lcToolTips += R_Common.R_Utility.R_GetMessage("LanreNixResources", "TT_Rate", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc").Trim & vbTab & " : " & RateCode.Trim & "-" & If(_RateName, "").Trim & vbLf
        lcToolTips += R_Common.R_Utility.R_GetMessage("LanreNixResources", "TT_RateType", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc").Trim & vbTab & " : " & lcRateType.Trim & vbLf

        If _ReservationType = eReservationType.Regular Then
            lcToolTips += R_Common.R_Utility.R_GetMessage("LanreNixResources", "TT_MemberId", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc").Trim & vbTab & " : " & If(_MemberId, "").Trim & vbLf
            lcToolTips += R_Common.R_Utility.R_GetMessage("LanreNixResources", "TT_DiscCardNo", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc").Trim & vbTab & " : " & If(_DiscountCardNo, "").Trim & vbLf
            lcToolTips += R_Common.R_Utility.R_GetMessage("LanreNixResources", "TT_PlayerFirstName", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc").Trim & vbTab & " : " & If(_PlayerFirstName, "").Trim & vbLf
            lcToolTips += R_Common.R_Utility.R_GetMessage("LanreNixResources", "TT_PlayerLastName", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc").Trim & vbTab & " : " & If(_PlayerLastName, "").Trim & vbLf
        End If

        lcToolTips += R_Common.R_Utility.R_GetMessage("LanreNixResources", "TT_ReservedBy", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc").Trim & vbTab & " : " & If(_ReservedBy, "").Trim & vbLf
        lcToolTips += R_Common.R_Utility.R_GetMessage("LanreNixResources", "TT_EventName", System.Threading.Thread.CurrentThread.CurrentUICulture, "TallaTec_msgrsc").Trim & vbTab & " : " & If(_EventName, "").Trim


        ' Attaches the text to the panel that raised the hover, so that control's tooltip is what
        ' the popup and draw handlers receive.
        _ToolTip.SetToolTip(sender, lcToolTips)
    End Sub
    ''' <summary>
    ''' Sizes an owner-drawn tooltip. Each tab column is as wide as its widest cell, and each line
    ''' is as tall as its tallest cell.
    ''' </summary>
    Private Sub tooltip_Popup(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PopupEventArgs)
        Dim s As String = _ToolTip.GetToolTip(e.AssociatedControl)
        ' Splitting on line feed matches the separator used when the hover text was built.
        Dim ss() = s.Split(ControlChars.Lf)
        Dim w = 0, h = 0, padding As Integer = 10
        Dim f = Me.Font

        Try
            Using g = Graphics.FromHwnd(Me.Handle)

                ' The column count is taken from the first line. Every later line is indexed with
                ' the same column positions.
                Dim firstLine As Single() = New Single(ss(0).Split(ControlChars.Tab).Length - 1) {}
                Dim lineHeight As Single() = New Single(ss.Length - 1) {}
                ' Measures every cell column by column, keeping running maximums per column width
                ' and per line height.
                For x As Integer = 0 To firstLine.Length - 1
                    For y As Integer = 0 To ss.Length - 1
                        Dim s1 As String = ss(y).Split(ControlChars.Tab)(x)
                        Dim siz = g.MeasureString(s1, f)
                        If siz.Width > firstLine(x) Then
                            firstLine(x) = siz.Width
                        End If
                        If siz.Height > lineHeight(y) Then
                            lineHeight(y) = siz.Height
                        End If
                    Next
                Next

                ' Adds 10 pixels per column plus a 10-pixel margin. Example: column widths 80 and
                ' 120 give 200 + 10 + 20 = 230.
                w = CInt(firstLine.Sum) + 10 + (padding * firstLine.Length)
                h = CInt(lineHeight.Sum) + 10

            End Using

            ' Only reached when measuring succeeded. If an exception occurs, the tooltip keeps its
            ' default size.
            e.ToolTipSize = New Size(w, h)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Renders the tooltip sized in tooltip_Popup. It repeats the same measurement so that the
    ''' columns line up with the computed width.
    ''' </summary>
    Private Sub tooltip_Draw(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawToolTipEventArgs)
        e.DrawBackground()
        e.DrawBorder()
        Try
            Dim f = Me.Font
            Dim b As SolidBrush = New SolidBrush(SystemColors.ControlText)
            Dim ss = e.ToolTipText.Split(ControlChars.Lf)

            ' This must match the popup's column calculation. Otherwise the drawn columns overrun
            ' the size reserved there.
            Dim firstLine As Single() = New Single(ss(0).Split(ControlChars.Tab).Length - 1) {}
            Dim lineHeight As Single() = New Single(ss.Length - 1) {}
            For x As Integer = 0 To firstLine.Length - 1
                For y As Integer = 0 To ss.Length - 1
                    Dim s1 As String = ss(y).Split(ControlChars.Tab)(x)
                    Dim siz = e.Graphics.MeasureString(s1, f)
                    If siz.Width > firstLine(x) Then
                        firstLine(x) = siz.Width
                    End If
                    If siz.Height > lineHeight(y) Then
                        lineHeight(y) = siz.Height
                    End If
                Next
            Next

            ' Vertical slack is the tooltip height minus the text height. With the popup's extra
            ' 10 pixels, this is normally 10.
            Dim w = e.Bounds.Height - lineHeight.Sum
            ' Half the slack becomes the top offset, so the text block is vertically centred,
            ' normally 5 pixels from the top.
            Dim padding As Single = (w / 2)
            For y As Integer = 0 To ss.Length - 1
                Dim s1() = ss(y).Split(ControlChars.Tab)
                Dim left As Single = 3.0F
                ' Each column starts 3 pixels from the left and advances by the widest cell of the
                ' previous column plus 10. This matches the 10 per column added in tooltip_Popup.
                For x As Integer = 0 To s1.Length - 1
                    e.Graphics.DrawString(s1(x), f, b, left, padding)
                    left += firstLine(x) + 10
                Next
                padding += lineHeight(y)
            Next
            ' The brush is disposed only on the success path, inside the Try.
            b.Dispose()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Handles clicks on the transparent panel that covers the labels, then forwards them as this
    ''' control's own MouseClick.
    ''' </summary>
    Private Sub R_TransparentPanel1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles R_TransparentPanel1.MouseClick
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                ' Exact equality means Ctrl alone. Ctrl+Shift or Ctrl+Alt clicks do not toggle
                ' selection.
                If Windows.Forms.Control.ModifierKeys = Keys.Control Then
                    ' Only Regular reservations can be selected, and a checked-out player is
                    ' excluded just below.
                    If _ReservationType <> R_GolfSlot.eReservationType.Regular Then
                        Exit Select
                    End If
                    If _PlayerStatus = R_GolfSlot.ePlayerStatus.CheckOut Then
                        Exit Select
                    End If
                    ' Writes the field directly instead of using R_IsSelected, so the repaint is
                    ' requested explicitly further down.
                    _IsSelected = Not _IsSelected

                    ' Selecting or deselecting a slot clears the board's block and unblock flight
                    ' selections and unmarks each flight, so slot and flight selections never
                    ' coexist.
                    If ParentGolfReserv._GlobalGolfVariable.R_BlockSelectedGolfFlights.Count > 0 Then
                        For Each loFlight In ParentGolfReserv._GlobalGolfVariable.R_BlockSelectedGolfFlights
                            loFlight.R_IsFlightSelected = False
                        Next
                        ParentGolfReserv._GlobalGolfVariable.R_BlockSelectedGolfFlights.Clear()
                    End If

                    If ParentGolfReserv._GlobalGolfVariable.R_UnBlockSelectedGolfFlights.Count > 0 Then
                        For Each loFlight In ParentGolfReserv._GlobalGolfVariable.R_UnBlockSelectedGolfFlights
                            loFlight.R_IsFlightSelected = False
                        Next
                        ParentGolfReserv._GlobalGolfVariable.R_UnBlockSelectedGolfFlights.Clear()
                    End If

                    ' Repaints so that OnPaint adds or removes the dotted frame before listeners
                    ' react to the event.
                    Me.Invalidate(False)
                    RaiseEvent R_MouseSelectedChanged(Me)
                End If

            ' A right-click on a selected tile does nothing, so info is shown only for unselected
            ' tiles.
            Case Windows.Forms.MouseButtons.Right
                ' Exit Select skips the event but still reaches the base OnMouseClick call below.
                If _IsSelected Then
                    Exit Select
                End If


                ' Copies the current property values into a new structure, so listeners get a
                ' snapshot that does not change with the tile afterwards.
                Dim loSlotInfo As New C_SlotInfo With {.HoleSequence = R_HoleSequence _
                                                        , .NumberOfHoles = R_NumberOfHoles _
                                                        , .ReservationName = R_ReservationName _
                                                        , .ReservationNumber = R_ReservationNumber _
                                                        , .ReservationStatus = R_ReservationStatus _
                                                        , .ReservationType = R_ReservationType _
                                                        , .IsSelected = R_IsSelected _
                                                        , .PlayerSequence = R_PlayerSequence _
                                                        , .PlayerStatus = R_PlayerStatus}
                RaiseEvent R_ShowInfo(loSlotInfo)

        End Select
        ' Raises this control's MouseClick for every button. The coordinates come from the panel's
        ' event arguments.
        MyBase.OnMouseClick(e)

    End Sub
    ''' <summary>
    ''' Draws overlays after the base paint, so they sit above the background.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        ' A 10-pixel red dot at x 105 on the top edge marks a caddy request, but only in
        ' caddy-assignment mode.
        If _IsCaddyAssignment AndAlso _IsCadyRequest Then
            e.Graphics.FillEllipse(Brushes.Red, New Rectangle(105, 0, 10, 10))
        End If

        ' The selection frame is drawn on every repaint while _IsSelected is True, which is why
        ' the selection setters invalidate.
        If _IsSelected Then
            Using lpe As New Pen(Color.Red, 3)
                lpe.DashStyle = Drawing2D.DashStyle.Dot
                ' Width minus 2 and Height minus 2 keep the 3-pixel pen's right and bottom edges
                ' inside the client area.
                e.Graphics.DrawRectangle(lpe, New Rectangle(0, 0, Width - 2, Height - 2))
            End Using
        End If
    End Sub

End Class
