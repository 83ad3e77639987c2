' Stand-in for Telerik UI for WinForms (not the real product): buttons, toggle buttons, check
' boxes and radio buttons, written from their callers in src/. They are plain controls that
' paint themselves and raise Click, ToggleStateChanged and CheckStateChanged as WinForms does.
Imports System.ComponentModel
Imports Telerik.WinControls
Imports Telerik.WinControls.Enumerations
Imports Telerik.WinControls.Primitives

Namespace Global.Telerik.WinControls.Enumerations

    Public Enum ToggleState
        Off
        [On]
        Indeterminate
    End Enum

    Public Enum SortStyle
        None
        Ascending
    End Enum

End Namespace

Namespace Global.Telerik.WinControls.UI

    Public Class StateChangedEventArgs
        Inherits EventArgs
        Friend Sub New(ByVal peToggleState As ToggleState)
            ToggleState = peToggleState
        End Sub
        Public ReadOnly Property ToggleState As ToggleState
    End Class

    Public Delegate Sub StateChangedEventHandler(ByVal sender As Object, ByVal args As StateChangedEventArgs)

    ''' <summary>The element of a button: children are fill, text and border.</summary>
    Public Class RadButtonElement
        Inherits LightVisualElement

        Private _oFill As FillPrimitive
        Private _oBorder As BorderPrimitive
        Private _oText As TextPrimitive

        Protected Overrides Sub CreateChildElements()
            _oFill = New FillPrimitive()
            _oText = New TextPrimitive()
            _oBorder = New BorderPrimitive()
            Children.Add(_oFill)
            Children.Add(_oText)
            Children.Add(_oBorder)
        End Sub

        Public ReadOnly Property ButtonFillElement As FillPrimitive
            Get
                Return _oFill
            End Get
        End Property
    End Class

    ''' <summary>A button: clicked by the mouse, Space or Enter, or PerformClick.</summary>
    Public Class RadButtonBase
        Inherits RadControl
        Implements IButtonControl

        Private _oElement As RadButtonElement
        Private _oImage As Image
        Private _eDialogResult As DialogResult
        Private _lIsDefault As Boolean

        Public Sub New()
            _oElement = CreateButtonElement()
            RootElement.Children.Add(_oElement)
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.Selectable Or ControlStyles.StandardClick, True)
            Size = New Size(110, 24)
        End Sub

        Friend Overridable Function CreateButtonElement() As RadButtonElement
            Return New RadButtonElement()
        End Function

        Public ReadOnly Property ButtonElement As RadButtonElement
            Get
                Return _oElement
            End Get
        End Property

        Public Property Image As Image
            Get
                Return _oImage
            End Get
            Set(value As Image)
                _oImage = value
                _oElement.Image = value
                Invalidate()
            End Set
        End Property

        Public Property ImageAlignment As ContentAlignment = ContentAlignment.MiddleLeft
        Public Property TextImageRelation As TextImageRelation = TextImageRelation.Overlay
        Friend Property DisplayStyle As DisplayStyle = DisplayStyle.ImageAndText

        Public Property DialogResult As DialogResult Implements IButtonControl.DialogResult
            Get
                Return _eDialogResult
            End Get
            Set(value As DialogResult)
                _eDialogResult = value
            End Set
        End Property

        Public Sub NotifyDefault(value As Boolean) Implements IButtonControl.NotifyDefault
            _lIsDefault = value
        End Sub

        Public Sub PerformClick() Implements IButtonControl.PerformClick
            If Enabled Then OnClick(EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            If _eDialogResult <> DialogResult.None Then
                Dim loForm As Form = FindForm()
                If loForm IsNot Nothing Then loForm.DialogResult = _eDialogResult
            End If
            MyBase.OnClick(e)
        End Sub

        Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
            MyBase.OnKeyUp(e)
            If Not e.Handled AndAlso (e.KeyCode = Keys.Space OrElse e.KeyCode = Keys.Enter) Then PerformClick()
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            _oElement.Text = Text
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim loRect As Rectangle = ClientRectangle
            PaintButton(e.Graphics, loRect)
        End Sub

        Friend Overridable Sub PaintButton(ByVal poGraphics As Graphics, ByVal poRect As Rectangle)
            ControlPaint.DrawButton(poGraphics, poRect, If(Enabled, ButtonState.Normal, ButtonState.Inactive))
            PaintContent(poGraphics, poRect)
        End Sub

        Friend Sub PaintContent(ByVal poGraphics As Graphics, ByVal poRect As Rectangle)
            If _oImage IsNot Nothing AndAlso DisplayStyle <> DisplayStyle.Text Then
                Dim lnY As Integer = poRect.Top + Math.Max(0, (poRect.Height - _oImage.Height) \ 2)
                poGraphics.DrawImage(_oImage, poRect.Left + 2, lnY, Math.Min(_oImage.Width, poRect.Width), Math.Min(_oImage.Height, poRect.Height))
            End If
            If DisplayStyle <> DisplayStyle.Image Then
                TextRenderer.DrawText(poGraphics, Text, Font, poRect, If(Enabled, ForeColor, SystemColors.GrayText),
                                      TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordBreak)
            End If
        End Sub
    End Class

    Public Class RadButton
        Inherits RadButtonBase
    End Class

    ''' <summary>A button that keeps a ToggleState; a click moves it on, and every change raises the events.</summary>
    Public Class RadToggleButton
        Inherits RadButtonBase

        Private _eToggleState As ToggleState = ToggleState.Off

        Public Event ToggleStateChanged As StateChangedEventHandler
        Public Event CheckStateChanged As EventHandler

        Friend Property IsThreeState As Boolean

        <Bindable(True)>
        Public Property ToggleState As ToggleState
            Get
                Return _eToggleState
            End Get
            Set(value As ToggleState)
                If value = _eToggleState Then Return
                _eToggleState = value
                Invalidate()
                OnToggleStateChanged(New StateChangedEventArgs(value))
                OnCheckStateChanged(EventArgs.Empty)
            End Set
        End Property

        <Bindable(True)>
        Friend Property IsChecked As Boolean
            Get
                Return _eToggleState = ToggleState.On
            End Get
            Set(value As Boolean)
                ToggleState = If(value, ToggleState.On, ToggleState.Off)
            End Set
        End Property

        <Bindable(True)>
        Public Property Checked As Boolean
            Get
                Return IsChecked
            End Get
            Set(value As Boolean)
                IsChecked = value
            End Set
        End Property

        Friend Overridable Sub OnToggleStateChanged(ByVal e As StateChangedEventArgs)
            RaiseEvent ToggleStateChanged(Me, e)
        End Sub

        Friend Overridable Sub OnCheckStateChanged(ByVal e As EventArgs)
            RaiseEvent CheckStateChanged(Me, e)
        End Sub

        ''' <summary>The state a click moves to.</summary>
        Friend Overridable Function NextState() As ToggleState
            Select Case _eToggleState
                Case ToggleState.Off : Return ToggleState.On
                Case ToggleState.On : Return If(IsThreeState, ToggleState.Indeterminate, ToggleState.Off)
            End Select
            Return ToggleState.Off
        End Function

        Protected Overrides Sub OnClick(e As EventArgs)
            ToggleState = NextState()
            MyBase.OnClick(e)
        End Sub

        Friend Overrides Sub PaintButton(poGraphics As Graphics, poRect As Rectangle)
            ControlPaint.DrawButton(poGraphics, poRect, If(Not Enabled, ButtonState.Inactive, If(_eToggleState = ToggleState.On, ButtonState.Pushed, ButtonState.Normal)))
            PaintContent(poGraphics, poRect)
        End Sub
    End Class

    Public Class RadCheckBox
        Inherits RadToggleButton

        Public Sub New()
            Size = New Size(100, 18)
        End Sub

        Friend Overrides Sub PaintButton(poGraphics As Graphics, poRect As Rectangle)
            Dim lnSide As Integer = Math.Min(13, poRect.Height)
            Dim loBox As New Rectangle(poRect.Left, poRect.Top + (poRect.Height - lnSide) \ 2, lnSide, lnSide)
            Dim leState As ButtonState = ButtonState.Normal
            If ToggleState = ToggleState.On Then leState = ButtonState.Checked
            If Not Enabled Then leState = leState Or ButtonState.Inactive
            ControlPaint.DrawCheckBox(poGraphics, loBox, leState)
            TextRenderer.DrawText(poGraphics, Text, Font, New Rectangle(loBox.Right + 4, poRect.Top, Math.Max(0, poRect.Width - lnSide - 4), poRect.Height),
                                  If(Enabled, ForeColor, SystemColors.GrayText), TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
        End Sub
    End Class

    ''' <summary>A radio button: a click turns it on, and turning on turns off the radio buttons beside it.</summary>
    Public Class RadRadioButton
        Inherits RadToggleButton

        Public Sub New()
            Size = New Size(110, 18)
        End Sub

        Friend Overrides Function NextState() As ToggleState
            Return ToggleState.On
        End Function

        Friend Overrides Sub OnToggleStateChanged(e As StateChangedEventArgs)
            If e.ToggleState = ToggleState.On AndAlso Parent IsNot Nothing Then
                For Each loSibling As Control In Parent.Controls
                    Dim loRadio As RadRadioButton = TryCast(loSibling, RadRadioButton)
                    If loRadio IsNot Nothing AndAlso loRadio IsNot Me Then loRadio.ToggleState = ToggleState.Off
                Next
            End If
            MyBase.OnToggleStateChanged(e)
        End Sub

        Friend Overrides Sub PaintButton(poGraphics As Graphics, poRect As Rectangle)
            Dim lnSide As Integer = Math.Min(13, poRect.Height)
            Dim loBox As New Rectangle(poRect.Left, poRect.Top + (poRect.Height - lnSide) \ 2, lnSide, lnSide)
            Dim leState As ButtonState = ButtonState.Normal
            If ToggleState = ToggleState.On Then leState = ButtonState.Checked
            If Not Enabled Then leState = leState Or ButtonState.Inactive
            ControlPaint.DrawRadioButton(poGraphics, loBox, leState)
            TextRenderer.DrawText(poGraphics, Text, Font, New Rectangle(loBox.Right + 4, poRect.Top, Math.Max(0, poRect.Width - lnSide - 4), poRect.Height),
                                  If(Enabled, ForeColor, SystemColors.GrayText), TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
        End Sub
    End Class

End Namespace
