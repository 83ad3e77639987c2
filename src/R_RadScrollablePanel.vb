' Gives a Telerik scrollable panel the shared conductor properties and a status hook that turns
' the whole panel off while a record is being added or edited. NotifyStatus maps a status word to
' Enabled, disabling the panel for "add" and "edit" and enabling it for the other five known
' words. The conductor properties work as on the other wrapped controls: one source at a time,
' assigned before any R_Enable flag, with True flags registering the panel through the matching
' Collect method. Option Compare Text makes string comparisons in this file, including the Select
' Case, case-insensitive.
Option Compare Text

Imports R_Common
Imports R_CommonControl
Imports Telerik.WinControls.UI

Public Class R_RadScrollablePanel
    Inherits RadScrollablePanel
    Implements R_IEnableGroup

    Implements R_IEnableConductor


#Region "Member"

    ''' <summary>
    ''' These fields are public, so direct writes skip the one-source check; if both are set, the
    ''' enable setters use _Conductor.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _OTHER As Boolean = False
    Private _HASDATA As Boolean = False

#End Region

#Region "Method"
    Public Sub NotifyStatus(pcStatus As String) Implements R_IEnableGroup.NotifyStatus
        ' Status words are matched after LCase, so "Add" and "ADD" both disable the panel; a word
        ' outside the seven listed leaves Enabled as it was.
        Select Case LCase(pcStatus)
            Case "init"
                Me.Enabled = True
            Case "add"
                ' Disabling the panel during add or edit also makes its child controls unusable,
                ' since WinForms carries a disabled parent down to its children.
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
#End Region

#Region "Property Conductor and Grid"
    Public Property R_ConductorSource() As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Get
            Return _Conductor
        End Get
        Set(ByVal Value As R_Conductor)
            ' A non-null value is refused with a warning while a grid source is held; Nothing is
            ' then ignored rather than clearing anything.
            If _ConductorGrid Is Nothing Then
                _Conductor = Value
            Else
                If Not Value Is Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    Public Property R_ConductorGridSource() As R_ConductorGrid Implements R_IEnableConductor.R_ConductorGridSource
        Get
            Return _ConductorGrid
        End Get
        Set(ByVal Value As R_ConductorGrid)
            ' A grid source is accepted only while _Conductor is Nothing.
            If _Conductor Is Nothing Then
                _ConductorGrid = Value
            Else
                If Not Value Is Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property
#End Region


#Region "Property Enable"

    Public Property R_EnableADD() As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal Value As Boolean)
            ' The call is late-bound through Object; the plain conductor wins over the grid when
            ' choosing where CollectADD goes.
            Dim content As Object = Nothing
            If Not (_Conductor Is Nothing AndAlso _ConductorGrid Is Nothing) Then
                If Not _Conductor Is Nothing Then
                    content = _Conductor
                Else
                    content = _ConductorGrid
                End If
                If Not content Is Nothing Then
                    ' EnableOTHER blocks every assignment here, even False; only True calls
                    ' CollectADD, and False makes no call on the source.
                    If Me.R_EnableOTHER = False Then
                        _ADD = Value
                        If _ADD = True Then
                            content.CollectADD(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableADD Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
                    End If
                Else
                End If
            Else
                ' Reached when no source is set yet; _ADD is left unchanged.
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    Public Property R_EnableEDIT() As Boolean Implements R_IEnableConductor.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal Value As Boolean)
            Dim content As Object = Nothing
            If Not (_Conductor Is Nothing AndAlso _ConductorGrid Is Nothing) Then
                If Not _Conductor Is Nothing Then
                    content = _Conductor
                Else
                    content = _ConductorGrid
                End If
                If Not content Is Nothing Then
                    ' Same guard as ADD, registering through CollectEDIT.
                    If Me.R_EnableOTHER = False Then
                        _EDIT = Value
                        If _EDIT = True Then
                            content.CollectEDIT(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableEDIT Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
                    End If
                Else
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    Public Property R_EnableHASDATA() As Boolean Implements R_IEnableConductor.R_EnableHASDATA
        Get
            Return _HASDATA
        End Get
        Set(ByVal Value As Boolean)
            Dim content As Object = Nothing
            If Not (_Conductor Is Nothing AndAlso _ConductorGrid Is Nothing) Then
                If Not _Conductor Is Nothing Then
                    content = _Conductor
                Else
                    content = _ConductorGrid
                End If
                If Not content Is Nothing Then
                    ' HASDATA is free of the ADD/EDIT/OTHER exclusivity and is stored as given
                    ' once a source exists.
                    _HASDATA = Value
                    If _HASDATA = True Then
                        content.CollectHASDATA(Me)
                    End If
                Else
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    Public Property R_EnableOTHER() As Boolean Implements R_IEnableConductor.R_EnableOTHER
        Get
            Return _OTHER
        End Get
        Set(ByVal Value As Boolean)
            Dim content As Object = Nothing
            If Not (_Conductor Is Nothing AndAlso _ConductorGrid Is Nothing) Then
                If Not _Conductor Is Nothing Then
                    content = _Conductor
                Else
                    content = _ConductorGrid
                End If
                If Not content Is Nothing Then
                    ' Refused while ADD or EDIT is True, so both must be cleared before OTHER can
                    ' be turned on.
                    If Me.R_EnableADD = False And Me.R_EnableEDIT = False Then
                        _OTHER = Value
                        If _OTHER = True Then
                            content.CollectOTHER(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableOTHER Value as [TRUE] if you already set EnableADD or EnableEDIT", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
                    End If
                Else
                End If
            Else
                ' Also reached when this flag is set before any conductor source; _OTHER is left
                ' unchanged.
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

#End Region

End Class
