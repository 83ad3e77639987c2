' Stand-in for Telerik UI for WinForms (not the real product): menu items, context menu,
' drop-down menu and drop-down button, written from their callers in src/. When a menu opens,
' its items are shown through a WinForms ContextMenuStrip; a click there is the item's click.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Telerik.WinControls
Imports Telerik.WinControls.Primitives

Namespace Global.Telerik.WinControls

    ''' <summary>The items of a menu or drop-down.</summary>
    Public Class RadItemOwnerCollection
        Inherits Collection(Of RadItem)

        Public Sub AddRange(ByVal ParamArray paItems As RadItem())
            For Each loItem As RadItem In paItems
                Add(loItem)
            Next
        End Sub

    End Class

End Namespace

Namespace Global.Telerik.WinControls.UI

    Public Enum RadPopupCloseReason
        Mouse
        CloseCalled
    End Enum

    Public Class PopupCloseInfo
        Public Sub New(ByVal peReason As RadPopupCloseReason, ByVal poContext As Object)
        End Sub
    End Class

    ''' <summary>Base of the menu items: text, image, sub-items.</summary>
    Public Class RadMenuItemBase
        Inherits LightVisualElement

        Friend ReadOnly Property Items As New RadItemOwnerCollection()
    End Class

    Public Class RadMenuItem
        Inherits RadMenuItemBase

        Private _oLayout As LightVisualElement
        Private _oFill As FillPrimitive
        Private _oBorder As BorderPrimitive

        Public Sub New()
        End Sub

        Public Sub New(ByVal pcText As String)
            Text = pcText
        End Sub

        Protected Overrides Sub CreateChildElements()
            _oFill = New FillPrimitive()
            _oLayout = New LightVisualElement()
            _oBorder = New BorderPrimitive()
            Children.Add(_oFill)
            Children.Add(_oLayout)
            Children.Add(_oBorder)
        End Sub

        Public ReadOnly Property Layout As LightVisualElement
            Get
                Return _oLayout
            End Get
        End Property
    End Class

    Public Class RadMenuHeaderItem
        Inherits RadMenuItem

        Public Sub New()
        End Sub

        Public Sub New(ByVal pcText As String)
            MyBase.New(pcText)
        End Sub
    End Class

    Public Class RadMenuSeparatorItem
        Inherits RadMenuItemBase
    End Class

    ''' <summary>A menu item drawn as a button.</summary>
    Public Class RadMenuButtonItem
        Inherits RadMenuItemBase

        Private _oButton As RadButtonElement
        Private _oBorder As BorderPrimitive

        Public Sub New()
        End Sub

        Public Sub New(ByVal pcText As String)
            Text = pcText
        End Sub

        Protected Overrides Sub CreateChildElements()
            _oButton = New RadButtonElement()
            _oBorder = New BorderPrimitive()
            Children.Add(_oButton)
            Children.Add(_oBorder)
        End Sub

        Public ReadOnly Property ButtonElement As RadButtonElement
            Get
                Return _oButton
            End Get
        End Property

        Friend Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            If _oButton IsNot Nothing Then _oButton.Text = Text
        End Sub
    End Class

    ''' <summary>A menu item that holds a drop-down list.</summary>
    Public Class RadMenuComboItem
        Inherits RadMenuItemBase

        Private _oCombo As RadDropDownListElement
        Private _oBorder As BorderPrimitive

        Protected Overrides Sub CreateChildElements()
            _oCombo = New RadDropDownListElement()
            _oBorder = New BorderPrimitive()
            Children.Add(_oCombo)
            Children.Add(_oBorder)
        End Sub

        Public ReadOnly Property ComboBoxElement As RadDropDownListElement
            Get
                Return _oCombo
            End Get
        End Property
    End Class

    ''' <summary>A menu item that shows a WinForms control.</summary>
    Public Class RadMenuHostItem
        Inherits RadMenuItemBase

        Public Sub New(ByVal poControl As Control)
            HostedControl = poControl
        End Sub

        Friend ReadOnly Property HostedControl As Control
    End Class

    ''' <summary>A pop-up menu of RadItems, shown through a ContextMenuStrip.</summary>
    Public Class RadDropDownMenu
        Inherits RadItem

        Private _oStrip As ContextMenuStrip

        Public ReadOnly Property Items As New RadItemOwnerCollection()

        Friend Sub Show(ByVal poControl As Control, ByVal poLocation As Point)
            If _oStrip Is Nothing Then
                _oStrip = New ContextMenuStrip()
            End If
            _oStrip.Items.Clear()
            FillStrip(_oStrip.Items, Items)
            If poControl Is Nothing Then _oStrip.Show(poLocation) Else _oStrip.Show(poControl, poLocation)
        End Sub

        Public Sub ClosePopup(ByVal poInfo As PopupCloseInfo)
            If _oStrip IsNot Nothing Then _oStrip.Close()
        End Sub

        Public Sub ClosePopup(ByVal peReason As RadPopupCloseReason)
            ClosePopup(New PopupCloseInfo(peReason, Nothing))
        End Sub

        Private Sub FillStrip(ByVal poTarget As ToolStripItemCollection, ByVal paItems As IEnumerable(Of RadItem))
            For Each loItem As RadItem In paItems
                If loItem.Visibility <> ElementVisibility.Visible Then Continue For
                Dim loMenuItem As RadMenuItemBase = TryCast(loItem, RadMenuItemBase)
                Dim loStripItem As ToolStripItem
                If TypeOf loItem Is RadMenuSeparatorItem Then
                    loStripItem = New ToolStripSeparator()
                ElseIf TypeOf loItem Is RadMenuComboItem Then
                    loStripItem = New ToolStripControlHost(CType(loItem, RadMenuComboItem).ComboBoxElement.HostedControl)
                ElseIf TypeOf loItem Is RadMenuHostItem Then
                    loStripItem = New ToolStripControlHost(CType(loItem, RadMenuHostItem).HostedControl)
                ElseIf TypeOf loItem Is RadMenuHeaderItem Then
                    loStripItem = New ToolStripLabel(loItem.Text)
                    loStripItem.Font = New Font(_oStrip.Font, FontStyle.Bold)
                Else
                    Dim loStripMenuItem As New ToolStripMenuItem(loItem.Text, loItem.Image)
                    Dim loSource As RadItem = loItem
                    AddHandler loStripMenuItem.Click, Sub(s, e) loSource.PerformClick()
                    If loMenuItem IsNot Nothing Then
                        If loMenuItem.Items.Count > 0 Then FillStrip(loStripMenuItem.DropDownItems, loMenuItem.Items)
                    End If
                    loStripItem = loStripMenuItem
                End If
                loStripItem.Enabled = loItem.Enabled
                loStripItem.ToolTipText = loItem.ToolTipText
                poTarget.Add(loStripItem)
            Next
        End Sub
    End Class

    ''' <summary>A context menu component: its DropDown holds the Items.</summary>
    Public Class RadContextMenu
        Inherits Component

        Public Sub New()
        End Sub

        Public Sub New(ByVal poContainer As IContainer)
            Me.New()
            If poContainer IsNot Nothing Then poContainer.Add(Me)
        End Sub

        Public ReadOnly Property DropDown As New RadDropDownMenu()

        Public ReadOnly Property Items As RadItemOwnerCollection
            Get
                Return DropDown.Items
            End Get
        End Property

    End Class

    Public Class RadDropDownButtonElement
        Inherits RadButtonElement
    End Class

    ''' <summary>A button that drops down a menu of its Items when clicked.</summary>
    Public Class RadDropDownButton
        Inherits RadButtonBase

        Friend Overrides Function CreateButtonElement() As RadButtonElement
            Return New RadDropDownButtonElement()
        End Function

        Public ReadOnly Property DropDownButtonElement As RadDropDownButtonElement
            Get
                Return CType(ButtonElement, RadDropDownButtonElement)
            End Get
        End Property

        Public Event DropDownOpening As CancelEventHandler

        Friend ReadOnly Property DropDownMenu As New RadDropDownMenu()

        Public ReadOnly Property Items As RadItemOwnerCollection
            Get
                Return DropDownMenu.Items
            End Get
        End Property

        Public Sub ShowDropDown()
            Dim loArgs As New CancelEventArgs()
            RaiseEvent DropDownOpening(Me, loArgs)
            If loArgs.Cancel Then Return
            DropDownMenu.Show(Me, New Point(0, Height))
        End Sub

        Public Sub HideDropDown()
            DropDownMenu.ClosePopup(RadPopupCloseReason.CloseCalled)
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            ShowDropDown()
        End Sub
    End Class

End Namespace
