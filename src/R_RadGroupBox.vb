' Group box that takes part in a conductor's enable scheme and carries a resource id and a font
' type. Its properties accept only one of a single or a grid conductor. Switching the ADD, EDIT,
' OTHER or HASDATA flag to True then registers the box with that conductor through a late-bound
' Collect call. At run time NotifyStatus turns a status word into the Enabled state, reading the
' grid conductor's glHasData. The Initialized handler applies language-based text once the control
' exists.
Option Compare Text

Imports Telerik.WinControls.UI
Imports System.ComponentModel

<ToolboxBitmap(GetType(RadGroupBox))> _
Public Class R_RadGroupBox
    Inherits RadGroupBox
    Implements R_IResourceLanguage, R_IFontType, R_IEnableGroup


#Region "var and Property for Enablement"
    ''' <summary>
    ''' Public fields back the two conductor properties; the Enable setters use _Conductor when it
    ''' is set and fall back to _ConductorGrid otherwise.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid
    ''' <summary>
    ''' Flags for the enable groups this box was registered with; they change only through the
    ''' R_Enable properties.
    ''' </summary>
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
            ' Assignment succeeds only while no grid conductor is set; clearing to Nothing while a
            ' grid conductor exists is dropped without a warning.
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
            ' Same rule as the single conductor: to switch kinds, the other reference must be
            ' cleared first.
            If _Conductor Is Nothing Then
                _ConductorGrid = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    <DefaultValue(False)> _
    <Category("Sollania_Enable")> _
    Public Property R_EnableADD() As Boolean
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            ' Typing as Object makes CollectADD a late-bound call resolved at run time, so one
            ' path serves both conductor types.
            Dim loConduct As Object = Nothing
            If _Conductor IsNot Nothing OrElse _ConductorGrid IsNot Nothing Then
                If _Conductor IsNot Nothing Then
                    loConduct = _Conductor
                Else
                    loConduct = _ConductorGrid
                End If

                If loConduct IsNot Nothing Then
                    ' ADD and OTHER exclude each other: with OTHER True, any assignment here, even
                    ' False, is refused. Otherwise False only clears the flag and sends nothing to
                    ' the conductor.
                    If Me.R_EnableOTHER = False Then
                        _ADD = value
                        If _ADD Then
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

    <DefaultValue(False)> _
    <Category("Sollania_Enable")> _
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
                    ' OTHER needs both ADD and EDIT False. Example: ADD True, EDIT False gives
                    ' False And True, which is False, so the warning shows even when assigning
                    ' False.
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

                ' HASDATA has no exclusion rule; every True assignment calls CollectHASDATA again,
                ' so assigning True twice registers twice.
                If loConduct IsNot Nothing Then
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

    ''' <summary>
    ''' Returning the base type's full name makes the theme engine style this subclass as a standard
    ''' group box; assigned values are discarded.
    ''' </summary>
    Public Overrides Property ThemeClassName() As String
        Get
            Return GetType(RadGroupBox).FullName
        End Get
        Set(ByVal value As String)
        End Set
    End Property

#Region "Normal Init"
    Private _ResourceId As String

    <Category("Sollania Resource Language")> _
    <Description("Resource Id that will be used to get the related language in resource file.")> _
    Public Property R_ResourceId As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(value As String)
            _ResourceId = value
        End Set
    End Property
#End Region

#Region "FontType Init"
    ''' <summary>
    ''' Starts at GroupBox, matching the DefaultValue attribute, so the designer does not serialize
    ''' an unchanged value.
    ''' </summary>
    Private _FontType As R_FontTypeEnumeration.eFontType = R_FontTypeEnumeration.eFontType.GroupBox
    <Category("Sollania Font Type")> _
    <Description("Font type that will be used in current control.")> _
    <DefaultValue(R_FontTypeEnumeration.eFontType.GroupBox)> _
    Public Property R_FontType As R_FontTypeEnumeration.eFontType Implements R_IFontType.R_FontType
        Get
            Return _FontType
        End Get
        Set(value As R_FontTypeEnumeration.eFontType)
            ' Each assignment reapplies the font at once, after the field is updated.
            _FontType = value
            Me.setFont(Me)
        End Set
    End Property
#End Region

    Private Sub R_RadGroupBox_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' Language-based text is applied only at run time and only when some caption exists; an
        ' empty caption is left as is.
        If Not Me.DesignMode AndAlso Not String.IsNullOrEmpty(Me.Text) Then
            Me.setTextLanguageBased(Me)
        End If
    End Sub

#Region "Grid Behaviour"
    Public Sub NotifyStatus(pcStatus As String) Implements R_IEnableGroup.NotifyStatus
        Dim llEnable As Boolean = True
        ' LCase and Option Compare Text make the match case-insensitive; an unrecognized status
        ' leaves Enabled unchanged. llEnable is always True, so init, normal and cancel reduce to
        ' glHasData: "Normal" with no data gives True And False, disabling the box. These three
        ' cases read _ConductorGrid, so a grid conductor must be set before they arrive.
        Select Case LCase(pcStatus)
            Case "init"
                Me.Enabled = llEnable And _ConductorGrid.glHasData
            Case "add"
                Me.Enabled = False
            Case "edit"
                Me.Enabled = False
            Case "normal"
                Me.Enabled = llEnable And _ConductorGrid.glHasData
            Case "save"
                Me.Enabled = True
            Case "cancel"
                Me.Enabled = llEnable And _ConductorGrid.glHasData
            Case "remove"
                Me.Enabled = True
        End Select
    End Sub
#End Region

End Class
