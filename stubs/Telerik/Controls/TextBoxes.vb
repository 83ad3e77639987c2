' Stand-in for Telerik UI for WinForms (not the real product): RadTextBox and its elements,
' RadAutoCompleteBox, written from their callers in src/. The text box item hosts a real
' TextBox, so typing, focus and validation work as in WinForms.
Imports System.ComponentModel
Imports Telerik.WinControls
Imports Telerik.WinControls.Primitives

Namespace Global.Telerik.WinControls.UI

    ''' <summary>The text part of a text box: a real TextBox. TextChanging comes before each change, typed or set.</summary>
    Public Class RadTextBoxItem
        Inherits RadItem

        Private ReadOnly _oBox As TextBox
        Private _cLast As String = ""
        Private _lSetting As Boolean

        Friend Shadows Event KeyPress As KeyPressEventHandler
        Public Shadows Event KeyUp As KeyEventHandler
        Public Event LostFocus As EventHandler

        Public Sub New()
            _oBox = New TextBox()
            _oBox.BorderStyle = BorderStyle.FixedSingle
            AddHandler _oBox.TextChanged, AddressOf Box_TextChanged
            AddHandler _oBox.KeyPress, Sub(s, e) RaiseEvent KeyPress(Me, e)
            AddHandler _oBox.KeyUp, Sub(s, e) RaiseEvent KeyUp(Me, e)
            AddHandler _oBox.LostFocus, Sub(s, e) RaiseEvent LostFocus(Me, e)
            AddHandler _oBox.Click, Sub(s, e) OnClick(e)
        End Sub

        ''' <summary>The real TextBox that takes the input.</summary>
        Public ReadOnly Property HostedControl As TextBox
            Get
                Return _oBox
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                Return _oBox.Text
            End Get
            Set(value As String)
                If value Is Nothing Then value = ""
                If value = _oBox.Text Then Return
                Dim loArgs As New TextChangingEventArgs(value)
                OnTextChanging(loArgs)
                If loArgs.Cancel Then Return
                _lSetting = True
                Try
                    _oBox.Text = value
                Finally
                    _lSetting = False
                End Try
                _cLast = value
                OnTextChanged(EventArgs.Empty)
            End Set
        End Property

        ' Typed text: asked first through TextChanging, put back when cancelled.
        Private Sub Box_TextChanged(sender As Object, e As EventArgs)
            If _lSetting Then Return
            Dim lcNew As String = _oBox.Text
            If lcNew = _cLast Then Return
            Dim loArgs As New TextChangingEventArgs(lcNew)
            OnTextChanging(loArgs)
            If loArgs.Cancel Then
                Dim lnCaret As Integer = Math.Max(0, _oBox.SelectionStart - (lcNew.Length - _cLast.Length))
                _lSetting = True
                Try
                    _oBox.Text = _cLast
                    _oBox.SelectionStart = Math.Min(lnCaret, _cLast.Length)
                Finally
                    _lSetting = False
                End Try
                Return
            End If
            _cLast = lcNew
            OnTextChanged(EventArgs.Empty)
        End Sub

        Public Overridable Property MaxLength As Integer
            Get
                Return _oBox.MaxLength
            End Get
            Set(value As Integer)
                _oBox.MaxLength = If(value <= 0, 32767, value)
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return _oBox.ReadOnly
            End Get
            Set(value As Boolean)
                _oBox.ReadOnly = value
            End Set
        End Property

        Friend Property Multiline As Boolean
            Get
                Return _oBox.Multiline
            End Get
            Set(value As Boolean)
                _oBox.Multiline = value
            End Set
        End Property

        Friend Property AcceptsReturn As Boolean
            Get
                Return _oBox.AcceptsReturn
            End Get
            Set(value As Boolean)
                _oBox.AcceptsReturn = value
            End Set
        End Property

        Friend Property PasswordChar As Char
            Get
                Return _oBox.PasswordChar
            End Get
            Set(value As Char)
                _oBox.PasswordChar = value
            End Set
        End Property

        Friend Property NullText As String

        Public Sub SelectAll()
            _oBox.SelectAll()
        End Sub

        Public Overrides Property Font As Font
            Get
                Return _oBox.Font
            End Get
            Set(value As Font)
                If value IsNot Nothing Then _oBox.Font = value
            End Set
        End Property

        Public Overrides Property ForeColor As Color
            Get
                Return _oBox.ForeColor
            End Get
            Set(value As Color)
                _oBox.ForeColor = value
            End Set
        End Property

        Public Overrides Property BackColor As Color
            Get
                Return _oBox.BackColor
            End Get
            Set(value As Color)
                If value.A = 255 Then _oBox.BackColor = value
            End Set
        End Property

        Public Overrides Property Enabled As Boolean
            Get
                Return _oBox.Enabled
            End Get
            Set(value As Boolean)
                _oBox.Enabled = value
            End Set
        End Property
    End Class

    ''' <summary>The element of a text box: fill, border and the text item.</summary>
    Public Class RadTextBoxElement
        Inherits RadItem

        Public Sub New()
            Me.New(New RadTextBoxItem())
        End Sub

        Friend Sub New(ByVal poItem As RadTextBoxItem)
            TextBoxItem = poItem
            Children.Add(Fill)
            Children.Add(poItem)
            Children.Add(Border)
        End Sub

        Public ReadOnly Property TextBoxItem As RadTextBoxItem
        Public ReadOnly Property Fill As New FillPrimitive()
        Public ReadOnly Property Border As New BorderPrimitive()
        Friend Property ShowBorder As Boolean = True

        Public Overrides Property Text As String
            Get
                Return TextBoxItem.Text
            End Get
            Set(value As String)
                TextBoxItem.Text = value
            End Set
        End Property
    End Class

    ''' <summary>A text box: the text item's TextBox is hosted inside and its events are this control's.</summary>
    Public Class RadTextBoxBase
        Inherits RadControl

        Private ReadOnly _oElement As RadTextBoxElement

        Public Event TextChanging As TextChangingEventHandler

        Public Sub New()
            Me.New(New RadTextBoxElement())
        End Sub

        Friend Sub New(ByVal poElement As RadTextBoxElement)
            _oElement = poElement
            RootElement.Children.Add(poElement)
            AddHandler poElement.TextBoxItem.TextChanging, AddressOf Item_TextChanging
            AddHandler poElement.TextBoxItem.TextChanged, AddressOf Item_TextChanged
            HostControl(poElement.TextBoxItem.HostedControl)
            Size = New Size(100, 20)
        End Sub

        Friend ReadOnly Property BaseTextBoxElement As RadTextBoxElement
            Get
                Return _oElement
            End Get
        End Property

        Private Sub Item_TextChanging(sender As Object, e As TextChangingEventArgs)
            OnTextChanging(e)
        End Sub

        Private Sub Item_TextChanged(sender As Object, e As EventArgs)
            OnTextChanged(e)
        End Sub

        Friend Overridable Sub OnTextChanging(ByVal e As TextChangingEventArgs)
            RaiseEvent TextChanging(Me, e)
        End Sub

        <Bindable(True)>
        Public Overrides Property Text As String
            Get
                Return _oElement.TextBoxItem.Text
            End Get
            Set(value As String)
                _oElement.TextBoxItem.Text = value
            End Set
        End Property

        Public Property Multiline As Boolean
            Get
                Return _oElement.TextBoxItem.Multiline
            End Get
            Set(value As Boolean)
                If value = _oElement.TextBoxItem.Multiline Then Return
                _oElement.TextBoxItem.Multiline = value
            End Set
        End Property

        Public Property AcceptsReturn As Boolean
            Get
                Return _oElement.TextBoxItem.AcceptsReturn
            End Get
            Set(value As Boolean)
                _oElement.TextBoxItem.AcceptsReturn = value
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return _oElement.TextBoxItem.ReadOnly
            End Get
            Set(value As Boolean)
                If value = _oElement.TextBoxItem.ReadOnly Then Return
                _oElement.TextBoxItem.ReadOnly = value
                OnReadOnlyChanged(EventArgs.Empty)
            End Set
        End Property

        Protected Overridable Sub OnReadOnlyChanged(ByVal e As EventArgs)
        End Sub

        Public Property MaxLength As Integer
            Get
                Return _oElement.TextBoxItem.MaxLength
            End Get
            Set(value As Integer)
                _oElement.TextBoxItem.MaxLength = value
            End Set
        End Property

        Public Property PasswordChar As Char
            Get
                Return _oElement.TextBoxItem.PasswordChar
            End Get
            Set(value As Char)
                _oElement.TextBoxItem.PasswordChar = value
            End Set
        End Property

        Public Property NullText As String
            Get
                Return _oElement.TextBoxItem.NullText
            End Get
            Set(value As String)
                _oElement.TextBoxItem.NullText = value
            End Set
        End Property

        Friend Sub Clear()
            Text = ""
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            _oElement.TextBoxItem.Font = Font
        End Sub

        ' Button elements put into the text box element (an eye button, say) are shown as small
        ' buttons at the right; pressing one is a mouse press on the element.
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            For Each loButton As RadButtonElement In FindButtons(_oElement)
                Controls.Add(New ElementButton(loButton))
            Next
        End Sub

        Private Shared Function FindButtons(ByVal poParent As RadElement) As List(Of RadButtonElement)
            Dim laResult As New List(Of RadButtonElement)
            For Each loChild As RadElement In poParent.Children
                If TypeOf loChild Is RadButtonElement Then
                    laResult.Add(CType(loChild, RadButtonElement))
                Else
                    laResult.AddRange(FindButtons(loChild))
                End If
            Next
            Return laResult
        End Function

        Private Class ElementButton
            Inherits Control

            Private ReadOnly _oElement As RadButtonElement

            Public Sub New(ByVal poElement As RadButtonElement)
                _oElement = poElement
                SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
                SetStyle(ControlStyles.Selectable, False)
                Dock = DockStyle.Right
                Width = Math.Max(20, poElement.Size.Width)
                Cursor = Cursors.Hand
                AddHandler poElement.PropertyChanged, Sub(s, e) Invalidate()
            End Sub

            Protected Overrides Sub OnPaint(e As PaintEventArgs)
                MyBase.OnPaint(e)
                If _oElement.Image IsNot Nothing Then
                    e.Graphics.DrawImage(_oElement.Image, (Width - _oElement.Image.Width) \ 2, (Height - _oElement.Image.Height) \ 2)
                End If
            End Sub

            Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
                MyBase.OnMouseDown(e)
                _oElement.DoMouseDown(e)
            End Sub

            Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
                MyBase.OnMouseUp(e)
                _oElement.DoMouseUp(e)
            End Sub
        End Class

        Protected Overrides Sub OnForeColorChanged(e As EventArgs)
            MyBase.OnForeColorChanged(e)
            _oElement.TextBoxItem.ForeColor = ForeColor
        End Sub

        Protected Overrides Sub OnBackColorChanged(e As EventArgs)
            MyBase.OnBackColorChanged(e)
            _oElement.TextBoxItem.BackColor = BackColor
        End Sub
    End Class

    Public Class RadTextBox
        Inherits RadTextBoxBase

        Public ReadOnly Property TextBoxElement As RadTextBoxElement
            Get
                Return BaseTextBoxElement
            End Get
        End Property
    End Class

    ''' <summary>An auto-complete box (plain here: a text box).</summary>
    Public Class RadAutoCompleteBox
        Inherits RadTextBoxBase
    End Class

End Namespace
