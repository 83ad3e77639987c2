' List control that joins a conductor's enable scheme but, unlike the group box, has no status
' handler. A single or a grid conductor is assigned through properties that refuse one while the
' other is present. Switching the ADD, EDIT, OTHER or HASDATA flag to True then registers the
' control with whichever conductor is set, through a late-bound Collect method. ADD and EDIT each
' exclude OTHER, HASDATA stands alone, and the theme name is pinned to the base list control.
Imports Telerik.WinControls.UI
Imports System.ComponentModel

<ToolboxBitmap(GetType(RadListControl))> _
Public Class R_RadListControl
    Inherits RadListControl

#Region "var and Property for Enablement"
    ''' <summary>
    ''' Exposed as public fields and through the properties below; the Enable setters prefer
    ''' _Conductor and use _ConductorGrid only when _Conductor is Nothing.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid
    Dim _ADD As Boolean = False
    Dim _EDIT As Boolean = False
    Dim _OTHER As Boolean = False
    Dim _HASDATA As Boolean = False

    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorSource() As R_Conductor
        Get
            Return _Conductor
        End Get
        Set(ByVal value As R_Conductor)
            ' Any value is stored when no grid conductor exists. With one present, a non-null
            ' value triggers a warning and Nothing is dropped silently.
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
    Public Property R_ConductorGridSource() As R_ConductorGrid
        Get
            Return _ConductorGrid
        End Get
        Set(ByVal value As R_ConductorGrid)
            ' To move from a single to a grid conductor, clear R_ConductorSource first.
            If _Conductor Is Nothing Then
                _ConductorGrid = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    <Category("Sollania_Enable")> _
    <DefaultValue(False)> _
    Public Property R_EnableADD() As Boolean
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            Dim loConduct As Object = Nothing
            ' With no conductor at all the value is not stored, so the flag keeps its previous
            ' value and only a warning appears.
            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    loConduct = _Conductor
                Else
                    loConduct = _ConductorGrid
                End If

                If loConduct IsNot Nothing Then
                    If Me.R_EnableOTHER = False Then
                        _ADD = value
                        If _ADD Then
                            ' Resolved at run time against the chosen conductor. Only True
                            ' triggers it, so clearing the flag later sends no call to the
                            ' conductor.
                            loConduct.CollectADD(Me)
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

    <Category("Sollania_Enable")> _
    <DefaultValue(False)> _
    Public Property R_EnableEDIT() As Boolean
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            Dim loConduct As Object = Nothing
            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    loConduct = _Conductor
                Else
                    loConduct = _ConductorGrid
                End If

                If loConduct IsNot Nothing Then
                    ' EDIT is blocked whenever OTHER is True, for False as well as True, so OTHER
                    ' must be cleared first.
                    If Me.R_EnableOTHER = False Then
                        _EDIT = value
                        If _EDIT Then
                            loConduct.CollectEDIT(Me)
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

    <Category("Sollania_Enable")> _
    <DefaultValue(False)> _
    Public Property R_EnableOTHER() As Boolean
        Get
            Return _OTHER
        End Get
        Set(ByVal value As Boolean)
            Dim loConduct As Object = Nothing
            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    loConduct = _Conductor
                Else
                    loConduct = _ConductorGrid
                End If

                If loConduct IsNot Nothing Then
                    ' Both getters are read, and if either ADD or EDIT is True the assignment is
                    ' refused. Example: ADD False, EDIT True gives True And False, which is False,
                    ' so the warning shows.
                    If Me.R_EnableADD = False And Me.R_EnableEDIT = False Then
                        _OTHER = value
                        If _OTHER Then
                            loConduct.CollectOTHER(Me)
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

    <Category("Sollania_Enable")> _
    <DefaultValue(False)> _
    Public Property R_EnableHASDATA() As Boolean
        Get
            Return _HASDATA
        End Get
        Set(ByVal value As Boolean)
            Dim loConduct As Object = Nothing
            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    loConduct = _Conductor
                Else
                    loConduct = _ConductorGrid
                End If

                If loConduct IsNot Nothing Then
                    ' Stored without any exclusion check; each True assignment calls
                    ' CollectHASDATA again.
                    _HASDATA = value
                    If _HASDATA Then
                        loConduct.CollectHASDATA(Me)
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property
#End Region

    Public Overrides Property ThemeClassName() As String
        Get
            ' Pins theme lookup to the base list control type; assigned names are ignored.
            Return GetType(RadListControl).FullName
        End Get
        Set(ByVal value As String)
        End Set
    End Property
End Class
