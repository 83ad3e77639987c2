' Stand-in for Telerik UI for WinForms (not the real product): labels, panels, group boxes,
' page view, progress bar, scroll viewer and tool tip, written from their callers in src/.
Imports System.ComponentModel
Imports Telerik.WinControls
Imports Telerik.WinControls.Primitives

Namespace Global.Telerik.WinControls

    ''' <summary>A tool tip (a WinForms ToolTip).</summary>
    Public Class RadToolTip
        Inherits ToolTip

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal poContainer As IContainer)
            MyBase.New(poContainer)
        End Sub

        Public Sub New(ByVal poRoot As RootRadElement)
            MyBase.New()
        End Sub

        Private _oShownOn As IWin32Window

        ''' <summary>Shows the text beside the mouse pointer, over the active form.</summary>
        Public Overloads Sub Show(ByVal pcText As String)
            Dim loForm As Form = Form.ActiveForm
            If loForm Is Nothing Then loForm = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso f.IsHandleCreated)
            If loForm Is Nothing Then Return
            _oShownOn = loForm
            Dim loPoint As Point = loForm.PointToClient(Cursor.Position)
            MyBase.Show(pcText, loForm, loPoint.X + 12, loPoint.Y + 18)
        End Sub

        Public Overloads Sub Hide()
            If _oShownOn Is Nothing Then Return
            MyBase.Hide(_oShownOn)
            _oShownOn = Nothing
        End Sub
    End Class

End Namespace

Namespace Global.Telerik.WinControls.UI

    Friend Class RadLabelElement
        Inherits LightVisualElement
    End Class

    ''' <summary>A label that paints its text.</summary>
    Public Class RadLabel
        Inherits RadControl

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor, True)
            SetStyle(ControlStyles.Selectable, False)
            TabStop = False
            RootElement.Children.Add(LabelElement)
            MyBase.AutoSize = True
            Size = New Size(40, 18)
        End Sub

        Friend ReadOnly Property LabelElement As New RadLabelElement()
        Friend Property TextAlignment As ContentAlignment = ContentAlignment.TopLeft
        Friend Property BorderVisible As Boolean
        Friend Property TextWrap As Boolean = True
        Friend Property Image As Image
        Friend Property ImageAlignment As ContentAlignment = ContentAlignment.MiddleLeft

        <Browsable(True), DefaultValue(True)>
        Public Overrides Property AutoSize As Boolean
            Get
                Return MyBase.AutoSize
            End Get
            Set(value As Boolean)
                MyBase.AutoSize = value
                If value Then Size = GetPreferredSize(Size.Empty)
            End Set
        End Property

        Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
            Dim loSize As Size = TextRenderer.MeasureText(If(Text, ""), Font)
            Return New Size(loSize.Width + Padding.Horizontal + 2, loSize.Height + Padding.Vertical + 2)
        End Function

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            LabelElement.Text = Text
            If AutoSize Then Size = GetPreferredSize(Size.Empty)
            Invalidate()
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            If AutoSize Then Size = GetPreferredSize(Size.Empty)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim leFlags As TextFormatFlags = TextFormatFlags.Left Or TextFormatFlags.Top
            If TextWrap Then leFlags = leFlags Or TextFormatFlags.WordBreak
            TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, If(Enabled, ForeColor, SystemColors.GrayText), leFlags)
            If BorderVisible Then ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        End Sub
    End Class

    Public Class GroupBoxHeader
        Inherits LightVisualElement
    End Class

    Public Class RadGroupBoxElement
        Inherits LightVisualElement

        Private _oHeader As GroupBoxHeader

        Protected Overrides Sub CreateChildElements()
            _oHeader = New GroupBoxHeader()
            Children.Add(_oHeader)
        End Sub

        Public ReadOnly Property Header As GroupBoxHeader
            Get
                Return _oHeader
            End Get
        End Property
    End Class

    ''' <summary>A container with a frame and a header text (in the header element's font when set).</summary>
    Public Class RadGroupBox
        Inherits RadControl

        Public ReadOnly Property GroupBoxElement As New RadGroupBoxElement()

        Public Sub New()
            RootElement.Children.Add(GroupBoxElement)
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.ContainerControl, True)
            SetStyle(ControlStyles.Selectable, False)
            TabStop = False
            Padding = New Padding(2, 18, 2, 2)
            Size = New Size(200, 100)
        End Sub

        Public Property HeaderText As String
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
            End Set
        End Property


        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim lnTextHeight As Integer = Font.Height
            Dim loFrame As New Rectangle(0, lnTextHeight \ 2, Width - 1, Height - lnTextHeight \ 2 - 1)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, loFrame)
            If Not String.IsNullOrEmpty(Text) Then
                Dim loFont As Font = If(GroupBoxElement.Header.Font, Font)
                Dim loSize As Size = TextRenderer.MeasureText(Text, loFont)
                Dim loTextRect As New Rectangle(8, 0, loSize.Width, loSize.Height)
                Using loBrush As New SolidBrush(BackColor)
                    e.Graphics.FillRectangle(loBrush, loTextRect)
                End Using
                TextRenderer.DrawText(e.Graphics, Text, loFont, loTextRect, If(Enabled, ForeColor, SystemColors.GrayText))
            End If
        End Sub
    End Class

    Public Class RadPanelElement
        Inherits LightVisualElement

        Private _oBorder As BorderPrimitive
        Private _oFill As FillPrimitive

        Protected Overrides Sub CreateChildElements()
            _oFill = New FillPrimitive()
            _oBorder = New BorderPrimitive()
            Children.Add(_oFill)
            Children.Add(_oBorder)
        End Sub

        Public ReadOnly Property PanelBorder As BorderPrimitive
            Get
                Return _oBorder
            End Get
        End Property
    End Class

    ''' <summary>A container that paints its border unless the border element is collapsed.</summary>
    Public Class RadPanel
        Inherits RadControl

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.ContainerControl Or ControlStyles.SupportsTransparentBackColor, True)
            SetStyle(ControlStyles.Selectable, False)
            TabStop = False
            RootElement.Children.Add(PanelElement)
            Size = New Size(200, 100)
        End Sub

        Public ReadOnly Property PanelElement As New RadPanelElement()
        Friend Property TextAlignment As ContentAlignment = ContentAlignment.MiddleLeft

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Not String.IsNullOrEmpty(Text) Then
                TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, ForeColor, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
            End If
            If PanelElement.PanelBorder.Visibility = ElementVisibility.Visible Then
                e.Graphics.DrawRectangle(SystemPens.ControlDark, New Rectangle(0, 0, Width - 1, Height - 1))
            End If
        End Sub
    End Class

    ''' <summary>The inner, scrolling panel that holds the user's controls.</summary>
    Public Class ScrollablePanelContainer
        Inherits Panel

        Public Sub New()
            AutoScroll = True
        End Sub
    End Class

    ''' <summary>A panel whose controls sit in a scrolling PanelContainer.</summary>
    Public Class RadScrollablePanel
        Inherits RadControl

        Public Sub New()
            SetStyle(ControlStyles.Selectable, False)
            TabStop = False
            PanelContainer.Dock = DockStyle.Fill
            Controls.Add(PanelContainer)
            Size = New Size(200, 100)
        End Sub

        Friend ReadOnly Property PanelContainer As New ScrollablePanelContainer()
    End Class

    ''' <summary>
    ''' A panel with a header that expands and collapses its content. Controls added to it go into
    ''' PanelContainer, which sits at Controls(0).Controls(0).
    ''' </summary>
    Public Class RadCollapsiblePanel
        Inherits RadControl

        Private ReadOnly _oContent As Panel
        Private ReadOnly _oHeader As Button
        Private _lExpanded As Boolean = True
        Private _nExpandedHeight As Integer

        Public Event Expanded As EventHandler
        Public Event Collapsed As EventHandler

        Public Sub New()
            PanelContainer = New ScrollablePanelContainer()
            _oContent = New Panel()
            _oContent.Dock = DockStyle.Fill
            PanelContainer.Dock = DockStyle.Fill
            _oContent.Controls.Add(PanelContainer)
            _oHeader = New Button()
            _oHeader.Dock = DockStyle.Top
            _oHeader.Height = 22
            _oHeader.FlatStyle = FlatStyle.Flat
            _oHeader.TextAlign = ContentAlignment.MiddleLeft
            AddHandler _oHeader.Click, Sub(s, e) IsExpanded = Not IsExpanded
            MyBase.Controls.Add(_oContent)
            MyBase.Controls.Add(_oHeader)
            CType(MyBase.Controls, CollapsiblePanelControlCollection).Redirect = True
            Size = New Size(200, 150)
        End Sub

        Public ReadOnly Property PanelContainer As ScrollablePanelContainer

        Public Property HeaderText As String
            Get
                Return _oHeader.Text
            End Get
            Set(value As String)
                _oHeader.Text = value
            End Set
        End Property

        Public Property OwnerBoundsCache As Rectangle

        Public Property AutoScroll As Boolean
            Get
                Return PanelContainer.AutoScroll
            End Get
            Set(value As Boolean)
                PanelContainer.AutoScroll = value
            End Set
        End Property

        Public Property IsExpanded As Boolean
            Get
                Return _lExpanded
            End Get
            Set(value As Boolean)
                If value Then Expand() Else Collapse()
            End Set
        End Property

        Friend Sub Expand()
            If _lExpanded Then Return
            _lExpanded = True
            _oContent.Visible = True
            If _nExpandedHeight > 0 Then Height = _nExpandedHeight
            RaiseEvent Expanded(Me, EventArgs.Empty)
        End Sub

        Friend Sub Collapse()
            If Not _lExpanded Then Return
            _lExpanded = False
            _nExpandedHeight = Height
            _oContent.Visible = False
            Height = _oHeader.Height
            RaiseEvent Collapsed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Function CreateControlsInstance() As Control.ControlCollection
            Return New CollapsiblePanelControlCollection(Me)
        End Function

        ''' <summary>Once the panel is built, controls added to it go into PanelContainer.</summary>
        Private Class CollapsiblePanelControlCollection
            Inherits Control.ControlCollection

            Private ReadOnly _oOwner As RadCollapsiblePanel
            Public Property Redirect As Boolean

            Public Sub New(ByVal poOwner As RadCollapsiblePanel)
                MyBase.New(poOwner)
                _oOwner = poOwner
            End Sub

            Public Overrides Sub Add(value As Control)
                If Redirect Then
                    _oOwner.PanelContainer.Controls.Add(value)
                Else
                    MyBase.Add(value)
                End If
            End Sub
        End Class
    End Class

    Public Enum StripViewButtons
        Scroll = 1
        Auto = 8
    End Enum

    Public Class RadPageViewContentAreaElement
        Inherits LightVisualElement
    End Class

    Public Class RadPageViewElement
        Inherits LightVisualElement

        Private _oContentArea As RadPageViewContentAreaElement
        Private _oItemContainer As LightVisualElement

        Protected Overrides Sub CreateChildElements()
            _oItemContainer = New LightVisualElement()
            _oContentArea = New RadPageViewContentAreaElement()
            Children.Add(_oItemContainer)
            Children.Add(_oContentArea)
        End Sub

        Public ReadOnly Property ItemContainer As LightVisualElement
            Get
                Return _oItemContainer
            End Get
        End Property
    End Class

    Public Class RadPageViewStripElement
        Inherits RadPageViewElement
        Public Property ShowItemCloseButton As Boolean = True
        Public Property StripButtons As StripViewButtons = StripViewButtons.Auto
    End Class

    ''' <summary>A page of a page view (a panel).</summary>
    Friend Class RadPageViewPage
        Inherits Panel
    End Class

    ''' <summary>Pages shown one at a time; the selected page fills the view.</summary>
    Public Class RadPageView
        Inherits RadControl

        Private _oSelectedPage As RadPageViewPage

        Public Sub New()
            RootElement.Children.Add(ViewElement)
            Size = New Size(400, 300)
        End Sub

        Public ReadOnly Property ViewElement As RadPageViewElement = New RadPageViewStripElement()

        Friend ReadOnly Property Pages As List(Of RadPageViewPage)
            Get
                Return Controls.OfType(Of RadPageViewPage)().ToList()
            End Get
        End Property

        Friend Property SelectedPage As RadPageViewPage
            Get
                Return _oSelectedPage
            End Get
            Set(value As RadPageViewPage)
                If value Is _oSelectedPage Then Return
                _oSelectedPage = value
                For Each loPage As RadPageViewPage In Pages
                    loPage.Visible = (loPage Is value)
                Next
            End Set
        End Property

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If TypeOf e.Control Is RadPageViewPage Then
                e.Control.Dock = DockStyle.Fill
                If _oSelectedPage Is Nothing Then SelectedPage = CType(e.Control, RadPageViewPage) Else e.Control.Visible = False
            End If
        End Sub
    End Class

    Friend Class RadProgressBarElement
        Inherits LightVisualElement
    End Class

    ''' <summary>A progress bar with two values and a text.</summary>
    Public Class RadProgressBar
        Inherits RadControl

        Private _nValue1 As Integer
        Private _nMinimum As Integer
        Private _nMaximum As Integer = 100

        Public Event ValueChanged As EventHandler

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.Selectable, False)
            RootElement.Children.Add(ProgressBarElement)
            Size = New Size(130, 24)
        End Sub

        Friend ReadOnly Property ProgressBarElement As New RadProgressBarElement()

        Public Property Maximum As Integer
            Get
                Return _nMaximum
            End Get
            Set(value As Integer)
                _nMaximum = value
                Invalidate()
            End Set
        End Property

        Public Property Value1 As Integer
            Get
                Return _nValue1
            End Get
            Set(value As Integer)
                If value < _nMinimum OrElse value > _nMaximum Then Throw New ArgumentOutOfRangeException("Value1")
                If value = _nValue1 Then Return
                _nValue1 = value
                Invalidate()
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim loRect As Rectangle = ClientRectangle
            Dim lnRange As Integer = Math.Max(1, _nMaximum - _nMinimum)
            Dim lnWidth As Integer = CInt(loRect.Width * CDbl(_nValue1 - _nMinimum) / lnRange)
            e.Graphics.FillRectangle(SystemBrushes.Highlight, New Rectangle(loRect.Left, loRect.Top, lnWidth, loRect.Height))
            e.Graphics.DrawRectangle(SystemPens.ControlDark, New Rectangle(0, 0, Width - 1, Height - 1))
            TextRenderer.DrawText(e.Graphics, Text, Font, loRect, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Sub
    End Class

    ''' <summary>An element that scrolls the element it views.</summary>
    Public Class RadScrollViewer
        Inherits LightVisualElement

        Public Sub New()
        End Sub

        Public Sub New(ByVal poViewport As RadElement)
            Viewport = poViewport
            If poViewport IsNot Nothing Then Children.Add(poViewport)
        End Sub

        Friend Property Viewport As RadElement
        Public Property ShowBorder As Boolean
    End Class

End Namespace
