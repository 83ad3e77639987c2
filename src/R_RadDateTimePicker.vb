' Extends the Telerik date picker so it can be wired to an R_Conductor or R_ConductorGrid, take
' its calendar culture and patterns from R_GlobalVar, and act as a year-month period picker. The
' conductor source properties must be set before the R_Enable flags, because each flag setter
' needs a source and registers the control with it when set to True. BeginInit, the Initialized
' handler and the focus handlers each adjust the inner calendar element: culture and mask come
' first, then the format and a null text showing the expected pattern. Validating parses the typed
' text with those same patterns before focus may move on.
Option Compare Text

Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Forms
Imports ALRATEC_Common
Imports LanreNixResources
Imports Telerik.WinControls.UI

<ToolboxBitmap(GetType(RadDateTimePicker))> _
Partial Public Class R_RadDateTimePicker
    Inherits RadDateTimePicker
    Implements R_IEnableConductor

    ''' <summary>
    ''' Only one of _Conductor and _ConductorGrid can be set through the properties below; the
    ''' Enable setters pick whichever is non-null and call its Collect methods.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid
    ''' <summary>
    ''' Stored flags behind the R_Enable properties; ADD or EDIT cannot be stored while OTHER is
    ''' True, and a refused set leaves the old value in place.
    ''' </summary>
    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _OTHER As Boolean = False
    Private _HASDATA As Boolean = False
    ''' <summary>
    ''' Local copy of the display format, so the shadowed Format property reads back what was last
    ''' assigned through it.
    ''' </summary>
    Private goFormat As DateTimePickerFormat = DateTimePickerFormat.Short
    ''' <summary>
    ''' Calendar behavior of the element, captured in the constructor so the LostFocus handler can
    ''' reach its text box and its private handler.
    ''' </summary>
    Private goCalendar As RadDateTimePickerCalendar
    Private _IsPeriod As Boolean
    Private _NullText As String = "No date selected"
    ''' <summary>
    ''' True from Enter until the first click in the text box, so that click selects all text
    ''' instead of only placing the caret.
    ''' </summary>
    Private IsEntered As Boolean = False

    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorSource As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Get
            Return _Conductor
        End Get
        Set(value As R_Conductor)
            ' A conductor is refused while a grid source exists; assigning Nothing is ignored
            ' silently, a non-null value shows the warning.
            If _ConductorGrid Is Nothing Then
                _Conductor = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorGridSource As R_ConductorGrid Implements R_IEnableConductor.R_ConductorGridSource
        Get
            Return _ConductorGrid
        End Get
        Set(value As R_ConductorGrid)
            If _Conductor Is Nothing Then
                _ConductorGrid = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    <DefaultValue(False)> _
    <Category("Sollania_Enable")> _
    Public Property R_EnableADD As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(value As Boolean)
            Dim lcObject As Object = Nothing

            ' The flag can only be set once a source exists; the source is held as Object, so
            ' CollectADD is resolved at run time on whichever conductor type it is.
            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    lcObject = _Conductor
                Else
                    lcObject = _ConductorGrid
                End If

                If lcObject IsNot Nothing Then
                    ' ADD is refused while OTHER is True, and the refusal keeps _ADD unchanged
                    ' even when value is False. Setting False never calls the conductor, so an
                    ' earlier registration stays as it was.
                    If R_EnableOTHER = False Then
                        _ADD = value
                        If _ADD = True Then
                            lcObject.CollectADD(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableADD Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    <DefaultValue(False)> _
    <Category("Sollania_Enable")> _
    Public Property R_EnableEDIT As Boolean Implements R_IEnableConductor.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(value As Boolean)
            Dim lcObject As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    lcObject = _Conductor
                Else
                    lcObject = _ConductorGrid
                End If

                If lcObject IsNot Nothing Then
                    If R_EnableOTHER = False Then
                        _EDIT = value
                        If _EDIT = True Then
                            lcObject.CollectEDIT(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableEDIT Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    <DefaultValue(False)> _
    <Category("Sollania_Enable")> _
    Public Property R_EnableOTHER As Boolean Implements R_IEnableConductor.R_EnableOTHER
        Get
            Return _OTHER
        End Get
        Set(value As Boolean)
            Dim lcObject As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    lcObject = _Conductor
                Else
                    lcObject = _ConductorGrid
                End If
                If lcObject IsNot Nothing Then
                    ' OTHER excludes both ADD and EDIT; since each setter reads the other flags,
                    ' the order in which they are assigned decides which one is stored.
                    If R_EnableADD = False And R_EnableEDIT = False Then
                        _OTHER = value
                        If _OTHER = True Then
                            lcObject.CollectOTHER(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableOTHER Value as [TRUE] if you already set EnableADD or EnableEDIT", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    <DefaultValue(False)> _
    <Category("Sollania_Enable")> _
    Public Property R_EnableHASDATA As Boolean Implements R_IEnableConductor.R_EnableHASDATA
        Get
            Return _HASDATA
        End Get
        Set(value As Boolean)
            Dim lcObject As Object = Nothing

            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    lcObject = _Conductor
                Else
                    lcObject = _ConductorGrid
                End If

                If lcObject IsNot Nothing Then
                    ' HASDATA has no exclusion rule; it only needs a source.
                    _HASDATA = value
                    If _HASDATA = True Then
                        lcObject.CollectHASDATA(Me)
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reports the base type's name so themes written for RadDateTimePicker style this subclass
    ''' too; assignments are discarded.
    ''' </summary>
    Public Overrides Property ThemeClassName() As String
        Get
            Return GetType(RadDateTimePicker).FullName
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    <BrowsableAttribute(True)> _
    <DefaultValueAttribute(DateTimePickerFormat.Short)> _
    Public Shadows Property Format() As DateTimePickerFormat
        Get
            Return goFormat
        End Get
        Set(ByVal value As DateTimePickerFormat)
            ' Both the local copy and the base format are updated, so the base control renders the
            ' same format this property reports.
            goFormat = value
            MyBase.Format = value
        End Set
    End Property

    <DefaultValue(False)> _
    <BrowsableAttribute(True)> _
    <Category("Sollania")> _
    Public Property R_IsPeriod As Boolean
        Get
            Return _IsPeriod
        End Get
        Set(value As Boolean)
            _IsPeriod = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        ' The base format starts as Short to match the goFormat default.
        MyBase.Format = DateTimePickerFormat.Short

        If Not Me.DesignMode Then
            ' Outside design mode the null text comes from the "NoDateSelected" resource message;
            ' an empty or whitespace result leaves NullText as it was.
            Dim lcTemp As String = R_Common.R_Utility.R_GetMessage(GetType(Resources_Dummy_Class), "NoDateSelected", Nothing, "TallaTec_msgrsc")
            If Not String.IsNullOrWhiteSpace(lcTemp) Then
                NullText = lcTemp
            End If
        Else
            NullText = "No date selected"
        End If
        ' Starts with no date, so the picker shows its null text rather than a value.
        NullableValue = Nothing

        Me.goCalendar = DirectCast(DateTimePickerElement.CurrentBehavior, RadDateTimePickerCalendar)

        Dim lotb As RadTextBoxItem = goCalendar.TextBoxElement.TextBoxItem

        ' The calendar behavior subscribes its private MaskBox_LostFocus to the text box's
        ' LostFocus. A delegate built from the same target and method compares equal to that
        ' subscription, so RemoveEventHandler detaches it, and textBoxItem_LostFocus takes its
        ' place and forwards only when there is something to commit.
        Dim lcEvtInfo As Reflection.EventInfo = lotb.[GetType]().GetEvent("LostFocus")

        Dim lcMethodInfo As Reflection.MethodInfo = GetType(RadDateTimePickerCalendar).GetMethod("MaskBox_LostFocus", Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
        Dim lcHaha As [Delegate] = [Delegate].CreateDelegate(GetType(EventHandler), goCalendar, lcMethodInfo)
        lcEvtInfo.RemoveEventHandler(lotb, lcHaha)

        AddHandler lotb.LostFocus, AddressOf textBoxItem_LostFocus
    End Sub

    Public Overrides Sub BeginInit()
        MyBase.BeginInit()
        DateTimePickerElement.Calendar.HeaderNavigationMode = HeaderNavigationMode.Auto

        ' The calendar gets a CultureInfo built from the UI culture's name, then its date format
        ' is replaced by the one in R_GlobalVar.CultureFormat, so names follow the UI culture
        ' while patterns follow the format settings.
        DateTimePickerElement.Calendar.Culture = New CultureInfo(R_GlobalVar.CultureUI.Name)
        DateTimePickerElement.Calendar.Culture.DateTimeFormat = R_GlobalVar.CultureFormat.DateTimeFormat

        AddHandler DateTimePickerElement.TextBoxElement.TextBoxItem.Click, AddressOf TextBoxItem_Click

        ' The free-form mask lets the text be typed freely; Validating then checks it against the
        ' exact pattern.
        DateTimePickerElement.TextBoxElement.MaskType = Telerik.WinControls.UI.MaskType.FreeFormDateTime
    End Sub

    Private Sub R_RadDateTimePicker_Initialized(sender As Object, e As EventArgs) Handles MyBase.Initialized
        If Not Me.DesignMode Then
            ' A period picker is switched to Custom format and given "yyyy-MM" unless a custom
            ' format was already set, so Validating can read the year or month from the first part
            ' of the text.
            If _IsPeriod Then
                Me.Format = DateTimePickerFormat.Custom
                If String.IsNullOrWhiteSpace(Me.CustomFormat) Then
                    Me.CustomFormat = "yyyy-MM"
                End If
            End If

            Dim lcCultureInfo As CultureInfo = R_GlobalVar.CultureUI

            ' The null text shows the expected input pattern, for example the culture's short date
            ' pattern, so an empty picker tells the user what to type; for periods it is always
            ' "yyyy-MM", even if CustomFormat differs.
            If lcCultureInfo IsNot Nothing Then
                If Not _IsPeriod Then
                    If Me.Format = DateTimePickerFormat.Short Then
                        DateTimePickerElement.NullText = R_GlobalVar.CultureFormat.DateTimeFormat.ShortDatePattern
                    Else
                        DateTimePickerElement.NullText = R_GlobalVar.CultureFormat.DateTimeFormat.LongDatePattern
                    End If
                Else
                    DateTimePickerElement.NullText = "yyyy-MM"
                End If
            End If
        End If
    End Sub

    Private Sub R_RadDateTimePicker_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus
        Dim lcCultureInfo As CultureInfo = R_GlobalVar.CultureUI

        ' Repeats the Initialized logic on every focus loss, so the pattern shown when empty also
        ' follows later changes to Format or R_IsPeriod.
        If lcCultureInfo IsNot Nothing Then
            If Not _IsPeriod Then
                If Me.Format = DateTimePickerFormat.Short Then
                    DateTimePickerElement.NullText = R_GlobalVar.CultureFormat.DateTimeFormat.ShortDatePattern
                Else
                    DateTimePickerElement.NullText = R_GlobalVar.CultureFormat.DateTimeFormat.LongDatePattern
                End If
            Else
                DateTimePickerElement.NullText = "yyyy-MM"
            End If
        End If
    End Sub

    Private Sub R_RadDateTimePicker_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Opening
        ' When Value's date equals DateTime.MinValue, the popup calendar is focused on today
        ' instead of on that minimum date.
        If DateTime.Compare(Me.Value.Date, DateTime.MinValue) = 0 Then
            Dim lcBehavior As RadDateTimePickerCalendar = DirectCast(DateTimePickerElement.GetCurrentBehavior(), RadDateTimePickerCalendar)
            lcBehavior.Calendar.FocusedDate = DateTime.Now
        End If
    End Sub

    Private Sub TextBoxItem_Click(sender As Object, e As EventArgs)
        ' Selects all only on the first click after Enter; clearing IsEntered lets later clicks
        ' place the caret normally.
        If IsEntered Then
            DateTimePickerElement.TextBoxElement.TextBoxItem.SelectAll()
        End If
        IsEntered = False
    End Sub

    Private Sub R_RadDateTimePicker_Enter(sender As Object, e As EventArgs) Handles Me.Enter
        IsEntered = True
        ' Selects the text on entry; TextBoxItem_Click repeats the selection for the click that
        ' entered the control.
        DateTimePickerElement.TextBoxElement.TextBoxItem.SelectAll()
    End Sub

    Private Sub R_RadDateTimePicker_Leave(sender As Object, e As EventArgs) Handles Me.Leave
        IsEntered = False
    End Sub

    Private Sub R_RadDateTimePicker_Validating(sender As Object, e As CancelEventArgs) Handles Me.Validating
        Try
            ' Empty or whitespace text clears the value instead of failing validation.
            If Not String.IsNullOrWhiteSpace(Me.Text) Then
                If Not _IsPeriod Then
                    ' The text must match the short, long or time pattern of R_GlobalVar.CultureFormat,
                    ' or CustomFormat, exactly, matching the Format setting. Any parse failure shows
                    ' "Invalid date" and cancels validation, so focus stays in the control.
                    Dim ldDate As DateTime = DateTime.ParseExact(Me.Text, If(Me.Format = Windows.Forms.DateTimePickerFormat.Short,
                                                                                        R_GlobalVar.CultureFormat.DateTimeFormat.ShortDatePattern,
                                                                                        If(Me.Format = Windows.Forms.DateTimePickerFormat.Time,
                                                                                        R_GlobalVar.CultureFormat.DateTimeFormat.LongTimePattern,
                                                                                        If(Me.Format = Windows.Forms.DateTimePickerFormat.Custom,
                                                                                        Me.CustomFormat,
                                                                                        R_GlobalVar.CultureFormat.DateTimeFormat.LongDatePattern))),
                                                                       R_GlobalVar.CultureFormat.DateTimeFormat)
                Else
                    Try
                        ' In period mode the text is read by position: the separator is the first
                        ' non-letter character of CustomFormat, and its first character decides
                        ' whether the first part is a year or a month. With "yyyy-MM" the text is
                        ' split on '-' and the first part becomes the year, on the first day of
                        ' January; with "MM/yyyy" the first part is a month of the current year.
                        ' Under Option Compare Text the "y" test is case-insensitive either way.
                        Dim lcPeriodFormat As String = CustomFormat(0)

                        Dim nConvertCustomFormat As String = CustomFormat.Where(Function(x) Not Char.IsLetter(x)).Select(Function(x) x).FirstOrDefault()
                        Dim lcVal() As String = Me.Text.Split(nConvertCustomFormat)

                        Dim ldDate As DateTime

                        If lcPeriodFormat.ToLower = "y" Then
                            ldDate = New DateTime(CInt(lcVal(0)), 1, 1)
                        Else
                            Dim ldTmp As DateTime = DateTime.Now
                            ldDate = New DateTime(ldTmp.Year, CInt(lcVal(0)), 1)
                        End If

                    Catch ex As Exception
                        ' Any failure here, such as a non-numeric part or a month outside 1 to 12,
                        ' goes to the outer handler.
                        Throw ex
                    End Try
                End If
            Else
                Me.SetToNullValue()
            End If
        Catch ex As Exception
            ' Every parse failure in either mode ends here: the user sees the message and e.Cancel
            ' keeps focus in the picker.
            R_RadMessageBox.Show("Invalid date")
            e.Cancel = True
        End Try
    End Sub

    Private Sub textBoxItem_LostFocus(sender As Object, e As EventArgs)
        ' With no value or empty text nothing happens, so the calendar's own handler never runs
        ' for an emptied box; otherwise it is invoked through reflection with the text box as
        ' sender, as it would have been before being detached.
        If Not Me.goCalendar.DateTimePickerElement.Value.HasValue Or goCalendar.TextBoxElement.TextBoxItem.Text = "" Then
        Else
            Dim mi As Reflection.MethodInfo = Me.goCalendar.[GetType]().GetMethod("MaskBox_LostFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            mi.Invoke(Me.goCalendar, New Object() {Me.goCalendar.TextBoxElement.TextBoxItem, e})
        End If
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
        If Not Me.Enabled Then
            ' A disabled picker paints its text box, border and fill in one fixed tinted color,
            ' and an enabled one in white.
            DateTimePickerElement.TextBoxElement.BackColor = Color.FromArgb(255, 244, 244, 235)
            DateTimePickerElement.TextBoxElement.Border.BackColor = Color.FromArgb(255, 244, 244, 235)
            DateTimePickerElement.TextBoxElement.Fill.BackColor = Color.FromArgb(255, 244, 244, 235)
        Else
            DateTimePickerElement.TextBoxElement.BackColor = Color.White
            DateTimePickerElement.TextBoxElement.Border.BackColor = Color.White
            DateTimePickerElement.TextBoxElement.Fill.BackColor = Color.White
        End If
    End Sub
End Class
