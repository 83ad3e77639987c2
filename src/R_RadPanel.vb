' A Telerik panel that takes part in an enable group driven by either a conductor or a conductor
' grid. One of the two source properties must be set first, because each Enable flag setter shows
' a warning and stores nothing while both are empty. Setting a flag to True registers the panel
' with that source through the Collect call for its role. ADD and EDIT exclude OTHER in both
' directions, while HASDATA has no such check. The source later drives the panel through
' NotifyStatus, and R_BorderStyle decides whether the panel border is drawn.
Option Compare Text

Imports System.ComponentModel
Imports System.Drawing
Imports Telerik.WinControls
Imports Telerik.WinControls.Primitives

''' <summary>
''' The designer toolbox shows the stock RadPanel icon for this control.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(Telerik.WinControls.UI.RadPanel))> _
Public Class R_RadPanel
    Inherits Telerik.WinControls.UI.RadPanel
    Implements R_IEnableGroup

    ''' <summary>
    ''' Holds the conductor source; the R_ConductorSource setter keeps this field and _ConductorGrid
    ''' from both being set, but a direct write to this public field does not pass through that
    ''' check.
    ''' </summary>
    Public _Conductor As TallaTec.R_Conductor
    Public _ConductorGrid As TallaTec.R_ConductorGrid

    ''' <summary>
    ''' Role flags, each changed only through its R_Enable property, which also decides whether the
    ''' source is told about the change.
    ''' </summary>
    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _OTHER As Boolean = False
    Private _HASDATA As Boolean = False

    ''' <summary>
    ''' Starts at None, so the border is collapsed at run time unless R_BorderStyle is changed.
    ''' </summary>
    Private _BorderStyle As R_eBorderStyle = R_eBorderStyle.None

    Public Sub New()
        MyBase.New()
    End Sub

    <CategoryAttribute("Sollania Conductor Source")> _
    Public Property R_ConductorSource() As TallaTec.R_Conductor

        Get
            Return _Conductor
        End Get
        Set(ByVal value As TallaTec.R_Conductor)
            ' A conductor is stored only while no grid source is set. Otherwise the value is
            ' dropped, and the warning appears when a conductor was given.
            If Me._ConductorGrid Is Nothing Then
                _Conductor = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", _
                        MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                End If
            End If
        End Set
    End Property


    <CategoryAttribute("Sollania Conductor Source")> _
    Public Property R_ConductorGridSource() As TallaTec.R_ConductorGrid
        Get
            Return _ConductorGrid
        End Get
        Set(ByVal value As TallaTec.R_ConductorGrid)
            ' This mirrors R_ConductorSource: the grid is stored only while no conductor is set.
            ' To switch sources, first assign Nothing to the other property, then assign the new
            ' source.
            If _Conductor Is Nothing Then
                _ConductorGrid = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", _
                        MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                End If
            End If
        End Set
    End Property

    <DefaultValue(False)> _
    <CategoryAttribute("Sollania_Enable")> _
    Public Property R_EnableADD() As Boolean
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            ' lcObjectSource is typed Object, so the CollectADD call below is late bound and
            ' resolved at run time against whichever source type it holds.
            Dim lcObjectSource As Object = Nothing

            If _Conductor Is Nothing AndAlso _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", _
                    MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                Exit Property
            End If

            ' The conductor is used when it is set, and the grid is used otherwise.
            If _Conductor IsNot Nothing Then
                lcObjectSource = _Conductor
            Else
                lcObjectSource = _ConductorGrid
            End If

            If lcObjectSource IsNot Nothing Then
                ' Any value, False included, is refused while OTHER is set; for example, with
                ' OTHER True, assigning ADD = True shows the warning and _ADD keeps its old value.
                If R_EnableOTHER = False Then
                    _ADD = value
                    ' Only True registers the panel, and it does so on each such assignment;
                    ' assigning False clears the flag without any call to the source.
                    If _ADD = True Then
                        lcObjectSource.CollectADD(Me)
                    End If
                Else
                    MsgBox("You cannot set EnableADD Value as [TRUE] if you already set EnableOTHER property", _
                       MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                End If
            End If

        End Set
    End Property

    <DefaultValue(False)> _
    <CategoryAttribute("Sollania_Enable")> _
    Public Property R_EnableEDIT() As Boolean
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            Dim lcObjectSource As Object = Nothing

            If _Conductor Is Nothing AndAlso _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", _
                    MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                Exit Property
            End If

            If _Conductor IsNot Nothing Then
                lcObjectSource = _Conductor
            Else
                lcObjectSource = _ConductorGrid
            End If

            If lcObjectSource IsNot Nothing Then
                ' This follows the same rule as R_EnableADD: OTHER blocks any EDIT assignment, and
                ' only True triggers CollectEDIT.
                If R_EnableOTHER = False Then
                    _EDIT = value
                    If _EDIT = True Then
                        lcObjectSource.CollectEDIT(Me)
                    End If
                Else
                    MsgBox("You cannot set EnableEDIT Value as [TRUE] if you already set EnableOTHER property", _
                       MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                End If
            End If
        End Set
    End Property

    <DefaultValue(False)> _
    <CategoryAttribute("Sollania_Enable")> _
    Public Property R_EnableOTHER() As Boolean
        Get
            Return _OTHER
        End Get
        Set(ByVal value As Boolean)
            Dim lcObjectSource As Object = Nothing

            If _Conductor Is Nothing AndAlso _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", _
                    MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                Exit Property
            End If

            If _Conductor IsNot Nothing Then
                lcObjectSource = _Conductor
            Else
                lcObjectSource = _ConductorGrid
            End If

            If lcObjectSource IsNot Nothing Then
                ' OTHER is accepted only while both ADD and EDIT are False, so ADD = True followed
                ' by OTHER = True leaves OTHER False and shows the warning.
                If R_EnableADD = False And R_EnableEDIT = False Then
                    _OTHER = value
                    If _OTHER = True Then
                        lcObjectSource.CollectOTHER(Me)
                    End If
                Else
                    MsgBox("You cannot set EnableOTHER Value as [TRUE] if you already set EnableADD or EnableEDIT", _
                       MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                End If
            End If
        End Set
    End Property

    <DefaultValue(False)> _
    <CategoryAttribute("Sollania_Enable")> _
    Public Property R_EnableHASDATA() As Boolean
        Get
            Return _HASDATA
        End Get
        Set(ByVal value As Boolean)
            Dim lcObjectSource As Object = Nothing

            If _Conductor Is Nothing AndAlso _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", _
                    MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Warning")
                Exit Property
            End If

            If _Conductor IsNot Nothing Then
                lcObjectSource = _Conductor
            Else
                lcObjectSource = _ConductorGrid
            End If

            If lcObjectSource IsNot Nothing Then
                ' HASDATA combines freely with the other roles; each True assignment registers the
                ' panel again through CollectHASDATA.
                _HASDATA = value
                If _HASDATA = True Then
                    lcObjectSource.CollectHASDATA(Me)
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' Theme lookups use RadListControl's type name, so the panel is styled by that control's theme
    ''' entries; assignments to this property are ignored.
    ''' </summary>
    Public Overrides Property ThemeClassName() As String
        Get
            Return GetType(Telerik.WinControls.UI.RadListControl).FullName
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    <DefaultValue(0)> _
    <CategoryAttribute("Sollania Border Style"), DescriptionAttribute("Set border on R_RadPanel, None to set R_RadPanel without border"), BrowsableAttribute(True)> _
    Public Property R_BorderStyle() As R_eBorderStyle
        Get
            Return _BorderStyle
        End Get
        Set(ByVal value As R_eBorderStyle)
            ' The value is stored before the visibility change so the Initialized handler can
            ' apply it again later; any value other than None shows the border.
            _BorderStyle = value

            If _BorderStyle = R_eBorderStyle.None Then
                PanelElement.PanelBorder.Visibility = Telerik.WinControls.ElementVisibility.Collapsed
            Else
                PanelElement.PanelBorder.Visibility = Telerik.WinControls.ElementVisibility.Visible
            End If
        End Set
    End Property

    ''' <summary>
    ''' Option Compare Text and LCase make the match case-insensitive, so "Add" or "EDIT" disables
    ''' the panel. The other five listed states enable it, and any other string leaves Enabled as it
    ''' is.
    ''' </summary>
    Public Sub NotifyStatus(pcStatus As String) Implements R_IEnableGroup.NotifyStatus
        Select Case LCase(pcStatus)
            Case "init"
                Me.Enabled = True
            Case "add"
                Me.Enabled = False
            Case "edit"
                Me.Enabled = False
            Case "normal"
                Me.Enabled = True
            Case "save"
                Me.Enabled = True
            Case "cancel"
                Me.Enabled = True
            Case "remove"
                Me.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' Skipped in the designer. At run time, border visibility is applied again from _BorderStyle,
    ''' so a panel whose R_BorderStyle was never assigned still gets its border collapsed by the
    ''' None default.
    ''' </summary>
    Private Sub R_RadPanel_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Initialized
        If Me.DesignMode Then
            Exit Sub
        End If

        If _BorderStyle = R_eBorderStyle.None Then
            PanelElement.PanelBorder.Visibility = Telerik.WinControls.ElementVisibility.Collapsed
        Else
            PanelElement.PanelBorder.Visibility = Telerik.WinControls.ElementVisibility.Visible
        End If
    End Sub
End Class
