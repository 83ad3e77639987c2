Imports System.Reflection
Imports System.Drawing

''' <summary>
''' What the user's mouse and keyboard do on the booking boards, for the tests: protected On*
''' methods raised on the control under the pointer, Ctrl held down, and the context menus that
''' run their own loop under Mono answered while they are open.
''' </summary>
Friend NotInheritable Class BoardsUi

    ''' <summary>Raises a protected On* method of a control, as the pointer over it would.</summary>
    Public Shared Sub RaiseOn(ByVal poControl As Control, ByVal pcMethod As String, ByVal poArgs As EventArgs)
        Dim loMethod = poControl.GetType().GetMethod(pcMethod, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {poArgs.GetType()}, Nothing)
        loMethod.Invoke(poControl, New Object() {poArgs})
    End Sub

    Public Shared Function MouseArgs(ByVal peButton As MouseButtons, Optional ByVal pnX As Integer = 5, Optional ByVal pnY As Integer = 5, Optional ByVal pnClicks As Integer = 1) As MouseEventArgs
        Return New MouseEventArgs(peButton, pnClicks, pnX, pnY, 0)
    End Function

    ''' <summary>
    ''' Clicks with the left or right button on a control (the press and the click), as the user
    ''' does.
    ''' </summary>
    Public Shared Sub ClickOn(ByVal poControl As Control, ByVal peButton As MouseButtons, Optional ByVal pnX As Integer = 5, Optional ByVal pnY As Integer = 5)
        RaiseOn(poControl, "OnMouseClick", MouseArgs(peButton, pnX, pnY))
    End Sub

    ''' <summary>Holds the Ctrl key down until disposed (the X11 keyboard state Mono reads).</summary>
    Public Shared Function HoldCtrl() As IDisposable
        Return New KeyHold(&H11)
    End Function

    Private Class KeyHold
        Implements IDisposable
        Private ReadOnly _aTable As Byte()
        Private ReadOnly _nKey As Integer

        Public Sub New(ByVal pnKey As Integer)
            Dim loX11 As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11")
            Dim loKeyboard = loX11.GetField("Keyboard", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
            _aTable = CType(loKeyboard.GetType().GetField("key_state_table", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(loKeyboard), Byte())
            _nKey = pnKey
            _aTable(_nKey) = &H80
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _aTable(_nKey) = 0
        End Sub
    End Class

    ''' <summary>
    ''' Runs poTrigger, a right-click that shows poMenu. The user looks at the items shown, and
    ''' the item poChoose returns (none for Nothing) is clicked. Under Mono a shown ContextMenu runs
    ''' its own loop that a test can't reach, so the items are lifted out while it pops up (the
    ''' menu then closes at once) and put back when it collapses. Returns the visible captions.
    ''' </summary>
    Public Shared Function WithMenu(ByVal poMenu As ContextMenu, ByVal poTrigger As Action, ByVal poChoose As Func(Of Menu, MenuItem)) As List(Of String)
        Dim laVisible As List(Of String) = Nothing
        Dim laItems As New List(Of MenuItem)
        Dim loPopup As EventHandler = Sub()
                                          laVisible = poMenu.MenuItems.Cast(Of MenuItem)().Where(Function(m) m.Visible).Select(Function(m) m.Text).ToList()
                                          laItems.AddRange(poMenu.MenuItems.Cast(Of MenuItem)())
                                          poMenu.MenuItems.Clear()
                                      End Sub
        Dim loCollapse As EventHandler = Sub()
                                             If poMenu.MenuItems.Count = 0 Then poMenu.MenuItems.AddRange(laItems.ToArray())
                                         End Sub
        AddHandler poMenu.Popup, loPopup
        AddHandler poMenu.Collapse, loCollapse
        Try
            poTrigger()
        Finally
            RemoveHandler poMenu.Popup, loPopup
            RemoveHandler poMenu.Collapse, loCollapse
            loCollapse(poMenu, EventArgs.Empty)
        End Try
        If laVisible Is Nothing Then Return New List(Of String)
        Dim loItem As MenuItem = poChoose(poMenu)
        If loItem IsNot Nothing Then loItem.PerformClick()
        Return laVisible
    End Function

    ''' <summary>The tee sheet's context menu (rebuilt by each R_AddFlights).</summary>
    Public Shared Function SheetMenu(ByVal poSheet As TallaTec.R_GolfReservation) As ContextMenu
        Return CType(GetType(TallaTec.R_GolfReservation).GetProperty("_MnuCtxMenuRoom", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(poSheet), ContextMenu)
    End Function

    ''' <summary>The menu item whose Tag is poTag.</summary>
    Public Shared Function MenuItemOf(ByVal poMenu As Menu, ByVal poTag As Object) As MenuItem
        Return poMenu.MenuItems.Cast(Of MenuItem)().First(Function(m) Object.Equals(m.Tag, poTag))
    End Function

    ''' <summary>Drags poFrom's handle and drops it on poTo's handle (the target side of the drop).</summary>
    Public Shared Sub DropFlight(ByVal poFrom As TallaTec.R_GolfFlight, ByVal poTo As TallaTec.R_GolfFlight)
        Dim loArgs As New DragEventArgs(New DataObject(poFrom), 0, 0, 0, DragDropEffects.Move, DragDropEffects.None)
        RaiseOn(poTo.pnlDragDrop, "OnDragEnter", loArgs)
        If loArgs.Effect = DragDropEffects.Move Then RaiseOn(poTo.pnlDragDrop, "OnDragDrop", loArgs)
    End Sub

    ''' <summary>Paints a control onto a bitmap through its Paint handlers.</summary>
    Public Shared Function PaintOf(ByVal poControl As Control) As Bitmap
        Dim loBitmap As New Bitmap(Math.Max(1, poControl.Width), Math.Max(1, poControl.Height))
        Using loGraphics = Graphics.FromImage(loBitmap)
            RaiseOn(poControl, "OnPaint", New PaintEventArgs(loGraphics, New Rectangle(Point.Empty, loBitmap.Size)))
        End Using
        Return loBitmap
    End Function

    ''' <summary>What the screen shows of poControl once the pending paints are done.</summary>
    Public Shared Function ScreenOf(ByVal poControl As Control) As Bitmap
        For lnI As Integer = 1 To 5
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
        Dim loArea = poControl.RectangleToScreen(poControl.ClientRectangle)
        Dim loBitmap As New Bitmap(loArea.Width, loArea.Height)
        Using loGraphics = Graphics.FromImage(loBitmap)
            loGraphics.CopyFromScreen(loArea.Location, Point.Empty, loArea.Size)
        End Using
        Return loBitmap
    End Function

    ''' <summary>Whether poShot (of poTile) has pixels of poText's fore colour where poText lies: its text is drawn.</summary>
    Public Shared Function TextShown(ByVal poShot As Bitmap, ByVal poTile As Control, ByVal poText As Control) As Boolean
        Dim loArea = poTile.RectangleToClient(poText.RectangleToScreen(poText.ClientRectangle))
        loArea.Intersect(New Rectangle(Point.Empty, poShot.Size))
        Dim loInk = poText.ForeColor
        For lnX As Integer = loArea.Left To loArea.Right - 1
            For lnY As Integer = loArea.Top To loArea.Bottom - 1
                Dim loPixel = poShot.GetPixel(lnX, lnY)
                If Math.Abs(CInt(loPixel.R) - loInk.R) + Math.Abs(CInt(loPixel.G) - loInk.G) + Math.Abs(CInt(loPixel.B) - loInk.B) < 60 Then Return True
            Next
        Next
        Return False
    End Function

    Public Shared Function PrivateOf(ByVal poObject As Object, ByVal pcName As String) As Object
        Return poObject.GetType().GetField(pcName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(poObject)
    End Function

End Class
