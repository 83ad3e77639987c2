' Extends the Telerik text box with the same single-conductor mode registration as the spin
' editor, plus input rules. These are a user-defined type that drives the maximum length, blocking
' of typed apostrophes, a check through R_Utility.R_IsAscii on validation when R_IsSingleByte is
' set, and a Multiline switch that also toggles AcceptsReturn. Background colours follow the
' read-only and enabled state in OnReadOnlyChanged. R_DisabledColor can turn a disabled box into
' an enabled read-only one painted in a chosen colour. Option Compare Text makes string
' comparisons with = case-insensitive within this file.
Option Compare Text

Imports System.ComponentModel
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports R_Common

<ToolboxBitmap(GetType(Telerik.WinControls.UI.RadTextBox))> _
Public Class R_RadTextBox
    Inherits Telerik.WinControls.UI.RadTextBox
    Implements R_IUserDefineType, R_IEnableConductor

#Region "Variable"
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid
    Dim _ADD As Boolean = False
    Dim _EDIT As Boolean = False
    Dim _OTHER As Boolean = False
    Dim _HASDATA As Boolean = False
    ''' <summary>
    ''' Holds the type name set through R_UDT; when it is empty or Nothing, setMaxLengthUDTBase is
    ''' not called.
    ''' </summary>
    Private _UDT As String
    Private _IsSingleByte As Boolean = False
    Private _AllowSingleQuote As Boolean = False
    ''' <summary>
    ''' _DisabledColor starts equal to _DefaultDisabledColor, RGB 255,244,244; R_DisabledColor
    ''' treats only a different value as a request to repaint a disabled box.
    ''' </summary>
    Private _DisabledColor As Color = Color.FromArgb(255, 244, 244)
    Private _DefaultDisabledColor As Color = Color.FromArgb(255, 244, 244)
#End Region

#Region "Property"
    ''' <value>R_Conductor for binding data to this control in editable data mode</value>
    ''' <returns>R_Conductor</returns>
    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorSource() As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Get
            Return _Conductor
        End Get
        Set(ByVal value As R_Conductor)

            ' Same rule as the spin editor: the value is kept only while no grid source is set;
            ' otherwise it is dropped, with a warning when a conductor was given.
            If _ConductorGrid Is Nothing Then
                _Conductor = value
            ElseIf value IsNot Nothing Then
                MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation, "Warning")
            End If

        End Set
    End Property

    ''' <value>R_ConductorGrid for binding data to this control in grid</value>
    ''' <returns>R_ConductorGrid</returns>
    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorGridSource() As R_ConductorGrid Implements R_IEnableConductor.R_ConductorGridSource
        Get
            Return _ConductorGrid
        End Get
        Set(ByVal value As R_ConductorGrid)

            If _Conductor Is Nothing Then
                _ConductorGrid = value
            ElseIf value IsNot Nothing Then
                MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation, "Warning")
            End If

        End Set
    End Property

    ''' <value>Boolean for activate Add mode in current control</value>
    ''' <returns>Boolean</returns>
    <Category("Sollania_Enable")> _
    <DefaultValue(False)> _
    Public Property R_EnableADD As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            Dim data As Object = Nothing
            ' As in the spin editor, a source is required before any mode can change, and the
            ' conductor is chosen over the grid source when both are present.
            If _Conductor IsNot Nothing Or _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    data = _Conductor
                Else
                    data = _ConductorGrid
                End If

                If data IsNot Nothing Then
                    ' ADD and EDIT are each refused while OTHER is on, and only True is passed to
                    ' the source's Collect method, which is bound at run time because data is
                    ' Object.
                    If Not Me.R_EnableOTHER Then
                        _ADD = value
                        If _ADD Then
                            data.CollectADD(Me)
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

    ''' <value>Boolean for activate Edit mode in current control</value>
    ''' <returns>Boolean</returns>
    <Category("Sollania_Enable")> _
    <DefaultValue(False)> _
    Public Property R_EnableEDIT As Boolean Implements R_IEnableConductor.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            Dim data As Object = Nothing
            If _Conductor IsNot Nothing Or _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    data = _Conductor
                Else
                    data = _ConductorGrid
                End If

                If data IsNot Nothing Then
                    If Not Me.R_EnableOTHER Then
                        _EDIT = value
                        If _EDIT Then
                            data.CollectEDIT(Me)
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

    ''' <value>Boolean for activate other mode in current control</value>
    ''' <returns>Boolean</returns>
    <Category("Sollania_Enable")> _
    <DefaultValue(False)> _
    Public Property R_EnableOTHER As Boolean Implements R_IEnableConductor.R_EnableOTHER
        Get
            Return _OTHER
        End Get
        Set(ByVal value As Boolean)
            Dim data As Object = Nothing
            If _Conductor IsNot Nothing Or _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    data = _Conductor
                Else
                    data = _ConductorGrid
                End If
                If data IsNot Nothing Then
                    ' OTHER needs both ADD and EDIT off; otherwise the warning is shown and _OTHER
                    ' keeps its value.
                    If Not Me.R_EnableADD And Not Me.R_EnableEDIT Then
                        _OTHER = value
                        If _OTHER Then
                            data.CollectOTHER(Me)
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

    ''' <value>Boolean to check having data of current control</value>
    ''' <returns>Boolean</returns>
    <Category("Sollania_Enable")> _
    <DefaultValue(False)> _
    Public Property R_EnableHASDATA As Boolean Implements R_IEnableConductor.R_EnableHASDATA
        Get
            Return _HASDATA
        End Get
        Set(ByVal value As Boolean)
            Dim data As Object = Nothing
            If _Conductor IsNot Nothing Or _ConductorGrid IsNot Nothing Then

                If _Conductor IsNot Nothing Then
                    data = _Conductor
                Else
                    data = _ConductorGrid
                End If
                If data IsNot Nothing Then

                    ' HASDATA only needs a source and has no exclusion with the other modes.
                    _HASDATA = value
                    If _HASDATA Then
                        data.CollectHASDATA(Me)
                    End If

                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If


        End Set
    End Property

    ''' <value>User define type that will be used in current control, that will set maximum length of current control.</value>
    ''' <returns>String</returns>
    <Category("Sollania UserDefineType")> _
    <TypeConverter(GetType(R_UserDefineTypeConverter))> _
    <Description("User define type that will be used in current control, that will set maximum length of current control.")> _
    Public Property R_UDT As String Implements R_IUserDefineType.R_UDT
        Get
            Return _UDT
        End Get
        Set(ByVal value As String)
            _UDT = value

            ' Only a non-empty type name triggers the length update in
            ' R_RadControlExt.setMaxLengthUDTBase; clearing R_UDT leaves MaxLength as it was.
            If Not String.IsNullOrEmpty(_UDT) Then
                R_RadControlExt.setMaxLengthUDTBase(Me, Me)
            End If

        End Set
    End Property

    ''' <value>AcceptsReturn property will be set true if this property is true. And otherwise</value>
    <Description("AcceptsReturn property will be set true if this property is true. And otherwise")> _
    Public Shadows Property Multiline As Boolean
        Get
            Return MyBase.Multiline
        End Get
        Set(ByVal value As Boolean)
            ' Shadows the base property so that each change made through this class keeps
            ' AcceptsReturn equal to Multiline; an assignment through a base-typed reference
            ' bypasses this.
            MyBase.Multiline = value
            Me.AcceptsReturn = value
        End Set
    End Property

    ''' <value>Boolean for set true if input only accept single byte character.</value>
    <Browsable(True)> _
    <Description("Set true if input only accept single byte character.")> _
    <DefaultValue(False)> _
    Public Property R_IsSingleByte As Boolean
        Get
            Return _IsSingleByte
        End Get
        Set(ByVal value As Boolean)
            ' Only stored; the IME is switched off in the Initialized handler and the text is
            ' checked in Validating. Setting this after initialization therefore affects
            ' validation but not ImeMode.
            _IsSingleByte = value
        End Set
    End Property

    ''' <value>Boolean for set true if allow single quote.</value>
    <Browsable(True)> _
    <Description("Set true if allow single quote.")> _
    <DefaultValue(False)> _
    Public Property R_AllowSingleQuote As Boolean
        Get
            Return _AllowSingleQuote
        End Get
        Set(ByVal value As Boolean)
            ' Read by the KeyPress handler on every key.
            _AllowSingleQuote = value
        End Set
    End Property

    <Browsable(True)> _
    <DefaultValue(GetType(Color), "255, 244, 244")> _
    Public Property R_DisabledColor() As Color
        Get
            Return _DisabledColor
        End Get
        Set(ByVal value As Color)
            _DisabledColor = value

            ' A disabled box with a non-default colour is turned into an enabled, read-only one so
            ' the colour shows. ReadOnly is set before painting because OnReadOnlyChanged repaints
            ' the background and would otherwise overwrite the chosen colour. For example,
            ' disabled with LightGray gives an enabled read-only LightGray box, while assigning
            ' 255,244,244 paints white and keeps the box disabled.
            If Not Me.Enabled And _DisabledColor <> _DefaultDisabledColor Then
                Me.Enabled = True
                Me.ReadOnly = True
                Me.TextBoxElement.TextBoxItem.BackColor = _DisabledColor
                Me.TextBoxElement.Fill.BackColor = _DisabledColor
            Else
                Me.TextBoxElement.TextBoxItem.BackColor = Color.White
                Me.TextBoxElement.Fill.BackColor = Color.White
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Properity for self theme.
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>Theme of this control (String).</returns>
    Public Overrides Property ThemeClassName() As String
        Get
            ' Returns the base type name so the RadTextBox themes apply; the setter ignores any
            ' value.
            Return GetType(Telerik.WinControls.UI.RadTextBox).FullName
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Protected Overrides Sub OnReadOnlyChanged(e As EventArgs)
        MyBase.OnReadOnlyChanged(e)

        ' Read-only boxes are taken out of the tab order, and editable ones are put back.
        Me.TabStop = Not Me.ReadOnly

        Dim BackColorTextBox = Me.TextBoxElement.TextBoxItem.BackColor
        Dim BackColorFill = Me.TextBoxElement.Fill.BackColor

        If Me.TextBoxElement.TextBoxItem.BackColor <> BackColorTextBox Or Me.TextBoxElement.Fill.BackColor <> BackColorFill Then

            Me.TextBoxElement.TextBoxItem.BackColor = Color.White
            Me.TextBoxElement.Fill.BackColor = Color.White
        Else
            ' Read-only or disabled boxes get the opaque 244,244,235 tint, and editable ones get
            ' white, in both the text item and the fill.
            If Me.ReadOnly Or Not Me.Enabled Then

                Me.TextBoxElement.TextBoxItem.BackColor = Color.FromArgb(255, 244, 244, 235)
                Me.TextBoxElement.Fill.BackColor = Color.FromArgb(255, 244, 244, 235)
            Else

                Me.TextBoxElement.TextBoxItem.BackColor = Color.White
                Me.TextBoxElement.Fill.BackColor = Color.White
            End If
        End If

    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub R_RadTextBox_Initialized(sender As Object, e As System.EventArgs) Handles MyBase.Initialized
        ' Clears whatever text is present when initialization completes, then turns the IME off
        ' for single-byte boxes; R_IsSingleByte must already be set at this point for that to
        ' happen.
        Me.Text = "" 'Set default Text String Empty
        If _IsSingleByte Then
            Me.ImeMode = Windows.Forms.ImeMode.Off
        End If
    End Sub

    Private Sub R_RadTextBox_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' A typed apostrophe is swallowed by marking the key handled unless R_AllowSingleQuote is
        ' on; text assigned in code does not pass through this handler.
        If Not _AllowSingleQuote Then
            If e.KeyChar = "'" Then
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub R_RadTextBox_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        Dim retTrue As Boolean = True

        If _IsSingleByte Then
            'Validation IsSingleByte
            Try
                If Not R_Utility.R_IsAscii(DirectCast(sender, R_RadTextBox).Text) Then
                    retTrue = False
                End If
            Catch ex As Exception
                retTrue = False
            End Try

            If Not retTrue Then
                R_RadMessageBox.Show("This field must fill with character.")
                e.Cancel = True
            End If
        End If


    End Sub

End Class
