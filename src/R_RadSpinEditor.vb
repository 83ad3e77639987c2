' Extends the Telerik spin editor so it can attach to one conductor, either an R_Conductor or an
' R_ConductorGrid, and register itself for the modes it takes part in. Each mode setter checks
' that a source exists and that the mode does not clash with the other flags. The control is
' passed to the source only when a mode is turned on. On start-up outside the designer, the
' decimal places follow the global culture unless overridden. A length counter updated while
' typing decides, when focus leaves, whether the value jumps to Maximum.
Imports System.ComponentModel
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Data

<ToolboxBitmap(GetType(Telerik.WinControls.UI.RadSpinEditor))> _
Public Class R_RadSpinEditor
    Inherits Telerik.WinControls.UI.RadSpinEditor
    Implements R_IEnableConductor

#Region "Variable"
    ''' <summary>
    ''' R_ConductorSource leaves this unchanged while _ConductorGrid is set; when both fields end up
    ''' filled through direct assignment, the mode setters use this one.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid
    ''' <summary>
    ''' Mode flags behind the R_Enable properties; through the setters, ADD and EDIT may be on
    ''' together, but neither can be on together with OTHER.
    ''' </summary>
    Dim _ADD As Boolean = False
    Dim _EDIT As Boolean = False
    Dim _OTHER As Boolean = False
    Dim _HASDATA As Boolean = False
    Private _OverrideDecimalPlaces As Boolean = False
    ''' <summary>
    ''' Holds the typed text length minus the decimal part, written in SpinElement_TextChanging and
    ''' read and reset in the LostFocus handler; values under 25 have no effect.
    ''' </summary>
    Dim _iCount As Integer = 0
#End Region

#Region "Property"
    ''' <value>R_Conductor for binding data to this control in editable data mode</value>
    ''' <returns>R_Conductor</returns>
    <Category("Sollania Conductor Source")>
    Public Property R_ConductorSource() As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Get
            Return _Conductor
        End Get
        Set(ByVal value As R_Conductor)

            ' The value is kept only while no grid source is set; otherwise it is dropped, with a
            ' warning when a conductor was given.
            If _ConductorGrid Is Nothing Then
                _Conductor = value
            ElseIf value IsNot Nothing Then
                MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation, "Warning")
            End If

        End Set
    End Property

    ''' <value>R_ConductorGrid for binding data to this control in grid</value>
    ''' <returns>R_ConductorGrid</returns>
    <Category("Sollania Conductor Source")>
    Public Property R_ConductorGridSource() As R_ConductorGrid Implements R_IEnableConductor.R_ConductorGridSource
        Get
            Return _ConductorGrid
        End Get
        Set(ByVal value As R_ConductorGrid)

            ' The value is kept only while no conductor source is set; otherwise it is dropped,
            ' with a warning when a grid source was given.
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
            ' A source must be attached before any mode can be switched; otherwise the assignment
            ' is dropped with a warning and the flag keeps its value. The conductor is chosen over
            ' the grid source when both are present.
            If _Conductor IsNot Nothing Or _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    data = _Conductor
                Else
                    data = _ConductorGrid
                End If

                If data IsNot Nothing Then
                    ' ADD is refused while OTHER is on; the assignment is then dropped with a
                    ' warning and _ADD keeps its value.
                    If Not Me.R_EnableOTHER Then
                        _ADD = value
                        If _ADD Then
                            ' data is typed Object, so CollectADD is bound at run time against
                            ' whichever source was picked; only True is passed on, and False just
                            ' clears the local flag.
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
                    ' Same exclusion as for ADD: EDIT is refused while OTHER is on, and only True
                    ' registers the control through CollectEDIT.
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
                    ' OTHER is accepted only when both ADD and EDIT are off, which mirrors the
                    ' checks in those setters; otherwise the warning is shown and _OTHER is
                    ' unchanged.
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

                ' HASDATA has no exclusion with the other modes; it only needs a source, and only
                ' True is passed on through CollectHASDATA.
                If data IsNot Nothing Then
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


    ''' <value>Boolean for using smart grouping separator of thousands of current control (Disabled)</value>
    ''' <returns>Boolean</returns>
    <Browsable(False)> _
    Public Overloads Property ThousandsSeparator As Boolean
        Set(ByVal value As Boolean)
            ' Hides the base property from the property grid while still reading and writing the
            ' same base value as R_ThousandsSeparator.
            MyBase.ThousandsSeparator = value
        End Set
        Get
            Return MyBase.ThousandsSeparator
        End Get
    End Property

    ''' <value>Boolean for using smart grouping separator of thousands of current control</value>
    ''' <returns>Boolean</returns>
    <Browsable(True)> _
    <DefaultValue(True)> _
    Public Overloads Property R_ThousandsSeparator As Boolean
        Set(ByVal value As Boolean)
            ' Exposes the base separator setting under its own name with a designer default of
            ' True, which the constructor also applies so the two agree.
            MyBase.ThousandsSeparator = value
        End Set
        Get
            Return MyBase.ThousandsSeparator
        End Get
    End Property

    ''' <value>Boolean that will set true if want to use own decimal places, if decimal places is 0 then this property is not used</value>
    ''' <returns>Boolean</returns>
    <Browsable(True)> _
    <DefaultValue(False)> _
    <Description("Set true if want to use own decimal places, if decimal places is 0 then this property is not used")> _
    Public Property R_OverrideDecimalPlaces As Boolean
        Get
            Return _OverrideDecimalPlaces
        End Get
        Set(ByVal value As Boolean)
            ' Only stored; it is read once in the Initialized handler, so changing it afterwards
            ' does not recompute DecimalPlaces.
            _OverrideDecimalPlaces = value
        End Set
    End Property

#End Region

    Public Overrides Property ThemeClassName() As String
        Get
            ' Returns the base editor's type name so this subclass uses the themes defined for
            ' RadSpinEditor; the setter ignores any value.
            Return GetType(Telerik.WinControls.UI.RadSpinEditor).FullName
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        R_ThousandsSeparator = True 'Set Thousand Separator
        ' The text box item is cast to RadItem to attach the TextChanging handler, which updates
        ' _iCount on every edit.
        AddHandler DirectCast(Me.SpinElement.TextBoxItem, RadItem).TextChanging, AddressOf SpinElement_TextChanging
    End Sub

    Private Sub R_RadSpinEditor_Initialized(sender As Object, e As System.EventArgs) Handles MyBase.Initialized
        If Not Me.DesignMode Then
            ' Outside the designer, a non-zero DecimalPlaces is replaced by the global culture's
            ' decimal digits unless R_OverrideDecimalPlaces is set, and zero stays zero. For
            ' example, DecimalPlaces 4 with a culture using 2 digits becomes 2.
            If Not _OverrideDecimalPlaces And Me.DecimalPlaces <> 0 Then
                DecimalPlaces = R_GlobalVar.CultureFormat.NumberFormat.NumberDecimalDigits
            End If
        End If
    End Sub

    Private Sub R_RadSpinEditor_LostFocus(sender As Object, e As System.EventArgs) Handles Me.LostFocus
        ' Example: text of 28 characters with 2 decimal places gives _iCount 28 - 3 = 25, so on
        ' leaving the control Value is set to Maximum and the counter is cleared. With 27
        ' characters the count is 24 and the value is kept.
        If _iCount >= 25 Then
            Me.Value = Me.Maximum
            _iCount = 0
        End If
    End Sub

    Private Sub SpinElement_TextChanging(sender As Object, e As Telerik.WinControls.TextChangingEventArgs)
        ' The count is refreshed only for proposed text of 25 characters or more when decimals are
        ' shown. With DecimalPlaces 0, a long text leaves the previous count as it was, and any
        ' shorter text resets it to 0.
        If e.NewValue.Length >= 25 Then
            If Me.DecimalPlaces > 0 Then
                _iCount = e.NewValue.Length - (Me.DecimalPlaces + 1)
            End If
        Else
            _iCount = 0
        End If
    End Sub
End Class
