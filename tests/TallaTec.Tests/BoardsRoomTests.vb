Imports System.Drawing
Imports TallaTec
Imports TallaTec.Tests.BoardsUi

''' <summary>B3: hotel room tiles R_RoomButton laid out by R_MoveResizeRoomButton on a host form.</summary>
Public Class BoardsRoomTests

    ''' <summary>A host form with a floor panel and the room helper, recording its events.</summary>
    Private Class RoomHost
        Inherits R_FormBase

        Friend ReadOnly Floor As New Panel With {.Dock = DockStyle.Fill}
        Friend WithEvents Rooms As New R_MoveResizeRoomButton
        Friend ReadOnly Log As New List(Of String)

        Public Sub New()
            ClientSize = New Size(600, 400)
            Controls.Add(Floor)
        End Sub

        Private Sub OnRoomClick(poRoom As R_RoomButton) Handles Rooms.R_RoomButtonMouseClick
            Log.Add("Click " & poRoom.R_RoomNumber)
        End Sub

        Private Sub OnRoomMenu(poRoom As R_RoomButton) Handles Rooms.R_CustomMenu
            Log.Add("Menu " & poRoom.R_RoomNumber)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Rooms.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Sub New()
        TestSession.InitGlobals()
    End Sub

    Private Shared Function Plan(ParamArray paRooms() As String) As List(Of R_RoomButton.R_RoomProperties)
        Return paRooms.Select(Function(r) New R_RoomButton.R_RoomProperties With {.RoomNumber = r}).ToList()
    End Function

    ''' <summary>Presses the left button at pnFromX,pnFromY on the tile, moves to pnToX,pnToY and lets go.</summary>
    Private Shared Sub Drag(poRoom As R_RoomButton, pnFromX As Integer, pnFromY As Integer, pnToX As Integer, pnToY As Integer)
        Dim loSurface As Control = poRoom.R_TransparentPanel1
        RaiseOn(loSurface, "OnMouseDown", MouseArgs(MouseButtons.Left, pnFromX, pnFromY))
        ' The helper skips every second move while moving (the one its own relocation causes).
        RaiseOn(loSurface, "OnMouseMove", MouseArgs(MouseButtons.Left, pnToX, pnToY, 0))
        RaiseOn(loSurface, "OnMouseMove", MouseArgs(MouseButtons.Left, pnToX, pnToY, 0))
        RaiseOn(loSurface, "OnMouseUp", MouseArgs(MouseButtons.Left, pnToX, pnToY))
    End Sub

    <Fact>
    Public Sub FloorPlanIsLaidOutEditedSavedAndReloaded()
        Using loHost As New RoomHost
            loHost.Show()
            loHost.Rooms.R_InitRoomsState(loHost.Floor, Plan("101", "102 ", "103"))
            Assert.Equal(3, loHost.Floor.Controls.OfType(Of R_RoomButton)().Count())
            Dim lo102 = loHost.Rooms.R_GetRoomControl("102")
            Assert.Equal(New Point(10, 10), lo102.Location)
            Assert.Equal(3, loHost.Rooms.R_GetRoomControls().Count)

            ' The user moves 102 by (20, 10), then stretches it from its lower right corner.
            loHost.Rooms.R_EditType = R_MoveResizeRoomButton.MoveOrResize.MoveAndResize
            Drag(lo102, 30, 20, 50, 30)
            Assert.Equal(New Point(30, 20), lo102.Location)
            Dim loSize = lo102.Size
            Drag(lo102, loSize.Width - 1, loSize.Height - 1, loSize.Width + 29, loSize.Height + 19)
            Assert.Equal(New Size(loSize.Width + 30, loSize.Height + 20), lo102.Size)
            Assert.Equal(New Point(30, 20), lo102.Location)

            ' Saved and loaded again: 102 comes back where the user left it.
            Dim laSaved = loHost.Rooms.R_SaveRoomState()
            Dim loSaved = laSaved.Single(Function(p) p.RoomNumber = "102")
            Assert.Equal({"30", "20", (loSize.Width + 30).ToString(), (loSize.Height + 20).ToString(), "0"}, {loSaved.Left, loSaved.Top, loSaved.Width, loSaved.Height, loSaved.RoomDirection})
            loHost.Rooms.R_EditType = R_MoveResizeRoomButton.MoveOrResize.None
            loHost.Rooms.R_LoadRoomsState(loHost.Floor, laSaved)
            Assert.Equal(3, loHost.Floor.Controls.OfType(Of R_RoomButton)().Count())
            lo102 = loHost.Rooms.R_GetRoomControl("102")
            Assert.Equal(New Rectangle(30, 20, loSize.Width + 30, loSize.Height + 20), lo102.Bounds)

            ' Out of edit mode a click and a right-click go to the host, once each.
            ClickOn(lo102.R_TransparentPanel1, MouseButtons.Left)
            ClickOn(lo102.R_TransparentPanel1, MouseButtons.Right)
            Assert.Equal({"Click 102", "Menu 102"}, loHost.Log)
            Assert.True(loHost.Rooms.R_ShowingCustomMenu)
            loHost.Close()
        End Using
    End Sub

    <Fact>
    Public Sub TileShowsItsStatusIconsAndTooltip()
        Using loHost As New RoomHost
            ' A status set before the floor is shown is shown in full with it.
            loHost.Rooms.R_InitRoomsState(loHost.Floor, Plan("200"))
            Dim lo200 = loHost.Rooms.R_GetRoomControl("200")
            lo200.R_RoomStatus = R_RoomButton.eRoomStatus.Vacant
            loHost.Show()
            Assert.True(lo200.pnlInspected.Visible)
            Assert.Equal(String.Join(vbCrLf, {"* Room Status : Vacant", "* Clean", "* Not_Inspected", "* Expected Arrival", "* Discrepancy", "* Smoking", "* Connecting Room", "* Disability Room"}), lo200.R_ToolTip)

            loHost.Rooms.R_InitRoomsState(loHost.Floor, Plan("201"))
            Dim loRoom = loHost.Rooms.R_GetRoomControl("201")
            loRoom.R_DirtyStatus = R_RoomButton.eDirtyStatus.Dirty
            loRoom.R_SmokingStatus = R_RoomButton.eSmokingStatus.Non_Smoking
            loRoom.R_IsDueOut = False
            loRoom.R_RoomStatus = R_RoomButton.eRoomStatus.Vacant
            Assert.Equal(Color.Green, loRoom.BackColor)
            Assert.Equal(Color.White, loRoom.lblRoomNo.ForeColor)
            ' On screen, through its cover panel, the tile shows its colour and number.
            Using loShot = ScreenOf(loRoom)
                Assert.Equal(Color.Green.ToArgb(), loShot.GetPixel(loShot.Width - 6, loShot.Height - 6).ToArgb())
                Assert.True(TextShown(loShot, loRoom, loRoom.lblRoomNo))
            End Using
            Assert.NotNull(loRoom.pnlDirty.BackgroundImage)
            Assert.NotNull(loRoom.pnlSmoking.BackgroundImage)
            ' A dirty room shows no inspection; a vacant room no luggage warning or extra bed.
            Assert.Equal({True, False, False, False}, {loRoom.pnlDirty.Visible, loRoom.pnlInspected.Visible, loRoom.pnlNoLuggageOrOut.Visible, loRoom.pnlExtraBed.Visible})
            Assert.Equal(String.Join(vbCrLf, {"* Room Status : Vacant", "* Dirty", "* Expected Arrival", "* Discrepancy", "* Non_Smoking", "* Connecting Room", "* Disability Room"}), loRoom.R_ToolTip)

            ' Maintenance hides the housekeeping icons; the rooming list icons stay.
            loRoom.R_RoomStatus = R_RoomButton.eRoomStatus.Maintenance
            Assert.Equal(Color.DarkOrange, loRoom.BackColor)
            Using loShot = ScreenOf(loRoom)
                Assert.Equal(Color.DarkOrange.ToArgb(), loShot.GetPixel(loShot.Width - 6, loShot.Height - 6).ToArgb())
            End Using
            Assert.False(loRoom.pnlDirty.Visible OrElse loRoom.pnlExpectedArrival.Visible OrElse loRoom.pnlDiscrepancy.Visible)
            Assert.True(loRoom.pnlConnecting.Visible AndAlso loRoom.pnlDisability.Visible)
            Assert.Equal(String.Join(vbCrLf, {"* Room Status : Maintenance", "* Non_Smoking", "* Connecting Room", "* Disability Room"}), loRoom.R_ToolTip)

            ' Hovering shows the tile's tooltip out of edit mode, not during a drag setup.
            RaiseOn(loRoom.R_TransparentPanel1, "OnMouseHover", EventArgs.Empty)
            Assert.Same(loRoom, PrivateOf(loHost.Rooms, "_CurrentButton"))
            RaiseOn(loRoom.R_TransparentPanel1, "OnMouseLeave", EventArgs.Empty)
            Assert.Null(PrivateOf(loHost.Rooms, "_CurrentButton"))
            loHost.Rooms.R_EditType = R_MoveResizeRoomButton.MoveOrResize.Move
            RaiseOn(loRoom.R_TransparentPanel1, "OnMouseHover", EventArgs.Empty)
            Assert.Null(PrivateOf(loHost.Rooms, "_CurrentButton"))

            ' Top-to-down tiles are tall and narrow; size and place round-trip as text.
            loRoom.R_RoomStatusDirection = R_RoomButton.eRoomStatusDirection.TopToDown
            Assert.Equal(New Size(60, 110), loRoom.MinimumSize)
            loRoom.Bounds = New Rectangle(40, 50, 70, 120)
            Dim loProps = loRoom.GetSizeAndLocation()
            Assert.Equal({"201", "1", "40", "50", "70", "120"}, {loProps.RoomNumber, loProps.RoomDirection, loProps.Left, loProps.Top, loProps.Width, loProps.Height})
            Using loOther As New R_RoomButton
                loOther.SetSizeAndLocation(loProps)
                Assert.Equal(New Rectangle(40, 50, 70, 120), loOther.Bounds)
                Assert.Equal("201", loOther.R_RoomNumber)
                Assert.Equal(R_RoomButton.eRoomStatusDirection.TopToDown, loOther.R_RoomStatusDirection)
                ' A leading zero and an empty number come back unchanged.
                loProps.RoomNumber = "0101"
                loOther.SetSizeAndLocation(loProps)
                Assert.Equal("0101", loOther.R_RoomNumber)
                loProps.RoomNumber = ""
                loOther.SetSizeAndLocation(loProps)
                Assert.Equal("", loOther.R_RoomNumber)
            End Using
            loHost.Close()
        End Using
    End Sub

    <Fact>
    Public Sub EditTypeDecidesWhatTheMouseDoes()
        Using loHost As New RoomHost
            loHost.Show()
            loHost.Rooms.R_InitRoomsState(loHost.Floor, Plan("301"))
            Dim loRoom = loHost.Rooms.R_GetRoomControl("301")
            loRoom.Bounds = New Rectangle(100, 100, 120, 70)

            ' None: the mouse changes nothing.
            Drag(loRoom, 60, 30, 80, 40)
            Drag(loRoom, 119, 35, 149, 35)
            Assert.Equal(New Rectangle(100, 100, 120, 70), loRoom.Bounds)

            ' Move: an edge press moves too.
            loHost.Rooms.R_EditType = R_MoveResizeRoomButton.MoveOrResize.Move
            Drag(loRoom, 119, 35, 129, 45)
            Assert.Equal(New Rectangle(110, 110, 120, 70), loRoom.Bounds)

            ' Resize: a press inside does nothing, the left edge keeps the right edge in place.
            loHost.Rooms.R_EditType = R_MoveResizeRoomButton.MoveOrResize.Resize
            Drag(loRoom, 60, 30, 80, 40)
            Assert.Equal(New Rectangle(110, 110, 120, 70), loRoom.Bounds)
            RaiseOn(loRoom.R_TransparentPanel1, "OnMouseDown", MouseArgs(MouseButtons.Left, 1, 35))
            RaiseOn(loRoom.R_TransparentPanel1, "OnMouseMove", MouseArgs(MouseButtons.Left, -9, 35, 0))
            RaiseOn(loRoom.R_TransparentPanel1, "OnMouseUp", MouseArgs(MouseButtons.Left, -9, 35))
            Assert.Equal(New Rectangle(100, 110, 130, 70), loRoom.Bounds)

            ' Cleared: the tiles leave the floor and the helper forgets them.
            loHost.Rooms.R_ClearAll(loHost.Floor)
            Assert.Empty(loHost.Floor.Controls.OfType(Of R_RoomButton)())
            Assert.Null(loHost.Rooms.R_GetRoomControl("301"))
            ClickOn(loRoom.R_TransparentPanel1, MouseButtons.Left)
            Assert.Empty(loHost.Log)

            ' The same tile bound again answers once per click and per move.
            loHost.Rooms.R_BindingControl(loHost.Floor, loRoom)
            ClickOn(loRoom.R_TransparentPanel1, MouseButtons.Left)
            Assert.Equal({"Click 301"}, loHost.Log)
            loHost.Rooms.R_EditType = R_MoveResizeRoomButton.MoveOrResize.Move
            Drag(loRoom, 60, 30, 70, 40)
            Assert.Equal(New Point(110, 120), loRoom.Location)
            loHost.Close()
        End Using
    End Sub

End Class
