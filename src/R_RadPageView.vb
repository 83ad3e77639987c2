' Wraps the Telerik page view so it can register with a conductor and adds border and tab-strip
' options. Only one conductor kind is stored. Each Enable flag passes the control to that
' conductor's Collect method when it turns True, and ADD and EDIT exclude OTHER. R_BorderStyle
' acts on the view element as soon as it is set. R_ShowTab and R_InnerBorderStyle are only stored
' and take effect in the Initialized handler, which also fixes the strip's close and scroll
' buttons.
Option Compare Text
Imports Telerik.WinControls.UI
Imports Telerik.WinControls
Imports System.ComponentModel
Imports System.ComponentModel.Design

<ToolboxBitmap(GetType(RadPageView))> _
Public Class R_RadPageView
    Inherits Telerik.WinControls.UI.RadPageView

    ''' <summary>
    ''' Public fields that the properties keep mutually exclusive; whichever one is set is the
    ''' conductor every Enable setter uses.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid
    ''' <summary>
    ''' Backing flags for the Enable properties; all start False and are passed to the conductor
    ''' only on becoming True.
    ''' </summary>
    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _OTHER As Boolean = False
    Private _HASDATA As Boolean = False

    ''' <summary>
    ''' Conductor source
    ''' </summary>
    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorSource() As R_Conductor
        Get
            Return Me._Conductor
        End Get
        Set(ByVal value As R_Conductor)
            ' Accepted only while no grid conductor is set; assigning Nothing in that case is
            ' silently ignored, any other value brings up the warning and the field is unchanged.
            If Me._ConductorGrid Is Nothing Then
                Me._Conductor = value
            Else
                If Not value Is Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Conductor Grid source
    ''' </summary>
    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorGridSource() As R_ConductorGrid
        Get
            Return Me._ConductorGrid
        End Get
        Set(ByVal value As R_ConductorGrid)
            ' Accepted only while no plain conductor is set, with the same silent handling of
            ' Nothing.
            If Me._Conductor Is Nothing Then
                Me._ConductorGrid = value
            Else
                If Not value Is Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    <DefaultValue(False)> _
    <Category("Sollania_Enable")> _
    Public Property R_EnableADD() As Boolean
        Get
            Return Me._ADD
        End Get
        Set(ByVal value As Boolean)
            ' Typed as Object so CollectADD is resolved at run time against whichever conductor
            ' type is stored.
            Dim laConductor As Object = Nothing
            If Me._Conductor IsNot Nothing OrElse Me._ConductorGrid IsNot Nothing Then
                If Me._Conductor IsNot Nothing Then
                    laConductor = Me._Conductor
                Else
                    'conductor grid
                    laConductor = Me._ConductorGrid
                End If

                If laConductor IsNot Nothing Then
                    ' Refused whenever OTHER is on, even for False. Example: with a conductor and
                    ' OTHER False, True stores and calls CollectADD(Me) once; a later False stores
                    ' but does not call the conductor.
                    If Me.R_EnableOTHER = False Then
                        Me._ADD = value
                        If Me._ADD = True Then
                            laConductor.CollectADD(Me)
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
    Public Property R_EnableEDIT() As Boolean
        Get
            Return Me._EDIT
        End Get
        Set(ByVal value As Boolean)
            Dim laConductor As Object = Nothing
            If Me._Conductor IsNot Nothing OrElse Me._ConductorGrid IsNot Nothing Then
                If Me._Conductor IsNot Nothing Then
                    laConductor = Me._Conductor
                Else
                    'conductor grid
                    laConductor = Me._ConductorGrid
                End If

                If laConductor IsNot Nothing Then
                    ' EDIT follows the same exclusion with OTHER, and only True registers through
                    ' CollectEDIT.
                    If Me.R_EnableOTHER = False Then
                        Me._EDIT = value
                        If Me._EDIT = True Then
                            laConductor.CollectEDIT(Me)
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
    Public Property R_EnableOTHER() As Boolean
        Get
            Return Me._OTHER
        End Get
        Set(ByVal value As Boolean)
            Dim laConductor As Object = Nothing
            If Me._Conductor IsNot Nothing OrElse Me._ConductorGrid IsNot Nothing Then
                If Me._Conductor IsNot Nothing Then
                    laConductor = Me._Conductor
                Else
                    'conductor grid
                    laConductor = Me._ConductorGrid
                End If

                If laConductor IsNot Nothing Then
                    ' OTHER needs both ADD and EDIT off; with either on, the warning appears and
                    ' _OTHER keeps its value.
                    If Me.R_EnableADD = False And Me.R_EnableEDIT = False Then
                        Me._OTHER = value
                        If Me._OTHER = True Then
                            laConductor.CollectOTHER(Me)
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
    Public Property R_EnableHASDATA() As Boolean
        Get
            Return Me._HASDATA
        End Get
        Set(ByVal value As Boolean)
            Dim laConductor As Object = Nothing
            If Me._Conductor IsNot Nothing OrElse Me._ConductorGrid IsNot Nothing Then
                If Me._Conductor IsNot Nothing Then
                    laConductor = Me._Conductor
                Else
                    'conductor grid
                    laConductor = Me._ConductorGrid
                End If

                ' HASDATA does not interact with the other flags; only the conductor check
                ' applies.
                If laConductor IsNot Nothing Then
                    Me._HASDATA = value
                    If Me._HASDATA = True Then
                        laConductor.CollectHASDATA(Me)
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set

    End Property

    ''' <summary>
    ''' Theme styles are looked up under the RadListControl name; values assigned here are
    ''' discarded.
    ''' </summary>
    Public Overrides Property ThemeClassName() As String
        Get
            Return GetType(RadListControl).FullName
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to None, so the outer border is hidden unless another style is chosen.
    ''' </summary>
    Private _BorderStyle As R_eBorderStyle = R_eBorderStyle.None
    <Browsable(True)>
    <Category("Sollania Border Style")>
    <Description("Set border on R_RadPageView, None to set R_RadPageView without border")>
    <DefaultValue(R_eBorderStyle.None)>
    Public Property R_BorderStyle() As R_eBorderStyle
        Get
            Return _BorderStyle
        End Get
        Set(ByVal value As R_eBorderStyle)
            _BorderStyle = value
            ' Example: None sets the view element's BorderWidth to 0, any other style sets it to
            ' 1.0; the cast expects the view element to be a LightVisualElement.
            If _BorderStyle = R_eBorderStyle.None Then
                DirectCast(ViewElement, LightVisualElement).BorderWidth = 0
            Else
                DirectCast(ViewElement, LightVisualElement).BorderWidth = 1.0F
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read only in the Initialized handler; changing it afterwards neither hides nor restores the
    ''' tab strip.
    ''' </summary>
    Private _ShowTab As Boolean = True
    <Category("Sollania PageView")>
    <Description("Set true if want to show tab.")>
    <DefaultValue(True)>
    <Browsable(true)>
    Public Property R_ShowTab() As Boolean
        Get
            Return _ShowTab
        End Get
        Set(ByVal value As Boolean)
            _ShowTab = value
        End Set

    End Property

    ''' <summary>
    ''' Read only in the Initialized handler, where it decides whether the content area draws its
    ''' border.
    ''' </summary>
    Private _InnerBorderStyle As R_eBorderStyle = R_eBorderStyle.Solid
    <Browsable(True)>
    <Description("Set border on R_RadPageView, None to set R_RadPageView without border")>
    <Category("Sollania Border Style")>
    <DefaultValue(R_eBorderStyle.Solid)>
    Public Property R_InnerBorderStyle() As R_eBorderStyle
        Get
            Return _InnerBorderStyle
        End Get
        Set(ByVal value As R_eBorderStyle)
            _InnerBorderStyle = value
        End Set
    End Property

    Private Sub R_RadPageView_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized


        ' Applied in the designer too, so tabs show no close button and the strip offers scroll
        ' buttons; the cast expects the strip view mode.
        DirectCast(Me.ViewElement, RadPageViewStripElement).ShowItemCloseButton = False
        DirectCast(Me.ViewElement, RadPageViewStripElement).StripButtons = StripViewButtons.Scroll
        If Not Me.DesignMode Then
            ' Re-assigning through the setter applies the stored style to the view element once
            ' initialization has run.
            R_BorderStyle = _BorderStyle

            Dim pageStripElement As RadPageViewStripElement
            ' TryCast lets other view modes skip the tab-strip and inner-border settings instead
            ' of failing.
            pageStripElement = TryCast(Me.ViewElement, RadPageViewStripElement)
            If pageStripElement IsNot Nothing Then
                ' Only hiding is done here; with _ShowTab True the item container keeps its
                ' existing visibility.
                If Not _ShowTab Then
                    pageStripElement.ItemContainer.Visibility = Telerik.WinControls.ElementVisibility.Collapsed
                End If

                ' The content area is searched among the strip element's direct children by type;
                ' the first match is used, and Nothing leaves the border untouched.
                Dim contentAreaElm = TryCast(pageStripElement.Children.Where(Function(x) TypeOf x Is RadPageViewContentAreaElement).Select(Function(x) x).FirstOrDefault, RadPageViewContentAreaElement)
                If contentAreaElm IsNot Nothing Then
                    ' Example: Solid turns DrawBorder on, None turns it off.
                    contentAreaElm.DrawBorder = (_InnerBorderStyle <> R_eBorderStyle.None)

                End If

            End If

        End If
    End Sub

End Class
