' Extends the Telerik calendar with the same conductor hookup that R_RadButton uses. A form
' conductor or a grid conductor can be held, but not both. Each R_Enable flag setter requires one
' of them before it stores the value. Turning a flag True hands this calendar to the conductor's
' matching Collect method, and OTHER cannot be combined with ADD or EDIT.
Imports Telerik.WinControls.UI

<ToolboxBitmap(GetType(RadCalendar))> _
Partial Public Class R_RadCalendar
    Implements R_IEnableConductor
#Region "Fields"

    ''' <summary>
    ''' Public, so the conductor link can be read or written directly; only the two Source
    ''' properties enforce that just one of them is non-Nothing.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid

    ''' <summary>
    ''' Flag state behind the R_Enable properties, all False until set. HASDATA is the one flag with
    ''' no exclusion rule.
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
            ' dropped, with a warning when a conductor was given.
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

            ' A grid conductor is accepted only while no form conductor is held; a Nothing value
            ' in that case is dropped without a message.
            If _Conductor Is Nothing = True Then
                _ConductorGrid = value
            Else
                If value Is Nothing = False Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' These flags sit under the Sollania_Enable category in the property grid, apart from the
    ''' Sollania Conductor Source category.
    ''' </summary>
    <System.ComponentModel.Category("Sollania_Enable")> _
    <System.ComponentModel.DefaultValue(False)> _
    Public Property R_EnableADD() As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            ' Without a conductor the value is never stored and only the warning shows, so the
            ' conductor properties must be set first in initialisation code.
            Dim vConductor As Object = Nothing
            If _Conductor Is Nothing = False OrElse _ConductorGrid Is Nothing = False Then
                ' Picks the form conductor when one is held and falls back to the grid conductor
                ' otherwise.
                If Not _Conductor Is Nothing Then
                    vConductor = Me._Conductor
                Else
                    vConductor = Me._ConductorGrid
                End If

                If Not vConductor Is Nothing Then
                    If Me.R_EnableOTHER = False Then
                        Me._ADD = value

                        If Me._ADD = True Then
                            ' A late-bound call on Object, so CollectADD is found at run time on
                            ' whichever conductor type was picked; only a True value is sent.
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

    <System.ComponentModel.Category("Sollania_Enable")> _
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
                    ' Refused while R_EnableOTHER is True, whichever value is passed.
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

    <System.ComponentModel.Category("Sollania_Enable")> _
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
                    ' Checks both ADD and EDIT. With either one True, the warning shows and _OTHER
                    ' keeps its earlier value.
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

    <System.ComponentModel.Category("Sollania_Enable")> _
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
                    ' Stored whatever the other flags are. False clears the flag locally without
                    ' any call to the conductor.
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

    ''' <summary>
    ''' Reports RadCalendar's type name so theme styling for RadCalendar applies to this subclass;
    ''' the setter discards its value.
    ''' </summary>
    Public Overrides Property ThemeClassName() As String
        Get
            Return GetType(RadCalendar).FullName
        End Get
        Set(ByVal value As String)
        End Set
    End Property
End Class
