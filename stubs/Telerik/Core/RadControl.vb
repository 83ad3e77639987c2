' Stand-in for Telerik UI for WinForms (not the real product): the base control and element
' types, written from their callers in src/. Controls derive from System.Windows.Forms types so
' that they show and take input under Mono.
Imports System.ComponentModel
Imports System.Collections.ObjectModel

Namespace Global.Telerik.WinControls

    Public Enum ElementVisibility
        Visible
        Collapsed
    End Enum

    ''' <summary>The element tree of a control: its root element and the control that hosts it.</summary>
    Public Class ComponentThemableElementTree
        Friend Sub New(ByVal poControl As Control)
            Control = poControl
            RootElement = New RootRadElement(Me)
        End Sub
        Public ReadOnly Property Control As Control
        Friend ReadOnly Property RootElement As RootRadElement
    End Class

    ''' <summary>Children of an element; adding one sets its parent.</summary>
    Public Class RadElementCollection
        Inherits Collection(Of RadElement)
        Private ReadOnly _oOwner As RadElement
        Friend Sub New(ByVal poOwner As RadElement)
            _oOwner = poOwner
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As RadElement)
            MyBase.InsertItem(index, item)
            If item IsNot Nothing Then item.SetParent(_oOwner)
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            Dim loItem As RadElement = Me(index)
            MyBase.RemoveItem(index)
            If loItem IsNot Nothing Then loItem.SetParent(Nothing)
        End Sub
    End Class

    ''' <summary>A light-weight visual part of a control; it keeps what is set on it.</summary>
    Public Class RadElement
        Implements IDisposable

        Private _oElementTree As ComponentThemableElementTree
        Private _oParent As RadElement
        Private _oChildren As RadElementCollection
        Private _cText As String = ""

        Friend Event PropertyChanged As PropertyChangedEventHandler
        Public Event MouseDown As MouseEventHandler
        Public Event MouseUp As MouseEventHandler
        Friend Event TextChanged As EventHandler

        Public Sub New()
            _oChildren = New RadElementCollection(Me)
            InitializeFields()
            CreateChildElements()
        End Sub

        ''' <summary>Called first by the constructor; derived elements set their defaults here.</summary>
        Protected Overridable Sub InitializeFields()
        End Sub

        ''' <summary>Called by the constructor after InitializeFields; derived elements add their children here.</summary>
        Protected Overridable Sub CreateChildElements()
        End Sub

        Protected Overridable Function MeasureOverride(ByVal availableSize As SizeF) As SizeF
            Return New SizeF(Math.Min(availableSize.Width, Size.Width), Math.Min(availableSize.Height, Size.Height))
        End Function

        Public ReadOnly Property Children As RadElementCollection
            Get
                Return _oChildren
            End Get
        End Property

        Public Property Visibility As ElementVisibility = ElementVisibility.Visible
        Private _lEnabled As Boolean = True

        Public Overridable Property Enabled As Boolean
            Get
                Return _lEnabled
            End Get
            Set(value As Boolean)
                _lEnabled = value
            End Set
        End Property

        Public Property Name As String
        Public Overridable Property Font As Font
        Public Overridable Property ForeColor As Color
        Public Overridable Property BackColor As Color
        Public Overridable Property Size As Size
        Public Property MinSize As Size
        Public Property MaxSize As Size
        Public Property Margin As Padding
        Public Property ToolTipText As String
        Public Property ShouldPaint As Boolean = True

        Public Overridable Property Text As String
            Get
                Return _cText
            End Get
            Set(value As String)
                If value Is Nothing Then value = ""
                If _cText = value Then Return
                _cText = value
                OnTextChanged(EventArgs.Empty)
            End Set
        End Property

        Friend Overridable Sub OnTextChanged(ByVal e As EventArgs)
            RaiseEvent TextChanged(Me, e)
        End Sub

        Public ReadOnly Property DesignMode As Boolean
            Get
                Return False
            End Get
        End Property

        Public Property ElementTree As ComponentThemableElementTree
            Get
                If _oElementTree Is Nothing AndAlso _oParent IsNot Nothing Then Return _oParent.ElementTree
                Return _oElementTree
            End Get
            Set(value As ComponentThemableElementTree)
                _oElementTree = value
            End Set
        End Property

        Public ReadOnly Property Parent As RadElement
            Get
                Return _oParent
            End Get
        End Property

        Friend Sub SetParent(ByVal poParent As RadElement)
            _oParent = poParent
        End Sub

        Friend Overridable Sub Invalidate()
        End Sub

        Friend Sub RaisePropertyChanged(ByVal pcName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pcName))
        End Sub

        ' Mouse input from the control that shows this element.
        Friend Sub DoMouseDown(ByVal e As MouseEventArgs)
            OnMouseDown(e)
        End Sub

        Friend Sub DoMouseUp(ByVal e As MouseEventArgs)
            OnMouseUp(e)
        End Sub

        Friend Overridable Sub OnMouseDown(ByVal e As MouseEventArgs)
            RaiseEvent MouseDown(Me, e)
        End Sub

        Friend Overridable Sub OnMouseUp(ByVal e As MouseEventArgs)
            RaiseEvent MouseUp(Me, e)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub

        Friend Overridable Sub Dispose(ByVal disposing As Boolean)
        End Sub
    End Class

    Public Class RootRadElement
        Inherits RadElement
        Friend Sub New(ByVal poTree As ComponentThemableElementTree)
            ElementTree = poTree
        End Sub
        Public Property ApplyShapeToControl As Boolean
        Public Property UseDefaultDisabledPaint As Boolean = True
    End Class

    ''' <summary>An element that can be clicked, such as a menu item.</summary>
    Public Class RadItem
        Inherits RadElement
        Public Event Click As EventHandler
        Public Event TextChanging As TextChangingEventHandler
        Private _oImage As Image

        Public Property Image As Image
            Get
                Return _oImage
            End Get
            Set(value As Image)
                _oImage = value
                RaisePropertyChanged("Image")
            End Set
        End Property

        Public Property Alignment As ContentAlignment
        Public Property TextAlignment As ContentAlignment = ContentAlignment.MiddleLeft
        Public Property DisplayStyle As DisplayStyle = DisplayStyle.ImageAndText
        Public Property AccessibleName As String
        Public Property AccessibleDescription As String

        Public Overridable Sub PerformClick()
            OnClick(EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnClick(ByVal e As EventArgs)
            RaiseEvent Click(Me, e)
        End Sub

        ''' <summary>Text changes raise TextChanging first; a cancelled change is not made.</summary>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                If value Is Nothing Then value = ""
                If value = MyBase.Text Then Return
                Dim loArgs As New TextChangingEventArgs(value)
                OnTextChanging(loArgs)
                If loArgs.Cancel Then Return
                MyBase.Text = value
            End Set
        End Property

        Friend Overridable Sub OnTextChanging(ByVal e As TextChangingEventArgs)
            RaiseEvent TextChanging(Me, e)
        End Sub
    End Class

    ''' <summary>Arguments of a text change about to happen; Cancel keeps the old text.</summary>
    Public Class TextChangingEventArgs
        Inherits CancelEventArgs
        Friend Sub New(ByVal pcNewValue As String)
            NewValue = pcNewValue
        End Sub
        Public ReadOnly Property NewValue As String
    End Class

    Public Delegate Sub TextChangingEventHandler(ByVal sender As Object, ByVal e As TextChangingEventArgs)

    Public Enum DisplayStyle
        Text
        Image
        ImageAndText
    End Enum

    ''' <summary>Arguments of an element's property change.</summary>
    Public Class RadPropertyChangedEventArgs
        Inherits EventArgs
        Friend Sub New(ByVal poProperty As RadProperty, ByVal poNewValue As Object)
            [Property] = poProperty
            NewValue = poNewValue
        End Sub
        Public ReadOnly Property [Property] As RadProperty
        Public ReadOnly Property NewValue As Object
    End Class

    ''' <summary>Names a property of an element or column.</summary>
    Public Class RadProperty
        Friend Sub New(ByVal pcName As String)
            Name = pcName
        End Sub
        Public ReadOnly Property Name As String
    End Class

    ''' <summary>Base of the stand-in controls: an ordinary WinForms control with an element tree.</summary>
    Public Class RadControl
        Inherits Control
        Implements ISupportInitialize

        Private _oElementTree As ComponentThemableElementTree
        Private _cThemeClassName As String
        Private _nInitCount As Integer

        Public Event Initialized As EventHandler

        Public Sub New()
            AddHandler DataBindings.CollectionChanged, AddressOf Bindings_CollectionChanged
        End Sub

        Friend ReadOnly Property ElementTree As ComponentThemableElementTree
            Get
                If _oElementTree Is Nothing Then _oElementTree = New ComponentThemableElementTree(Me)
                Return _oElementTree
            End Get
        End Property

        Public ReadOnly Property RootElement As RootRadElement
            Get
                Return ElementTree.RootElement
            End Get
        End Property

        Public Overridable Property ThemeClassName As String
            Get
                If _cThemeClassName Is Nothing Then Return Me.GetType().FullName
                Return _cThemeClassName
            End Get
            Set(value As String)
                _cThemeClassName = value
            End Set
        End Property

#Region "Bound lists"
        ' WinForms on .NET empties a bound text when its list becomes empty (a cleared record);
        ' Mono keeps showing the last value, so the stand-in controls empty it themselves.
        Private Sub Bindings_CollectionChanged(sender As Object, e As CollectionChangeEventArgs)
            Dim loBinding As Binding = TryCast(e.Element, Binding)
            If e.Action = CollectionChangeAction.Add AndAlso loBinding IsNot Nothing AndAlso TypeOf loBinding.DataSource Is IBindingList Then
                AddHandler DirectCast(loBinding.DataSource, IBindingList).ListChanged, AddressOf BoundList_ListChanged
            End If
        End Sub

        Private Sub BoundList_ListChanged(sender As Object, e As ListChangedEventArgs)
            If IsDisposed OrElse DirectCast(sender, IBindingList).Count > 0 Then Return
            For Each loBinding As Binding In DataBindings
                If loBinding.DataSource Is sender Then
                    Dim loProperty As PropertyDescriptor = TypeDescriptor.GetProperties(Me).Find(loBinding.PropertyName, False)
                    If loProperty IsNot Nothing AndAlso loProperty.PropertyType Is GetType(String) Then loProperty.SetValue(Me, Nothing)
                End If
            Next
        End Sub
#End Region

        Public ReadOnly Property IsDesignMode As Boolean
            Get
                Return DesignMode
            End Get
        End Property

        Friend ReadOnly Property IsInitializing As Boolean
            Get
                Return _nInitCount > 0
            End Get
        End Property

        Public Property AllowShowFocusCues As Boolean

        Public Overridable Sub BeginInit() Implements ISupportInitialize.BeginInit
            _nInitCount += 1
        End Sub

        Public Overridable Sub EndInit() Implements ISupportInitialize.EndInit
            If _nInitCount > 0 Then _nInitCount -= 1
            If _nInitCount = 0 Then OnInitialized(EventArgs.Empty)
        End Sub

        Friend Overridable Sub OnInitialized(ByVal e As EventArgs)
            RaiseEvent Initialized(Me, e)
        End Sub

#Region "Hosted control"
        ' A control that takes real input (a TextBox, a ListBox...) sits inside, docked. Its focus,
        ' key and validation events are raised as this control's, as a WinForms user expects.
        Private _oHosted As Control
        Private _lForwarding As Boolean

        Friend Sub HostControl(ByVal poInner As Control)
            _oHosted = poInner
            ' Tab moves into the hosted control, never stops on this one.
            SetStyle(ControlStyles.Selectable, False)
            poInner.Dock = DockStyle.Fill
            Controls.Add(poInner)
            AddHandler poInner.KeyDown, AddressOf Hosted_KeyDown
            AddHandler poInner.KeyPress, AddressOf Hosted_KeyPress
            AddHandler poInner.KeyUp, AddressOf Hosted_KeyUp
            AddHandler poInner.PreviewKeyDown, AddressOf Hosted_PreviewKeyDown
            AddHandler poInner.GotFocus, AddressOf Hosted_GotFocus
            AddHandler poInner.LostFocus, AddressOf Hosted_LostFocus
            AddHandler poInner.Validating, AddressOf Hosted_Validating
            AddHandler poInner.Validated, AddressOf Hosted_Validated
            AddHandler poInner.Click, AddressOf Hosted_Click
            AddHandler poInner.DoubleClick, AddressOf Hosted_DoubleClick
            AddHandler poInner.MouseDown, AddressOf Hosted_MouseDown
            AddHandler poInner.MouseUp, AddressOf Hosted_MouseUp
        End Sub

        Private Sub Hosted_KeyDown(sender As Object, e As KeyEventArgs)
            OnKeyDown(e)
        End Sub

        Private Sub Hosted_KeyPress(sender As Object, e As KeyPressEventArgs)
            OnKeyPress(e)
        End Sub

        Private Sub Hosted_KeyUp(sender As Object, e As KeyEventArgs)
            OnKeyUp(e)
        End Sub

        Private Sub Hosted_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
            OnPreviewKeyDown(e)
        End Sub

        Private Sub Hosted_Click(sender As Object, e As EventArgs)
            OnClick(e)
        End Sub

        Private Sub Hosted_DoubleClick(sender As Object, e As EventArgs)
            OnDoubleClick(e)
        End Sub

        Private Sub Hosted_MouseDown(sender As Object, e As MouseEventArgs)
            OnMouseDown(e)
        End Sub

        Private Sub Hosted_MouseUp(sender As Object, e As MouseEventArgs)
            OnMouseUp(e)
        End Sub

        Private Sub Hosted_GotFocus(sender As Object, e As EventArgs)
            Forward(AddressOf OnGotFocus, e)
        End Sub

        Private Sub Hosted_LostFocus(sender As Object, e As EventArgs)
            Forward(AddressOf OnLostFocus, e)
        End Sub

        Private Sub Hosted_Validating(sender As Object, e As CancelEventArgs)
            _lForwarding = True
            Try
                OnValidating(e)
            Finally
                _lForwarding = False
            End Try
        End Sub

        Private Sub Hosted_Validated(sender As Object, e As EventArgs)
            Forward(AddressOf OnValidated, e)
        End Sub

        Private Sub Forward(ByVal poMethod As Action(Of EventArgs), ByVal e As EventArgs)
            _lForwarding = True
            Try
                poMethod(e)
            Finally
                _lForwarding = False
            End Try
        End Sub

        ' With a hosted control, focus goes on to it, and only its own focus and validation
        ' events are raised as this control's (never twice).
        Protected Overrides Sub OnGotFocus(e As EventArgs)
            If _oHosted IsNot Nothing AndAlso Not _lForwarding Then
                If _oHosted.CanFocus Then _oHosted.Focus()
                Return
            End If
            MyBase.OnGotFocus(e)
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            If _oHosted IsNot Nothing AndAlso Not _lForwarding Then Return
            MyBase.OnLostFocus(e)
        End Sub

        Protected Overrides Sub OnValidating(e As CancelEventArgs)
            If _oHosted IsNot Nothing AndAlso Not _lForwarding Then Return
            MyBase.OnValidating(e)
        End Sub

        Protected Overrides Sub OnValidated(e As EventArgs)
            If _oHosted IsNot Nothing AndAlso Not _lForwarding Then Return
            MyBase.OnValidated(e)
        End Sub

        Protected Overrides Sub [Select](directed As Boolean, forward As Boolean)
            If _oHosted IsNot Nothing Then
                _oHosted.Select()
                Return
            End If
            MyBase.Select(directed, forward)
        End Sub

        Public Overrides ReadOnly Property Focused As Boolean
            Get
                If _oHosted IsNot Nothing Then Return _oHosted.Focused
                Return MyBase.Focused
            End Get
        End Property
#End Region
    End Class

End Namespace
