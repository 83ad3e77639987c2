' Keeps a set of room buttons in a container, keyed by a normalized room number, and lets the user
' drag or edge-resize them according to R_EditType. R_BindingControl registers each button and
' hooks one shared set of mouse handlers, which tell buttons apart by their sender. A gesture
' follows a fixed order: MouseDown picks resize or move and captures the mouse, MouseMove applies
' pointer offsets, and MouseUp ends it, all through shared gesture fields. In None mode, left and
' right clicks raise events and hovering shows a shared tooltip. Layouts round-trip through
' R_RoomProperties lists, and a context menu edits the style and number of _oActiveRoomButton.
Partial Public Class R_MoveResizeRoomButton
	Implements IDisposable
    ''' <summary>
    ''' None turns off dragging, edge detection and cursor changes; Move skips edge detection so a
    ''' press moves; Resize only resizes from edges, and a press elsewhere just captures the mouse;
    ''' MoveAndResize allows both.
    ''' </summary>
    Enum MoveOrResize
        None
        Move
        Resize
        MoveAndResize
    End Enum
    Event R_CustomMenu(poRoomObject As R_RoomButton)
    Event R_RoomButtonMouseClick(poRoomObject As R_RoomButton)

	''' <summary>
	''' While True, hovering shows no tooltip; a right click sets it and leaving a button in None
	''' mode clears it.
	''' </summary>
	Public Property R_ShowingCustomMenu As Boolean
	Public Property R_EditType As MoveOrResize
	''' <summary>
	''' The setter also enables or disables the room-number text box once the context menu has built
	''' it; MnuBtnOk_Click reads the backing field to decide whether to rename.
	''' </summary>
	Public Property R_CanChangeRoomNumber As Boolean
		Get
			Return _CanChangeRoomNumber
		End Get
		Set(value As Boolean)
			_CanChangeRoomNumber = value
			If _MnuTxtRoomNo IsNot Nothing Then _MnuTxtRoomNo.Enabled = _CanChangeRoomNumber
		End Set
	End Property

	''' <summary>
	''' Clears the container and rebuilds it, ignoring any saved geometry: each room gets a trimmed
	''' number and is cascaded 5 pixels down-right of the previous one, so the third room lands at
	''' (15,15). Two numbers with the same key, such as "101 a" and "101_A", make R_BindingControl
	''' throw on the second.
	''' </summary>
	Public Sub R_InitRoomsState(poContainer As Control, poRoomProperties As List(Of R_RoomButton.R_RoomProperties))
		SetToolTipBehavior()
		R_ClearAll(poContainer)
		Dim lnCounter As Integer = 1
		For Each loProp As R_RoomButton.R_RoomProperties In poRoomProperties
			Dim loRoomButton As R_RoomButton = New R_RoomButton
			With loRoomButton
				.R_RoomNumber = loProp.RoomNumber.Trim()
				.Left = lnCounter * 5
				.Top = lnCounter * 5
			End With
			R_BindingControl(poContainer, loRoomButton)
			loRoomButton.BringToFront()
			lnCounter += 1
		Next
	End Sub

	''' <summary>
	''' Rebuilds like R_InitRoomsState but restores saved layout. Rooms whose Left is null or empty
	''' are cascaded, and only those advance the counter, so saved rooms leave no gaps in the
	''' cascade. Numbers are uppercased, not trimmed.
	''' </summary>
	Public Sub R_LoadRoomsState(poContainer As Control, poRoomProperties As List(Of R_RoomButton.R_RoomProperties))
		SetToolTipBehavior()
		R_ClearAll(poContainer)
		Dim lnCounter As Integer = 1
		For Each loProp As R_RoomButton.R_RoomProperties In poRoomProperties
			Dim loRoomButton As R_RoomButton = New R_RoomButton
			With loRoomButton
				.R_RoomNumber = loProp.RoomNumber.ToUpper()
				If String.IsNullOrEmpty(loProp.Left) Then
					.BringToFront()
					.Left = lnCounter * 5
					.Top = lnCounter * 5
					lnCounter += 1
				Else
					' Integer.Parse throws on empty or non-numeric text, so once Left is set,
					' RoomDirection, Top, Width and Height must hold integers; the direction
					' integer is cast to the enum without a range check.
					.R_RoomStatusDirection = CType(Integer.Parse(loProp.RoomDirection), R_RoomButton.eRoomStatusDirection)
					.Left = Integer.Parse(loProp.Left)
					.Top = Integer.Parse(loProp.Top)
					.Width = Integer.Parse(loProp.Width)
					.Height = Integer.Parse(loProp.Height)
				End If
			End With
			R_BindingControl(poContainer, loRoomButton)
			loRoomButton.BringToFront()
		Next
	End Sub

	''' <summary>
	''' Returns one entry per tracked button, in dictionary order, each taken from
	''' GetSizeAndLocation; this is the list R_LoadRoomsState reads back.
	''' </summary>
	Public Function R_SaveRoomState() As List(Of R_RoomButton.R_RoomProperties)
		Dim loRoomsProperties As List(Of R_RoomButton.R_RoomProperties) = New List(Of R_RoomButton.R_RoomProperties)
		For Each loRoom As R_RoomButton In _oRoomButtonsCollection.Values
			loRoomsProperties.Add(loRoom.GetSizeAndLocation)
		Next
		Return loRoomsProperties
	End Function

	''' <summary>
	''' poContainer must be a non-Nothing Control, since CleanContainer reads its Controls
	''' collection directly; afterwards no button is tracked or hooked.
	''' </summary>
	Public Sub R_ClearAll(poContainer As Object)
		CleanContainer(poContainer)
		CleanControlCollection()
	End Sub

	''' <summary>
	''' Resets the gesture fields so a new button does not inherit a half-finished drag, then hooks
	''' the shared handlers. Dictionary.Add throws on an existing key, and by then the handlers are
	''' hooked and the button is in the container.
	''' </summary>
	Public Sub R_BindingControl(poContainer As Control, poControl As R_RoomButton)
		_IsMoving = False
		_IsResizing = False
		_IsMoveIsInternal = False
		_oCursorStartPoint = Point.Empty
		_IsMouseIsInLeftEdge = False
		_IsMouseIsInLeftEdge = False
		_IsMouseIsInRightEdge = False
		_IsMouseIsInTopEdge = False
		_IsMouseIsInBottomEdge = False


		AddHandler poControl.MouseClick, AddressOf RoomButtonMouseClick
		AddHandler poControl.MouseDown, AddressOf StartMovingOrResizing
		AddHandler poControl.MouseUp, AddressOf StopDragOrResizing
		AddHandler poControl.MouseMove, AddressOf MoveControl
		AddHandler poControl.MouseHover, AddressOf RoomButtonMouseHover
		AddHandler poControl.MouseLeave, AddressOf RoomButtonMouseLeave
		' With a Nothing container, the button is tracked and hooked but not shown.
		If poContainer IsNot Nothing Then poContainer.Controls.Add(poControl)
		_oRoomButtonsCollection.Add(_StringToKey(poControl.R_RoomNumber), poControl)
	End Sub

	''' <summary>
	''' Looks up by the normalized key, so "101 a" finds the button registered as "101_A"; returns
	''' Nothing when no button matches.
	''' </summary>
	Public Function R_GetRoomControl(pcRoomNo As String) As R_RoomButton
		Dim loRoomButton As R_RoomButton = Nothing
		If _oRoomButtonsCollection.ContainsKey(_StringToKey(pcRoomNo)) = True Then
			loRoomButton = _oRoomButtonsCollection(_StringToKey(pcRoomNo))
		End If
		Return loRoomButton
	End Function

	''' <summary>
	''' Returns a snapshot; adding to or removing from the list does not touch the tracked set.
	''' </summary>
	Public Function R_GetRoomControls() As List(Of R_RoomButton)
		Return _oRoomButtonsCollection.Values.ToList()
	End Function

	''' <summary>
	''' A left click raises R_RoomButtonMouseClick and a right click raises R_CustomMenu; other
	''' buttons are ignored. The tooltip is hidden both before and after R_CustomMenu, so it is
	''' closed even if shown while the handlers ran.
	''' </summary>
	Private Sub RoomButtonMouseClick(loControl As Object, e As MouseEventArgs)
		Select Case e.Button
			Case MouseButtons.Left
				RaiseEvent R_RoomButtonMouseClick(CType(loControl, R_RoomButton))
			Case MouseButtons.Right
				R_ShowingCustomMenu = True
				_ToolTip.Hide()
				RaiseEvent R_CustomMenu(CType(loControl, R_RoomButton))
				_ToolTip.Hide()
		End Select
	End Sub

	''' <summary>
	''' Only in None mode with no custom menu showing. Hovering the button already in _CurrentButton
	''' (number compared case-insensitively) does not show the tooltip again; otherwise that button
	''' becomes current and its R_ToolTip is shown.
	''' </summary>
	Private Sub RoomButtonMouseHover(loControl As Control, e As EventArgs)
		If Not (R_EditType = MoveOrResize.None AndAlso R_ShowingCustomMenu = False) Then Return
		If _CurrentButton IsNot Nothing Then
			If _CurrentButton.R_RoomNumber.Equals(CType(loControl, R_RoomButton).R_RoomNumber, StringComparison.InvariantCultureIgnoreCase) Then
				Return
			End If
		End If
		If R_ShowingCustomMenu = True Then Return
		_CurrentButton = CType(loControl, R_RoomButton)
		_ToolTip.Show(_CurrentButton.R_ToolTip)
	End Sub

	''' <summary>
	''' In edit modes leaving does nothing; in None mode it resets the hover state so the next hover
	''' can show a tooltip.
	''' </summary>
	Private Sub RoomButtonMouseLeave(loControl As Control, e As EventArgs)
		If R_EditType <> MoveOrResize.None Then Return
		_CurrentButton = Nothing
		_ToolTip.Hide()
		R_ShowingCustomMenu = False
	End Sub

	''' <summary>
	''' With no gesture running, this only tracks which edges are under the pointer and sets the
	''' cursor. Coordinates are relative to the control, and capture keeps events coming when the
	''' pointer leaves it.
	''' </summary>
	Private Sub MoveControl(loControl As Object, e As MouseEventArgs)
		If R_EditType = MoveOrResize.None Then Return
		If _IsResizing = False AndAlso _IsMoving = False Then
			UpdateMouseEdgeProperties(loControl, New Point(e.X, e.Y))
			UpdateMouseCursor(loControl)
		End If
		If _IsResizing = True Then
			' Left and top edges move the control with the pointer, so each event adds the new
			' offset to Left/Top and subtracts it from Width/Height. Pressing at X=1 and moving to
			' X=-9 widens by 10 and shifts Left by -10, which puts the pointer back at X=1.
			If _IsMouseIsInLeftEdge = True Then
				If _IsMouseIsInTopEdge = True Then
					loControl.Width -= e.X - _oCursorStartPoint.X
					loControl.Left += e.X - _oCursorStartPoint.X
					loControl.Height -= e.Y - _oCursorStartPoint.Y
					loControl.Top += e.Y - _oCursorStartPoint.Y

				ElseIf _IsMouseIsInBottomEdge = True Then
					loControl.Width -= e.X - _oCursorStartPoint.X
					loControl.Left += e.X - _oCursorStartPoint.X
					loControl.Height = e.Y - _oCursorStartPoint.Y + _oCurrentControlStartSize.Height
				Else
					loControl.Width -= e.X - _oCursorStartPoint.X
					loControl.Left += e.X - _oCursorStartPoint.X
				End If
			ElseIf _IsMouseIsInRightEdge = True Then
				If _IsMouseIsInTopEdge = True Then
					loControl.Width = e.X - _oCursorStartPoint.X + _oCurrentControlStartSize.Width
					loControl.Height -= e.Y - _oCursorStartPoint.Y
					loControl.Top += e.Y - _oCursorStartPoint.Y
				ElseIf _IsMouseIsInBottomEdge = True Then
					loControl.Width = e.X - _oCursorStartPoint.X + _oCurrentControlStartSize.Width
					loControl.Height = e.Y - _oCursorStartPoint.Y + _oCurrentControlStartSize.Height
				Else
					loControl.Width = e.X - _oCursorStartPoint.X + _oCurrentControlStartSize.Width
				End If
			ElseIf _IsMouseIsInTopEdge = True Then
				loControl.Height -= e.Y - _oCursorStartPoint.Y
				loControl.Top += e.Y - _oCursorStartPoint.Y
			ElseIf _IsMouseIsInBottomEdge = True Then
				loControl.Height = e.Y - _oCursorStartPoint.Y + _oCurrentControlStartSize.Height
			Else
				StopDragOrResizing(loControl, e)
			End If
		ElseIf _IsMoving = True Then
			_IsMoveIsInternal = Not _IsMoveIsInternal
			If _IsMoveIsInternal = False Then
				Dim lnLeft As Integer = e.X - _oCursorStartPoint.X + loControl.Left
				Dim lnTop As Integer = e.Y - _oCursorStartPoint.Y + loControl.Top
				loControl.Location = New Point(lnLeft, lnTop)
			End If
		End If
	End Sub

	''' <summary>
	''' A left press in an edit mode starts a resize when it is on an edge (not in Move mode),
	''' otherwise a move (not in Resize mode). The mouse is captured until StopDragOrResizing.
	''' </summary>
	Private Sub StartMovingOrResizing(loControl As Object, e As MouseEventArgs)
		If R_EditType = MoveOrResize.None OrElse e.Button <> MouseButtons.Left Then Return
		' Edges are measured again at the press, so where the press lands, not the last hover,
		' decides between resize and move.
		UpdateMouseEdgeProperties(loControl, New Point(e.X, e.Y))
		_oCursorStartPoint = New Point(e.X, e.Y)
		_oCurrentControlStartSize = loControl.Size
		_IsResizing = _IsMouseIsInLeftEdge OrElse _IsMouseIsInRightEdge OrElse _IsMouseIsInTopEdge OrElse _IsMouseIsInBottomEdge
		_IsMoving = Not _IsResizing AndAlso R_EditType <> MoveOrResize.Resize
		loControl.Capture = True
	End Sub

	''' <summary>
	''' Ends the gesture on MouseUp or when MoveControl calls it, releases capture, and sets the
	''' cursor from the current edge flags; does nothing in None mode.
	''' </summary>
	Private Sub StopDragOrResizing(poControl As Object, e As MouseEventArgs)
		If R_EditType = MoveOrResize.None Then Return
		_IsResizing = False
		_IsMoving = False
		poControl.Capture = False
		UpdateMouseCursor(poControl)
	End Sub

	''' <summary>
	''' Marks that a style was picked, so OK applies it; if the combo was not touched, OK leaves the
	''' direction alone.
	''' </summary>
	Private Sub MnuCboStatusStyle_SelectedIndexChanged(sender As Object, e As EventArgs)
		_MnuIsChangePosition = True
	End Sub

	''' <summary>
	''' Requires _oActiveRoomButton to be set. Index 0 sets LeftToRight and index 1 sets TopToDown;
	''' any other index changes nothing. The menu closes through the Cancel button's click.
	''' </summary>
	Private Sub MnuBtnOk_Click(sender As Object, e As EventArgs)
		If _MnuIsChangePosition = True Then
			Select Case _MnuCboStatusStyle.ComboBoxElement.SelectedIndex
				Case 0
					_oActiveRoomButton.R_RoomStatusDirection = R_RoomButton.eRoomStatusDirection.LeftToRight
				Case 1
					_oActiveRoomButton.R_RoomStatusDirection = R_RoomButton.eRoomStatusDirection.TopToDown
			End Select
		End If
		If _CanChangeRoomNumber = True Then
			' The key comes from the room number, so the old key must be removed before renaming.
			' The indexer store then replaces any button already under the new key instead of
			' throwing.
			_oRoomButtonsCollection.Remove(_StringToKey(_oActiveRoomButton.R_RoomNumber))
			_oActiveRoomButton.R_RoomNumber = _MnuTxtRoomNo.Text
			_oRoomButtonsCollection(_StringToKey(_oActiveRoomButton.R_RoomNumber)) = _oActiveRoomButton
		End If
		_MnuBtnCancel.PerformClick()
	End Sub

	Private Sub MnuBtnCancel_Click(sender As Object, e As EventArgs)
		' Closes the context menu's popup with a Mouse close reason.
		_MnuCtxMenuRoom.DropDown.ClosePopup(New Telerik.WinControls.UI.PopupCloseInfo(Telerik.WinControls.UI.RadPopupCloseReason.Mouse, Nothing))
	End Sub

	''' <summary>
	''' Sets up a balloon tooltip with an info icon that fades and pops down after 1000 ms; run at
	''' the start of each init or load.
	''' </summary>
	Private Sub SetToolTipBehavior()
		With _ToolTip
			.ToolTipIcon = ToolTipIcon.Info
			.AutoPopDelay = 1000
			.UseFading = True
			.IsBalloon = True
		End With
	End Sub

	''' <summary>
	''' Walks backwards so RemoveAt does not shift the indexes still to be visited; children that
	''' are not room buttons stay in place.
	''' </summary>
	Private Sub CleanContainer(poContainer As Control)
		For lnI As Integer = poContainer.Controls.Count - 1 To 0 Step -1
			If TypeOf poContainer.Controls(lnI) Is R_RoomButton Then
				poContainer.Controls.RemoveAt(lnI)
			End If
		Next
	End Sub

	''' <summary>
	''' Resets the gesture state and unhooks, from each tracked button, the same handler methods
	''' R_BindingControl added, then empties the dictionary.
	''' </summary>
	Private Sub CleanControlCollection()
		_IsMoving = False
		_IsResizing = False
		_IsMoveIsInternal = False
		_oCursorStartPoint = Point.Empty
		_IsMouseIsInLeftEdge = False
		_IsMouseIsInLeftEdge = False
		_IsMouseIsInRightEdge = False
		_IsMouseIsInTopEdge = False
		_IsMouseIsInBottomEdge = False
		For Each loControl As R_RoomButton In _oRoomButtonsCollection.Values
			RemoveHandler loControl.MouseClick, AddressOf RoomButtonMouseClick
			RemoveHandler loControl.MouseDown, AddressOf StartMovingOrResizing
			RemoveHandler loControl.MouseUp, AddressOf StopDragOrResizing
			RemoveHandler loControl.MouseMove, AddressOf MoveControl
			RemoveHandler loControl.MouseHover, AddressOf RoomButtonMouseHover
			RemoveHandler loControl.MouseLeave, AddressOf RoomButtonMouseLeave
			loControl = Nothing
		Next
		_oRoomButtonsCollection.Clear()
	End Sub

	''' <summary>
	''' Spaces become underscores before Trim, so outer spaces survive as underscores: " 101 a"
	''' becomes "_101_A". A Nothing number throws.
	''' </summary>
	Private Function _StringToKey(pcRoomNo As String) As String
		Return pcRoomNo.Replace(" ", "_").Trim().ToUpper
	End Function

	''' <summary>
	''' An edge band is within 2 pixels of a side: for width 100, X from -2 to 2 counts as left and
	''' X from 98 to 102 as right. A control 4 pixels wide or less can be on both sides, and the
	''' left edge wins. Move mode leaves the flags as they were.
	''' </summary>
	Private Sub UpdateMouseEdgeProperties(poControl As Control, poMouseLocationInControl As Point)
		If R_EditType = MoveOrResize.Move Then Return
		_IsMouseIsInLeftEdge = Math.Abs(poMouseLocationInControl.X) <= 2
		_IsMouseIsInRightEdge = Math.Abs(poMouseLocationInControl.X - poControl.Width) <= 2
		_IsMouseIsInTopEdge = Math.Abs(poMouseLocationInControl.Y) <= 2
		_IsMouseIsInBottomEdge = Math.Abs(poMouseLocationInControl.Y - poControl.Height) <= 2
	End Sub

	''' <summary>
	''' Corners get diagonal cursors, sides get SizeWE or SizeNS, and anywhere else gets Default;
	''' Move mode leaves the cursor unchanged.
	''' </summary>
	Private Sub UpdateMouseCursor(poControl As Control)
		If R_EditType = MoveOrResize.Move Then Return
		If _IsMouseIsInLeftEdge = True Then
			If _IsMouseIsInTopEdge = True Then
				poControl.Cursor = Cursors.SizeNWSE
			ElseIf _IsMouseIsInBottomEdge = True Then
				poControl.Cursor = Cursors.SizeNESW
			Else
				poControl.Cursor = Cursors.SizeWE
			End If
		ElseIf _IsMouseIsInRightEdge = True Then
			If _IsMouseIsInTopEdge = True Then
				poControl.Cursor = Cursors.SizeNESW
			ElseIf _IsMouseIsInBottomEdge = True Then
				poControl.Cursor = Cursors.SizeNWSE
			Else
				poControl.Cursor = Cursors.SizeWE
			End If
		ElseIf _IsMouseIsInTopEdge = True OrElse _IsMouseIsInBottomEdge = True Then
			poControl.Cursor = Cursors.SizeNS
		Else
			poControl.Cursor = Cursors.Default
		End If
	End Sub

	''' <summary>
	''' Tracked buttons keyed by _StringToKey of their room number; saving, lookup, cleanup and
	''' renaming all go through it.
	''' </summary>
	Private _oRoomButtonsCollection As Dictionary(Of String, R_RoomButton) = New Dictionary(Of String, R_RoomButton)
	''' <summary>
	''' The room that OK in the context menu updates.
	''' </summary>
	Private _oActiveRoomButton As R_RoomButton

	Private _IsMoving As Boolean
	''' <summary>
	''' The press position in control coordinates; resizing measures offsets from it.
	''' </summary>
	Private _oCursorStartPoint As Point
	''' <summary>
	''' Flips on each MouseMove while moving, so only every second event repositions.
	''' </summary>
	Private _IsMoveIsInternal As Boolean
	Private _IsResizing As Boolean
	''' <summary>
	''' Size at the press; right and bottom resizing add offsets to it.
	''' </summary>
	Private _oCurrentControlStartSize As Size
	Private _IsMouseIsInLeftEdge As Boolean
	Private _IsMouseIsInRightEdge As Boolean
	Private _IsMouseIsInTopEdge As Boolean
	Private _IsMouseIsInBottomEdge As Boolean

	Private _MnuIsChangePosition As Boolean
	Private _CanChangeRoomNumber As Boolean
	''' <summary>
	''' One tooltip shared by all buttons.
	''' </summary>
	Private _ToolTip As Telerik.WinControls.RadToolTip = New Telerik.WinControls.RadToolTip()
	''' <summary>
	''' The button whose tooltip is showing, so repeated hovers on it do nothing.
	''' </summary>
	Private _CurrentButton As R_RoomButton
	Private _MnuDescriptionTextListDataItem As New Telerik.WinControls.UI.DescriptionTextListDataItem
	Private _MnuListDataItem As New Telerik.WinControls.UI.RadListDataItem
	Private _MnuCtxMenuRoom As Telerik.WinControls.UI.RadContextMenu
	Private _MnuLblHeaderRoom As Telerik.WinControls.UI.RadMenuHeaderItem
	Private _MnuSpt1 As Telerik.WinControls.UI.RadMenuSeparatorItem
	Private _MnuCboStatusStyle As Telerik.WinControls.UI.RadMenuComboItem
	Private _MnuSpt2 As Telerik.WinControls.UI.RadMenuSeparatorItem
	Private _MnuLblStatusStyle As Telerik.WinControls.UI.RadMenuItem
	Private _MnuLblRoomNo As Telerik.WinControls.UI.RadMenuItem
	Private _MnuHostRoomNo As Telerik.WinControls.UI.RadMenuHostItem
	Private _MnuFlwPnlRoomNo As FlowLayoutPanel
	Private _MnuTxtRoomNo As Telerik.WinControls.UI.RadTextBox
	Private _MnuBtnOk As Telerik.WinControls.UI.RadButton
	Private _MnuBtnCancel As Telerik.WinControls.UI.RadButton

	Sub New()
    End Sub

	''' <summary>
	''' Builds the context menu only in an edit mode: a disabled header, a style label and combo, a
	''' room-number label, and a host item whose flow panel holds the text box and the OK and Cancel
	''' buttons.
	''' </summary>
	Private Sub InstantiateContextMenu()
		If R_EditType = MoveOrResize.None Then Return
		_MnuCtxMenuRoom = New Telerik.WinControls.UI.RadContextMenu()
		_MnuLblHeaderRoom = New Telerik.WinControls.UI.RadMenuHeaderItem()
		_MnuSpt1 = New Telerik.WinControls.UI.RadMenuSeparatorItem()
		_MnuLblStatusStyle = New Telerik.WinControls.UI.RadMenuItem()
		_MnuCboStatusStyle = New Telerik.WinControls.UI.RadMenuComboItem()
		_MnuSpt2 = New Telerik.WinControls.UI.RadMenuSeparatorItem()
		_MnuLblRoomNo = New Telerik.WinControls.UI.RadMenuItem()
		_MnuFlwPnlRoomNo = New FlowLayoutPanel
		_MnuHostRoomNo = New Telerik.WinControls.UI.RadMenuHostItem(_MnuFlwPnlRoomNo)
		_MnuTxtRoomNo = New Telerik.WinControls.UI.RadTextBox
		_MnuBtnOk = New Telerik.WinControls.UI.RadButton
		_MnuBtnCancel = New Telerik.WinControls.UI.RadButton

		' The combo handler sets the flag OK checks, and the OK and Cancel handlers commit or
		' close.
		AddHandler _MnuCboStatusStyle.ComboBoxElement.SelectedIndexChanged, AddressOf MnuCboStatusStyle_SelectedIndexChanged
		AddHandler _MnuBtnOk.Click, AddressOf MnuBtnOk_Click
		AddHandler _MnuBtnCancel.Click, AddressOf MnuBtnCancel_Click

		'
		' _MnuCtxMenuRoom
		'
		Me._MnuCtxMenuRoom.Items.AddRange(New Telerik.WinControls.RadItem() {Me._MnuLblHeaderRoom, Me._MnuSpt1, Me._MnuLblStatusStyle, Me._MnuCboStatusStyle, Me._MnuSpt2, Me._MnuLblRoomNo, Me._MnuHostRoomNo})
		'
		' mnuLblHeaderRoom
		'
		Me._MnuLblHeaderRoom.Enabled = False
		Me._MnuLblHeaderRoom.Name = "MnuLblHeaderRoom"
		Me._MnuLblHeaderRoom.Text = "Room Setting"
		'
		' mnuSpt1
		'
		Me._MnuSpt1.Name = "mnuSpt1"
		Me._MnuSpt1.Text = "Status Style"
		'
		' MnuLblStatusStyle
		'
		Me._MnuLblStatusStyle.DisplayStyle = Telerik.WinControls.DisplayStyle.Text
		Me._MnuLblStatusStyle.Enabled = False
		Me._MnuLblStatusStyle.Name = "MnuLblStatusStyle"
		Me._MnuLblStatusStyle.Text = "Status Style"
		'
		' _MnuCboStatusStyle
		'
		Me._MnuCboStatusStyle.ComboBoxElement.AutoCompleteAppend = Nothing
		Me._MnuCboStatusStyle.ComboBoxElement.AutoCompleteDataSource = Nothing
		Me._MnuCboStatusStyle.ComboBoxElement.AutoCompleteSuggest = Nothing
		Me._MnuCboStatusStyle.ComboBoxElement.DataMember = ""
		Me._MnuCboStatusStyle.ComboBoxElement.DataSource = Nothing
		Me._MnuCboStatusStyle.ComboBoxElement.DefaultValue = Nothing

		Me._MnuCboStatusStyle.ComboBoxElement.DisplayMember = ""
		Me._MnuCboStatusStyle.ComboBoxElement.DropDownAnimationEasing = Telerik.WinControls.RadEasingType.InQuad
		Me._MnuCboStatusStyle.ComboBoxElement.DropDownAnimationEnabled = True

		Me._MnuCboStatusStyle.ComboBoxElement.EditableElementText = ""
		Me._MnuCboStatusStyle.ComboBoxElement.EditorElement = Me._MnuCboStatusStyle.ComboBoxElement
		Me._MnuCboStatusStyle.ComboBoxElement.EditorManager = Nothing
		Me._MnuCboStatusStyle.ComboBoxElement.Filter = Nothing
		Me._MnuCboStatusStyle.ComboBoxElement.FilterExpression = ""
		Me._MnuCboStatusStyle.ComboBoxElement.Focusable = True
		Me._MnuCboStatusStyle.ComboBoxElement.FormatString = ""
		Me._MnuCboStatusStyle.ComboBoxElement.FormattingEnabled = True
		Me._MnuCboStatusStyle.ComboBoxElement.ItemHeight = 18

		_MnuDescriptionTextListDataItem.Text = "Top And Bottom"
		_MnuListDataItem.Text = "Left And Right"
		' The add order fixes the indexes MnuBtnOk_Click maps to directions: the first item added
		' is index 0.
		Me._MnuCboStatusStyle.ComboBoxElement.Items.Add(_MnuDescriptionTextListDataItem)
		Me._MnuCboStatusStyle.ComboBoxElement.Items.Add(_MnuListDataItem)

		Me._MnuCboStatusStyle.ComboBoxElement.MaxDropDownItems = 0
		Me._MnuCboStatusStyle.ComboBoxElement.MaxLength = 32767
		Me._MnuCboStatusStyle.ComboBoxElement.MaxValue = Nothing
		Me._MnuCboStatusStyle.ComboBoxElement.MinValue = Nothing
		Me._MnuCboStatusStyle.ComboBoxElement.NullValue = Nothing
		Me._MnuCboStatusStyle.ComboBoxElement.OwnerOffset = 0
		Me._MnuCboStatusStyle.ComboBoxElement.ShowImageInEditorArea = True
		Me._MnuCboStatusStyle.ComboBoxElement.SortStyle = Telerik.WinControls.Enumerations.SortStyle.None
		Me._MnuCboStatusStyle.ComboBoxElement.Value = Nothing
		Me._MnuCboStatusStyle.ComboBoxElement.ValueMember = ""
		Me._MnuCboStatusStyle.Name = "MnuCboStatusStyle"
		Me._MnuCboStatusStyle.Text = "Top and Bottom"
		'
		' mnuSpt2
		'
		Me._MnuSpt2.AccessibleDescription = "Room Number"
		Me._MnuSpt2.AccessibleName = "Room Number"
		Me._MnuSpt2.Name = "mnuSpt2"
		Me._MnuSpt2.Text = "Room Number"
		'
		' MnuLblRoomNo
		'
		Me._MnuLblRoomNo.AccessibleDescription = "RadMenuItem1"
		Me._MnuLblRoomNo.AccessibleName = "RadMenuItem1"
		Me._MnuLblRoomNo.DisplayStyle = Telerik.WinControls.DisplayStyle.Text
		Me._MnuLblRoomNo.Enabled = False
		Me._MnuLblRoomNo.Name = "MnuLblRoomNo"
		Me._MnuLblRoomNo.Text = "Room Number"
		'
		' MnuHostRoomNo
		'
		Me._MnuHostRoomNo.Margin = New Padding(20, 10, 10, 10)
		Me._MnuHostRoomNo.Name = "MnuHostRoomNo"
		Me._MnuHostRoomNo.MinSize = New System.Drawing.Size(270, 26)

		_MnuFlwPnlRoomNo.AutoSize = True
		_MnuFlwPnlRoomNo.AutoSizeMode = AutoSizeMode.GrowAndShrink

		_MnuFlwPnlRoomNo.Controls.Add(_MnuTxtRoomNo)
		_MnuFlwPnlRoomNo.Controls.Add(_MnuBtnOk)
		_MnuFlwPnlRoomNo.Controls.Add(_MnuBtnCancel)
		_MnuFlwPnlRoomNo.Location = New System.Drawing.Point(45, 187)
		_MnuFlwPnlRoomNo.Name = "MnuFlwPnlRoomNo"
		_MnuFlwPnlRoomNo.Size = New Size(265, 26)
		_MnuFlwPnlRoomNo.TabIndex = 15


		_MnuTxtRoomNo.Location = New System.Drawing.Point(3, 3)
		_MnuTxtRoomNo.Name = "RadTextBox1"
		_MnuTxtRoomNo.Size = New System.Drawing.Size(153, 20)
		_MnuTxtRoomNo.TabIndex = 0

		_MnuBtnOk.Name = "MnuBtnOk"
		_MnuBtnOk.Size = New System.Drawing.Size(50, 20)
		_MnuBtnOk.TabIndex = 1
		_MnuBtnOk.Text = "OK"

		_MnuBtnCancel.Name = "MnuBtnCancel"
		_MnuBtnCancel.Size = New System.Drawing.Size(50, 20)
		_MnuBtnCancel.TabIndex = 1
		_MnuBtnCancel.Text = "Cancel"

		' Runs the property setter now that the text box exists, so its Enabled state matches the
		' field.
		R_CanChangeRoomNumber = _CanChangeRoomNumber
	End Sub


	Private Sub DisposeContextMenu()

	End Sub

	''' <summary>
	''' After this the dictionary is Nothing, so the lookup, save and load methods can no longer be
	''' used.
	''' </summary>
	Private Sub DisposeRoomControls()
		CleanControlCollection()
		_oRoomButtonsCollection = Nothing
	End Sub

	''' <summary>
	''' Frees the shared tooltip and drops the reference.
	''' </summary>
	Private Sub DisposeToolTip()
		_ToolTip.Dispose()
		_ToolTip = Nothing
	End Sub

	Private disposedValue As Boolean ' To detect redundant calls

	''' <summary>
	''' disposedValue makes cleanup run once; rooms, menu and tooltip are released, in that order,
	''' only when disposing is True.
	''' </summary>
	Protected Overridable Sub Dispose(disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then
				DisposeRoomControls()
				DisposeContextMenu()
				DisposeToolTip()
			End If
		End If
		Me.disposedValue = True
	End Sub

	''' <summary>
	''' Disposes managed resources and tells the runtime no finalizer run is needed.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
End Class
