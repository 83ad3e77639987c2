' Shows one hotel room as a coloured tile. The room status sets the tile and label colours, and
' status icons plus a tooltip text follow from the room, housekeeping and guest flags. Every
' status or flag setter stores its field, updates any icon image, then calls CheckVisibility,
' which decides which icons show and rebuilds the tooltip from scratch. The layout direction sets
' both flow panels and the minimum size. The MinimumSize override keeps that minimum whatever is
' assigned. GetSizeAndLocation and SetSizeAndLocation save and restore number, direction and
' bounds as text.
Imports System.ComponentModel

Public Class R_RoomButton

#Region "Variables"

    ''' <summary>
    ''' Kept in step with lblRoomNo through the R_RoomNumber setter, so the label always shows this
    ''' value.
    ''' </summary>
    Private _RoomNumber As String = ""
    ''' <summary>
    ''' A fixed culture, so saved bounds format and parse the same way whatever culture the machine
    ''' runs under.
    ''' </summary>
    Private _EnCultureInfo As New Globalization.CultureInfo("en")

    ''' <summary>
    ''' All members are strings so the record can be stored as plain text; GetSizeAndLocation fills
    ''' it and SetSizeAndLocation reads it back.
    ''' </summary>
    Public Structure R_RoomProperties

        Public RoomNumber As String
        Public RoomDirection As String
        Public Left As String
        Public Top As String
        Public Width As String
        Public Height As String

    End Structure

    ''' <summary>
    ''' Stored as its number (0 or 1) in R_RoomProperties.RoomDirection.
    ''' </summary>
    Public Enum eRoomStatusDirection
        LeftToRight
        TopToDown
    End Enum
    ''' <summary>
    ''' Changed only through R_RoomStatusDirection, which also moves the flow panels and the minimum
    ''' size.
    ''' </summary>
    Private _RoomStatusDirection As eRoomStatusDirection = eRoomStatusDirection.LeftToRight

    ''' <summary>
    ''' The minimum for the current direction: 110 x 65 for LeftToRight, 60 x 110 for TopToDown. The
    ''' MinimumSize override reads these two fields rather than the assigned value.
    ''' </summary>
    Private _MinSizeWidth As Integer = 110
    Private _MinSizeHeight As Integer = 65

    ''' <summary>
    ''' Picks which colour pair the R_RoomStatus setter applies; Maintenance also hides every
    ''' housekeeping and guest icon in CheckVisibility.
    ''' </summary>
    Public Enum eRoomStatus
        Vacant
        Occupied
        House_Use
        Check_Out
        Out_Of_Inventory
        Maintenance
        Blocked
    End Enum
    ''' <summary>
    ''' The setter's Select Case has one case per member, so any defined value changes both colours.
    ''' </summary>
    Private _RoomStatus As eRoomStatus = eRoomStatus.Vacant

    ''' <summary>
    ''' Each status has a back colour for the tile and a fore colour for lblRoomNo; they are read
    ''' only when R_RoomStatus is assigned.
    ''' </summary>
    Private _ColorVacant As Color = Color.Green
    Private _FontColorVacant As Color = Color.White

    Private _ColorOccupied As Color = Color.Red
    Private _FontColorOccupied As Color = Color.White

    Private _ColorHouseUse As Color = Color.Plum
    Private _FontColorHouseUse As Color = Color.Black

    Private _ColorCheckOut As Color = Color.PowderBlue
    Private _FontColorCheckOut As Color = Color.Black

    Private _ColorOutOfInventory As Color = Color.SaddleBrown
    Private _FontColorOutOfInventory As Color = Color.White

    Private _ColorMaintenance As Color = Color.DarkOrange
    Private _FontColorMaintenance As Color = Color.White

    Private _ColorBlocked As Color = Color.DimGray
    Private _FontColorBlocked As Color = Color.White

    Public Enum eDirtyStatus
        Clean
        Dirty
    End Enum
    Private _DirtyStatus As eDirtyStatus = eDirtyStatus.Clean

    ''' <summary>
    ''' None hides the inspected icon and leaves its image untouched.
    ''' </summary>
    Public Enum eInspectedStatus
        None
        Inspected
        Not_Inspected
    End Enum
    Private _InspectedStatus As eInspectedStatus = eInspectedStatus.Inspected

    Public Enum eWarningStatus
        Normal
        No_Luggage
        Sleep_Out
    End Enum
    Private _WarningStatus As eWarningStatus = eWarningStatus.Normal

    ''' <summary>
    ''' None hides the smoking icon; the other two values pick its image.
    ''' </summary>
    Public Enum eSmokingStatus
        None
        Smoking
        Non_Smoking
    End Enum
    Private _SmokingStatus As eSmokingStatus = eSmokingStatus.None

    ''' <summary>
    ''' Each flag only allows its icon to show; CheckVisibility also checks the room status for
    ''' every one of them except Connecting and Disability.
    ''' </summary>
    Private _isExpectedArrival As Boolean = False
    Private _IsDueOut As Boolean = False
    Private _IsDiscrepancy As Boolean = False
    Private _IsExtraBed As Boolean = False
    Private _IsConnecting As Boolean = False
    Private _IsDisability As Boolean = False

    ''' <summary>
    ''' Replaced at the end of the constructor, because setting R_RoomStatus runs CheckVisibility,
    ''' which rebuilds this text.
    ''' </summary>
    Private _ToolTip As String = "test" & vbCrLf & "nih"

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Builds the tile in Occupied state with every flag on. The order matters: fields first, then
    ''' direction and images, and the room status last, so one CheckVisibility run sees the final
    ''' values.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.

        Me.R_TransparentPanel1.BringToFront()
        '==== Remark All Dirty - Clean - Inspect - Not Inspect ===
        _DirtyStatus = eDirtyStatus.Clean
        ' These are written to the fields, not the properties, so no icon image is set and
        ' CheckVisibility is not run once per field.
        _InspectedStatus = eInspectedStatus.Not_Inspected
        _WarningStatus = eWarningStatus.No_Luggage
        _SmokingStatus = eSmokingStatus.Smoking

        _isExpectedArrival = True
        _IsDueOut = True
        _IsDiscrepancy = True
        _IsExtraBed = True
        _IsConnecting = True
        _IsDisability = True


        ' Goes through the property so lblRoomNo is cleared too.
        R_RoomNumber = ""
        ' Through the setter, so the flow panels are docked and the minimum becomes 110 x 65.
        R_RoomStatusDirection = eRoomStatusDirection.LeftToRight

        ' These six icons have one fixed image each; the status icons get theirs from their status
        ' setters.
        Me.pnlExpectedArrival.BackgroundImage = My.Resources.Resources.RmSta_ExpectedArrival
        Me.pnlDueOut.BackgroundImage = My.Resources.Resources.RmSta_DueOut
        Me.pnlDiscrepancy.BackgroundImage = My.Resources.Resources.RmSta_Discrepancy
        Me.pnlExtraBed.BackgroundImage = My.Resources.Resources.RmSta_ExtraBed
        Me.pnlConnecting.BackgroundImage = My.Resources.Resources.RmSta_Connecting
        Me.pnlDisability.BackgroundImage = My.Resources.Resources.RmSta_Disability
        ' Applies the red/white colours and runs CheckVisibility. With the values above, the
        ' tooltip becomes "* Room Status : Occupied", then Clean, Not_Inspected, No_Luggage, Extra
        ' Bed, Expected Arrival, Due Out, Discrepancy, Smoking, Connecting Room and Disability
        ' Room, one per line.
        R_RoomStatus = eRoomStatus.Occupied

    End Sub
#End Region

#Region "Function"

    ''' <summary>
    ''' Snapshot for saving the layout. A LeftToRight tile at 120,40 sized 110 x 65 gives "0",
    ''' "120", "40", "110" and "65".
    ''' </summary>
    Public Function GetSizeAndLocation() As R_RoomProperties

        Dim loResult As New R_RoomProperties

        loResult.RoomNumber = _RoomNumber
        ' The enum's number, not its name, so SetSizeAndLocation can turn it back with CInt.
        loResult.RoomDirection = CInt(_RoomStatusDirection).ToString()
        loResult.Left = Me.Left.ToString(_EnCultureInfo)
        loResult.Top = Me.Top.ToString(_EnCultureInfo)
        loResult.Width = Me.Width.ToString(_EnCultureInfo)
        loResult.Height = Me.Height.ToString(_EnCultureInfo)

        Return loResult
    End Function
#End Region

#Region "Sub"


    Public Sub SetSizeAndLocation(ByVal poRoomProperties As R_RoomProperties)

        ' The direction is restored first, so the size is checked against its own minimum (a
        ' top-to-down tile may be narrower than a left-to-right one).
        ' Only 0 (LeftToRight) and 1 (TopToDown) match a case in the setter. Any other number is
        ' stored, but the layout and minimum size stay as they were.
        R_RoomStatusDirection = CInt(poRoomProperties.RoomDirection)
        ' Integer.Parse throws on empty, missing or non-numeric text, so a bad record stops the
        ' restore partway. Direction and any bounds before the bad field stay applied, and the
        ' room number is not set.
        Me.Left = Integer.Parse(poRoomProperties.Left, _EnCultureInfo)
        Me.Top = Integer.Parse(poRoomProperties.Top, _EnCultureInfo)
        ' Width and Height are held to at least the minimum set by the direction just above.
        Me.Width = Integer.Parse(poRoomProperties.Width, _EnCultureInfo)
        Me.Height = Integer.Parse(poRoomProperties.Height, _EnCultureInfo)

        ' The number is restored as it was saved, so "0101" and an empty number come back as they are.
        R_RoomNumber = poRoomProperties.RoomNumber

    End Sub

#End Region

    ''' <summary>
    ''' Holds the text built by the last CheckVisibility run: the room status line, then one "* "
    ''' line for each shown icon.
    ''' </summary>
    Public ReadOnly Property R_ToolTip() As String
        Get
            Return _ToolTip
        End Get
    End Property

    ''' <summary>
    ''' DefaultValue lets the designer skip writing the property while it is still empty.
    ''' </summary>
    <DefaultValue(""), Category("Sollania")>
    Public Property R_RoomNumber() As String
        Get
            Return _RoomNumber
        End Get
        Set(ByVal poNewValue As String)
            _RoomNumber = poNewValue
            lblRoomNo.Text = _RoomNumber
        End Set
    End Property

    ''' <summary>
    ''' Setting it changes the layout at once. The designer writes it only when it differs from
    ''' LeftToRight.
    ''' </summary>
    <DefaultValue(eRoomStatusDirection.LeftToRight), Category("Sollania")>
    Public Property R_RoomStatusDirection() As eRoomStatusDirection
        Get
            Return _RoomStatusDirection
        End Get
        Set(ByVal poNewValue As eRoomStatusDirection)
            _RoomStatusDirection = poNewValue

            ' LeftToRight lays both icon rows across the top and bottom edges; TopToDown turns
            ' them into columns on the left and right edges, so the tile needs less width and more
            ' height.
            Select Case _RoomStatusDirection
                Case eRoomStatusDirection.LeftToRight
                    Me.Fpnl1.FlowDirection = FlowDirection.LeftToRight
                    Me.Fpnl1.Dock = DockStyle.Top

                    Me.Fpnl2.FlowDirection = FlowDirection.LeftToRight
                    Me.Fpnl2.Dock = DockStyle.Bottom

                    _MinSizeWidth = 110
                    _MinSizeHeight = 65

                Case eRoomStatusDirection.TopToDown
                    Me.Fpnl1.FlowDirection = FlowDirection.TopDown
                    Me.Fpnl1.Dock = DockStyle.Left

                    Me.Fpnl2.FlowDirection = FlowDirection.TopDown
                    Me.Fpnl2.Dock = DockStyle.Right

                    _MinSizeWidth = 60
                    _MinSizeHeight = 110

            End Select

            ' The value passed here is ignored by the override, which builds the size from the two
            ' fields just set.
            Me.MinimumSize = New Size(_MinSizeWidth, _MinSizeHeight)

        End Set
    End Property

#Region "Property Color And FontColor"

    ''' <summary>
    ''' A colour change shows only the next time R_RoomStatus is assigned, since only that setter
    ''' copies colours onto the tile.
    ''' </summary>
    <Category("Sollania")>
    Public Property R_ColorVacant() As Color
        Get
            Return _ColorVacant
        End Get
        Set(ByVal Value As Color)
            _ColorVacant = Value
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_FontColorVacant() As Color
        Get
            Return _FontColorVacant
        End Get
        Set(ByVal Value As Color)
            _FontColorVacant = Value
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_ColorOccupied() As Color
        Get
            Return _ColorOccupied
        End Get
        Set(ByVal Value As Color)
            _ColorOccupied = Value
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_FontColorOccupied() As Color
        Get
            Return _FontColorOccupied
        End Get
        Set(ByVal Value As Color)
            _FontColorOccupied = Value
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_ColorHouseUse() As Color
        Get
            Return _ColorHouseUse
        End Get
        Set(ByVal Value As Color)
            _ColorHouseUse = Value
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_FontColorHouseUse() As Color
        Get
            Return _FontColorHouseUse
        End Get
        Set(ByVal Value As Color)
            _FontColorHouseUse = Value
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_ColorCheckOut() As Color
        Get
            Return _ColorCheckOut
        End Get
        Set(ByVal Value As Color)
            _ColorCheckOut = Value
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_FontColorCheckOut() As Color
        Get
            Return _FontColorCheckOut
        End Get
        Set(ByVal Value As Color)
            _FontColorCheckOut = Value
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_ColorOutOfInventory() As Color
        Get
            Return _ColorOutOfInventory
        End Get
        Set(ByVal Value As Color)
            _ColorOutOfInventory = Value
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_FontColorOutOfInventory() As Color
        Get
            Return _FontColorOutOfInventory
        End Get
        Set(ByVal Value As Color)
            _FontColorOutOfInventory = Value
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_ColorMaintenance() As Color
        Get
            Return _ColorMaintenance
        End Get
        Set(ByVal Value As Color)
            _ColorMaintenance = Value
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_FontColorMaintenance() As Color
        Get
            Return _FontColorMaintenance
        End Get
        Set(ByVal Value As Color)
            _FontColorMaintenance = Value
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_ColorBlocked() As Color
        Get
            Return _ColorBlocked
        End Get
        Set(ByVal Value As Color)
            _ColorBlocked = Value
        End Set
    End Property

    <Category("Sollania")>
    Public Property R_FontColorBlocked() As Color
        Get
            Return _FontColorBlocked
        End Get
        Set(ByVal Value As Color)
            _FontColorBlocked = Value
        End Set
    End Property
#End Region

#Region "Property RoomStatus"

    ''' <summary>
    ''' No designer category is given, unlike the other status properties.
    ''' </summary>
    Public Property R_RoomStatus() As eRoomStatus
        Get
            Return _RoomStatus
        End Get
        Set(ByVal newValue As eRoomStatus)
            _RoomStatus = newValue
            ' Each case copies one back colour and one label colour, so changing status also
            ' repaints the tile.
            Select Case newValue
                Case eRoomStatus.Blocked
                    Me.BackColor = _ColorBlocked
                    Me.lblRoomNo.ForeColor = _FontColorBlocked

                Case eRoomStatus.Check_Out
                    Me.BackColor = _ColorCheckOut
                    Me.lblRoomNo.ForeColor = _FontColorCheckOut

                Case eRoomStatus.House_Use
                    Me.BackColor = _ColorHouseUse
                    Me.lblRoomNo.ForeColor = _FontColorHouseUse

                Case eRoomStatus.Maintenance
                    Me.BackColor = _ColorMaintenance
                    Me.lblRoomNo.ForeColor = _FontColorMaintenance

                Case eRoomStatus.Occupied
                    Me.BackColor = _ColorOccupied
                    Me.lblRoomNo.ForeColor = _FontColorOccupied

                Case eRoomStatus.Out_Of_Inventory
                    Me.BackColor = _ColorOutOfInventory
                    Me.lblRoomNo.ForeColor = _FontColorOutOfInventory

                Case eRoomStatus.Vacant
                    Me.BackColor = _ColorVacant
                    Me.lblRoomNo.ForeColor = _FontColorVacant

            End Select
            ' Icons depend on the room status, so they are worked out again after every status
            ' change.
            CheckVisibility()
        End Set
    End Property
#End Region

#Region "Property CheckVisibility"

    ''' <summary>
    ''' Sets the visibility of every icon and rebuilds _ToolTip from nothing, so calling it twice in
    ''' a row gives the same result. The first block (housekeeping and warnings) depends on the room
    ''' status; the second (smoking, connecting, disability) depends only on its own fields.
    ''' </summary>
    Private Sub CheckVisibility()

        '----------------------------------------
        'start of checking visibility for "GM and HK"
        '----------------------------------------

        Dim lbHideAllIconGMHK As Boolean = True

        ' Maintenance is the only status that turns the whole first block off at once.
        If _RoomStatus = eRoomStatus.Maintenance Then
            lbHideAllIconGMHK = False
        End If

        ' Starts a new tooltip on each call, so no earlier line is carried over.
        _ToolTip = "* Room Status : " & _RoomStatus.ToString().Trim()

        If lbHideAllIconGMHK = True Then
            '---- pnlDirty 'Visibility' ----
            pnlDirty.Visible = False
            ' Dirty/clean shows only for Vacant, Occupied and House_Use. For Check_Out, Blocked
            ' and Out_Of_Inventory it stays hidden.
            If _RoomStatus = eRoomStatus.Vacant _
            Or _RoomStatus = eRoomStatus.Occupied _
            Or _RoomStatus = eRoomStatus.House_Use Then

                pnlDirty.Visible = True
            End If

            '---- pnlInspected 'Visibility' ----
            pnlInspected.Visible = False
            ' Shown only when the dirty icon is shown and reads Clean; a Dirty room never shows
            ' its inspection state. For example, Vacant, Clean and Inspected shows it, but Vacant
            ' and Dirty does not.
            If (_RoomStatus = eRoomStatus.Vacant Or _
               _RoomStatus = eRoomStatus.Occupied Or _
               _RoomStatus = eRoomStatus.House_Use) _
               AndAlso (pnlDirty.Visible) _
               AndAlso (_DirtyStatus = eDirtyStatus.Clean) _
               AndAlso (_InspectedStatus <> eInspectedStatus.None) Then

                pnlInspected.Visible = True
            End If

            '---- pnlNoLuggageOrOut 'Visibility' ----
            pnlNoLuggageOrOut.Visible = False
            ' Only an Occupied room shows No_Luggage or Sleep_Out; Normal keeps it hidden.
            If (_RoomStatus = eRoomStatus.Occupied) _
            AndAlso (_WarningStatus <> eWarningStatus.Normal) Then

                pnlNoLuggageOrOut.Visible = True
            End If

            '---- pnlExpectedArrival 'Visibility' ----
            pnlExpectedArrival.Visible = False
            ' Every status except Out_Of_Inventory passes this test (Maintenance never gets this
            ' far), so an expected arrival shows even on Check_Out or Blocked rooms.
            If _isExpectedArrival Then

                If _RoomStatus = eRoomStatus.House_Use _
                OrElse _RoomStatus = eRoomStatus.Occupied _
                OrElse _RoomStatus = eRoomStatus.Vacant _
                OrElse _RoomStatus = eRoomStatus.Check_Out _
                OrElse _RoomStatus = eRoomStatus.Blocked Then

                    pnlExpectedArrival.Visible = True
                End If
            End If

            '---- pnlDueOut 'Visibility' ----
            pnlDueOut.Visible = False
            ' Due out and extra bed need a guest in the room: only House_Use or Occupied.
            If _IsDueOut _
            AndAlso (_RoomStatus = eRoomStatus.House_Use _
            OrElse _RoomStatus = eRoomStatus.Occupied) Then

                pnlDueOut.Visible = True
            End If

            '---- pnlDiscrepancy 'Visibility' ----
            pnlDiscrepancy.Visible = False
            If _IsDiscrepancy Then

                If _RoomStatus = eRoomStatus.House_Use _
                OrElse _RoomStatus = eRoomStatus.Occupied _
                OrElse _RoomStatus = eRoomStatus.Vacant _
                OrElse _RoomStatus = eRoomStatus.Check_Out _
                OrElse _RoomStatus = eRoomStatus.Blocked Then

                    pnlDiscrepancy.Visible = True
                End If
            End If

            '---- pnlExtraBed 'Visibility' ----
            pnlExtraBed.Visible = False
            ' Same status rule as due out: House_Use or Occupied only.
            If _IsExtraBed _
            AndAlso (_RoomStatus = eRoomStatus.House_Use _
            OrElse _RoomStatus = eRoomStatus.Occupied) Then

                pnlExtraBed.Visible = True
            End If

            'ToolTip
            If pnlDirty.Visible = True Then _ToolTip &= vbCrLf & "* " & _DirtyStatus.ToString().Trim()
            ' Tooltip lines follow the icons' Visible read back. While the tile or a parent is
            ' hidden they read false, and only the room status line is kept.
            If pnlInspected.Visible = True Then _ToolTip &= vbCrLf & "* " & _InspectedStatus.ToString().Trim()
            If pnlNoLuggageOrOut.Visible = True Then _ToolTip &= vbCrLf & "* " & _WarningStatus.ToString().Trim()
            ' The flag checks here are already implied by the icons' own rules above.
            If pnlExtraBed.Visible AndAlso _IsExtraBed Then _ToolTip &= vbCrLf & "* Extra Bed"
            If pnlExpectedArrival.Visible AndAlso _isExpectedArrival Then _ToolTip &= vbCrLf & "* Expected Arrival"
            If pnlDueOut.Visible AndAlso _IsDueOut Then _ToolTip &= vbCrLf & "* Due Out"
            If pnlDiscrepancy.Visible AndAlso _IsDiscrepancy Then _ToolTip &= vbCrLf & "* Discrepancy"


        Else
            ' Maintenance path: all seven housekeeping and warning icons are hidden, and the
            ' tooltip keeps only the room status line.
            pnlDirty.Visible = False
            pnlInspected.Visible = False
            pnlNoLuggageOrOut.Visible = False
            pnlExpectedArrival.Visible = False
            pnlDueOut.Visible = False
            pnlDiscrepancy.Visible = False

            pnlExtraBed.Visible = False
        End If 'END if lbHideAllIconGMHK
        '----------------------------------------
        'end of checking visibility for "GM and HK"
        '----------------------------------------







        '----------------------------------------
        'start of checking visibility for "ROOMING LIST"
        '----------------------------------------
        pnlSmoking.Visible = False
        ' This second block runs for every status, Maintenance included.
        If _SmokingStatus <> eSmokingStatus.None Then

            pnlSmoking.Visible = True  'Visible = True pada design time
        End If
        pnlConnecting.Visible = False
        If _IsConnecting Then

            pnlConnecting.Visible = True  'Visible = True pada design time
        End If
        pnlDisability.Visible = False
        If _IsDisability Then

            pnlDisability.Visible = True  'Visible = True pada design time
        End If

        'ToolTip
        If pnlSmoking.Visible = True Then _ToolTip &= vbCrLf & "* " & _SmokingStatus.ToString().Trim()
        ' Smoking, connecting and disability lines are always added after the status-dependent
        ' ones.
        If pnlConnecting.Visible = True Then _ToolTip &= vbCrLf & "* Connecting Room"
        If pnlDisability.Visible = True Then _ToolTip &= vbCrLf & "* Disability Room"
        '----------------------------------------
        'end of checking visibility for "ROOMING LIST"
        '----------------------------------------

    End Sub
#End Region

#Region "Property DirtyStatus, InspectedStatus, WarningStatus, SmokingStatus & Boolean IsExpectedArrival,IsDueOut,IsDiscrepancy,IsExtraBed,IsConnecting,IsDisability"

    ''' <summary>
    ''' Switches the dirty icon image, then refreshes visibility, since the inspected icon shows
    ''' only for Clean.
    ''' </summary>
    <Category("Sollania")>
    Public Property R_DirtyStatus() As eDirtyStatus
        Get
            Return _DirtyStatus
        End Get
        Set(ByVal newValue As eDirtyStatus)
            _DirtyStatus = newValue

            Select Case newValue
                Case eDirtyStatus.Clean
                    pnlDirty.BackgroundImage = My.Resources.Resources.RmSta_Clean
                Case eDirtyStatus.Dirty
                    pnlDirty.BackgroundImage = My.Resources.Resources.RmSta_Dirty
            End Select
            CheckVisibility()
        End Set
    End Property

    ''' <summary>
    ''' None falls through the Select Case, so the image stays as it was; CheckVisibility then hides
    ''' the icon.
    ''' </summary>
    <Category("Sollania")>
    Public Property R_InspectedStatus() As eInspectedStatus
        Get
            Return _InspectedStatus
        End Get
        Set(ByVal newValue As eInspectedStatus)
            _InspectedStatus = newValue

            Select Case newValue
                Case eInspectedStatus.Inspected
                    pnlInspected.BackgroundImage = My.Resources.Resources.RmSta_Inspected
                Case eInspectedStatus.Not_Inspected
                    pnlInspected.BackgroundImage = My.Resources.Resources.RmSta_NotInspected
            End Select
            CheckVisibility()
        End Set
    End Property


    ''' <summary>
    ''' Normal keeps the current image; the icon is hidden for it anyway.
    ''' </summary>
    <Category("Sollania")>
    Public Property R_WarningStatus() As eWarningStatus
        Get
            Return _WarningStatus
        End Get
        Set(ByVal newValue As eWarningStatus)
            _WarningStatus = newValue

            Select Case newValue
                Case eWarningStatus.No_Luggage
                    pnlNoLuggageOrOut.BackgroundImage = My.Resources.Resources.RmSta_NoLuggage
                Case eWarningStatus.Sleep_Out
                    pnlNoLuggageOrOut.BackgroundImage = My.Resources.Resources.RmSta_SleepOut
            End Select
            CheckVisibility()
        End Set
    End Property


    ''' <summary>
    ''' None keeps the current image and hides the icon in CheckVisibility.
    ''' </summary>
    <Category("Sollania")>
    Public Property R_SmokingStatus() As eSmokingStatus
        Get
            Return _SmokingStatus
        End Get
        Set(ByVal newValue As eSmokingStatus)
            _SmokingStatus = newValue

            Select Case newValue
                Case eSmokingStatus.Smoking
                    pnlSmoking.BackgroundImage = My.Resources.Resources.RmSta_Smoking
                Case eSmokingStatus.Non_Smoking
                    pnlSmoking.BackgroundImage = My.Resources.Resources.RmSta_NonSmoking
            End Select
            CheckVisibility()
        End Set
    End Property


    ''' <summary>
    ''' Each flag setter only stores the value and refreshes, since these icons have fixed images
    ''' set in the constructor.
    ''' </summary>
    <Category("Sollania")>
    Public Property R_IsExpectedArrival() As Boolean
        Get
            Return _isExpectedArrival
        End Get
        Set(ByVal value As Boolean)

            _isExpectedArrival = value
            CheckVisibility()
        End Set
    End Property
    <Category("Sollania")>
    Public Property R_IsDueOut() As Boolean
        Get
            Return _IsDueOut
        End Get
        Set(ByVal value As Boolean)

            _IsDueOut = value
            CheckVisibility()
        End Set
    End Property
    <Category("Sollania")>
    Public Property R_IsDiscrepancy() As Boolean
        Get
            Return _IsDiscrepancy
        End Get
        Set(ByVal value As Boolean)

            _IsDiscrepancy = value
            CheckVisibility()
        End Set
    End Property
    <Category("Sollania")>
    Public Property R_IsExtraBed() As Boolean
        Get
            Return _IsExtraBed
        End Get
        Set(ByVal value As Boolean)

            _IsExtraBed = value
            CheckVisibility()
        End Set
    End Property
    <Category("Sollania")>
    Public Property R_IsConnecting() As Boolean
        Get
            Return _IsConnecting
        End Get
        Set(ByVal value As Boolean)

            _IsConnecting = value
            CheckVisibility()
        End Set
    End Property
    <Category("Sollania")>
    Public Property R_IsDisability() As Boolean
        Get
            Return _IsDisability
        End Get
        Set(ByVal value As Boolean)

            _IsDisability = value
            CheckVisibility()
        End Set
    End Property
#End Region

#Region "Method Override"

    ''' <summary>
    ''' Any size assigned, by code or by the designer, is replaced by the direction's own minimum,
    ''' so only R_RoomStatusDirection really changes it.
    ''' </summary>
    Public Overrides Property MinimumSize() As System.Drawing.Size
        Get
            Return MyBase.MinimumSize
        End Get
        Set(ByVal value As System.Drawing.Size)
            MyBase.MinimumSize = New Size(_MinSizeWidth, _MinSizeHeight)
        End Set
    End Property

    ''' <summary>
    ''' CheckVisibility reads the icons' Visible, which is false while the tile or a parent is
    ''' hidden, so a status set then is checked again once the tile is shown.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(e As EventArgs)
        MyBase.OnVisibleChanged(e)
        If Me.Visible Then CheckVisibility()
    End Sub
#End Region

    ''' <summary>
    ''' The panel is brought to the front in the constructor, so it gets the mouse input. These
    ''' handlers pass each event on as the tile's own, and their coordinates are the panel's.
    ''' </summary>
    Private Sub R_TransparentPanel1_MouseClick(sender As Object, e As MouseEventArgs) Handles R_TransparentPanel1.MouseClick
        MyBase.OnMouseClick(e)
    End Sub

    Private Sub R_TransparentPanel1_MouseDown(sender As Object, e As MouseEventArgs) Handles R_TransparentPanel1.MouseDown
        MyBase.OnMouseDown(e)
    End Sub

    Private Sub R_TransparentPanel1_MouseMove(sender As Object, e As MouseEventArgs) Handles R_TransparentPanel1.MouseMove
        MyBase.OnMouseMove(e)
    End Sub

    Private Sub R_TransparentPanel1_MouseUp(sender As Object, e As MouseEventArgs) Handles R_TransparentPanel1.MouseUp
        MyBase.OnMouseUp(e)
    End Sub

    Private Sub R_TransparentPanel1_MouseHover(sender As Object, e As EventArgs) Handles R_TransparentPanel1.MouseHover
        MyBase.OnMouseHover(e)
    End Sub

    Private Sub R_TransparentPanel1_MouseLeave(sender As Object, e As EventArgs) Handles R_TransparentPanel1.MouseLeave
        MyBase.OnMouseLeave(e)
    End Sub
End Class
