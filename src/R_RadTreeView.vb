' Extends a Telerik tree view so it can be attached to one conductor source, a plain conductor or
' a conductor grid but never both, and register with it through four enable flags. Setting a flag
' requires a source to be present. A True value is forwarded to the source's matching Collect
' method, and OTHER cannot be combined with ADD or EDIT. The theme class name is pinned to
' RadTreeView so the derived control picks up that control's theme.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports Telerik.WinControls.UI
<System.Drawing.ToolboxBitmap(GetType(RadTreeView))> _
Partial Public Class R_RadTreeView
    Implements R_IEnableConductor

#Region "Sollania Variables"
    'Conductor and Conductor Grid will be placed in different page, because there can be many conductor and conductorGrid
    Public _Conductor As R_Conductor
    ''' <summary>
    ''' Public backing fields: writing them directly bypasses the rule that only one source is held.
    ''' </summary>
    Public _ConductorGrid As R_ConductorGrid
#End Region

#Region "Sollania Properties"
    ''' <summary>
    ''' Fails with a warning when a grid source already exists and the new value is not Nothing; in
    ''' that case the old value remains. Nothing is accepted whenever the grid field is empty.
    ''' </summary>
    <Category("Sollania Conductor Source")>
    Public Property R_ConductorSource() As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Get
            Return _Conductor
        End Get
        Set(ByVal value As R_Conductor)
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
    ''' Symmetric guard: the grid source can be set only while _Conductor is Nothing.
    ''' </summary>
    <Category("Sollania Conductor Source")>
    Public Property R_ConductorGridSource() As R_ConductorGrid Implements R_IEnableConductor.R_ConductorGridSource
        Get
            Return _ConductorGrid
        End Get
        Set(ByVal value As R_ConductorGrid)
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

#Region "Sollania Properties R_IEnableConductor"
    ''' <summary>
    ''' Enable state for this tree view, all False until a setter with a source present changes
    ''' them.
    ''' </summary>
    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _OTHER As Boolean = False
    Private _HASDATA As Boolean = False

    <DefaultValue(False)>
    <Category("Sollania_Enable")>
    Public Property R_EnableADD() As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            ' The source is typed Object so the same late-bound Collect calls work for both
            ' conductor classes.
            Dim loRConduct As Object = Nothing

            If _Conductor IsNot Nothing Or _ConductorGrid IsNot Nothing Then
                ' If both fields are somehow set, the plain conductor is preferred over the grid.
                If _Conductor IsNot Nothing Then
                    loRConduct = _Conductor
                Else
                    loRConduct = _ConductorGrid
                End If
                If loRConduct IsNot Nothing Then
                    ' A True OTHER blocks any change to ADD, so clear OTHER first to turn ADD on.
                    If R_EnableOTHER = False Then
                        _ADD = value
                        ' Only True values reach the conductor; the tree view is registered again
                        ' each time True is assigned.
                        If _ADD = True Then
                            loRConduct.CollectADD(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableADD Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            Else
                ' No source means the flag is left unchanged and only this message appears.
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    <DefaultValue(False)>
    <Category("Sollania_Enable")>
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableConductor.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            Dim loRConduct As Object = Nothing


            If _Conductor IsNot Nothing Or _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    loRConduct = _Conductor
                Else
                    loRConduct = _ConductorGrid
                End If

                If loRConduct IsNot Nothing Then
                    ' EDIT is guarded by OTHER in the same way as ADD.
                    If R_EnableOTHER = False Then
                        _EDIT = value
                        If _EDIT = True Then
                            loRConduct.CollectEDIT(Me)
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

    <DefaultValue(False)>
    <Category("Sollania_Enable")>
    Public Property R_EnableOTHER() As Boolean Implements R_IEnableConductor.R_EnableOTHER
        Get
            Return _OTHER
        End Get
        Set(ByVal value As Boolean)
            Dim loRConduct As Object = Nothing


            If _Conductor IsNot Nothing Or _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    loRConduct = _Conductor
                Else
                    loRConduct = _ConductorGrid
                End If

                If loRConduct IsNot Nothing Then
                    ' For example, with EDIT True, assigning OTHER shows the warning and _OTHER
                    ' keeps its old value.
                    If R_EnableADD = False And R_EnableEDIT = False Then
                        _OTHER = value
                        If _OTHER = True Then
                            loRConduct.CollectOTHER(Me)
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

    <DefaultValue(False)>
    <Category("Sollania_Enable")>
    Public Property R_EnableHASDATA() As Boolean Implements R_IEnableConductor.R_EnableHASDATA
        Get
            Return _HASDATA
        End Get
        Set(ByVal value As Boolean)
            Dim loRConduct As Object = Nothing

            If _Conductor IsNot Nothing Or _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    loRConduct = _Conductor
                Else
                    loRConduct = _ConductorGrid
                End If
                If loRConduct IsNot Nothing Then
                    ' Stored with no check against ADD, EDIT or OTHER; True is then passed to
                    ' CollectHASDATA.
                    _HASDATA = value
                    If _HASDATA = True Then
                        loRConduct.CollectHASDATA(Me)
                    End If
                End If
            Else
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Reports RadTreeView as the theme class so themes style this subclass as the base tree view;
    ''' the setter ignores assignments.
    ''' </summary>
    Public Overrides Property ThemeClassName() As String
        Get
            Return GetType(RadTreeView).FullName
        End Get
        Set(value As String)

        End Set
    End Property
End Class
