' Extends the Telerik button with conductor registration, designer-visible settings,
' language-based text, theme-consistent colours and a click wrapper. The two source setters keep
' at most one of a form conductor or a grid conductor. The R_Enable flag setters need that
' conductor in place, and they pass this button to the conductor's matching Collect method when a
' flag turns True. Enabled combines the requested value with the hosting form's inquiry mode.
' OnClick shows a wait cursor while Click handlers run and turns an escaping exception into a
' message box.
Imports Telerik.WinControls.UI

<ToolboxBitmap(GetType(RadButton))> _
Partial Public Class R_RadButton
    Implements R_IResourceLanguage, R_IFontType, R_IEnableConductor
#Region "Fields"

    ''' <summary>
    ''' Public fields that hold the conductor this button reports to. When they are assigned through
    ''' R_ConductorSource and R_ConductorGridSource, at most one is set, but a direct assignment to
    ''' these fields skips that check.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid

    ''' <summary>
    ''' Role flags kept by the R_Enable properties. OTHER excludes ADD and EDIT: OTHER can change
    ''' only while both are False, and ADD or EDIT only while OTHER is False. HASDATA is independent
    ''' of the other three.
    ''' </summary>
    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _OTHER As Boolean = False
    Private _HASDATA As Boolean = False

#End Region

#Region "Public Properties"

    'Ditambahkan 2013-02-18
    <System.ComponentModel.Category("Sollania Conductor Source")> _
    Public Property R_ConductorSource() As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Get
            Return _Conductor
        End Get
        Set(ByVal value As R_Conductor)

            ' Only one conductor kind may be held. While a grid conductor is set, the value is
            ' dropped, and the warning appears when the new value is not Nothing. Setting
            ' the grid source to Nothing first frees this slot.
            If _ConductorGrid Is Nothing = True Then
                _Conductor = value
            Else
                If value Is Nothing = False Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    'Ditambahkan 2013-02-18
    <System.ComponentModel.Category("Sollania Conductor Source")> _
    Public Property R_ConductorGridSource() As R_ConductorGrid Implements R_IEnableConductor.R_ConductorGridSource
        Get
            Return _ConductorGrid
        End Get
        Set(ByVal value As R_ConductorGrid)

            ' While a form conductor is held, even a Nothing value is dropped here, so a grid
            ' conductor can be set only after R_ConductorSource is cleared.
            If _Conductor Is Nothing = True Then
                _ConductorGrid = value
            Else
                If value Is Nothing = False Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category("Sollania Library")> _
    <System.ComponentModel.DefaultValue(False)> _
    Public Property R_EnableADD() As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            ' Runs only when a conductor exists, so R_ConductorSource or R_ConductorGridSource
            ' must be assigned before this flag in initialisation code. The form conductor is
            ' picked when present, and the grid one otherwise.
            Dim vConductor As Object = Nothing
            If _Conductor Is Nothing = False OrElse _ConductorGrid Is Nothing = False Then
                If Not _Conductor Is Nothing Then
                    vConductor = Me._Conductor
                Else
                    vConductor = Me._ConductorGrid
                End If

                If Not vConductor Is Nothing Then
                    ' Example: with R_EnableOTHER True, assigning True or False here only shows
                    ' the warning, and _ADD keeps its value.
                    If Me.R_EnableOTHER = False Then
                        Me._ADD = value

                        ' Only a change to True registers with the conductor, through a late-bound
                        ' call on the Object variable that is resolved at run time. Setting False
                        ' just clears the flag without telling the conductor.
                        If Me._ADD = True Then
                            vConductor.CollectADD(Me)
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

    <System.ComponentModel.Category("Sollania Library")> _
    <System.ComponentModel.DefaultValue(False)> _
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableConductor.R_EnableEDIT
        Get
            Return Me._EDIT
        End Get
        Set(ByVal value As Boolean)
            Dim vConductor As Object = Nothing
            If _Conductor Is Nothing = False OrElse _ConductorGrid Is Nothing = False Then
                If Not _Conductor Is Nothing Then
                    vConductor = Me._Conductor
                Else
                    vConductor = Me._ConductorGrid
                End If

                If Not vConductor Is Nothing Then
                    ' EDIT follows the ADD rules: it is blocked while R_EnableOTHER is True, and
                    ' only a True value is passed to CollectEDIT.
                    If Me.R_EnableOTHER = False Then
                        Me._EDIT = value

                        If Me._EDIT = True Then
                            vConductor.CollectEDIT(Me)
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

    <System.ComponentModel.Category("Sollania Library")> _
    <System.ComponentModel.DefaultValue(False)> _
    Public Property R_EnableOTHER() As Boolean Implements R_IEnableConductor.R_EnableOTHER
        Get
            Return Me._OTHER
        End Get
        Set(ByVal value As Boolean)
            Dim vConductor As Object = Nothing
            If _Conductor Is Nothing = False OrElse _ConductorGrid Is Nothing = False Then
                If Not _Conductor Is Nothing Then
                    vConductor = Me._Conductor
                Else
                    vConductor = Me._ConductorGrid
                End If

                If Not vConductor Is Nothing Then
                    ' Both ADD and EDIT must be False. For example, ADD True with EDIT False shows
                    ' the warning and leaves _OTHER unchanged.
                    If Me.R_EnableADD = False And Me.R_EnableEDIT = False Then
                        Me._OTHER = value

                        If Me._OTHER = True Then
                            vConductor.CollectOTHER(Me)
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

    <System.ComponentModel.Category("Sollania Library")> _
    <System.ComponentModel.DefaultValue(False)> _
    Public Property R_EnableHASDATA() As Boolean Implements R_IEnableConductor.R_EnableHASDATA
        Get
            Return Me._HASDATA
        End Get
        Set(ByVal value As Boolean)
            Dim vConductor As Object = Nothing
            If _Conductor Is Nothing = False OrElse _ConductorGrid Is Nothing = False Then
                If Not _Conductor Is Nothing Then
                    vConductor = Me._Conductor
                Else
                    vConductor = Me._ConductorGrid
                End If

                If Not vConductor Is Nothing Then
                    ' HASDATA has no exclusion check, so it can be combined with any other flag. A
                    ' True value hands the button to CollectHASDATA.
                    Me._HASDATA = value

                    If Me._HASDATA = True Then
                        vConductor.CollectHASDATA(Me)
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

#End Region

#Region " Implementing interface members "

#Region " IResourceLanguage Members "

    Private _ResourceId As String
    ''' <summary>
    ''' Resource Id that will be used to get the related language in resource file.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("Sollania Library")> _
    <System.ComponentModel.Description("Resource Id that will be used to get the related language in resource file.")> _
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value
        End Set
    End Property

#End Region

#Region " IFontType Members "

    Private _FontType As R_FontTypeEnumeration.eFontType
    ''' <summary>
    ''' Font type that will be used in current control.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("Sollania Library")> _
    <System.ComponentModel.Description("Font type that will be used in current control.")> _
    <System.ComponentModel.DefaultValue(R_FontTypeEnumeration.eFontType.Reguler)> _
    Public Property R_FontType() As R_FontTypeEnumeration.eFontType Implements R_IFontType.R_FontType
        Get
            Return _FontType
        End Get
        Set(ByVal value As R_FontTypeEnumeration.eFontType)
            _FontType = value
            ' Applies the new font type right away by passing this control as both arguments to
            ' setFont.
            R_RadControlExt.setFont(Me, Me)
        End Set
    End Property

#End Region

#End Region

    ''' <summary>
    ''' Reports RadButton's type name so the theme styling registered for RadButton is used for this
    ''' subclass; assignments are ignored.
    ''' </summary>
    Public Overrides Property ThemeClassName() As String
        Get
            Return GetType(RadButton).FullName
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Private _IsAccess As Boolean = False
    <System.ComponentModel.DefaultValue(False), _
    System.ComponentModel.Category("Sollania Library"), _
    System.ComponentModel.Description("Enable Button Access")> _
    Public Property R_IsAccess() As Boolean
        Get
            Return _IsAccess
        End Get
        Set(ByVal value As Boolean)
            _IsAccess = value
            ' The value is stored even when the warning shows. Only this setter checks, so
            ' assigning R_IsAccess True before R_DescriptionId warns even if the description is
            ' filled just after, while the reverse order does not.
            If _IsAccess = True And String.IsNullOrWhiteSpace(_DescriptionId) = True Then
                MsgBox("Property R_IsAccess is True, please fill R_DescriptionId property", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    Private _DescriptionId As String
    <System.ComponentModel.Category("Sollania Library"), System.ComponentModel.Description("Should be fill if R_IsAccess is True")> _
    Public Property R_DescriptionId() As String
        Get
            Return _DescriptionId
        End Get
        Set(ByVal value As String)
            _DescriptionId = value
        End Set
    End Property

    Private _EnableOnInquiry As Boolean = False
    <System.ComponentModel.Browsable(True), _
   System.ComponentModel.DefaultValue(False), _
   System.ComponentModel.Description("Set 'true' if this control are enabled on Inquiry Form"), _
   System.ComponentModel.Category("Sollania Library")> _
    Public Property R_EnableOnInquiry() As Boolean
        Get
            Return _EnableOnInquiry
        End Get
        Set(ByVal value As Boolean)
            _EnableOnInquiry = value
        End Set
    End Property

    ''' <summary>
    ''' Declared Overloads, so this logic runs only when the property is reached through an
    ''' R_RadButton reference. Through a Control or RadButton reference, the base Enabled is set
    ''' directly.
    ''' </summary>
    <System.ComponentModel.Browsable(True), _
   System.ComponentModel.DefaultValue(True)> _
    Public Overloads Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)


            Dim cExec As R_RadButton = CType(Me, R_RadButton)
            If (value) Then
                ' When this instance is an R_Detail or R_View, that type's own R_EnableOnInquiry
                ' is read in place of this class's.
                Dim vIsEnabledOnInquiry As Boolean = R_EnableOnInquiry

                If TypeOf Me Is R_Detail Then
                    vIsEnabledOnInquiry = CType(cExec, R_Detail).R_EnableOnInquiry
                ElseIf TypeOf Me Is R_View Then
                    vIsEnabledOnInquiry = CType(cExec, R_View).R_EnableOnInquiry
                End If

                ' Enabling needs a parent form, which must be an R_FormBase for the casts; without
                ' a form the call leaves the state unchanged. Examples: an inquiry form with
                ' R_EnableOnInquiry False gives False, an inquiry form with it True gives True,
                ' and a non-inquiry form gives True.
                If Not Me.FindForm() Is Nothing Then
                    MyBase.Enabled = (value And Not CType(Me.FindForm(), R_FormBase).R_IsInquiryForm) Or _
                    (value And CType(Me.FindForm(), R_FormBase).R_IsInquiryForm And vIsEnabledOnInquiry)
                End If
            Else
                ' Disabling never depends on the form or its inquiry mode.
                MyBase.Enabled = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' This must match the DefaultValue string below so the designer omits an unchanged colour. The
    ''' constructor gives the initial value to ButtonElement.
    ''' </summary>
    Private _FontColor As Color = Color.FromArgb(CType((CType(21, Byte)), Integer), CType((CType(66, Byte)), Integer), CType((CType(139, Byte)), Integer))
    <System.ComponentModel.Browsable(True), _
   System.ComponentModel.DefaultValue(GetType(Color), "21, 66, 139")> _
    Public Overloads Property ForeColor() As Color
        Get
            Return _FontColor
        End Get
        Set(ByVal value As Color)
            ' The colour goes to ButtonElement while the getter returns the field, so a ForeColor
            ' set on ButtonElement elsewhere is not what this property reads back.
            _FontColor = value
            MyBase.ButtonElement.ForeColor = _FontColor
        End Set
    End Property

    ''' <summary>
    ''' _DefaultButtonColor is the reference for the gradient choice in BackColor and matches the
    ''' DefaultValue string below.
    ''' </summary>
    Dim _ButtonColor As Color = Color.FromArgb(191, 219, 255)
    Dim _DefaultButtonColor As Color = Color.FromArgb(191, 219, 255)
    <System.ComponentModel.Browsable(True), _
System.ComponentModel.DefaultValue(GetType(Color), "191, 219, 255")> _
    Public Overloads Property BackColor() As Color
        Get
            Return _ButtonColor
        End Get
        Set(ByVal value As Color)
            _ButtonColor = value
            MyBase.ButtonElement.ButtonFillElement.BackColor = _ButtonColor

            ' Only the exact default keeps the linear gradient. Any other colour, for example 255,
            ' 0, 0, switches the fill to solid so the chosen colour shows as one flat colour.
            If _ButtonColor <> _DefaultButtonColor Then
                MyBase.ButtonElement.ButtonFillElement.GradientStyle = Telerik.WinControls.GradientStyles.Solid
            Else
                MyBase.ButtonElement.ButtonFillElement.GradientStyle = Telerik.WinControls.GradientStyles.Linear
            End If
        End Set
    End Property

    Protected Overrides Sub OnClick(e As System.EventArgs)
        Try
            ' The wait cursor is set on the form before Click handlers run. With no parent form,
            ' the handlers still run without a cursor change.
            If Not Me.FindForm Is Nothing Then
                Me.FindForm.Cursor = Cursors.WaitCursor
            End If

            MyBase.OnClick(e)
        Catch ex As Exception
            ' An exception from a Click handler stops here, is shown, and is not rethrown. The Finally block
            ' resets the cursor either way.
            If Not Me.FindForm Is Nothing Then
                Me.FindForm.Cursor = Cursors.Default
            End If
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
        Finally
            ' Restores the default cursor after normal completion as well as after a caught
            ' exception.
            If Not Me.FindForm Is Nothing Then
                Me.FindForm.Cursor = Cursors.Default
            End If
        End Try
    End Sub

    Private Sub R_RadButton_Initialized(sender As Object, e As System.EventArgs) Handles Me.Initialized

        ' Translation runs only at run time and only when Text is not empty, so a button at design
        ' time or one with an empty caption is left untouched.
        If Me.DesignMode = False AndAlso String.IsNullOrEmpty(Me.Text) = False Then
            Call R_RadControlExt.setTextLanguageBased(Me, Me)
        End If
    End Sub
End Class
