' Stand-in for Telerik UI for WinForms (not the real product): RadDock docking, written from its
' callers in src/. Windows sit in tab strips, tab strips in split containers, and RadDock finds
' its windows by walking its controls. A document added with AddDocument has the parent chain
' DocumentWindow -> DocumentTabStrip -> DocumentContainer -> RadDock.
Imports System.ComponentModel
Imports Telerik.WinControls
Imports Telerik.WinControls.UI

Namespace Global.Telerik.WinControls.UI

    ''' <summary>A panel shown as a tab of a tab strip.</summary>
    Public Class TabPanel
        Inherits Panel

        ''' <summary>The tab strip that holds this panel (its parent).</summary>
        Public ReadOnly Property TabStrip As Control
            Get
                Return Parent
            End Get
        End Property

        Public Property ToolTipText As String
    End Class

End Namespace

Namespace Global.Telerik.WinControls.UI.Docking

    Public Enum DockState
        Docked
        TabbedDocument
        Hidden
    End Enum

    <Flags>
    Public Enum AllowedDockState
        Docked = 1
        TabbedDocument = 2
        Hidden = 4
        All = 7
    End Enum

    Public Enum DockWindowCloseAction
        Close
        CloseAndDispose
        Hide
    End Enum

    <Flags>
    Public Enum DocumentStripButtons
        None = 0
        All = 1
    End Enum

    Public Class DockWindowEventArgs
        Inherits EventArgs
    End Class

    Public Class DockWindowCancelEventArgs
        Inherits CancelEventArgs
        Friend Sub New(ByVal poWindow As DockWindow)
            DockWindow = poWindow
        End Sub
        ''' <summary>The window the event is about (the one closing).</summary>
        Public ReadOnly Property DockWindow As DockWindow
    End Class

    Public Delegate Sub DockWindowCancelEventHandler(ByVal sender As Object, ByVal e As DockWindowCancelEventArgs)

    ''' <summary>A window of a RadDock: a panel holding the user's controls.</summary>
    Public Class DockWindow
        Inherits TabPanel

        Public Property Caption As String
        Friend Property DockState As DockState = DockState.Docked
        Public Property PreviousDockState As DockState = DockState.Docked
        Public Property AllowedDockState As AllowedDockState = AllowedDockState.All
        Public Property CloseAction As DockWindowCloseAction = DockWindowCloseAction.CloseAndDispose
        Public Property DocumentButtons As DocumentStripButtons = DocumentStripButtons.All

        ''' <summary>The RadDock above this window, Nothing when it is in none.</summary>
        Friend ReadOnly Property DockManager As RadDock
            Get
                Dim loParent As Control = Parent
                While loParent IsNot Nothing AndAlso Not TypeOf loParent Is RadDock
                    loParent = loParent.Parent
                End While
                Return CType(loParent, RadDock)
            End Get
        End Property

        Friend ReadOnly Property DockTabStrip As DockTabStrip
            Get
                Return TryCast(Parent, DockTabStrip)
            End Get
        End Property
    End Class

    Public Class ToolWindow
        Inherits DockWindow
    End Class

    Public Class DocumentWindow
        Inherits DockWindow

        Public Sub New()
            DockState = DockState.TabbedDocument
            PreviousDockState = DockState.TabbedDocument
        End Sub
    End Class

    ''' <summary>
    ''' A strip of dock windows; only the selected one shows, filling the strip. A row of tab
    ''' buttons (one per window) selects the window shown.
    ''' </summary>
    Public Class DockTabStrip
        Inherits SplitPanel

        Private _nSelectedIndex As Integer = -1
        Private ReadOnly _oTabs As ToolStrip
        Private _eAlignment As TabStripAlignment = TabStripAlignment.Default
        Private _lTabStripVisible As Boolean = True

        Public Sub New()
            _oTabs = New ToolStrip()
            _oTabs.GripStyle = ToolStripGripStyle.Hidden
            _oTabs.Dock = DockStyle.Top
            Controls.Add(_oTabs)
        End Sub

        Public Property CanUpdateChildIndex As Boolean

        Public Property TabStripAlignment As TabStripAlignment
            Get
                Return _eAlignment
            End Get
            Set(value As TabStripAlignment)
                _eAlignment = value
                _oTabs.Dock = If(value = TabStripAlignment.Bottom, DockStyle.Bottom, DockStyle.Top)
            End Set
        End Property

        Public Property TabStripVisible As Boolean
            Get
                Return _lTabStripVisible
            End Get
            Set(value As Boolean)
                _lTabStripVisible = value
                _oTabs.Visible = value
            End Set
        End Property

        Private Sub RebuildTabs()
            _oTabs.Items.Clear()
            Dim laWindows As List(Of DockWindow) = DockWindows
            For lnI As Integer = 0 To laWindows.Count - 1
                Dim loWindow As DockWindow = laWindows(lnI)
                If loWindow.DockState = DockState.Hidden Then Continue For
                Dim loTab As New ToolStripButton(If(String.IsNullOrEmpty(loWindow.Text), loWindow.Name, loWindow.Text))
                loTab.Checked = (lnI = _nSelectedIndex)
                loTab.ToolTipText = loWindow.ToolTipText
                AddHandler loTab.Click, Sub(s, e)
                                            Dim loDock As RadDock = loWindow.DockManager
                                            If loDock IsNot Nothing Then loDock.ActiveWindow = loWindow Else ActiveWindow = loWindow
                                        End Sub
                _oTabs.Items.Add(loTab)
                ' A document tab has a close button, which closes it through its RadDock.
                If TypeOf Me Is DocumentTabStrip AndAlso loWindow.DockManager IsNot Nothing Then
                    Dim loClose As New ToolStripButton("x") With {.ToolTipText = "Close"}
                    AddHandler loClose.Click, Sub(s, e) loWindow.DockManager.CloseWindow(loWindow)
                    _oTabs.Items.Add(loClose)
                End If
            Next
        End Sub

        Friend ReadOnly Property DockWindows As List(Of DockWindow)
            Get
                Return Controls.OfType(Of DockWindow)().ToList()
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return _nSelectedIndex
            End Get
            Set(value As Integer)
                _nSelectedIndex = value
                ShowSelected()
            End Set
        End Property

        Friend Property ActiveWindow As DockWindow
            Get
                Dim laWindows As List(Of DockWindow) = DockWindows
                If _nSelectedIndex >= 0 AndAlso _nSelectedIndex < laWindows.Count Then Return laWindows(_nSelectedIndex)
                Return Nothing
            End Get
            Set(value As DockWindow)
                SelectedIndex = DockWindows.IndexOf(value)
            End Set
        End Property

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If TypeOf e.Control Is DockWindow Then
                e.Control.Dock = DockStyle.Fill
                ' The tab row is docked before the filling windows.
                _oTabs.SendToBack()
                AddHandler e.Control.TextChanged, AddressOf Window_TextChanged
                If _nSelectedIndex < 0 Then _nSelectedIndex = 0
                ShowSelected()
            End If
        End Sub

        Protected Overrides Sub OnControlRemoved(e As ControlEventArgs)
            MyBase.OnControlRemoved(e)
            If TypeOf e.Control Is DockWindow Then
                RemoveHandler e.Control.TextChanged, AddressOf Window_TextChanged
                _nSelectedIndex = Math.Min(_nSelectedIndex, DockWindows.Count - 1)
                ShowSelected()
            End If
        End Sub

        Private Sub Window_TextChanged(sender As Object, e As EventArgs)
            RebuildTabs()
        End Sub

        Private Sub ShowSelected()
            Dim laWindows As List(Of DockWindow) = DockWindows
            For lnI As Integer = 0 To laWindows.Count - 1
                laWindows(lnI).Visible = (lnI = _nSelectedIndex)
            Next
            RebuildTabs()
        End Sub
    End Class

    Public Class ToolTabStrip
        Inherits DockTabStrip
    End Class

    Public Class DocumentTabStrip
        Inherits DockTabStrip
    End Class

    Public Class DocumentContainer
        Inherits RadSplitContainer

        Public Sub New()
            SizeInfo.SizeMode = SplitPanelSizeMode.Fill
        End Sub
    End Class

    ''' <summary>The windows of a RadDock by name; an unknown name throws KeyNotFoundException.</summary>
    Public Class DockWindowCollection
        Implements IEnumerable(Of DockWindow)

        Private ReadOnly _oDock As RadDock

        Friend Sub New(ByVal poDock As RadDock)
            _oDock = poDock
        End Sub

        Private Function All() As List(Of DockWindow)
            Dim laResult As New List(Of DockWindow)
            Collect(_oDock, laResult)
            Return laResult
        End Function

        ' Windows of nested RadDocks belong to those docks, not to this one.
        Private Shared Sub Collect(ByVal poParent As Control, ByVal paResult As List(Of DockWindow))
            For Each loChild As Control In poParent.Controls
                If TypeOf loChild Is DockWindow Then
                    paResult.Add(CType(loChild, DockWindow))
                ElseIf Not TypeOf loChild Is RadDock Then
                    Collect(loChild, paResult)
                End If
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal pcName As String) As DockWindow
            Get
                For Each loWindow As DockWindow In All()
                    If loWindow.Name = pcName Then Return loWindow
                Next
                Throw New KeyNotFoundException("No dock window is named """ & pcName & """.")
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return All().Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of DockWindow) Implements IEnumerable(Of DockWindow).GetEnumerator
            Return All().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>Docking manager: holds tool and document windows, one active window.</summary>
    Public Class RadDock
        Inherits RadSplitContainer

        Private _oActiveWindow As DockWindow
        Private _oMainDocumentContainer As DocumentContainer
        Private ReadOnly _oDockWindows As DockWindowCollection

        Public Event DockWindowClosing As DockWindowCancelEventHandler

        Public Sub New()
            _oDockWindows = New DockWindowCollection(Me)
        End Sub

        Public Property DocumentTabsVisible As Boolean = True
        Public Property ToolTabsAlignment As TabStripAlignment = TabStripAlignment.Default

        Public ReadOnly Property DockWindows As DockWindowCollection
            Get
                Return _oDockWindows
            End Get
        End Property

        ''' <summary>Where AddDocument puts documents; created as a direct child when first needed.</summary>
        Public Property MainDocumentContainer As DocumentContainer
            Get
                If _oMainDocumentContainer Is Nothing Then
                    _oMainDocumentContainer = New DocumentContainer()
                    Controls.Add(_oMainDocumentContainer)
                End If
                Return _oMainDocumentContainer
            End Get
            Set(value As DocumentContainer)
                _oMainDocumentContainer = value
            End Set
        End Property

        Public Property ActiveWindow As DockWindow
            Get
                Return _oActiveWindow
            End Get
            Set(value As DockWindow)
                If value Is _oActiveWindow Then Return
                _oActiveWindow = value
                If value IsNot Nothing AndAlso value.DockTabStrip IsNot Nothing Then value.DockTabStrip.ActiveWindow = value
            End Set
        End Property

        ''' <summary>Puts the window in the main document container's tab strip and makes it active.</summary>
        Public Sub AddDocument(ByVal poWindow As DockWindow)
            Dim loContainer As DocumentContainer = MainDocumentContainer
            Dim loStrip As DocumentTabStrip = loContainer.Controls.OfType(Of DocumentTabStrip)().FirstOrDefault()
            If loStrip Is Nothing Then
                loStrip = New DocumentTabStrip()
                loStrip.SizeInfo.SizeMode = SplitPanelSizeMode.Fill
                loContainer.Controls.Add(loStrip)
            End If
            poWindow.PreviousDockState = poWindow.DockState
            poWindow.DockState = DockState.TabbedDocument
            loStrip.Controls.Add(poWindow)
            ActiveWindow = poWindow
        End Sub

        ''' <summary>Closes the window as its CloseAction says, with DockWindowClosing (cancellable).</summary>
        Public Sub CloseWindow(ByVal poWindow As DockWindow)
            If poWindow Is Nothing Then Return
            Dim loArgs As New DockWindowCancelEventArgs(poWindow)
            RaiseEvent DockWindowClosing(Me, loArgs)
            If loArgs.Cancel Then Return

            Dim loStrip As DockTabStrip = poWindow.DockTabStrip
            If poWindow.CloseAction = DockWindowCloseAction.Hide Then
                poWindow.PreviousDockState = poWindow.DockState
                poWindow.DockState = DockState.Hidden
                poWindow.Visible = False
            ElseIf poWindow.Parent IsNot Nothing Then
                poWindow.Parent.Controls.Remove(poWindow)
            End If

            If _oActiveWindow Is poWindow Then
                Dim loNext As DockWindow = Nothing
                If loStrip IsNot Nothing Then loNext = loStrip.ActiveWindow
                If loNext Is Nothing Then loNext = DockWindows.LastOrDefault(Function(x) x.DockState <> DockState.Hidden)
                _oActiveWindow = Nothing
                ActiveWindow = loNext
            End If

            If poWindow.CloseAction = DockWindowCloseAction.CloseAndDispose Then poWindow.Dispose()
        End Sub
    End Class

End Namespace
