Imports System.Drawing
Imports System.Reflection
Imports TallaTec
Imports TallaTec.R_GolfCalendar
Imports TallaTec.Tests.BoardsUi

''' <summary>B2: the golf calendar R_CalendarStatus on a host form, driven as the user does.</summary>
Public Class BoardsCalendarTests

    ''' <summary>A host form that builds the calendar as its designer would and serves a month per period.</summary>
    Private Class CalendarHost
        Inherits R_FormBase

        Friend WithEvents Calendar As New R_CalendarStatus
        Friend ReadOnly Log As New List(Of String)
        Friend ReadOnly Notes As New Dictionary(Of String, String)

        Public Sub New()
            ClientSize = New Size(560, 480)
            CType(Calendar, ComponentModel.ISupportInitialize).BeginInit()
            Calendar.Dock = DockStyle.Fill
            Calendar.R_ShowArrowControls = True
            Calendar.R_ShowDateInHeader = True
            Calendar.R_CalendarDate = New Date(2026, 3, 1)
            Calendar.R_CutOffDate = New Date(2026, 3, 10)
            Calendar.R_ActiveDays = 40
            Controls.Add(Calendar)
            CType(Calendar, ComponentModel.ISupportInitialize).EndInit()
        End Sub

        Private Sub OnColors(poColors As List(Of R_AvailableColorDTO)) Handles Calendar.R_LoadAvailableColors
            Log.Add("Colors")
            poColors.Clear()
            poColors.Add(New R_AvailableColorDTO With {.PercentageOfAccupancy = 50, .PercentageColor = Color.Yellow})
            poColors.Add(New R_AvailableColorDTO With {.PercentageOfAccupancy = 100, .PercentageColor = Color.Red})
        End Sub

        Private Sub OnData(pcPeriod As String, poHolidays As List(Of R_HolidayDTO), poAvailable As List(Of R_AvailableDTO), poNotes As List(Of R_NoteDTO), poFlags As List(Of R_FlagDTO)) Handles Calendar.R_LoadData
            Log.Add("Data " & pcPeriod)
            If pcPeriod = "202603" Then
                poHolidays.Add(New R_HolidayDTO With {.HolidayDate = 17, .HolidayName = "Feast"})
                poAvailable.Add(New R_AvailableDTO With {.AvailableDate = 12, .Reserved = 8, .Available = 10})
                poAvailable.Add(New R_AvailableDTO With {.AvailableDate = 13, .Reserved = 2, .Available = 10})
                poNotes.Add(New R_NoteDTO With {.NoteDate = 12, .NoteText = "VIP"})
                poFlags.Add(New R_FlagDTO With {.FlagDate = 14, .IsDayOff = True})
            End If
        End Sub

        Private Sub OnDoubleClick(pcDate As String) Handles Calendar.R_DoubleClick
            Log.Add("DoubleClick " & pcDate)
        End Sub

        Private Sub OnNote(pcDate As String, pcNote As String) Handles Calendar.R_NoteUpdated
            Log.Add("Note " & pcDate & " " & pcNote)
        End Sub
    End Class

    Public Sub New()
        TestSession.InitGlobals()
    End Sub

    ''' <summary>A point in the day's cell just under its number (from the last paint).</summary>
    Private Shared Function DayPoint(poCalendar As R_CalendarStatus, pnDay As Integer) As Point
        Dim loDays = CType(PrivateOf(poCalendar, "_calendarDays"), Dictionary(Of Integer, Point))
        Return loDays(pnDay) + New Size(8, 4)
    End Function

    Private Shared Function Events(poCalendar As R_CalendarStatus) As List(Of IEvent)
        Return CType(PrivateOf(poCalendar, "_events"), List(Of IEvent))
    End Function

    Private Shared Sub DoubleClickDay(poCalendar As R_CalendarStatus, pnDay As Integer)
        Dim loPoint = DayPoint(poCalendar, pnDay)
        RaiseOn(poCalendar, "OnMouseDoubleClick", MouseArgs(MouseButtons.Left, loPoint.X, loPoint.Y, 2))
    End Sub

    ''' <summary>Right-clicks the day, picks "Note" and types pcText into the note dialog (OK).</summary>
    Private Shared Sub EditNote(poCalendar As R_CalendarStatus, pnDay As Integer, pcText As String)
        Dim loPoint = DayPoint(poCalendar, pnDay)
        RaiseOn(poCalendar, "OnMouseClick", MouseArgs(MouseButtons.Right, loPoint.X, loPoint.Y))
        Dim loStrip = CType(GetType(R_CalendarStatus).GetProperty("_contextMenuStrip1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(poCalendar), ContextMenuStrip)
        Assert.True(loStrip.Visible)
        Using New Modal(Function(f)
                            If Not TypeOf f Is R_EventDetail Then Return False
                            f.Controls.Find("txtEventName", True)(0).Text = pcText
                            CType(f.Controls.Find("btnOk", True)(0), Button).PerformClick()
                            Return True
                        End Function)
            loStrip.Close()
            loStrip.Items("_miNote").PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub MonthLoadsPaintsAndTakesNotes()
        Using loHost As New CalendarHost
            Assert.Equal({"Colors", "Data 202603"}, loHost.Log)
            loHost.Show()
            loHost.Calendar.Refresh()

            ' The status box of the 12th (8 of 10 reserved) takes the colour of the 100% band.
            Dim loStatus = Events(loHost.Calendar).OfType(Of StatusEvent)().First(Function(x) x.EventDate.Day = 12)
            Assert.Equal("8 / 10", loStatus.EventText)
            Assert.Equal(Color.Red.ToArgb(), loStatus.EventColor.ToArgb())
            Assert.Equal(Color.Yellow.ToArgb(), Events(loHost.Calendar).OfType(Of StatusEvent)().First(Function(x) x.EventDate.Day = 13).EventColor.ToArgb())

            ' Double-click an open day; the day off and days before the cut-off stay quiet.
            DoubleClickDay(loHost.Calendar, 12)
            DoubleClickDay(loHost.Calendar, 14)
            DoubleClickDay(loHost.Calendar, 5)
            Assert.Equal({"DoubleClick 20260312"}, loHost.Log.Where(Function(x) x.StartsWith("DoubleClick")))

            ' Edit the note of the 12th through the Note menu.
            EditNote(loHost.Calendar, 12, "VIP table")
            Assert.Equal("Note 20260312 VIP table", loHost.Log.Last())
            Assert.Equal({"VIP table"}, Events(loHost.Calendar).OfType(Of NoteEvent)().Where(Function(x) x.EventDate.Day = 12).Select(Function(x) x.EventText))

            ' Next month and back.
            loHost.Calendar._btnRight.PerformClick()
            Assert.Equal("Data 202604", loHost.Log.Last())
            Assert.Equal(New Date(2026, 4, 1), loHost.Calendar.R_CalendarDate)
            loHost.Calendar._btnLeft.PerformClick()
            Assert.Equal("Data 202603", loHost.Log.Last())
            ' A date set by the host loads its month too.
            loHost.Calendar.R_CalendarDate = New Date(2026, 5, 20)
            Assert.Equal("Data 202605", loHost.Log.Last())
            loHost.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DaysFollowTheirMonthAndUpdatesReplaceOneDay()
        Using loHost As New CalendarHost
            loHost.Show()

            ' April has no day off: the 14th of April opens (the March flag is gone).
            loHost.Calendar._btnRight.PerformClick()
            loHost.Calendar.Refresh()
            DoubleClickDay(loHost.Calendar, 14)
            Assert.Equal("DoubleClick 20260414", loHost.Log.Last())
            loHost.Calendar._btnLeft.PerformClick()
            loHost.Calendar.Refresh()

            ' Hovering the note shows its text, hovering the holiday's number its name.
            Dim loTip = CType(PrivateOf(loHost.Calendar, "_eventTip"), Control)
            Dim loNote = DayPoint(loHost.Calendar, 12) + New Size(0, 6)
            RaiseOn(loHost.Calendar, "OnMouseMove", MouseArgs(MouseButtons.None, loNote.X, loNote.Y, 0))
            Assert.True(loTip.Visible)
            Assert.Equal("VIP", loTip.GetType().GetProperty("EventToolTipText").GetValue(loTip))
            Dim loHoliday = DayPoint(loHost.Calendar, 17) - New Size(0, 8)
            RaiseOn(loHost.Calendar, "OnMouseMove", MouseArgs(MouseButtons.None, loHoliday.X, loHoliday.Y, 0))
            Assert.Equal("Feast", loTip.GetType().GetProperty("EventToolTipText").GetValue(loTip))

            ' A new note on a day without one.
            EditNote(loHost.Calendar, 20, "Club day")
            Assert.Equal("Note 20260320 Club day", loHost.Log.Last())

            ' The host replaces one day's note and one day's status; the rest stays.
            loHost.Calendar.R_UpdateNote("202603", New R_NoteDTO With {.NoteDate = 12, .NoteText = "Closed early"})
            loHost.Calendar.R_UpdateAvailable("202603", New R_AvailableDTO With {.AvailableDate = 12, .Reserved = 3, .Available = 10})
            Dim laDay12 = Events(loHost.Calendar).Where(Function(x) x.EventDate = New Date(2026, 3, 12)).ToList()
            Assert.Equal({"Closed early"}, laDay12.OfType(Of NoteEvent)().Select(Function(x) x.EventText))
            Assert.Equal({"3 / 10"}, laDay12.OfType(Of StatusEvent)().Select(Function(x) x.EventText))
            Assert.Single(Events(loHost.Calendar).OfType(Of NoteEvent)().Where(Function(x) x.EventText = "Club day"))

            ' R_Refresh reloads colours and data.
            loHost.Log.Clear()
            loHost.Calendar.R_Refresh()
            Assert.Equal({"Colors", "Data 202603"}, loHost.Log)
            loHost.Close()
        End Using
    End Sub

End Class
