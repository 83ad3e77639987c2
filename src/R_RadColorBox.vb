' A Telerik color box that joins a conductor's transaction modes in the same way as the other R_
' controls, without language or font handling. The two source properties keep either a plain or a
' grid conductor. Each mode flag setter requires one of them to be bound before it stores a value,
' and turning a flag on registers the control with that conductor through a late-bound Collect
' call. ADD and EDIT are refused while OTHER is on, OTHER is refused while either is on, and
' HASDATA is independent. On Initialized the control changes its disabled painting and trims the
' color lists its dialog shows.
Imports System.ComponentModel
Imports TallaTec.R_FrontUtility

<ToolboxBitmap(GetType(Telerik.WinControls.UI.RadColorBox))>
Partial Public Class R_RadColorBox
    Inherits Telerik.WinControls.UI.RadColorBox
    Implements R_IEnableConductor

    ''' <summary>
    ''' Public field; the R_ConductorSource setter fills it only while _ConductorGrid is Nothing.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _OTHER As Boolean = False
    Private _HASDATA As Boolean = False

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' MyClass.New runs the parameterless constructor of this class first, so
        ' InitializeComponent has run before the container takes ownership of the control.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

#Region "Conductor Source"
    <Category("Sollania Conductor Source"), DefaultValue("")>
    Public Property R_ConductorSource As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Get
            Return _Conductor
        End Get
        Set(value As R_Conductor)
            ' The plain conductor is kept only while no grid conductor is set. Otherwise the value
            ' is dropped, with a warning when a plain conductor was given.
            If _ConductorGrid Is Nothing Then
                _Conductor = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation, "Warning")
                    Exit Property
                End If
            End If
        End Set
    End Property
    <Category("Sollania Conductor Source")>
    Public Property R_ConductorGridSource As R_ConductorGrid Implements R_IEnableConductor.R_ConductorGridSource
        Get
            Return _ConductorGrid
        End Get
        Set(value As R_ConductorGrid)
            ' Stored only while no plain conductor is set; a non-null value is otherwise refused
            ' with a warning, and Nothing is ignored without one.
            If _Conductor Is Nothing Then
                _ConductorGrid = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation, "Warning")
                    Exit Property
                End If
            End If
        End Set
    End Property
#End Region
#Region "Transaction Related Property"

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableADD As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(value As Boolean)
            ' Declared as Object so the Collect call binds late to whichever conductor type is
            ' held.
            Dim lrConductor As Object = Nothing
            ' No conductor means no change: the warning appears and _ADD keeps its value, so a
            ' source must be assigned first.
            If _Conductor Is Nothing And _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            Else
                If _Conductor IsNot Nothing Then
                    lrConductor = _Conductor
                Else
                    lrConductor = _ConductorGrid
                End If

                If lrConductor IsNot Nothing Then
                    ' Any value is refused while OTHER is on, including False.
                    If Not Me.R_EnableOTHER Then
                        _ADD = value
                        ' Only True registers through CollectADD; False changes the local flag
                        ' alone, and a repeated True registers again.
                        If _ADD = True Then
                            lrConductor.CollectADD(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableADD Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            End If
        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT As Boolean Implements R_IEnableConductor.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(value As Boolean)
            Dim lrConductor As Object = Nothing
            If _Conductor Is Nothing And _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            Else
                If _Conductor IsNot Nothing Then
                    lrConductor = _Conductor
                Else
                    lrConductor = _ConductorGrid
                End If

                If lrConductor IsNot Nothing Then
                    ' EDIT uses the same OTHER gate as ADD, and only True reaches CollectEDIT.
                    If Not Me.R_EnableOTHER Then
                        _EDIT = value
                        If _EDIT = True Then
                            lrConductor.CollectEDIT(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableEDIT Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            End If
        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableOTHER As Boolean Implements R_IEnableConductor.R_EnableOTHER
        Get
            Return _OTHER
        End Get
        Set(value As Boolean)
            Dim lrConductor As Object = Nothing
            If _Conductor Is Nothing And _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            Else
                If _Conductor IsNot Nothing Then
                    lrConductor = _Conductor
                Else
                    lrConductor = _ConductorGrid
                End If

                If lrConductor IsNot Nothing Then
                    ' R_EnableEDIT = Nothing is True when EDIT is False, the Boolean default; with
                    ' ADD False and EDIT False the value is stored, while either flag on leads to
                    ' the warning.
                    If Not Me.R_EnableADD And Me.R_EnableEDIT = Nothing Then
                        _OTHER = value
                        If _OTHER = True Then
                            lrConductor.CollectOTHER(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableOTHER Value as [TRUE] if you already set EnableADD or EnableEDIT", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            End If
        End Set
    End Property
    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableHASDATA As Boolean Implements R_IEnableConductor.R_EnableHASDATA
        Get
            Return _HASDATA
        End Get
        Set(value As Boolean)
            Dim lrConductor As Object = Nothing
            If _Conductor Is Nothing And _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            Else
                If _Conductor IsNot Nothing Then
                    lrConductor = _Conductor
                Else
                    lrConductor = _ConductorGrid
                End If

                If lrConductor IsNot Nothing Then
                    ' HASDATA checks no other flag; a bound conductor is enough, and True
                    ' registers through CollectHASDATA.
                    _HASDATA = value
                    If _HASDATA = True Then
                        lrConductor.CollectHASDATA(Me)
                    End If
                End If
            End If
        End Set
    End Property
#End Region

    Public Overrides Property ThemeClassName() As String
        Get
            ' Gives the stock RadColorBox type name so its theme styles this subclass; assigned
            ' values are discarded.
            Return GetType(Telerik.WinControls.UI.RadColorBox).FullName
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Private Sub R_RadColorBox_Initialized(sender As Object, e As System.EventArgs) Handles Me.Initialized
        ' Turns off the default disabled painting of the root element, so the disabled look comes
        ' from the element's own styling.
        Me.RootElement.UseDefaultDisabledPaint = False
        ' The color dialog opened from the box hides its system, web and professional color lists;
        ' there is no DesignMode check, so this runs in the designer as well as at run time.
        ColorDialog.ColorDialogForm.ShowSystemColors = False
        ColorDialog.ColorDialogForm.ShowWebColors = False
        ColorDialog.ColorDialogForm.ShowProfessionalColors = False
    End Sub
End Class
