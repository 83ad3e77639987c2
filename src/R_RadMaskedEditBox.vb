' Extends the Telerik RadMaskedEditBox with two roles: taking part in a conductor, and acting as
' either a numeric amount field or an e-mail field. A conductor or a conductor grid must be
' attached before any Enable flag can be set, and each flag set to True registers the control with
' that conductor through a late-bound Collect call. At run time the Initialized handler uses
' R_IsAmount to choose the setup. Amount fields get a numeric mask, a digit limit and a
' TextChanging hook, while e-mail fields hand their validation errors to a shared error provider.
' LostFocus and R_IsValid reuse that e-mail provider to show or clear the error.
Option Compare Text

Imports Telerik.WinControls.UI
Imports System.ComponentModel

<System.Drawing.ToolboxBitmap(GetType(RadMaskedEditBox))>
Public Class R_RadMaskedEditBox
    Inherits RadMaskedEditBox
    Implements R_IEnableConductor

#Region "Area CONDUCTOR"
    ''' <summary>
    ''' Public, so callers can read it directly, but the property setters keep at most one of this
    ''' field and _ConductorGrid non-Nothing; assigning the fields directly goes around that check.
    ''' </summary>
    Public _ConductorGrid As R_ConductorGrid
    Public _Conductor As R_Conductor

    ''' <summary>
    ''' Accepted only while no conductor grid is attached; with a grid attached, a non-Nothing value
    ''' is refused with a warning and Nothing is ignored silently, so the grid cannot be detached
    ''' through this setter.
    ''' </summary>
    <Category("Sollania Conductor Source")>
    Public Property R_ConductorSource As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Get
            Return _Conductor
        End Get
        Set(value As R_Conductor)
            If _ConductorGrid Is Nothing Then
                _Conductor = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mirror of R_ConductorSource: a grid is refused while a plain conductor is attached, and
    ''' Nothing is ignored in that case.
    ''' </summary>
    <Category("Sollania Conductor Source")>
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
#End Region

#Region "Area ENABLE PROPERTY (Enable Property untuk conductor)"
    ''' <summary>
    ''' Backing flags for the four Enable properties; they change only through the setters below,
    ''' and those setters require a conductor to be attached.
    ''' </summary>
    Dim _ADD As Boolean = False
    Dim _EDIT As Boolean = False
    Dim _OTHER As Boolean = False
    Dim _HASDATA As Boolean = False

    ''' <summary>
    ''' Prefers _Conductor over _ConductorGrid and holds it as Object, so CollectADD is called
    ''' late-bound and must exist on whichever type is attached. While R_EnableOTHER is True, any
    ''' assignment is refused with a warning and _ADD keeps its value; with no conductor attached
    ''' the value is also dropped. Only True registers the control, and setting False clears the
    ''' flag without telling the conductor.
    ''' </summary>
    <Category("Sollania_Enable")>
    <DefaultValue(False)>
    Public Property R_EnableADD As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(value As Boolean)
            Dim Conductor As Object = Nothing
            If _Conductor IsNot Nothing Or _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    Conductor = _Conductor
                Else
                    Conductor = _ConductorGrid
                End If

                If Conductor IsNot Nothing Then
                    If Not R_EnableOTHER Then
                        _ADD = value
                        If _ADD Then
                            Conductor.CollectADD(Me)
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

    ''' <summary>
    ''' Same rules as R_EnableADD, using CollectEDIT; ADD and EDIT may both be True at once, since
    ''' only OTHER excludes them.
    ''' </summary>
    <Category("Sollania_Enable")>
    <DefaultValue(False)>
    Public Property R_EnableEDIT As Boolean Implements R_IEnableConductor.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(value As Boolean)
            Dim Conductor As Object = Nothing
            If _Conductor IsNot Nothing Or _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    Conductor = _Conductor
                Else
                    Conductor = _ConductorGrid
                End If

                If Conductor IsNot Nothing Then
                    If Not R_EnableOTHER Then
                        _EDIT = value
                        If _EDIT Then
                            Conductor.CollectEDIT(Me)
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

    ''' <summary>
    ''' The reverse exclusion: accepted only while ADD and EDIT are both False. Example: with ADD
    ''' True, setting OTHER to True shows the warning and _OTHER stays False.
    ''' </summary>
    <Category("Sollania_Enable")>
    <DefaultValue(False)>
    Public Property R_EnableOTHER As Boolean Implements R_IEnableConductor.R_EnableOTHER
        Get
            Return _OTHER
        End Get
        Set(value As Boolean)
            Dim Conductor As Object = Nothing
            If _Conductor IsNot Nothing Or _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    Conductor = _Conductor
                Else
                    Conductor = _ConductorGrid
                End If

                If Conductor IsNot Nothing Then
                    If Not R_EnableADD And Not R_EnableEDIT Then
                        _OTHER = value
                        If _OTHER Then
                            Conductor.CollectOTHER(Me)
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

    ''' <summary>
    ''' Unlike the other three flags, this one has no exclusion rule; it only needs a conductor
    ''' attached, and it registers through CollectHASDATA when True.
    ''' </summary>
    <Category("Sollania_Enable")>
    <DefaultValue(False)>
    Public Property R_EnableHASDATA As Boolean Implements R_IEnableConductor.R_EnableHASDATA
        Get
            Return _HASDATA
        End Get
        Set(value As Boolean)
            Dim Conductor As Object = Nothing
            If _Conductor IsNot Nothing Or _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    Conductor = _Conductor
                Else
                    Conductor = _ConductorGrid
                End If

                If Conductor IsNot Nothing Then
                    _HASDATA = value
                    If _HASDATA Then
                        Conductor.CollectHASDATA(Me)
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property
#End Region

	''' <summary>
	''' Returning the base control's full type name makes the theme engine style this subclass as a
	''' plain RadMaskedEditBox; assignments are ignored.
	''' </summary>
	Public Overrides Property ThemeClassName() As String
		Get
			Return GetType(RadMaskedEditBox).FullName
		End Get
		Set(value As String)
		End Set
	End Property

    ''' <summary>
    ''' Read only while the Initialized handler builds the mask, so changing it afterwards does not
    ''' rebuild the mask.
    ''' </summary>
    Private _DecimalPlaces As Integer = 2
    <System.ComponentModel.DefaultValue(2), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Set decimal places.")> _
    Public Property R_DecimalPlaces() As Integer
        Get
            Return _DecimalPlaces
        End Get
        Set(value As Integer)
            _DecimalPlaces = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the branch of the Initialized handler: True makes a numeric amount field, while
    ''' False leaves the mask type as set and only wires up e-mail validation.
    ''' </summary>
    Private _IsAmount As Boolean = True
    <System.ComponentModel.DefaultValue(True), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Set true if this control for amount.")> _
    Public Property R_IsAmount() As Boolean
        Get
            Return _IsAmount
        End Get
        Set(value As Boolean)
            _IsAmount = value
        End Set
    End Property

    ''' <summary>
    ''' When this is False and R_DecimalPlaces is not 0, the Initialized handler uses the culture's
    ''' decimal digits instead of R_DecimalPlaces.
    ''' </summary>
    Private _OverrideDecimalPlaces As Boolean
    <System.ComponentModel.DefaultValue(False), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Set true if want to use own decimal places, if decimal places is 0 then this property is not used")> _
    Public Property R_OverrideDecimalPlaces() As Boolean
        Get
            Return _OverrideDecimalPlaces
        End Get
        Set(value As Boolean)
            _OverrideDecimalPlaces = value
        End Set
    End Property

    ''' <summary>
    ''' Limit on the digits before the decimal separator; it is copied into the inner text box's
    ''' MaxLength both here and in the Initialized handler, and the TextChanging handler counts
    ''' digits against that MaxLength.
    ''' </summary>
    Private _MaximumDigit As Integer = 4
    <System.ComponentModel.DefaultValue(4), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Set maximum digit.")> _
    Public Property R_MaximumDigit() As Integer
        Get
            Return _MaximumDigit
        End Get
        Set(value As Integer)
            _MaximumDigit = value
            CType(Me.MaskedEditBoxElement, RadTextBoxElement).TextBoxItem.MaxLength = _MaximumDigit
        End Set
    End Property

    ''' <summary>
    ''' Reads the font from the inner text box item rather than from the control, and writes to
    ''' both, so the shown text follows this property.
    ''' </summary>
    <DefaultValue(GetType(System.Drawing.Font), "Segoe UI,8.25")> _
    Public Overloads Property Font As System.Drawing.Font
        Get
            Return CType(Me.MaskedEditBoxElement, RadTextBoxElement).TextBoxItem.Font
        End Get
        Set(value As System.Drawing.Font)
            MyBase.Font = value
            CType(Me.MaskedEditBoxElement, RadTextBoxElement).TextBoxItem.Font = value
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base BackColor so a new color also reaches the inner text box item and its fill,
    ''' not just the control.
    ''' </summary>
    <System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "255, 255, 255"), System.ComponentModel.Browsable(True)> _
    Public Overloads Property BackColor As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(value As System.Drawing.Color)
            MyBase.BackColor = value
            CType(Me.MaskedEditBoxElement, RadTextBoxElement).TextBoxItem.BackColor = value
            CType(Me.MaskedEditBoxElement, RadTextBoxElement).Fill.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Goes through the shadowing BackColor above, so the inner element is white from the start and
    ''' matches the enabled colors in OnEnabledChanged.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        BackColor = Color.White
    End Sub

    ''' <summary>
    ''' One error provider per control; the e-mail mask provider and the conductor both receive this
    ''' instance, and LostFocus sets its message.
    ''' </summary>
    Dim _errProvider As New R_ErrorProvider

    ''' <summary>
    ''' Returns at once in the designer, so masks and providers are set up only at run time.
    ''' </summary>
    Private Sub R_RadMaskedEditBox_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        If DesignMode Then
            Return
        End If

        If _IsAmount Then
            MaskType = Telerik.WinControls.UI.MaskType.Numeric

            ' Example: with R_OverrideDecimalPlaces False, R_DecimalPlaces 2 and a culture of 3
            ' decimal digits, the mask is n3; with R_DecimalPlaces 0 it is n0; with the override
            ' True and 4 places it is n4.
            If Not _OverrideDecimalPlaces And _DecimalPlaces <> 0 Then
                Mask = "n" & R_GlobalVar.CultureFormat.NumberFormat.NumberDecimalDigits
            Else
                Mask = "n" & _DecimalPlaces
            End If

            ' For cultures whose decimal separator is a comma, reflection replaces the element's
            ' non-public provider field with an R_NumericMaskTextBoxProvider built for the same
            ' mask and culture. This relies on a field named provider existing, because otherwise
            ' GetField returns Nothing.
            If R_GlobalVar.CultureFormat.NumberFormat.NumberDecimalSeparator = "," Then
                MaskedEditBoxElement.[GetType]().GetField("provider", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(MaskedEditBoxElement, New R_NumericMaskTextBoxProvider(Mask, R_GlobalVar.CultureFormat, MaskedEditBoxElement))
            End If

            'memanipulasi banyak digit masukan
            CType(Me.MaskedEditBoxElement, RadTextBoxElement).TextBoxItem.MaxLength = _MaximumDigit
            'textbox item telerik
            m_TextBox = CType(Me.MaskedEditBoxElement, RadTextBoxElement).TextBoxItem
        Else
            ' Only e-mail masks get extra wiring here; every other non-amount mask type is left as
            ' configured.
            If MaskType = Telerik.WinControls.UI.MaskType.EMail Then
                Dim tempProvider As EMailMaskTextBoxProvider = TryCast(MaskedEditBoxElement.Provider, EMailMaskTextBoxProvider)
                If tempProvider IsNot Nothing Then
                    tempProvider.ErrorProvider = _errProvider
                    If _Conductor IsNot Nothing Then
                        _Conductor.CollectErrorProvider(tempProvider.ErrorProvider)
                    End If
                    tempProvider.ErrorMessage = R_ExternalException.R_GetClassError("EFC048", "", "", "").ErrDescp
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Assigned only in the amount branch of the Initialized handler, so its TextChanging handler
    ''' does not run for e-mail or other non-amount fields.
    ''' </summary>
    WithEvents m_TextBox As RadTextBoxItem
    ''' <summary>
    ''' Counts the characters that parse as digits in the proposed text before the decimal
    ''' separator, and cancels the change once that count passes MaxLength. Example: with MaxLength
    ''' 4, separator '.' and new text 12,345.00, the part 12,345 holds five digits, so the change is
    ''' cancelled; group separators are not counted.
    ''' </summary>
    Private Sub m_TextBox_TextChanging(sender As Object, e As Telerik.WinControls.TextChangingEventArgs) Handles m_TextBox.TextChanging
        Dim digitcount As Integer
        Dim words As String = e.NewValue
        Dim x As Integer

        For Each digit As String In words.Split(R_GlobalVar.CultureFormat.NumberFormat.NumberDecimalSeparator).First
            If Integer.TryParse(digit, x) Then
                digitcount += 1
            End If
            If digitcount > CType(MaskedEditBoxElement, RadTextBoxElement).TextBoxItem.MaxLength Then
                e.Cancel = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' A disabled control gets a light grey-beige color on its text item, fill and border; enabling
    ''' it restores white on all three, whatever BackColor was set before.
    ''' </summary>
    Protected Overrides Sub OnEnabledChanged(e As System.EventArgs)
        MyBase.OnEnabledChanged(e)

        If Not Me.Enabled Then
            '----di disable
            CType(Me.MaskedEditBoxElement, RadTextBoxElement).TextBoxItem.BackColor = System.Drawing.Color.FromArgb(255, 244, 244, 235)
            CType(Me.MaskedEditBoxElement, RadTextBoxElement).Fill.BackColor = System.Drawing.Color.FromArgb(255, 244, 244, 235)
            CType(Me.MaskedEditBoxElement, RadTextBoxElement).Border.BackColor = System.Drawing.Color.FromArgb(255, 244, 244, 235)
        Else
            '----enable
            CType(Me.MaskedEditBoxElement, RadTextBoxElement).TextBoxItem.BackColor = System.Drawing.Color.White
            CType(Me.MaskedEditBoxElement, RadTextBoxElement).Fill.BackColor = System.Drawing.Color.White
            CType(Me.MaskedEditBoxElement, RadTextBoxElement).Border.BackColor = System.Drawing.Color.White
        End If
    End Sub

    ''' <summary>
    ''' Validates only e-mail fields that have a plain conductor attached; a field with only a
    ''' conductor grid shows no error here.
    ''' </summary>
    Private Sub R_RadMaskedEditBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        If Not _IsAmount And MaskType = Telerik.WinControls.UI.MaskType.EMail And _Conductor IsNot Nothing Then
            Dim tempProvider As EMailMaskTextBoxProvider = TryCast(MaskedEditBoxElement.Provider, EMailMaskTextBoxProvider)
            If tempProvider IsNot Nothing Then
                If Not R_IsValid() Then
                    'jika isi control tidak sesuai dengan contoh content
                    _errProvider.SetError(Me, R_ExternalException.R_GetClassError("EFC048", "", "", "").ErrDescp)
                Else
                    _errProvider.SetError(Me, "")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only for an e-mail field whose provider accepts the current Text; amount fields
    ''' and all other mask types return False.
    ''' </summary>
    Public Function R_IsValid() As Boolean
        If Not _IsAmount And MaskType = Telerik.WinControls.UI.MaskType.EMail Then
            Dim tempProvider As EMailMaskTextBoxProvider = TryCast(MaskedEditBoxElement.Provider, EMailMaskTextBoxProvider)
            If tempProvider IsNot Nothing Then
                Return tempProvider.Validate(Text)
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
End Class
