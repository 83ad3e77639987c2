' Draws a Sunday-first month grid with a double-buffered paint, asks the host for each month's
' data through R_LoadData, and turns the returned availability and note rows into events painted
' as coloured bars and note boxes. Painting rebuilds two shared lookups, the day-to-point map and
' the list of event hit areas, and the mouse handlers then read them for tooltips, double-clicks
' and the right-click note menu, so those handlers rely on a paint having happened first. Days
' outside the window from the cut-off date to the cut-off date plus R_ActiveDays are greyed and
' ignore clicks, and so are days flagged as off or under full maintenance. Nothing loads until
' EndInit has run once. After that, property setters repaint and month changes reload the data.
Option Compare Text
Option Strict Off
Imports System.ComponentModel

Namespace R_GolfCalendar
''' <summary>
''' Implements ISupportInitialize so the designer's BeginInit/EndInit pair marks the point where all
''' properties have been set, and EndInit is where the first data load happens.
''' </summary>
Public Class R_CalendarStatus
    Implements System.ComponentModel.ISupportInitialize

    ''' <summary>
    ''' Raised on each month load with the period as yyyyMM and four lists that the control owns and
    ''' has just emptied. Handlers add rows to these lists, and the day numbers in those rows are
    ''' read as days of that period.
    ''' </summary>
    Public Event R_LoadData(ByVal pcPeriod As String, ByVal poHolidays As List(Of R_HolidayDTO), ByVal poAvailable As List(Of R_AvailableDTO), ByVal poNotes As List(Of R_NoteDTO), ByVal poFlags As List(Of R_FlagDTO))
    ''' <summary>
    ''' Raised before the first load and on R_Refresh. Handlers add colour thresholds to the passed
    ''' list, and painting later uses them to pick the fill of each status bar.
    ''' </summary>
    Public Event R_LoadAvailableColors(ByVal poAvailableColors As List(Of R_AvailableColorDTO))

    ''' <summary>
    ''' Format will be yyyyMMdd
    ''' </summary>
    Public Event R_DoubleClick(pcDate_ISO_Format As String)
    ''' <summary>
    ''' Format will be yyyyMMdd
    ''' </summary>
    Public Event R_NoteUpdated(pcDate_ISO_Format As String, pcNote As String)

    ''' <summary>
    ''' Offset in pixels of the grid from the top-left of the client area. The width and height
    ''' calculations subtract 40, which is this margin on both sides.
    ''' </summary>
    Private Const MARGIN_SIZE As Integer = 20
    ''' <summary>
    ''' Month on show. Only its year and month matter for layout and loading.
    ''' </summary>
    Private _calendarDate As DateTime
    ''' <summary>
    ''' Together with _ActiveDays this defines the interactive window. A day is active when it falls
    ''' between the cut-off date and the cut-off date plus _ActiveDays, both ends included. For
    ''' example, a cut-off on day 10 with 5 active days makes days 10 to 15 active.
    ''' </summary>
    Private _CutOffDate As DateTime
    Private _ActiveDays As Integer

    Private _dayOfWeekFont As Font
    Private _daysFont As Font
    Private _CutOffDateFont As Font
    Private _dateHeaderFont As Font

    Private _showArrowControls As Boolean
    Private _showDateInHeader As Boolean
    ''' <summary>
    ''' Set while the tooltip is being sized and moved, so a paint that arrives meanwhile is
    ''' skipped.
    ''' </summary>
    Private _showingToolTip As Boolean

    ''' <summary>
    ''' Cell size and date-label height from the last paint. The mouse handlers rebuild cell
    ''' rectangles from these values, so hit tests follow the layout as last drawn.
    ''' </summary>
    Private _LastCellWidth As Integer
    Private _LastCellHeight As Integer
    Private _LastDateHeight As Integer
    ''' <summary>
    ''' Stays False until EndInit runs, and in design mode it stays False for good. It gates every
    ''' repaint and reload triggered by the setters and R_Refresh.
    ''' </summary>
    Private _FirstLoad As Boolean
    ''' <summary>
    ''' Event chosen by a right-click. The note menu item consumes it and resets it to Nothing.
    ''' </summary>
    Private _clickedEvent As CalendarEvent

    ''' <summary>
    ''' Model of everything to draw for the loaded month: status events built from availability
    ''' rows, plus note events. _OnLoadData rebuilds it and the update methods edit it.
    ''' </summary>
    Private ReadOnly _events As List(Of IEvent)
    ''' <summary>
    ''' Maps each day of the month to the point just under that day's date label. It is filled
    ''' during painting and read by hit testing and event placement.
    ''' </summary>
    Private ReadOnly _calendarDays As Dictionary(Of Integer, Point)
    ''' <summary>
    ''' Hit areas of the events drawn in the last paint. They are used for tooltips and to find an
    ''' editable event on right-click.
    ''' </summary>
    Private ReadOnly _calendarEvents As List(Of CalendarEvent)
    Private ReadOnly _eventTip As EventToolTip
    ''' <summary>
    ''' Holidays, availabilities and notes are created on the first load and afterwards cleared and
    ''' reused, so the lists given to R_LoadData handlers are the same objects on every load.
    ''' </summary>
    Private _Holidays As List(Of R_HolidayDTO)
    Private _Availables As List(Of R_AvailableDTO)
    Private _Notes As List(Of R_NoteDTO)
    Private _Flags As List(Of R_FlagDTO)
    Private _AvailableColors As List(Of R_AvailableColorDTO)

    ''' <summary>
    ''' The flags and colours lists exist from construction, while the other three data lists appear
    ''' on the first _OnLoadData. The calendar starts on today's month.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        _events = New List(Of IEvent)
        _calendarDays = New Dictionary(Of Integer, Point)
        _calendarEvents = New List(Of CalendarEvent)
        _Flags = New List(Of R_FlagDTO)
        _AvailableColors = New List(Of R_AvailableColorDTO)
        _calendarDate = Date.Today

        _dayOfWeekFont = New Font("Arial", 10, FontStyle.Bold)
        _daysFont = New Font("Arial", 10)
        _CutOffDateFont = New Font("Arial", 10, FontStyle.Bold)
        _dateHeaderFont = New Font("Arial", 14, FontStyle.Bold)

        ' The tooltip is a child control, so its Location is set in this control's client
        ' coordinates.
        _eventTip = New EventToolTip
        Me.Controls.Add(_eventTip)
    End Sub

    ''' <summary>
    ''' No work is needed before initialisation; everything waits for EndInit.
    ''' </summary>
    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit

    End Sub
    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        ' Runs once at runtime. Colours are requested before the month's data so that the first
        ' paint already has thresholds, and setting _FirstLoad afterwards enables the repaint
        ' logic in the setters and R_Refresh.
        If (Not Me.DesignMode AndAlso _FirstLoad = False) Then
            RaiseEvent R_LoadAvailableColors(_AvailableColors)
            _OnLoadData(_calendarDate.ToString("yyyyMM"))
            Me.Refresh()
            _FirstLoad = True
        End If
    End Sub

    <[Category]("Sollania_Data")>
    Public Property R_ActiveDays() As Integer
        Get
            Return _ActiveDays
        End Get
        Set(ByVal value As Integer)
            _ActiveDays = value
            ' Before the first load the setter only stores the value, so values assigned by the
            ' designer don't each cause a paint. The same guard appears in every property below.
            If (Me.DesignMode = False AndAlso _FirstLoad) Then
                Me.Refresh()
            End If
        End Set

    End Property

    <[Category]("Sollania_Data")>
    Public Property R_CutOffDate() As DateTime
        Get

            Return _CutOffDate
        End Get
        Set(ByVal value As DateTime)
            _CutOffDate = value
            If (Me.DesignMode = False AndAlso _FirstLoad) Then
                Me.Refresh()
            End If

        End Set
    End Property

    <[Category]("Sollania_Data")>
    Public Property R_CalendarDate() As DateTime
        Get
            Return _calendarDate
        End Get
        Set(ByVal value As DateTime)
            ' Unlike the other setters, this one also reloads data, because _events only ever
            ' holds one month.
            _calendarDate = value
            ' After the first load the new month's data is loaded, as the arrow buttons do.
            If (Me.DesignMode = False AndAlso _FirstLoad) Then
                _OnLoadData(_calendarDate.ToString("yyyyMM"))
                Me.Refresh()
            End If

        End Set
    End Property

    <[Category]("Sollania_Appearance")>
    Public Property R_DateHeaderFont() As System.Drawing.Font
        Get
            Return _dateHeaderFont
        End Get
        Set(ByVal value As System.Drawing.Font)
            _dateHeaderFont = value
            If (Me.DesignMode = False AndAlso _FirstLoad) Then
                Me.Refresh()
            End If
        End Set
    End Property

    <[Category]("Sollania_Appearance")>
    Public Property R_CutOffDateFont() As Font
        Get
            Return _CutOffDateFont
        End Get
        Set(ByVal value As Font)
            _CutOffDateFont = value
            If (Me.DesignMode = False AndAlso _FirstLoad) Then
                Me.Refresh()
            End If
        End Set
    End Property

    <[Category]("Sollania_Appearance")>
    Public Property R_DaysFont() As System.Drawing.Font
        Get
            Return _daysFont
        End Get
        Set(ByVal value As System.Drawing.Font)
            _daysFont = value
            If (Me.DesignMode = False AndAlso _FirstLoad) Then
                Me.Refresh()
            End If
        End Set
    End Property

    <[Category]("Sollania_Appearance")>
    Public Property R_DayOfWeekFont() As System.Drawing.Font
        Get
            Return _dayOfWeekFont
        End Get
        Set(ByVal value As System.Drawing.Font)
            _dayOfWeekFont = value
            If (Me.DesignMode = False AndAlso _FirstLoad) Then
                Me.Refresh()
            End If
        End Set
    End Property

    <[Category]("Sollania_Flag")>
    Public Property R_ShowDateInHeader() As Boolean
        Get
            Return _showDateInHeader
        End Get
        Set(ByVal value As Boolean)
            _showDateInHeader = value
            If (Me.DesignMode = False AndAlso _FirstLoad) Then
                Me.Refresh()
            End If
        End Set
    End Property

    <[Category]("Sollania_Flag")>
    Public Property R_ShowArrowControls() As Boolean
        Get
            Return _showArrowControls
        End Get
        Set(ByVal value As Boolean)
            _showArrowControls = value
            ' Button visibility follows the flag at once, even before the first load. The flag
            ' also reserves 30 pixels of header space in the layout.
            _btnLeft.Visible = value
            _btnRight.Visible = value
            If (Me.DesignMode = False AndAlso _FirstLoad) Then
                Me.Refresh()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds _events for one month from host data. pcPeriod must have at least six characters,
    ''' the first four being the year and the next two the month, as produced by ToString("yyyyMM").
    ''' </summary>
    Private Sub _OnLoadData(ByVal pcPeriod As String)

        ' Emptying the lists first keeps rows from the previous month from mixing with the new
        ' one.
        If (_Holidays Is Nothing) Then
            _Holidays = New List(Of R_HolidayDTO)
        Else
            _Holidays.Clear()
        End If

        If (_Availables Is Nothing) Then
            _Availables = New List(Of R_AvailableDTO)
        Else
            _Availables.Clear()
        End If

        If (_Notes Is Nothing) Then
            _Notes = New List(Of R_NoteDTO)
        Else
            _Notes.Clear()
        End If
        ' In design mode no data is requested, so _events ends up empty and only the grid is
        ' drawn.
        If (Not Me.DesignMode) Then
            ' Handlers fill the passed lists in place. Flags hold only a day number, so the last
            ' month's flags are cleared too.
            _Flags.Clear()
            RaiseEvent R_LoadData(pcPeriod, _Holidays, _Availables, _Notes, _Flags)
        End If

        ' Availability rows become status events and note rows become note events. A row whose day
        ' does not exist in the month still yields an event, which the create helpers date outside
        ' the month.
        _events.Clear()
        _events.AddRange(From available In _Availables Select Me._CreateStatusEvent(CInt(pcPeriod.Substring(0, 4)), CInt(pcPeriod.Substring(4, 2)), available.AvailableDate, available))
        _events.AddRange(From note In _Notes Select Me._CreateNotesEvent(CInt(pcPeriod.Substring(0, 4)), CInt(pcPeriod.Substring(4, 2)), note.NoteDate, note))

    End Sub

    ''' <summary>
    ''' The parent's Resize is hooked here because the grid scales to ClientSize. The handler only
    ''' repaints.
    ''' </summary>
    Private Sub CalendarLoad(sender As Object, e As System.EventArgs) Handles MyBase.Load
        If (Me.Parent IsNot Nothing) Then
            AddHandler Me.Parent.Resize, AddressOf ParentResize
        End If
    End Sub
    Private Sub ParentResize(ByVal sender As Object, ByVal e As EventArgs)
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' A paint that arrives while the tooltip is being positioned is dropped, and the grid is drawn
    ''' again on the next paint.
    ''' </summary>
    Private Sub CalendarPaint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        If (_showingToolTip) Then
            Return
        End If

        RenderMonthCalendar(e)
    End Sub

    Private Sub CalendarMouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' Hit test on the date-label strip. The rectangle starts _LastDateHeight above the stored
        ' point, which is the top of the cell, and is as tall as the label, so only the top of a
        ' cell counts here.
        Dim loFilteredCalendarDays = _calendarDays.Where(Function(x) New Rectangle(x.Value.X, x.Value.Y - _LastDateHeight, _LastCellWidth, _LastDateHeight).Contains(e.X, e.Y))
        If (loFilteredCalendarDays.Count > 0) Then
            ' A holiday on the hovered day takes priority over any event tooltip, and only the
            ' first holiday's name is shown.
            Dim holidayTooltip = _Holidays.Where(Function(x) x.HolidayDate = loFilteredCalendarDays.FirstOrDefault.Key)
            If (holidayTooltip.Count > 0) Then
                _eventTip.ShouldRender = False
                _showingToolTip = True
                _eventTip.EventToolTipText = holidayTooltip.FirstOrDefault.HolidayName.Trim
                Dim toolTipSize = _eventTip.CalculateSize()
                ' The tooltip goes up and to the left of the cursor with a 5-pixel gap. If that
                ' would pass the left or top edge, it is placed at the cursor instead. For
                ' example, a cursor at x 50 with an 80-pixel-wide tip gives 50-5-80 = -35, so x
                ' becomes 50.
                Dim maxX As Integer = e.X - 5 - toolTipSize.Width
                Dim maxY As Integer = e.Y - 5 - toolTipSize.Height

                If (maxX < 0) Then
                    maxX = e.X
                End If
                If (maxY < 0) Then
                    maxY = e.Y
                End If
                _eventTip.Location = New Point(maxX, maxY)
                _eventTip.ShouldRender = True
                _eventTip.Visible = True
                _showingToolTip = False
                Return
            End If
        End If

        ' Without a holiday hit, the first drawn event area under the cursor whose event allows
        ' tooltips shows its text. These areas come from the last paint.
        For i As Integer = 0 To _calendarEvents.Count - 1
            Dim calendarEvent = _calendarEvents(i)
            If (calendarEvent.EventArea.Contains(e.X, e.Y) AndAlso calendarEvent.CalendarEvent.TooltipEnabled) Then
                _eventTip.ShouldRender = False
                _showingToolTip = True
                _eventTip.EventToolTipText = calendarEvent.CalendarEvent.EventText
                Dim toolTipSize = _eventTip.CalculateSize()
                Dim maxX As Integer = e.X - 5 - toolTipSize.Width
                Dim maxY As Integer = e.Y - 5 - toolTipSize.Height

                If (maxX < 0) Then
                    maxX = e.X
                End If
                If (maxY < 0) Then
                    maxY = e.Y
                End If
                _eventTip.Location = New Point(maxX, maxY)
                _eventTip.ShouldRender = True
                _eventTip.Visible = True
                _showingToolTip = False

                Return
            End If
        Next

        ' When nothing is under the cursor, the tooltip is hidden.
        _eventTip.Visible = False
        _eventTip.ShouldRender = False
    End Sub

    Private Sub CalendarMouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDoubleClick
        ' This rectangle spans the whole cell height, so a double-click anywhere in the cell
        ' counts, unlike the label-only hover test.
        Dim loFilteredCalendarDays = _calendarDays.Where(Function(x) New Rectangle(x.Value.X, x.Value.Y - _LastDateHeight, _LastCellWidth, _LastCellHeight).Contains(e.X, e.Y))
        If (loFilteredCalendarDays.Count > 0) Then
            Dim lnDate As Integer = loFilteredCalendarDays.FirstOrDefault.Key

            ' Days outside the active window are ignored. DateAdd adds _ActiveDays to the date
            ' part of the cut-off, so the upper bound is inclusive.
            If (New Date(_calendarDate.Year, _calendarDate.Month, lnDate) >= _CutOffDate.Date AndAlso New Date(_calendarDate.Year, _calendarDate.Month, lnDate) <= DateAdd(DateInterval.Day, _ActiveDays, _CutOffDate.Date)) = False Then
                Exit Sub
            End If
            Dim loFlag = (From flag In _Flags Where flag.FlagDate = lnDate).FirstOrDefault

            ' A day-off or full-maintenance flag blocks the double-click, just as it greys the
            ' cell when painting.
            If (loFlag IsNot Nothing) AndAlso ((loFlag.IsDayOff) OrElse (loFlag.IsFullMaintenance)) Then
                Exit Sub
            End If

            ' The date is sent as yyyyMMdd with the day padded to two digits, so day 7 of the
            ' shown month ends in 07.
            RaiseEvent R_DoubleClick(_calendarDate.ToString("yyyyMM") + lnDate.ToString("00"))
        End If
    End Sub

    Private Sub CalendarMouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        If (e.Button = Windows.Forms.MouseButtons.Right) Then
            ' Right-click uses the same whole-cell hit test, active-window check and flag check as
            ' double-click before offering the note menu.
            Dim loFilteredCalendarDays = _calendarDays.Where(Function(x) New Rectangle(x.Value.X, x.Value.Y - _LastDateHeight, _LastCellWidth, _LastCellHeight).Contains(e.X, e.Y))

            If (loFilteredCalendarDays.Count > 0) Then
                Dim lnDate As Integer = loFilteredCalendarDays.FirstOrDefault.Key
                If (New Date(_calendarDate.Year, _calendarDate.Month, lnDate) >= _CutOffDate.Date AndAlso New Date(_calendarDate.Year, _calendarDate.Month, lnDate) <= DateAdd(DateInterval.Day, _ActiveDays, _CutOffDate.Date)) = False Then
                    Exit Sub
                End If
                Dim loFlag = (From flag In _Flags Where flag.FlagDate = lnDate).FirstOrDefault

                If (loFlag IsNot Nothing) AndAlso ((loFlag.IsDayOff) OrElse (loFlag.IsFullMaintenance)) Then
                    ' We can't set anything on this date, either this is day off/full maintenace, so skip this
                    Exit Sub
                End If

                'check existing event on clicked date
                Dim eventOnClickedDate = (From calendarEvent In _calendarEvents Where calendarEvent.CalendarDate.Date = New Date(_calendarDate.Year, _calendarDate.Month, lnDate) AndAlso Not calendarEvent.CalendarEvent.ReadOnlyEvent)
                ' The first hit area on that date whose event is not read-only gets edited.
                ' Otherwise a blank, editable note for that day is prepared, and that note is not
                ' yet in _events.
                If (eventOnClickedDate.Count > 0) Then
                    _clickedEvent = eventOnClickedDate.FirstOrDefault
                Else
                    _clickedEvent = New CalendarEvent
                    _clickedEvent.CalendarDate = New Date(_calendarDate.Year, _calendarDate.Month, lnDate)
                    _clickedEvent.EventArea = New Rectangle(loFilteredCalendarDays.FirstOrDefault.Value.X, loFilteredCalendarDays.FirstOrDefault.Value.Y, _LastCellWidth, _LastCellHeight)
                    _clickedEvent.CalendarEvent = New NoteEvent With {.EventDate = _clickedEvent.CalendarDate, .EventText = "", .ReadOnlyEvent = False}
                End If

                ' The tooltip is hidden before the menu opens so it does not sit over the menu.
                _eventTip.Visible = False
                _eventTip.ShouldRender = False
                _contextMenuStrip1.Show(Me, e.Location)
            End If
        End If

    End Sub

    Private Sub BtnLeftButtonClicked(sender As System.Object, e As System.EventArgs) Handles _btnLeft.Click
        ' Moving a month reloads its data before repainting, since _events holds only one month.
        ' AddMonths may clamp the day, but only year and month are used.
        _calendarDate = _calendarDate.AddMonths(-1)
        _OnLoadData(_calendarDate.ToString("yyyyMM"))
        Me.Refresh()
    End Sub

    Private Sub BtnRightButtonClicked(sender As Object, e As EventArgs) Handles _btnRight.Click
        ' Same as the left button, one month forward.
        _calendarDate = _calendarDate.AddMonths(1)
        _OnLoadData(_calendarDate.ToString("yyyyMM"))
        Me.Refresh()
    End Sub

    Private Sub _miNote_Click(sender As System.Object, e As System.EventArgs) Handles _miNote.Click
        ' Acts only after a right-click has chosen an event.
        If (_clickedEvent Is Nothing) Then
            Exit Sub
        End If
        ' The dialog edits the chosen event and, on OK, hands back a new event in R_NewEvent.
        Dim loEventDetail = New R_EventDetail With {.R_Event = _clickedEvent.CalendarEvent}
        If (loEventDetail.ShowDialog(Me) = DialogResult.OK) Then
            ' The old event is removed by reference. A freshly prepared blank note is not in
            ' _events, so in that case this step only leads to the new event being added.
            _events.Remove(_clickedEvent.CalendarEvent)
            _events.Add(loEventDetail.R_NewEvent)
            Me.Refresh()
            ' The host learns of the change, with the date as yyyyMMdd and the trimmed note text,
            ' after the control already shows it.
            RaiseEvent R_NoteUpdated(loEventDetail.R_NewEvent.EventDate.ToString("yyyyMMdd"), loEventDetail.R_NewEvent.EventText.Trim)
        End If
        ' Cleared on every path through the dialog, so a later menu click with no new right-click
        ' does nothing.
        _clickedEvent = Nothing
    End Sub
    ''' <summary>
    ''' Requests the colours and the current month's data again, but only after the first load in
    ''' EndInit. Before that it does nothing.
    ''' </summary>
    Public Sub R_Refresh()

        If (Me.DesignMode = False AndAlso _FirstLoad) Then
            RaiseEvent R_LoadAvailableColors(_AvailableColors)
            _OnLoadData(_calendarDate.ToString("yyyyMM"))
            Me.Refresh()
            _FirstLoad = True
        End If
    End Sub
    ''' <summary>
    ''' pcPeriod is yyyyMM and poNote.NoteDate is the day. The replacement is shown at once without
    ''' asking the host again.
    ''' </summary>
    Public Sub R_UpdateNote(pcPeriod As String, poNote As R_NoteDTO)
        ' Only the first non-status event on that date is replaced.
        Dim loRemoveEvent = From anEvent In _events Where anEvent.EventDate = New Date(CInt(pcPeriod.Substring(0, 4)), CInt(pcPeriod.Substring(4, 2)), poNote.NoteDate, 0, 0, 0, DateTimeKind.Unspecified) AndAlso anEvent.IsStatusEvent = False
        If (loRemoveEvent.Count > 0) Then
            RemoveEvent(loRemoveEvent.First)
        End If
        ' The substrings are strings passed to Integer parameters, and Option Strict Off lets them
        ' convert implicitly.
        Dim loNewEvent As IEvent = Me._CreateNotesEvent(pcPeriod.Substring(0, 4), pcPeriod.Substring(4, 2), poNote.NoteDate, poNote)
        ' AddEvent and RemoveEvent each repaint, so this path can paint up to three times.
        AddEvent(loNewEvent)
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Same pattern for availability: the first status event on that day is swapped for one built
    ''' from poAvailable, and notes are left untouched.
    ''' </summary>
    Public Sub R_UpdateAvailable(pcPeriod As String, poAvailable As R_AvailableDTO)
        Dim loStatusEvent = From anEvent In _events Where anEvent.EventDate = New Date(CInt(pcPeriod.Substring(0, 4)), CInt(pcPeriod.Substring(4, 2)), poAvailable.AvailableDate, 0, 0, 0, DateTimeKind.Unspecified) AndAlso anEvent.IsStatusEvent
        If (loStatusEvent.Count > 0) Then
            RemoveEvent(loStatusEvent.First)
        End If
        Dim loNewEvent As IEvent = Me._CreateStatusEvent(pcPeriod.Substring(0, 4), pcPeriod.Substring(4, 2), poAvailable.AvailableDate, poAvailable)
        AddEvent(loNewEvent)
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Draws a 7-pixel circle whose bounding box is offset 7 pixels right and down from the given
    ''' point, with a black outline and a loColor fill.
    ''' </summary>
    Private Sub _Draw_Circle(ByVal loGraphics As Graphics, ByVal lnX As Single, ByVal lnY As Single, ByVal loColor As Color)
        Dim lnCircleSize As Integer = 7
        Dim loCircleBound As New Rectangle(lnX + 7, lnY + 7, lnCircleSize, lnCircleSize)
        loGraphics.DrawEllipse(Pens.Black, loCircleBound)

        Using loBrush As New SolidBrush(loColor)
            loGraphics.FillEllipse(loBrush, loCircleBound)
        End Using
    End Sub
    ''' <summary>
    ''' Besides drawing, this rebuilds the hit-test state (_calendarDays, _calendarEvents and the
    ''' last cell sizes), so it must run before the mouse handlers can find any day.
    ''' </summary>
    Private Sub RenderMonthCalendar(ByVal e As System.Windows.Forms.PaintEventArgs)
        _calendarDays.Clear()
        _calendarEvents.Clear()

        Dim bmDblBuff As Bitmap
        Dim e2 As Graphics
        ' Everything is drawn onto an off-screen bitmap of the client size, which is copied to the
        ' screen at the end in a single DrawImage call.
        bmDblBuff = New Bitmap(ClientSize.Width, ClientSize.Height)
        e2 = Graphics.FromImage(bmDblBuff)
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit
        e2.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit

        ' Day names come from the current UI culture, where index 0 is Sunday, matching the
        ' Sunday-first columns below.
        Dim dayOfWeek1Size = e2.MeasureString(Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat.AbbreviatedDayNames(0), _dayOfWeekFont)
        Dim dayOfWeek2Size = e2.MeasureString(Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat.AbbreviatedDayNames(1), _dayOfWeekFont)
        Dim dayOfWeek3Size = e2.MeasureString(Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat.AbbreviatedDayNames(2), _dayOfWeekFont)
        Dim dayOfWeek4Size = e2.MeasureString(Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat.AbbreviatedDayNames(3), _dayOfWeekFont)
        Dim dayOfWeek5Size = e2.MeasureString(Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat.AbbreviatedDayNames(4), _dayOfWeekFont)
        Dim dayOfWeek6Size = e2.MeasureString(Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat.AbbreviatedDayNames(5), _dayOfWeekFont)
        Dim dayOfWeek7Size = e2.MeasureString(Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat.AbbreviatedDayNames(6), _dayOfWeekFont)

        ' The month title is measured up front so it can be right-aligned later. For a Japanese UI
        ' an extra suffix follows the year.
        Dim dateHeaderSize = e2.MeasureString(_calendarDate.ToString("MMMM", Threading.Thread.CurrentThread.CurrentUICulture) & " " & _calendarDate.ToString("yyyy", Threading.Thread.CurrentThread.CurrentUICulture) + IIf(Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.Equals("ja", StringComparison.InvariantCultureIgnoreCase), " 年", ""), _dateHeaderFont)

        'Parameter row
        Dim lnDayOfWeekFontHeight = New Single() {dayOfWeek1Size.Height, dayOfWeek2Size.Height, dayOfWeek3Size.Height, dayOfWeek4Size.Height, dayOfWeek5Size.Height, dayOfWeek6Size.Height, dayOfWeek7Size.Height}
        ' The header row is as tall as the tallest day name, rounded up, plus 5 pixels.
        Dim lnDayOfWeekFontRowHeight As Integer = Me.Max(lnDayOfWeekFontHeight) + 5
        ' 30 pixels are reserved above the day names when the month title or the arrow buttons are
        ' shown.
        Dim lnDateHeightMargin As Integer = If(_showDateInHeader OrElse _showArrowControls, 30, 0)

        ' Cells share the width left after a 20-pixel margin on each side, and the Double result
        ' is rounded to Integer. For example, a 740-pixel client gives (740-40)/7 = 100.
        Dim lnCellWidth As Integer = (Me.ClientSize.Width - 40) / 7
        Dim lnRowSize As Integer = NumberOfWeeks(_calendarDate.Year, _calendarDate.Month)
        ' Height is split the same way among the weeks, after the margins, header row and title
        ' space. For example, 600 high, a 21 header, 30 for the title and 5 weeks give
        ' (600-40-21-30)/5 = 101.8, rounded to 102.
        Dim lnCellHeight As Integer = (Me.ClientSize.Height - 40 - lnDayOfWeekFontRowHeight - lnDateHeightMargin) / lnRowSize

        ' x,y of the current cell
        Dim x As Integer = MARGIN_SIZE
        Dim y As Integer = MARGIN_SIZE

        ' DayOfWeek counts Sunday as 0, so the number of leading cells from the previous month
        ' equals it. A month starting on Wednesday has 3.
        Dim lnDayOfTheWeek As Integer = CInt(New Date(_calendarDate.Year, _calendarDate.Month, 1).DayOfWeek) + 1
        Dim lnRemainingDaysCountFromPreviousMonth As Integer = lnDayOfTheWeek - 1
        y += lnDayOfWeekFontRowHeight + lnDateHeightMargin

        ' Saved for the mouse handlers. _LastDateHeight is reset here and then taken from the
        ' first day label measured.
        _LastCellHeight = lnCellHeight
        _LastCellWidth = lnCellWidth
        _LastDateHeight = 0
        Dim lnDayOfMonth As Integer = 1
        Dim lnDayOfNextMonth As Integer = 1
        ' llCutOffDateDrawn marks that the first in-month cell, day 1, got its month-prefixed
        ' label. lnDaysOfMonthDrawn delays next-month numbering by one cell.
        Dim llCutOffDateDrawn As Boolean = False
        Dim lnDaysOfMonthDrawn As Boolean = False

        For k As Integer = 0 To lnRowSize - 1

            For j As Integer = 0 To 6
                ' A cell shows a day of this month once the leading cells are used up and days
                ' remain.
                If (lnRemainingDaysCountFromPreviousMonth = 0 AndAlso lnDayOfMonth <= Date.DaysInMonth(_calendarDate.Year, _calendarDate.Month)) Then

                    If (_calendarDays.ContainsKey(lnDayOfMonth) = False) Then
                        ' The stored point is the cell's left edge just below the date label, and
                        ' event drawing and hit tests use it as their anchor.
                        Me._calendarDays.Add(lnDayOfMonth, New Point(x, y + 2 + e2.MeasureString(lnDayOfMonth.ToString(System.Globalization.CultureInfo.InvariantCulture), _daysFont).Height))
                        If (_LastDateHeight = 0) Then
                            _LastDateHeight = 2 + e2.MeasureString(lnDayOfMonth.ToString(System.Globalization.CultureInfo.InvariantCulture), _daysFont).Height
                        End If
                    End If
                    Dim loFlag = (From flag In _Flags Where flag.FlagDate = lnDayOfMonth).FirstOrDefault
                    ' Days outside the window are greyed first. Inside the window, only a day-off
                    ' or full-maintenance flag greys the cell.
                    If (New Date(_calendarDate.Year, _calendarDate.Month, lnDayOfMonth) >= _CutOffDate.Date AndAlso New Date(_calendarDate.Year, _calendarDate.Month, lnDayOfMonth) <= DateAdd(DateInterval.Day, _ActiveDays, _CutOffDate.Date)) = False Then
                        ' paint it gray 
                        e2.FillRectangle(New Drawing.SolidBrush(Color.FromArgb(234, 234, 234)), x, y, lnCellWidth, lnCellHeight)
                    ElseIf (loFlag IsNot Nothing) Then
                        If (loFlag.IsDayOff OrElse loFlag.IsFullMaintenance) Then
                            ' paint it gray 
                            e2.FillRectangle(New Drawing.SolidBrush(Color.FromArgb(234, 234, 234)), x, y, lnCellWidth, lnCellHeight)
                        End If
                    End If

                    Dim llIsHoliday As Boolean = False
                    Dim loFontBrush = Brushes.Black
                    ' The number is drawn in red for holidays and for the Sunday column, and a
                    ' holiday also gets a red box around its label.
                    Dim loHolidays As IEnumerable(Of R_HolidayDTO) = From holiday In _Holidays Where holiday.HolidayDate = lnDayOfMonth
                    If (loHolidays.Count > 0) Then
                        loFontBrush = Brushes.Red
                        llIsHoliday = True
                    ElseIf (j = 0) Then
                        loFontBrush = Brushes.Red
                    End If

                    ' Only day 1 runs this branch. It is labelled with the month name before the
                    ' number, abbreviated, or in full for a Japanese UI, and its text stays black.
                    If (llCutOffDateDrawn = False) Then
                        llCutOffDateDrawn = True
                        Dim loCutOffDateSize As SizeF
                        ' If day 1 is the cut-off date, its label uses the cut-off font inside a
                        ' red box.
                        If (New Date(_calendarDate.Year, _calendarDate.Month, lnDayOfMonth) = _CutOffDate.Date) Then
                            loCutOffDateSize = e2.MeasureString(_calendarDate.ToString(IIf(Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.Equals("ja", StringComparison.InvariantCultureIgnoreCase), "MMMM", "MMM"), Threading.Thread.CurrentThread.CurrentUICulture) & " " & lnDayOfMonth.ToString(System.Globalization.CultureInfo.InvariantCulture), _CutOffDateFont)
                            e2.DrawRectangle(Pens.Red, x + 5, y + 2, loCutOffDateSize.Width, loCutOffDateSize.Height)
                            e2.DrawString(_calendarDate.ToString(IIf(Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.Equals("ja", StringComparison.InvariantCultureIgnoreCase), "MMMM", "MMM"), Threading.Thread.CurrentThread.CurrentUICulture) & " " & lnDayOfMonth.ToString(System.Globalization.CultureInfo.InvariantCulture), _CutOffDateFont, Brushes.Black, x + 5, y + 2)
                        ElseIf (llIsHoliday) Then
                            loCutOffDateSize = e2.MeasureString(_calendarDate.ToString(IIf(Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.Equals("ja", StringComparison.InvariantCultureIgnoreCase), "MMMM", "MMM"), Threading.Thread.CurrentThread.CurrentUICulture) & " " & lnDayOfMonth.ToString(System.Globalization.CultureInfo.InvariantCulture), _daysFont)
                            e2.DrawRectangle(Pens.Red, x + 5, y + 2, loCutOffDateSize.Width, loCutOffDateSize.Height)
                            e2.DrawString(_calendarDate.ToString(IIf(Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.Equals("ja", StringComparison.InvariantCultureIgnoreCase), "MMMM", "MMM"), Threading.Thread.CurrentThread.CurrentUICulture) & " " & lnDayOfMonth.ToString(System.Globalization.CultureInfo.InvariantCulture), _daysFont, Brushes.Black, x + 5, y + 2)
                        Else
                            e2.DrawString(_calendarDate.ToString(IIf(Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.Equals("ja", StringComparison.InvariantCultureIgnoreCase), "MMMM", "MMM"), Threading.Thread.CurrentThread.CurrentUICulture) & " " & lnDayOfMonth.ToString(System.Globalization.CultureInfo.InvariantCulture), _daysFont, Brushes.Black, x + 5, y + 2)
                        End If

                        ' Draw circle for Full Maintenance & Day off
                        If (loFlag IsNot Nothing) Then
                            ' Circles are placed after the wider month-prefixed label. Red marks a
                            ' day off and green, 10 pixels further right, marks full maintenance,
                            ' so both can show at once.
                            Dim loDaysSize As SizeF = e2.MeasureString(_calendarDate.ToString(IIf(Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.Equals("ja", StringComparison.InvariantCultureIgnoreCase), "MMMM", "MMM"), Threading.Thread.CurrentThread.CurrentUICulture) & " " & lnDayOfMonth.ToString(System.Globalization.CultureInfo.InvariantCulture), _daysFont)
                            If (loFlag.IsDayOff) Then
                                Me._Draw_Circle(e2, x + 5 + loDaysSize.Width, y + 2, Color.Red)
                            End If
                            If (loFlag.IsFullMaintenance) Then
                                Me._Draw_Circle(e2, x + 5 + 10 + loDaysSize.Width, y + 2, Color.Green)
                            End If

                        End If
                    Else
                        ' Later days show just the number. The cut-off day uses the cut-off font
                        ' and a red box, and holidays get a red box in the day font.
                        If (New Date(_calendarDate.Year, _calendarDate.Month, lnDayOfMonth) = _CutOffDate.Date) Then
                            Dim loCutOffDateSize As SizeF = e2.MeasureString(lnDayOfMonth.ToString(System.Globalization.CultureInfo.InvariantCulture), _CutOffDateFont)
                            e2.DrawString(lnDayOfMonth.ToString(System.Globalization.CultureInfo.InvariantCulture), _CutOffDateFont, loFontBrush, x + 5, y + 2)
                            e2.DrawRectangle(Pens.Red, x + 5, y + 2, loCutOffDateSize.Width, loCutOffDateSize.Height)
                        Else
                            e2.DrawString(lnDayOfMonth.ToString(System.Globalization.CultureInfo.InvariantCulture), _daysFont, loFontBrush, x + 5, y + 2)
                            If (llIsHoliday) Then
                                Dim loCutOffDateSize As SizeF = e2.MeasureString(lnDayOfMonth.ToString(System.Globalization.CultureInfo.InvariantCulture), _daysFont)
                                e2.DrawRectangle(Pens.Red, x + 5, y + 2, loCutOffDateSize.Width, loCutOffDateSize.Height)
                            End If

                        End If
                        ' Draw circle for Full Maintenance & Day off
                        If (loFlag IsNot Nothing) Then
                            ' Same circle placement as for day 1, measured against the plain
                            ' number instead.
                            Dim loDaysSize As SizeF = e2.MeasureString(lnDayOfMonth.ToString(System.Globalization.CultureInfo.InvariantCulture), _daysFont)
                            If (loFlag.IsDayOff) Then
                                Me._Draw_Circle(e2, x + 5 + loDaysSize.Width, y + 2, Color.Red)
                            End If
                            If (loFlag.IsFullMaintenance) Then
                                Me._Draw_Circle(e2, x + 5 + 10 + loDaysSize.Width, y + 2, Color.Green)
                            End If
                        End If
                    End If
                    lnDayOfMonth += 1
                Else
                    If (lnRemainingDaysCountFromPreviousMonth > 0) Then
                        ' Leading cells count up to the last day of the previous month. With 3
                        ' leading cells and a 30-day previous month they show 28, 29 and 30.
                        Dim lnRemainingDaysFromLastMonth = Date.DaysInMonth(_calendarDate.AddMonths(-1).Year, _calendarDate.AddMonths(-1).Month) - lnRemainingDaysCountFromPreviousMonth + 1
                        e2.DrawString(lnRemainingDaysFromLastMonth.ToString(System.Globalization.CultureInfo.InvariantCulture), _daysFont, New SolidBrush(Color.FromArgb(170, 170, 170)), x + 5, y + 2)
                        lnRemainingDaysCountFromPreviousMonth -= 1
                    End If
                End If
                e2.DrawRectangle(New Pen(Color.Black, 3), x, y, lnCellWidth, lnCellHeight)
                ' The flag is set in the cell that drew the last day, so next-month numbering
                ' starts in the following cell, and its day 1 carries the month name.
                If (lnRemainingDaysCountFromPreviousMonth = 0 AndAlso lnDayOfMonth > Date.DaysInMonth(_calendarDate.Year, _calendarDate.Month)) Then
                    If (lnDaysOfMonthDrawn = False) Then
                        lnDaysOfMonthDrawn = True
                    Else
                        If (lnDayOfNextMonth = 1) Then
                            e2.DrawString(_calendarDate.AddMonths(1).ToString(IIf(Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.Equals("ja", StringComparison.InvariantCultureIgnoreCase), "MMMM", "MMM"), Threading.Thread.CurrentThread.CurrentUICulture) & " " & lnDayOfNextMonth.ToString(System.Globalization.CultureInfo.InvariantCulture), _daysFont, New SolidBrush(Color.FromArgb(170, 170, 170)), x + 5, y + 2)
                        Else
                            e2.DrawString(lnDayOfNextMonth.ToString(System.Globalization.CultureInfo.InvariantCulture), _daysFont, New SolidBrush(Color.FromArgb(170, 170, 170)), x + 5, y + 2)
                        End If
                        lnDayOfNextMonth += 1
                    End If
                End If

                x += lnCellWidth
            Next
            x = MARGIN_SIZE
            y += lnCellHeight
        Next


        '_______________________
        'Draw day of week row
        y = MARGIN_SIZE + lnDateHeightMargin

        ' Each day name is centred in its column: 20 is the left margin, then half the spare width
        ' is added, then one cell width per column.
        x = 20 + (lnCellWidth - CInt(dayOfWeek1Size.Width)) / 2
        e2.DrawString(Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat.AbbreviatedDayNames(0), _dayOfWeekFont, Brushes.Black, x, y)
        x = 20 + (lnCellWidth - CInt(dayOfWeek2Size.Width)) / 2 + lnCellWidth
        e2.DrawString(Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat.AbbreviatedDayNames(1), _dayOfWeekFont, Brushes.Black, x, y)
        x = 20 + (lnCellWidth - CInt(dayOfWeek3Size.Width)) / 2 + lnCellWidth * 2
        e2.DrawString(Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat.AbbreviatedDayNames(2), _dayOfWeekFont, Brushes.Black, x, y)
        x = 20 + (lnCellWidth - CInt(dayOfWeek4Size.Width)) / 2 + lnCellWidth * 3
        e2.DrawString(Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat.AbbreviatedDayNames(3), _dayOfWeekFont, Brushes.Black, x, y)
        x = 20 + (lnCellWidth - CInt(dayOfWeek5Size.Width)) / 2 + lnCellWidth * 4
        e2.DrawString(Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat.AbbreviatedDayNames(4), _dayOfWeekFont, Brushes.Black, x, y)
        x = 20 + (lnCellWidth - CInt(dayOfWeek6Size.Width)) / 2 + lnCellWidth * 5
        e2.DrawString(Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat.AbbreviatedDayNames(5), _dayOfWeekFont, Brushes.Black, x, y)
        x = 20 + (lnCellWidth - CInt(dayOfWeek7Size.Width)) / 2 + lnCellWidth * 6
        e2.DrawString(Threading.Thread.CurrentThread.CurrentUICulture.DateTimeFormat.AbbreviatedDayNames(6), _dayOfWeekFont, Brushes.Black, x, y)

        'Draw date
        If (_showDateInHeader) Then
            ' The title is drawn right-aligned against the 20-pixel margin at y 20, using the
            ' width measured earlier for the same text.
            e2.DrawString(_calendarDate.ToString("MMMM", Threading.Thread.CurrentThread.CurrentUICulture) & " " & _calendarDate.ToString("yyyy", Threading.Thread.CurrentThread.CurrentUICulture) + IIf(Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.Equals("ja", StringComparison.InvariantCultureIgnoreCase), " 年", ""), _dateHeaderFont, Brushes.Black, Me.ClientSize.Width - MARGIN_SIZE - dateHeaderSize.Width, 20)
        End If

        ' Events are sorted with EventComparer, so each day's events are drawn in that order.
        _events.Sort(New EventComparer)
        Dim lnLastDateOfMonth As Integer = Date.DaysInMonth(_calendarDate.Year, _calendarDate.Month)
        For i = 1 To lnLastDateOfMonth
            ' Only events in the shown year and month are drawn, which leaves out the fallback
            ' events from the create helpers.
            Dim loFilteredEvents = From anEvent In _events Where anEvent.EventDate.Year = _calendarDate.Year AndAlso anEvent.EventDate.Month = _calendarDate.Month AndAlso anEvent.EventDate.Day = i
            If (loFilteredEvents.Count <= 0) Then
                Continue For
            End If

            For Each calendarEvent As IEvent In loFilteredEvents
                Dim calendarEventDate As Date = New Date(_calendarDate.Year, _calendarDate.Month, i)
                Dim lnOpacity As Integer = 255

                Dim loColor = Color.FromArgb(lnOpacity, calendarEvent.EventColor.R, calendarEvent.EventColor.G, calendarEvent.EventColor.B)

                If (calendarEvent.IsStatusEvent) Then
                    Dim loNoteSize As SizeF = e2.MeasureString(calendarEvent.EventText, calendarEvent.EventFont)
                    ' The bar's top sits cell height minus text height minus 24 below the anchor,
                    ' which places it near the bottom of the cell.
                    Dim lnNoteHeightRect As Integer = CInt(lnCellHeight - loNoteSize.Height - 24)
                    Dim loPoint As Point = _calendarDays(i)
                    Dim lnLessPixel As Integer = 1
                    Dim lnPointY As Integer = loPoint.Y - lnLessPixel
                    ' Text is centred in the cell, or aligned to the cell's left edge when it is
                    ' wider than the cell.
                    Dim lnPointX As Integer = (lnCellWidth - CInt(loNoteSize.Width)) / 2 + loPoint.X
                    If (loNoteSize.Width > lnCellWidth) Then
                        lnPointX = loPoint.X
                    End If
                    ' The chosen colour is written back onto the event object on every paint.
                    calendarEvent.EventColor = Color.White
                    ' Colour thresholds: the smallest PercentageOfAccupancy at or above the
                    ' event's Percentage wins, and above all thresholds the highest one's colour
                    ' is used. For example, thresholds 50, 80 and 100 give percentage 65 the
                    ' colour of 80, and 120 gets the colour of 100. With no thresholds the bar
                    ' stays white.
                    If (_AvailableColors.Count > 0) Then
                        Dim loFilteredAvailableColor = (From availlableColor In _AvailableColors Where availlableColor.PercentageOfAccupancy >= DirectCast(calendarEvent, StatusEvent).Percentage)
                        If (loFilteredAvailableColor.Count > 0) Then
                            calendarEvent.EventColor = loFilteredAvailableColor.OrderBy(Function(availableColor) availableColor.PercentageOfAccupancy).First.PercentageColor
                        Else
                            calendarEvent.EventColor = _AvailableColors.OrderBy(Function(availableColor) availableColor.PercentageOfAccupancy).Last.PercentageColor
                        End If
                    End If


                    loColor = Color.FromArgb(lnOpacity, calendarEvent.EventColor.R, calendarEvent.EventColor.G, calendarEvent.EventColor.B)
                    Dim path = RoundedRectangle.Create(loPoint.X + 4, lnNoteHeightRect + loPoint.Y, lnCellWidth - 8, CInt(loNoteSize.Height), 5, RoundedRectangle.RectangleCorners.All)
                    e2.FillPath(New SolidBrush(loColor), path)
                    e2.DrawPath(Pens.Transparent, path)


                    e2.DrawString(calendarEvent.EventText, calendarEvent.EventFont, New SolidBrush(calendarEvent.EventTextColor), lnPointX, lnPointY + lnNoteHeightRect)

                    Dim loStatusEvent As New CalendarEvent
                    ' The recorded hit area spans the cell width at the bar's height.
                    loStatusEvent.EventArea = New Rectangle(loPoint.X + 1, lnNoteHeightRect + loPoint.Y, CInt(lnCellWidth - 1), CInt(loNoteSize.Height))
                    loStatusEvent.CalendarEvent = calendarEvent
                    loStatusEvent.CalendarDate = calendarEventDate
                    _calendarEvents.Add(loStatusEvent)
                Else
                    Dim loTextArea As New Rectangle
                    Dim loTextBoxHeight As Integer

                    ' Notes use a translucent fill of their own colour at alpha 153.
                    loColor = Color.FromArgb(153, calendarEvent.EventColor.R, calendarEvent.EventColor.G, calendarEvent.EventColor.B)
                    loTextBoxHeight = 0
                    Dim loPoint As Point = _calendarDays(i)
                    Dim loNoteSize As SizeF = e2.MeasureString(calendarEvent.EventText, calendarEvent.EventFont)
                    Dim lnPointY As Integer = loPoint.Y - 1
                    Dim lnPointX As Integer = (lnCellWidth - CInt(loNoteSize.Width)) / 2 + loPoint.X
                    If (loNoteSize.Width > lnCellWidth) Then
                        lnPointX = loPoint.X
                    End If
                    ' The note box starts just under the date label and is the cell height minus
                    ' 45 pixels tall. Its text wraps inside the box.
                    Dim lnNoteHeightRect As Integer = lnCellHeight - 45
                    loTextArea = New Rectangle(loPoint.X + 4, loPoint.Y + loTextBoxHeight, lnCellWidth - 8, lnNoteHeightRect)
                    Dim path = RoundedRectangle.Create(loTextArea, 5, RoundedRectangle.RectangleCorners.All)
                    e2.FillPath(New SolidBrush(loColor), path)
                    Dim loColorPen = Drawing.Pens.DarkGray
                    e2.DrawPath(loColorPen, path)
                    e2.DrawString(calendarEvent.EventText, calendarEvent.EventFont, New SolidBrush(calendarEvent.EventTextColor), loTextArea)

                    Dim loNoteEvent As New CalendarEvent
                    ' The note's hit area covers the box across the full cell width.
                    loNoteEvent.EventArea = New Rectangle(loPoint.X + 1, loPoint.Y + loTextBoxHeight, lnCellWidth - 1, lnNoteHeightRect)
                    loNoteEvent.CalendarEvent = calendarEvent
                    loNoteEvent.CalendarDate = calendarEventDate
                    _calendarEvents.Add(loNoteEvent)
                End If

            Next

        Next

        e2.Dispose()

        e.Graphics.DrawImage(bmDblBuff, 0, 0, Me.ClientSize.Width, Me.ClientSize.Height)
        bmDblBuff.Dispose()

    End Sub

    ''' <summary>
    ''' Both helpers repaint immediately after changing _events.
    ''' </summary>
    Private Sub AddEvent(ByVal calendarEvent As IEvent)
        _events.Add(calendarEvent)
        Refresh()
    End Sub

    Private Sub RemoveEvent(ByVal calendarEvent As IEvent)
        _events.Remove(calendarEvent)
        Refresh()
    End Sub

    ''' <summary>
    ''' Builds a status event for one day. If the date cannot be built, for example day 31 in a
    ''' 30-day month, New Date throws. The fallback is dated January 1 of the next year, which keeps
    ''' it out of the shown month.
    ''' </summary>
    Private Function _CreateStatusEvent(pnYear As Integer, pnMonth As Integer, pnDay As Integer, ByVal poAvailable As R_AvailableDTO) As StatusEvent
        Try
            Dim loStatusEvent As New StatusEvent With {
                                                      .EventDate = New Date(pnYear, pnMonth, pnDay, 0, 0, 0, DateTimeKind.Unspecified),
                                                      .Reserved = poAvailable.Reserved,
                                                      .Available = poAvailable.Available
                                                      }
            Return loStatusEvent
        Catch ex As Exception
            Dim loStatusEvent As New StatusEvent With {
                                                      .EventDate = New Date(pnYear + 1, 1, 1, 0, 0, 0, DateTimeKind.Unspecified),
                                                      .EventText = ""
                                                      }
            Return loStatusEvent
        End Try
    End Function

    ''' <summary>
    ''' Builds a note event with SeqNo 1 from the row's text, with the same fallback when the day is
    ''' not valid for the month.
    ''' </summary>
    Private Function _CreateNotesEvent(ByVal pnYear As Integer, ByVal pnMonth As Integer, ByVal pnDay As Integer, ByVal poAvailable As R_NoteDTO) As NoteEvent
        Try
            Dim loNote As NoteEvent = New NoteEvent With {
                                     .EventDate = New Date(pnYear, pnMonth, pnDay, 0, 0, 0, DateTimeKind.Unspecified),
                                      .EventText = poAvailable.NoteText,
                                      .SeqNo = 1
                                     }
            Return loNote
        Catch ex As Exception
            Dim loNote As NoteEvent = New NoteEvent With {
                                     .EventDate = New Date(pnYear + 1, 1, 1, 0, 0, 0, DateTimeKind.Unspecified),
                                      .EventText = ""
                                     }
            Return loNote
        End Try

    End Function


    ''' <summary>
    ''' Returns the largest value rounded up, so 17.2 and 18.6 give 19.
    ''' </summary>
    Private Function Max(ParamArray value As Single()) As Integer

        Return value.Max(Function(i) Math.Ceiling(i))

    End Function
    ''' <summary>
    ''' Number of Sunday-to-Saturday rows the month needs, starting from its last day.
    ''' </summary>
    Private Function NumberOfWeeks(ByVal year As Integer, month As Integer) As Integer
        Return NumberOfWeeks(New Date(year, month, Date.DaysInMonth(year, month)))
    End Function

    ''' <summary>
    ''' Moves the last date forward to a Saturday, then counts whole weeks from day 1 and adds one.
    ''' A 31-day month starting on a Wednesday ends on a Friday and moves to the next Saturday, 31
    ''' days after day 1. 31/7 truncates to 4, giving 5 rows.
    ''' </summary>
    Private Function NumberOfWeeks(ByVal ldLastDate As Date) As Integer
        Dim ldFirstDate As Date = New DateTime(ldLastDate.Year, ldLastDate.Month, 1)

        While ldLastDate.Date.AddDays(1).DayOfWeek <> System.DayOfWeek.Sunday
            ldLastDate = ldLastDate.AddDays(1)
        End While

        Return Math.Truncate(ldLastDate.Subtract(ldFirstDate).TotalDays / 7) + 1
    End Function

End Class
End Namespace
