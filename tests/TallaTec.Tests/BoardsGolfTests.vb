Imports TallaTec
Imports System.Drawing
Imports TallaTec.R_GolfReservation
Imports TallaTec.Tests.BoardsUi

''' <summary>B1: the golf tee sheet R_GolfReservation on a host form, driven as the user does.</summary>
Public Class BoardsGolfTests

    ''' <summary>A host form with the tee sheet that records every event it raises.</summary>
    Private Class GolfHost
        Inherits R_FormBase

        Friend WithEvents Sheet As New R_GolfReservation
        Friend ReadOnly Agents As New List(Of R_AgentDTO) From {
            New R_AgentDTO With {.AgentId = "AG1 ", .AgentName = "Agent One", .Color = Color.Gold},
            New R_AgentDTO With {.AgentId = "AG2", .AgentName = "Agent Two", .Color = Color.Orchid}}
        Friend ReadOnly Log As New List(Of String)
        Friend Cells As List(Of R_CellParameter)
        Friend Slot As R_SlotParameter
        Friend Cell As R_CellParameter
        Friend Caddy As R_CaddyAssignmentParameter
        Friend Print As R_PrintParameter
        Friend Blocks As List(Of R_BlockingParameter)
        Friend DragFrom As R_DragFromInfo
        Friend DropTo As R_DropToInfo
        Friend SwapFrom As R_SwapFromInfo
        Friend SwapTo As R_SwapToInfo
        Friend CancelDrop As Boolean
        Friend OnMenu As Action

        Public Sub New()
            Size = New Size(1700, 400)
            Sheet.Dock = DockStyle.Fill
            Controls.Add(Sheet)
        End Sub

        Private Sub OnLoadAgent(poAgents As List(Of R_AgentDTO)) Handles Sheet.R_LoadAgent
            Log.Add("LoadAgent")
            poAgents.AddRange(Agents)
        End Sub
        Private Sub OnReservationMenu(peMenuId As eMenuId, poCells As List(Of R_CellParameter)) Handles Sheet.R_ReservationMenuClick
            Log.Add("ReservationMenu " & peMenuId.ToString())
            Cells = poCells.ToList()
            If OnMenu IsNot Nothing Then OnMenu()
        End Sub
        Private Sub OnSlotMenu(peMenuId As eMenuId, poSlot As R_SlotParameter) Handles Sheet.R_SlotMenuClick
            Log.Add("SlotMenu " & peMenuId.ToString())
            Slot = poSlot
        End Sub
        Private Sub OnPrintMenu(peMenuId As eMenuId, poPrint As R_PrintParameter) Handles Sheet.R_PrintMenuClick
            Log.Add("PrintMenu")
            Print = poPrint
        End Sub
        Private Sub OnSlotRightClick(poSlot As R_SlotParameter) Handles Sheet.R_SlotRightClick
            Log.Add("SlotRightClick")
            Slot = poSlot
        End Sub
        Private Sub OnCellRightClick(poCells As List(Of R_CellParameter)) Handles Sheet.R_CellRightClick
            Log.Add("CellRightClick")
            Cells = poCells.ToList()
        End Sub
        Private Sub OnReservationButton(poCell As R_CellParameter) Handles Sheet.R_ReservationButtonClick
            Log.Add("ReservationButton")
            Cell = poCell
        End Sub
        Private Sub OnCaddyButton(poCaddy As R_CaddyAssignmentParameter) Handles Sheet.R_CaddyAssignmentButtonClick
            Log.Add("CaddyButton")
            Caddy = poCaddy
        End Sub
        Private Sub OnBlocking(poBlocks As List(Of R_BlockingParameter)) Handles Sheet.R_BlockingAction
            Log.Add("Blocking")
            Blocks = poBlocks.ToList()
        End Sub
        Private Sub OnDragDrop(poFrom As R_DragFromInfo, poTo As R_DropToInfo, ByRef plCancel As Boolean) Handles Sheet.R_DragDropAction
            Log.Add("DragDrop")
            DragFrom = poFrom
            DropTo = poTo
            plCancel = CancelDrop
        End Sub
        Private Sub OnSwap(poFrom As R_SwapFromInfo, poTo As R_SwapToInfo, ByRef plCancel As Boolean) Handles Sheet.R_SwapAction
            Log.Add("Swap")
            SwapFrom = poFrom
            SwapTo = poTo
            plCancel = CancelDrop
        End Sub

        Private Sub OnRefresh() Handles Sheet.R_Refresh
            Log.Add("Refresh")
        End Sub

        Public Function Row(pcTeeTime As String) As R_Golf2Course
            Return Sheet.pnlMain.Controls.Cast(Of R_Golf2Course)().First(Function(r) r.R_TeeTime = pcTeeTime)
        End Function
        Public Function LeftOf(pcTeeTime As String) As R_GolfFlight
            Return CType(Row(pcTeeTime).pnlLeftFlight.Controls(0), R_GolfFlight)
        End Function
    End Class

    Public Sub New()
        TestSession.InitGlobals()
    End Sub

    Private Shared Function Player(pcName As String, pnSeq As Integer, peStatus As R_GolfSlot.ePlayerStatus) As R_GolfDTOSlot
        Return New R_GolfDTOSlot With {.ReservationName = pcName, .ReservationNumber = "R" & pcName, .ReservationType = R_GolfSlot.eReservationType.Regular,
            .ReservationStatus = R_GolfSlot.eReservationStatus.Reserve, .NumberOfHoles = R_GolfSlot.eNumberOfHoles.Holes_18, .HoleSequence = 1,
            .PlayerSequence = pnSeq, .PlayerStatus = peStatus, .PassportNo = "P-" & pcName, .RateCode = "RC1", .RateName = "Weekday",
            .DiscountCardNo = "", .ReservedBy = "Desk", .EventName = "", .PlayerFirstName = pcName}
    End Function

    Private Shared Function Flight(pnCourse As Integer, ParamArray paSlots() As R_GolfDTOSlot) As R_GolfDTOFlight
        Dim lo As New R_GolfDTOFlight With {.Course = pnCourse, .CourseName = If(pnCourse = 1, "East", "West"), .NumberOfPlayer = paSlots.Length}
        If paSlots.Length > 0 Then lo.Slot1 = paSlots(0)
        If paSlots.Length > 1 Then lo.Slot2 = paSlots(1)
        If paSlots.Length > 2 Then lo.Slot3 = paSlots(2)
        If paSlots.Length > 3 Then lo.Slot4 = paSlots(3)
        lo.NumberOfPlayerCO = paSlots.Where(Function(s) s.PlayerStatus = R_GolfSlot.ePlayerStatus.CheckOut).Count()
        lo.NumberOfPlayerCI = paSlots.Where(Function(s) s.PlayerStatus = R_GolfSlot.ePlayerStatus.CheckIn).Count()
        Return lo
    End Function

    Private Shared Function TeeRow(pcTeeTime As String, peZone As R_GolfFlight.eTimeZone, poLeft As R_GolfDTOFlight, Optional poRight As R_GolfDTOFlight = Nothing) As R_GolfDTO2Course
        Return New R_GolfDTO2Course With {.CourseDate = "20261215", .TeeTime = pcTeeTime, .TimeZone = peZone, .LeftFlight = poLeft, .RightFlight = If(poRight, Flight(2))}
    End Function

    ''' <summary>A morning with two players, a full flight (one checked out), an empty afternoon and a blocked night.</summary>
    Private Shared Function Day() As List(Of R_GolfDTO2Course)
        Dim loBlocked = Flight(1)
        loBlocked.IsBlock = True
        loBlocked.AgentId = "AG2"
        Return New List(Of R_GolfDTO2Course) From {
            TeeRow("07:00", R_GolfFlight.eTimeZone.Morning, Flight(1, Player("Ann", 1, R_GolfSlot.ePlayerStatus.Reserve), Player("Bob", 2, R_GolfSlot.ePlayerStatus.CheckIn))),
            TeeRow("07:10", R_GolfFlight.eTimeZone.Morning, Flight(1, Player("Cid", 1, R_GolfSlot.ePlayerStatus.CheckOut), Player("Dan", 2, R_GolfSlot.ePlayerStatus.Reserve),
                                                                   Player("Eve", 3, R_GolfSlot.ePlayerStatus.Reserve), Player("Fay", 4, R_GolfSlot.ePlayerStatus.Reserve))),
            TeeRow("12:00", R_GolfFlight.eTimeZone.Afternoon, Flight(1)),
            TeeRow("18:00", R_GolfFlight.eTimeZone.Night, loBlocked)}
    End Function

    <Fact>
    Public Sub TeeSheetLoadsMenusAndMovesPlayers()
        Using loHost As New GolfHost
            loHost.Show()
            loHost.Sheet.R_AddFlights(Day())

            ' Agents first, rows with coloured tiles, course headers.
            Assert.Equal("LoadAgent", loHost.Log(0))
            Assert.Equal(4, loHost.Sheet.pnlMain.Controls.Count)
            Assert.Equal("East", loHost.Sheet.lblLeftCourse.Text)
            Dim loMorning = loHost.LeftOf("07:00")
            Assert.Equal(2, loMorning.R_SlotCount)
            Assert.Equal(loHost.Sheet.R_ColorReserve, loMorning.R_GetSlotAt(1).BackColor)
            Assert.Equal(loHost.Sheet.R_ColorCheckIn, loMorning.R_GetSlotAt(2).BackColor)
            Assert.Equal(Color.Orchid, loHost.LeftOf("18:00").BackColor)
            ' On screen, through its cover panel, a reserved tile shows its colour and the player's name.
            Dim loAnn = loMorning.R_GetSlotAt(1)
            Using loShot = ScreenOf(loAnn)
                Assert.Equal(loHost.Sheet.R_ColorReserve.ToArgb(), loShot.GetPixel(6, loShot.Height - 6).ToArgb())
                Assert.True(TextShown(loShot, loAnn, loAnn.lblReservationName))
            End Using

            ' Right-click on an empty place of the afternoon flight, pick "new half day afternoon (9)".
            Dim loAfternoon = loHost.LeftOf("12:00")
            Dim laItems = WithMenu(SheetMenu(loHost.Sheet), Sub() ClickOn(loAfternoon.PnlSlot2, MouseButtons.Right), Function(m) MenuItemOf(m, eMenuId.NewHalfDayAfternoon9))
            Assert.Contains(laItems, Function(t) t.Contains("Afternoon"))
            Assert.Equal("ReservationMenu NewHalfDayAfternoon9", loHost.Log.Last())
            Dim loCell = Assert.Single(loHost.Cells)
            Assert.Equal("12:00", loCell.TeeTime)
            Assert.Equal(1, loCell.Course)
            Assert.Equal(R_GolfSlot.eNumberOfHoles.Holes_9, loCell.NumberOfHoles)

            ' Ctrl-click Bob, drag the flight onto the empty afternoon: a move of Bob.
            Using HoldCtrl()
                ClickOn(loMorning.R_GetSlotAt(2).R_TransparentPanel1, MouseButtons.Left)
            End Using
            DropFlight(loMorning, loAfternoon)
            Assert.Equal("DragDrop", loHost.Log.Last())
            Assert.Equal("Bob", Assert.Single(loHost.DragFrom.FromSlots).ReservationName)
            Assert.Equal("07:00", loHost.DragFrom.FromFlight.TeeTime)
            Assert.Equal("12:00", loHost.DropTo.ToFlight.TeeTime)

            ' The host reloads the sheet; the afternoon now holds Bob.
            Dim laDay = Day()
            laDay(0).LeftFlight.Slot2 = Nothing
            laDay(2).LeftFlight.Slot1 = Player("Bob", 1, R_GolfSlot.ePlayerStatus.CheckIn)
            loHost.Sheet.R_AddFlights(laDay)
            Assert.Equal(1, loHost.LeftOf("07:00").R_SlotCount)
            Assert.Equal("Bob", loHost.LeftOf("12:00").R_GetSlotAt(1).R_ReservationName)
            loHost.Close()
        End Using
    End Sub

    ''' <summary>An empty day: one empty flight per time zone.</summary>
    Private Shared Function EmptyDay() As List(Of R_GolfDTO2Course)
        Return New List(Of R_GolfDTO2Course) From {
            TeeRow("07:00", R_GolfFlight.eTimeZone.Morning, Flight(1)),
            TeeRow("12:00", R_GolfFlight.eTimeZone.Afternoon, Flight(1)),
            TeeRow("18:00", R_GolfFlight.eTimeZone.Night, Flight(1))}
    End Function

    Private Shared Function CellMenu(poHost As GolfHost, pcTeeTime As String, Optional peChoose As eMenuId? = Nothing) As List(Of String)
        Return WithMenu(SheetMenu(poHost.Sheet), Sub() ClickOn(poHost.LeftOf(pcTeeTime).PnlSlot4, MouseButtons.Right),
                        Function(m) If(peChoose.HasValue, MenuItemOf(m, peChoose.Value), Nothing))
    End Function

    <Fact>
    Public Sub CellMenuFollowsTimeZoneAndDayAndSendsTheHolesOfEachItem()
        Using loHost As New GolfHost
            loHost.Show()
            ' The west course is under maintenance all day: its header says so, its flights stay out.
            Dim laDay = EmptyDay()
            laDay(0).RightFlight.IsMaintenance = True
            loHost.Sheet.R_AddFlights(laDay)
            Assert.Equal("West (Maintenance)", loHost.Sheet.lblRightCourse.Text)
            Assert.All(loHost.Sheet.pnlMain.Controls.Cast(Of R_Golf2Course)(), Sub(r) Assert.Empty(r.pnlRightFlight.Controls))

            ' An empty morning flight on an empty day: morning half days and the full day.
            Assert.Equal({"New Regular Reservation", "New Half Day Morning", "New Full Day", "New Regular Reservation (9 Holes)", "New Half Day Morning (9 Holes)", "Refresh"},
                         CellMenu(loHost, "07:00"))
            Assert.Contains("New Half Day Night (9 Holes)", CellMenu(loHost, "18:00"))

            ' Every item sends its own number of holes for the cell.
            For Each loCase In {Tuple.Create(eMenuId.NewRegularReservation, "07:00", 18), Tuple.Create(eMenuId.NewRegularReservation9, "07:00", 9),
                                Tuple.Create(eMenuId.NewHalfDayMorning, "07:00", 18), Tuple.Create(eMenuId.NewHalfDayMorning9, "07:00", 9),
                                Tuple.Create(eMenuId.NewHalfDayAfternoon, "12:00", 18), Tuple.Create(eMenuId.NewHalfDayAfternoon9, "12:00", 9),
                                Tuple.Create(eMenuId.NewHalfDayNight, "18:00", 18), Tuple.Create(eMenuId.NewHalfDayNight9, "18:00", 9),
                                Tuple.Create(eMenuId.NewFullDay, "12:00", 18)}
                loHost.Cells = Nothing
                CellMenu(loHost, loCase.Item2, loCase.Item1)
                Assert.Equal("ReservationMenu " & loCase.Item1.ToString(), loHost.Log.Last())
                Dim loCell = Assert.Single(loHost.Cells)
                Assert.Equal(loCase.Item2, loCell.TeeTime)
                Assert.Equal(loCase.Item3, CInt(loCell.NumberOfHoles))
            Next

            ' A player booked through R_Update2Course: no half day on that flight, no full day on
            ' the day; the player gone again: the full day comes back.
            Dim loBooked = TeeRow("07:00", R_GolfFlight.eTimeZone.Morning, Flight(1, Player("Ann", 1, R_GolfSlot.ePlayerStatus.Reserve)))
            loHost.Sheet.R_Update2Course(loBooked)
            Assert.Equal(1, loHost.Row("07:00").R_GetSlotCount(R_Golf2Course.eWhichFlight.AllFlight))
            Assert.Equal({"New Regular Reservation", "New Regular Reservation (9 Holes)", "Refresh"}, CellMenu(loHost, "07:00"))
            Assert.DoesNotContain("New Full Day", CellMenu(loHost, "12:00"))
            loHost.Sheet.R_Update2Course(TeeRow("07:00", R_GolfFlight.eTimeZone.Morning, Flight(1)))
            Assert.Contains("New Full Day", CellMenu(loHost, "12:00"))

            ' The flight button asks for a reservation of 18 holes on that flight.
            loHost.LeftOf("12:00").btnAction.PerformClick()
            Assert.Equal("ReservationButton", loHost.Log.Last())
            Assert.Equal("12:00", loHost.Cell.TeeTime)
            Assert.Equal(R_GolfSlot.eNumberOfHoles.Holes_18, loHost.Cell.NumberOfHoles)
            Assert.Equal(R_GolfFlight.eTimeZone.Afternoon, loHost.Cell.TimeZone)

            ' Ctrl-clicked empty places on two flights are booked together.
            Using HoldCtrl()
                ClickOn(loHost.LeftOf("12:00").PnlSlot3, MouseButtons.Left)
                ClickOn(loHost.LeftOf("12:00").PnlSlot4, MouseButtons.Left)
                ClickOn(loHost.LeftOf("18:00").PnlSlot1, MouseButtons.Left)
            End Using
            Dim laItems = WithMenu(SheetMenu(loHost.Sheet), Sub() ClickOn(loHost.LeftOf("12:00").PnlSlot4, MouseButtons.Right), Function(m) MenuItemOf(m, eMenuId.NewRegularReservation9))
            Assert.Equal({"New Regular Reservation", "New Regular Reservation (9 Holes)", "Refresh"}, laItems)
            Assert.Equal({"12:00 2 9", "18:00 1 9"}, loHost.Cells.Select(Function(c) c.TeeTime & " " & c.SelectedEmptyCellCount & " " & CInt(c.NumberOfHoles)))
            Assert.Empty(loHost.Sheet._GlobalGolfVariable.R_SelectedCellFlights)
            Assert.False(loHost.LeftOf("12:00").PnlSlot3.R_IsSelected)
            loHost.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SlotMenusFollowOverwriteAndCaddyMode()
        Using loHost As New GolfHost
            loHost.Show()
            loHost.Sheet.R_AddFlights(Day())
            Dim loAnn As Func(Of R_GolfSlot) = Function() loHost.LeftOf("07:00").R_GetSlotAt(1)

            ' Normal mode: the slot menu; players of two reservations can't move as one flight.
            Dim laItems = WithMenu(SheetMenu(loHost.Sheet), Sub() ClickOn(loAnn().R_TransparentPanel1, MouseButtons.Right), Function(m) MenuItemOf(m, eMenuId.ShowPlayer))
            Assert.Equal({"Show Reservation", "Show Player", "Move Player", "Refresh"}, laItems)
            Assert.Equal("SlotMenu ShowPlayer", loHost.Log.Last())
            Assert.Equal("Ann", loHost.Slot.ReservationName)
            Assert.Equal("RAnn", loHost.Slot.ReservationNumber)
            Assert.Equal("07:00", loHost.Slot.TeeTime)
            Assert.Equal(1, loHost.Slot.Course)
            Assert.Equal(R_GolfSlot.ePlayerStatus.Reserve, loHost.Slot.PlayerStatus)

            ' Hovering the tile shows the player's details.
            RaiseOn(loAnn().R_TransparentPanel1, "OnMouseHover", EventArgs.Empty)
            Dim lcTip As String = CType(PrivateOf(loAnn(), "_ToolTip"), ToolTip).GetToolTip(loAnn().R_TransparentPanel1)
            Assert.Contains("P-Ann", lcTip)
            Assert.Contains("RC1-Weekday", lcTip)

            ' Overwrite: right-clicks go to the host, no menu.
            loHost.Sheet.R_IsRightClickOverwrite = True
            loHost.Sheet.R_AddFlights(Day())
            Assert.Empty(WithMenu(SheetMenu(loHost.Sheet), Sub() ClickOn(loAnn().R_TransparentPanel1, MouseButtons.Right), Function(m) Nothing))
            Assert.Equal("SlotRightClick", loHost.Log.Last())
            Assert.Equal("Ann", loHost.Slot.ReservationName)
            Assert.Empty(CellMenu(loHost, "12:00"))
            Assert.Equal("CellRightClick", loHost.Log.Last())
            Assert.Equal("12:00", Assert.Single(loHost.Cells).TeeTime)

            ' Caddy mode: show player and print only; the flight button assigns caddies.
            loHost.Sheet.R_IsRightClickOverwrite = False
            loHost.Sheet.R_IsCaddyAssignment = True
            Dim laDay = Day()
            laDay(0).LeftFlight.CaddyId = "C7"
            laDay(0).LeftFlight.CaddyName = "Caddy Seven"
            laDay(0).LeftFlight.NumberOfCaddy = 2
            loHost.Sheet.R_AddFlights(laDay)
            laItems = WithMenu(SheetMenu(loHost.Sheet), Sub() ClickOn(loAnn().R_TransparentPanel1, MouseButtons.Right), Function(m) MenuItemOf(m, eMenuId.Print))
            Assert.Equal({"Show Player", "Print"}, laItems)
            Assert.Equal("PrintMenu", loHost.Log.Last())
            Assert.Equal("07:00", loHost.Print.TeeTime)
            Assert.Equal({"Print"}, CellMenu(loHost, "12:00"))
            Assert.False(loHost.LeftOf("12:00").btnAction.Visible)
            loHost.LeftOf("07:00").btnAction.PerformClick()
            Assert.Equal("CaddyButton", loHost.Log.Last())
            Assert.Equal("C7", loHost.Caddy.CaddyId)
            Assert.Equal(2, loHost.Caddy.NumberOfCaddy)
            Assert.Equal(2, loHost.Caddy.NumberOfPlayer)
            loHost.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DropOnAFlightWithPlayersSwapsTheChosenOnes()
        Using loHost As New GolfHost
            loHost.Show()
            loHost.Sheet.R_AddFlights(Day())
            Dim loFrom = loHost.LeftOf("07:00")
            Dim loTo = loHost.LeftOf("07:10")

            ' Ann onto a full flight whose first player has checked out: at least 1 and at most 3
            ' of Dan, Eve and Fay go back; the user ticks the first box (Dan).
            Using HoldCtrl()
                ClickOn(loFrom.R_GetSlotAt(1).R_TransparentPanel1, MouseButtons.Left)
            End Using
            Dim lcCaption As String = Nothing, llOkAtStart As Boolean = True, laBoxes As String() = Nothing
            Using New Modal(Function(f)
                                Dim loChoose = TryCast(f, R_GolfChooseSlotTarget)
                                If loChoose Is Nothing Then Return False
                                lcCaption = loChoose.lblChooseCaption.Text
                                llOkAtStart = loChoose.btnOk.Enabled
                                laBoxes = {loChoose.chkBox1, loChoose.chkBox2, loChoose.chkBox3, loChoose.chkBox4}.Where(Function(c) c.Visible).Select(Function(c) c.Text).ToArray()
                                loChoose.chkBox1.Checked = True
                                loChoose.btnOk.PerformClick()
                                Return True
                            End Function)
                DropFlight(loFrom, loTo)
            End Using
            Assert.Equal("Choose 1 to 3 players to swap on course 1 at tee time 07:10.", lcCaption)
            Assert.False(llOkAtStart)
            Assert.Equal({"Dan (Player Status :Reserved, Rate Code :RC1)", "Eve (Player Status :Reserved, Rate Code :RC1)", "Fay (Player Status :Reserved, Rate Code :RC1)"}, laBoxes)
            Assert.Equal("Swap", loHost.Log.Last())
            Assert.Equal("Ann", Assert.Single(loHost.SwapFrom.FromSlots).ReservationName)
            Dim loBack = Assert.Single(loHost.SwapTo.ToSlots)
            Assert.Equal("Dan", loBack.ReservationName)
            Assert.Equal(2, loBack.PlayerSequence)
            Assert.Equal("07:10", loHost.SwapTo.ToFlight.TeeTime)
            Assert.Null(loHost.Sheet._GlobalGolfVariable.R_SelectedSlotFlight)

            ' A whole flight dropped (nothing selected) swaps with every player who can move.
            DropFlight(loFrom, loTo)
            Assert.Equal({"Ann", "Bob"}, loHost.SwapFrom.FromSlots.Select(Function(x) x.ReservationName))
            Assert.Equal({"Dan", "Eve", "Fay"}, loHost.SwapTo.ToSlots.Select(Function(x) x.ReservationName))

            ' The host cancels: the selection stays for another try.
            loHost.CancelDrop = True
            Using HoldCtrl()
                ClickOn(loFrom.R_GetSlotAt(2).R_TransparentPanel1, MouseButtons.Left)
            End Using
            DropFlight(loFrom, loHost.LeftOf("12:00"))
            Assert.Equal("DragDrop", loHost.Log.Last())
            Assert.Same(loFrom, loHost.Sheet._GlobalGolfVariable.R_SelectedSlotFlight)
            Assert.True(loFrom.R_GetSlotAt(2).R_IsSelected)

            ' Two selected players don't fit where three of four have checked out: no drop.
            Dim laDay = Day()
            laDay(2).LeftFlight = Flight(1, Player("Gus", 1, R_GolfSlot.ePlayerStatus.CheckOut), Player("Hal", 2, R_GolfSlot.ePlayerStatus.CheckOut), Player("Ivy", 3, R_GolfSlot.ePlayerStatus.CheckOut))
            loHost.Sheet.R_AddFlights(laDay)
            loFrom = loHost.LeftOf("07:00")
            Using HoldCtrl()
                ClickOn(loFrom.R_GetSlotAt(1).R_TransparentPanel1, MouseButtons.Left)
                ClickOn(loFrom.R_GetSlotAt(2).R_TransparentPanel1, MouseButtons.Left)
            End Using
            Dim lnEvents = loHost.Log.Count
            DropFlight(loFrom, loHost.LeftOf("12:00"))
            Assert.Equal(lnEvents, loHost.Log.Count)
            loHost.Close()
        End Using
    End Sub

    <Fact>
    Public Sub BlockAndUnblockByAgent()
        Using loHost As New GolfHost
            loHost.Show()
            loHost.Sheet.R_AddFlights(Day())
            Dim loFree = loHost.LeftOf("12:00")
            Dim loBlocked = loHost.LeftOf("18:00")

            ' Block the free afternoon flight for agent one.
            Using HoldCtrl()
                ClickOn(loFree.PnlFlightSelect, MouseButtons.Left)
            End Using
            Assert.True(loFree.R_IsFlightSelected)
            Dim laItems = WithMenu(SheetMenu(loHost.Sheet), Sub() ClickOn(loFree.PnlFlightSelect, MouseButtons.Right),
                                   Function(m) MenuItemOf(m, eMenuId.Blocking).MenuItems.Cast(Of MenuItem)().First(Function(a) a.Text = "Agent One"))
            Assert.Equal({"New Regular Reservation", "New Regular Reservation (9 Holes)", "Block"}, laItems)
            Dim loBlock = Assert.Single(loHost.Blocks)
            Assert.True(loBlock.IsBlockAction)
            Assert.Equal("AG1", loBlock.AgentId)
            Assert.Equal("12:00", loBlock.TeeTime)
            Assert.Equal(1, loBlock.Course)
            Assert.False(loFree.R_IsFlightSelected)
            Assert.Empty(loHost.Sheet._GlobalGolfVariable.R_BlockSelectedGolfFlights)

            ' Unblock the night flight held by agent two; picking it drops a pending block choice.
            Using HoldCtrl()
                ClickOn(loFree.PnlFlightSelect, MouseButtons.Left)
                ClickOn(loBlocked.PnlFlightSelect, MouseButtons.Left)
            End Using
            Assert.False(loFree.R_IsFlightSelected)
            laItems = WithMenu(SheetMenu(loHost.Sheet), Sub() ClickOn(loBlocked.PnlFlightSelect, MouseButtons.Right), Function(m) MenuItemOf(m, eMenuId.UnBlocking))
            Assert.Equal({"Unblock"}, laItems)
            loBlock = Assert.Single(loHost.Blocks)
            Assert.False(loBlock.IsBlockAction)
            Assert.Equal("AG2", loBlock.AgentId)
            Assert.Equal("18:00", loBlock.TeeTime)
            Assert.Empty(loHost.Sheet._GlobalGolfVariable.R_UnBlockSelectedGolfFlights)
            loHost.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ViewKeepsItsPlaceAndMarksCaddiesInNormalMode()
        Using loHost As New GolfHost
            loHost.Show()
            Dim laDay As New List(Of R_GolfDTO2Course)
            For lnI As Integer = 0 To 29
                laDay.Add(TeeRow((6 + lnI \ 6).ToString("00") & ":" & ((lnI Mod 6) * 10).ToString("00"), R_GolfFlight.eTimeZone.Morning, Flight(1)))
            Next
            laDay(0).LeftFlight.IsCadyRequest = True
            laDay(0).RightFlight.NumberOfCart = 1
            loHost.Sheet.R_AddFlights(laDay)

            ' The host reloads the sheet inside a menu event; the user stays where they were.
            loHost.OnMenu = Sub() loHost.Sheet.R_AddFlights(laDay)
            loHost.Sheet.R_ScrollPosition = 500
            Dim lnPosition = loHost.Sheet.R_ScrollPosition
            Assert.True(lnPosition > 0)
            WithMenu(SheetMenu(loHost.Sheet), Sub() ClickOn(loHost.LeftOf("08:30").PnlSlot1, MouseButtons.Right), Function(m) MenuItemOf(m, eMenuId.NewRegularReservation))
            Assert.Equal({"ReservationMenu NewRegularReservation", "LoadAgent"}, loHost.Log.Skip(loHost.Log.Count - 2))
            Assert.Equal(lnPosition, loHost.Sheet.R_ScrollPosition)

            ' Refresh is asked only when no choice is pending.
            loHost.Sheet.R_RefreshAll()
            Assert.Equal("Refresh", loHost.Log.Last())
            Using HoldCtrl()
                ClickOn(loHost.LeftOf("08:30").PnlFlightSelect, MouseButtons.Left)
            End Using
            loHost.Log.Clear()
            loHost.Sheet.R_RefreshAll()
            Assert.Empty(loHost.Log)

            ' Normal mode: a red caddy request on the left, a green cart on the right.
            Using loBitmap = PaintOf(loHost.Row("06:00").pnlTeeTime)
                Assert.Equal(Color.Red.ToArgb(), loBitmap.GetPixel(9, 39).ToArgb())
                Assert.Equal(Color.Green.ToArgb(), loBitmap.GetPixel(59, 39).ToArgb())
            End Using
            Dim lnNormalHeight = loHost.Row("06:00").Height
            loHost.Sheet.R_AddFlights(laDay, eDisplayMode.Simple)
            Assert.True(loHost.Row("06:00").Height < lnNormalHeight)
            Using loBitmap = PaintOf(loHost.Row("06:00").pnlTeeTime)
                Assert.DoesNotContain(Enumerable.Range(0, loBitmap.Width).SelectMany(Function(x) Enumerable.Range(0, loBitmap.Height).Select(Function(y) loBitmap.GetPixel(x, y).ToArgb())),
                                      Function(c) c = Color.Red.ToArgb() OrElse c = Color.Green.ToArgb())
            End Using

            loHost.Sheet.R_RemoveAllFlight()
            Assert.Equal(0, loHost.Sheet.pnlMain.Controls.Count)
            loHost.Close()
        End Using
    End Sub

End Class
