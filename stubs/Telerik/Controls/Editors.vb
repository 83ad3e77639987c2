' Stand-in for Telerik UI for WinForms (not the real product): spin editor, date and time
' pickers, calendar and color box, written from their callers in src/. Each hosts a real text
' box (or MonthCalendar) for input.
Imports System.ComponentModel
Imports System.Globalization
Imports Telerik.WinControls

Namespace Global.Telerik.WinControls.UI

    Public Class RadSpinElement
        Inherits RadTextBoxElement
    End Class

    ''' <summary>A number box: Up/Down step by Increment; leaving it reads the typed number.</summary>
    Public Class RadSpinEditor
        Inherits RadTextBoxBase

        Private _nValue As Decimal
        Private _nMinimum As Decimal = 0D
        Private _nMaximum As Decimal = 100D
        Private _nDecimalPlaces As Integer
        Private _lThousandsSeparator As Boolean

        Public Sub New()
            MyBase.New(New RadSpinElement())
            AddHandler SpinElement.TextBoxItem.LostFocus, Sub(s, e) CommitText()
            WriteValue()
        End Sub

        Public ReadOnly Property SpinElement As RadSpinElement
            Get
                Return CType(BaseTextBoxElement, RadSpinElement)
            End Get
        End Property

        Friend Property Increment As Decimal = 1D
        Public Property Maximum As Decimal
            Get
                Return _nMaximum
            End Get
            Set(value As Decimal)
                _nMaximum = value
                If _nMinimum > value Then _nMinimum = value
                If _nValue > value Then Me.Value = value
            End Set
        End Property

        Public Property DecimalPlaces As Integer
            Get
                Return _nDecimalPlaces
            End Get
            Set(value As Integer)
                _nDecimalPlaces = Math.Max(0, value)
                WriteValue()
            End Set
        End Property

        Public Property ThousandsSeparator As Boolean
            Get
                Return _lThousandsSeparator
            End Get
            Set(value As Boolean)
                _lThousandsSeparator = value
                WriteValue()
            End Set
        End Property

        <Bindable(True)>
        Public Property Value As Decimal
            Get
                Return _nValue
            End Get
            Set(value As Decimal)
                value = Math.Max(_nMinimum, Math.Min(_nMaximum, value))
                If value = _nValue Then
                    WriteValue()
                    Return
                End If
                _nValue = value
                WriteValue()
            End Set
        End Property

        Friend Sub PerformStep(ByVal pnStep As Decimal)
            Value = _nValue + pnStep
        End Sub

        Private Sub WriteValue()
            Dim lcFormat As String = If(_lThousandsSeparator, "N", "F") & _nDecimalPlaces.ToString()
            SpinElement.TextBoxItem.Text = _nValue.ToString(lcFormat, CultureInfo.CurrentCulture)
        End Sub

        Private Sub CommitText()
            Dim lnValue As Decimal
            If Decimal.TryParse(SpinElement.TextBoxItem.Text, NumberStyles.Number, CultureInfo.CurrentCulture, lnValue) Then
                Value = lnValue
            Else
                WriteValue()
            End If
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled OrElse [ReadOnly] Then Return
            If e.KeyCode = Keys.Up Then
                CommitText()
                PerformStep(Increment)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Down Then
                CommitText()
                PerformStep(-Increment)
                e.Handled = True
            End If
        End Sub
    End Class

    Public Enum HeaderNavigationMode
        Zoom
        Auto
    End Enum

    ''' <summary>A month calendar (a hosted MonthCalendar).</summary>
    Public Class RadCalendar
        Inherits RadControl

        Private ReadOnly _oCalendar As MonthCalendar
        Private _oCulture As CultureInfo

        Public Sub New()
            _oCalendar = New MonthCalendar()
            _oCalendar.MaxSelectionCount = 1
            HostControl(_oCalendar)
            Size = New Size(230, 170)
        End Sub

        Public Property HeaderNavigationMode As HeaderNavigationMode = HeaderNavigationMode.Zoom

        Public Property Culture As CultureInfo
            Get
                If _oCulture Is Nothing Then _oCulture = CType(CultureInfo.CurrentCulture.Clone(), CultureInfo)
                Return _oCulture
            End Get
            Set(value As CultureInfo)
                _oCulture = value
            End Set
        End Property

        Public Property FocusedDate As DateTime
            Get
                Return _oCalendar.SelectionStart
            End Get
            Set(value As DateTime)
                If value < _oCalendar.MinDate Then value = _oCalendar.MinDate
                If value > _oCalendar.MaxDate Then value = _oCalendar.MaxDate
                _oCalendar.SetDate(value)
            End Set
        End Property

    End Class

    ''' <summary>The part of a date picker that reads typed text and drops down a calendar.</summary>
    Public MustInherit Class RadDateTimePickerBehaviorBase
        Friend Sub New(ByVal poElement As RadDateTimePickerElement)
            DateTimePickerElement = poElement
        End Sub

        Public ReadOnly Property DateTimePickerElement As RadDateTimePickerElement

        Public ReadOnly Property TextBoxElement As RadMaskedEditBoxElement
            Get
                Return DateTimePickerElement.TextBoxElement
            End Get
        End Property

        Public ReadOnly Property Calendar As RadCalendar
            Get
                Return DateTimePickerElement.Calendar
            End Get
        End Property
    End Class

    ''' <summary>The calendar behaviour: leaving the text box reads the typed date (MaskBox_LostFocus).</summary>
    Public Class RadDateTimePickerCalendar
        Inherits RadDateTimePickerBehaviorBase

        Friend Sub New(ByVal poElement As RadDateTimePickerElement)
            MyBase.New(poElement)
            AddHandler poElement.TextBoxElement.TextBoxItem.LostFocus, AddressOf MaskBox_LostFocus
        End Sub

        ' Empty text clears the value; a date in the element's format (or any date the culture
        ' reads) becomes the value; anything else puts back the current value's text.
        Private Sub MaskBox_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
            Dim loElement As RadDateTimePickerElement = DateTimePickerElement
            Dim lcText As String = loElement.TextBoxElement.TextBoxItem.Text.Trim()
            If lcText = "" Then
                loElement.Value = Nothing
                Return
            End If
            Dim ldDate As DateTime
            If DateTime.TryParseExact(lcText, loElement.DisplayFormat, loElement.Culture, DateTimeStyles.None, ldDate) OrElse
               DateTime.TryParse(lcText, loElement.Culture, DateTimeStyles.None, ldDate) Then
                loElement.Value = ldDate
            Else
                loElement.WriteText()
            End If
        End Sub
    End Class

    ''' <summary>The element of a date picker: value, formats, the text box and the calendar.</summary>
    Public Class RadDateTimePickerElement
        Inherits LightVisualElement

        Private _oValue As DateTime?
        Private _oCalendar As RadCalendar
        Private _oTextBoxElement As RadMaskedEditBoxElement
        Private _oBehavior As RadDateTimePickerBehaviorBase
        Private _eFormat As DateTimePickerFormat = DateTimePickerFormat.Long
        Private _cCustomFormat As String
        Private _cNullText As String

        Private _lWriting As Boolean

        Public Sub New()
            _oTextBoxElement = New RadMaskedEditBoxElement()
            _oTextBoxElement.MaskType = MaskType.DateTime
            Children.Add(_oTextBoxElement)
            _oBehavior = New RadDateTimePickerCalendar(Me)
            AddHandler _oTextBoxElement.TextBoxItem.TextChanged, AddressOf Item_TextChanged
        End Sub

        ' Typed text that reads whole in the display format becomes the value at once (the text
        ' is left as typed); a part of a date typed so far does not.
        Private Sub Item_TextChanged(sender As Object, e As EventArgs)
            If _lWriting Then Return
            Dim lcText As String = _oTextBoxElement.TextBoxItem.Text.Trim()
            Dim ldDate As DateTime
            If lcText = "" Then Return
            If DateTime.TryParseExact(lcText, DisplayFormat, Culture, DateTimeStyles.None, ldDate) Then
                If Nullable.Equals(_oValue, ldDate) Then Return
                _lWriting = True
                Try
                    Value = ldDate
                Finally
                    _lWriting = False
                End Try
            End If
        End Sub

        Public ReadOnly Property TextBoxElement As RadMaskedEditBoxElement
            Get
                Return _oTextBoxElement
            End Get
        End Property

        Public ReadOnly Property Calendar As RadCalendar
            Get
                If _oCalendar Is Nothing Then _oCalendar = New RadCalendar()
                Return _oCalendar
            End Get
        End Property

        Public ReadOnly Property CurrentBehavior As RadDateTimePickerBehaviorBase
            Get
                Return _oBehavior
            End Get
        End Property

        Public Function GetCurrentBehavior() As RadDateTimePickerBehaviorBase
            Return _oBehavior
        End Function

        ''' <summary>The calendar's culture formats and reads the dates.</summary>
        Friend Property Culture As CultureInfo
            Get
                Return Calendar.Culture
            End Get
            Set(value As CultureInfo)
                Calendar.Culture = value
                WriteText()
            End Set
        End Property

        Friend Property Format As DateTimePickerFormat
            Get
                Return _eFormat
            End Get
            Set(value As DateTimePickerFormat)
                _eFormat = value
                WriteText()
            End Set
        End Property

        Friend Property CustomFormat As String
            Get
                Return _cCustomFormat
            End Get
            Set(value As String)
                _cCustomFormat = value
                WriteText()
            End Set
        End Property

        Public Property NullText As String
            Get
                Return _cNullText
            End Get
            Set(value As String)
                _cNullText = value
                _oTextBoxElement.TextBoxItem.NullText = value
            End Set
        End Property

        Friend ReadOnly Property DisplayFormat As String
            Get
                Select Case _eFormat
                    Case DateTimePickerFormat.Short : Return Culture.DateTimeFormat.ShortDatePattern
                    Case DateTimePickerFormat.Time : Return Culture.DateTimeFormat.LongTimePattern
                    Case DateTimePickerFormat.Custom
                        If Not String.IsNullOrEmpty(_cCustomFormat) Then Return _cCustomFormat
                End Select
                Return Culture.DateTimeFormat.LongDatePattern
            End Get
        End Property

        Public Property Value As DateTime?
            Get
                Return _oValue
            End Get
            Set(value As DateTime?)
                If Nullable.Equals(value, _oValue) Then
                    WriteText()
                    Return
                End If
                _oValue = value
                WriteText()
            End Set
        End Property

        Friend Sub SetToNullValue()
            Value = Nothing
        End Sub

        Friend Sub WriteText()
            If _lWriting Then Return
            _lWriting = True
            Try
                _oTextBoxElement.TextBoxItem.Text = If(_oValue.HasValue, _oValue.Value.ToString(DisplayFormat, Culture), "")
            Finally
                _lWriting = False
            End Try
        End Sub
    End Class

    ''' <summary>A date picker: type a date, or drop down a calendar with Alt+Down or F4.</summary>
    Public Class RadDateTimePicker
        Inherits RadControl

        Private ReadOnly _oElement As RadDateTimePickerElement
        Private _oDropDown As ToolStripDropDown

        Public Event Opening As CancelEventHandler

        Public Sub New()
            _oElement = New RadDateTimePickerElement()
            RootElement.Children.Add(_oElement)
            AddHandler _oElement.TextBoxElement.TextBoxItem.TextChanged, Sub(s, e) OnTextChanged(e)
            HostControl(_oElement.TextBoxElement.TextBoxItem.HostedControl)
            Size = New Size(164, 20)
        End Sub

        Public ReadOnly Property DateTimePickerElement As RadDateTimePickerElement
            Get
                Return _oElement
            End Get
        End Property

        ''' <summary>The date, or DateTime.MinValue while empty; MinValue sets it empty.</summary>
        <Bindable(True)>
        Public Property Value As DateTime
            Get
                Return If(_oElement.Value, DateTime.MinValue)
            End Get
            Set(value As DateTime)
                If value = DateTime.MinValue Then _oElement.Value = Nothing Else _oElement.Value = value
            End Set
        End Property

        <Bindable(True)>
        Public Property NullableValue As DateTime?
            Get
                Return _oElement.Value
            End Get
            Set(value As DateTime?)
                _oElement.Value = value
            End Set
        End Property

        Public Property Format As DateTimePickerFormat
            Get
                Return _oElement.Format
            End Get
            Set(value As DateTimePickerFormat)
                _oElement.Format = value
            End Set
        End Property

        Public Property CustomFormat As String
            Get
                Return _oElement.CustomFormat
            End Get
            Set(value As String)
                _oElement.CustomFormat = value
            End Set
        End Property

        Public Property NullText As String
            Get
                Return _oElement.NullText
            End Get
            Set(value As String)
                _oElement.NullText = value
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                Return _oElement.TextBoxElement.TextBoxItem.Text
            End Get
            Set(value As String)
                _oElement.TextBoxElement.TextBoxItem.Text = value
            End Set
        End Property

        Public Sub SetToNullValue()
            _oElement.SetToNullValue()
        End Sub

        ''' <summary>Opens the calendar under the box (Opening can cancel); picking a date sets Value.</summary>
        Friend Sub ShowDropDown()
            Dim loArgs As New CancelEventArgs()
            RaiseEvent Opening(Me, loArgs)
            If loArgs.Cancel Then Return
            Dim loCalendar As New MonthCalendar()
            loCalendar.MaxSelectionCount = 1
            If _oElement.Value.HasValue Then loCalendar.SetDate(_oElement.Value.Value)
            Dim loBehavior As RadDateTimePickerBehaviorBase = _oElement.GetCurrentBehavior()
            If Not _oElement.Value.HasValue AndAlso loBehavior IsNot Nothing Then loCalendar.SetDate(loBehavior.Calendar.FocusedDate)
            _oDropDown = New ToolStripDropDown()
            _oDropDown.Items.Add(New ToolStripControlHost(loCalendar))
            AddHandler loCalendar.DateSelected, Sub(s, e)
                                                     Value = e.Start.Date
                                                     CloseDropDown()
                                                 End Sub
            _oDropDown.Show(Me, New Point(0, Height))
        End Sub

        Friend Sub CloseDropDown()
            If _oDropDown Is Nothing Then Return
            _oDropDown.Close()
            _oDropDown = Nothing
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled Then Return
            If e.KeyCode = Keys.F4 OrElse (e.Alt AndAlso e.KeyCode = Keys.Down) Then
                ShowDropDown()
                e.Handled = True
            End If
        End Sub
    End Class

    ''' <summary>A time box: leaving it reads the typed time; Value Nothing is empty.</summary>
    Public Class RadTimePicker
        Inherits RadTextBoxBase

        Private _oValue As DateTime?

        Public Sub New()
            AddHandler BaseTextBoxElement.TextBoxItem.LostFocus, Sub(s, e) CommitText()
        End Sub

        Friend Property Culture As CultureInfo = CultureInfo.CurrentCulture
        Friend Property Format As String

        <Bindable(True)>
        Public Property Value As DateTime?
            Get
                Return _oValue
            End Get
            Set(value As DateTime?)
                If Nullable.Equals(value, _oValue) Then Return
                _oValue = value
                WriteText()
            End Set
        End Property

        Private ReadOnly Property DisplayFormat As String
            Get
                Return If(String.IsNullOrEmpty(Format), Culture.DateTimeFormat.ShortTimePattern, Format)
            End Get
        End Property

        Private Sub WriteText()
            BaseTextBoxElement.TextBoxItem.Text = If(_oValue.HasValue, _oValue.Value.ToString(DisplayFormat, Culture), "")
        End Sub

        Private Sub CommitText()
            Dim lcText As String = BaseTextBoxElement.TextBoxItem.Text.Trim()
            Dim ldTime As DateTime
            If lcText = "" Then
                Value = Nothing
            ElseIf DateTime.TryParseExact(lcText, DisplayFormat, Culture, DateTimeStyles.None, ldTime) OrElse DateTime.TryParse(lcText, Culture, DateTimeStyles.None, ldTime) Then
                Value = DateTime.Today.Add(ldTime.TimeOfDay)
                WriteText()
            Else
                WriteText()
            End If
        End Sub
    End Class

    ''' <summary>Options of the color dialog's form.</summary>
    Public Class RadColorDialogForm
        Public Property ShowSystemColors As Boolean = True
        Public Property ShowWebColors As Boolean = True
        Public Property ShowProfessionalColors As Boolean = True
        Friend Property ShowCustomColors As Boolean = True
    End Class

    ''' <summary>A color dialog (shown as a WinForms ColorDialog).</summary>
    Public Class RadColorDialog
        Inherits Component

        Public ReadOnly Property ColorDialogForm As New RadColorDialogForm()
        Friend Property SelectedColor As Color

        Friend Function ShowDialog(ByVal poOwner As IWin32Window) As DialogResult
            Using loDialog As New System.Windows.Forms.ColorDialog()
                loDialog.Color = SelectedColor
                loDialog.FullOpen = ColorDialogForm.ShowCustomColors
                Dim leResult As DialogResult = loDialog.ShowDialog(poOwner)
                If leResult = DialogResult.OK Then SelectedColor = loDialog.Color
                Return leResult
            End Using
        End Function
    End Class

    ''' <summary>A color box: shows the color; the button opens its ColorDialog.</summary>
    Public Class RadColorBox
        Inherits RadControl

        Private ReadOnly _oBox As TextBox
        Private ReadOnly _oButton As Button
        Private _oValue As Color = Color.Empty

        Public Sub New()
            _oBox = New TextBox()
            _oBox.ReadOnly = True
            _oButton = New Button()
            _oButton.Text = "..."
            _oButton.Dock = DockStyle.Right
            _oButton.Width = 24
            AddHandler _oButton.Click, Sub(s, e) ShowColorDialog()
            HostControl(_oBox)
            Controls.Add(_oButton)
            Size = New Size(120, 20)
        End Sub

        <Bindable(True)>
        Public Property Value As Color
            Get
                Return _oValue
            End Get
            Set(value As Color)
                If value = _oValue Then Return
                _oValue = value
                _oBox.Text = If(value.IsEmpty, "", If(value.IsNamedColor, value.Name, value.R & "," & value.G & "," & value.B))
                _oBox.BackColor = If(value.IsEmpty OrElse value.A < 255, SystemColors.Window, value)
            End Set
        End Property

        Public ReadOnly Property ColorDialog As New RadColorDialog()

        Friend Sub ShowColorDialog()
            ColorDialog.SelectedColor = _oValue
            If ColorDialog.ShowDialog(Me) = DialogResult.OK Then Value = ColorDialog.SelectedColor
        End Sub
    End Class

End Namespace
