' Wraps the Telerik radio button so it can be tied to one conductor object, flagged for add, edit,
' other and has-data states, and given a resource id and font type. Code must assign
' R_ConductorSource or R_ConductorGridSource before setting any R_Enable flag, because a flag set
' with no source shows a warning and keeps its old value. Setting a flag to True passes this
' control to the matching Collect method of whichever source is held. EnableOTHER excludes
' EnableADD and EnableEDIT, while EnableHASDATA stands apart from both. At runtime, once
' initialized, a control that has text hands itself to R_RadControlExt.setTextLanguageBased.
#Region "Imports"

Imports Telerik.WinControls.UI
Imports R_Common
Imports R_CommonControl
Imports System.ComponentModel

#End Region

<ToolboxBitmap(GetType(RadRadioButton))> _
Public Class R_RadRadioButton
    Inherits RadRadioButton
    Implements R_IResourceLanguage
    Implements R_IFontType
    Implements R_IEnableConductor

#Region "Member"

    ''' <summary>
    ''' These fields are public, so writing them directly skips the one-source check in the property
    ''' setters; if both end up set, the enable setters use _Conductor.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid

    ''' <summary>
    ''' Backing flags for the R_Enable properties; they change only through those setters, and only
    ''' while a source is held.
    ''' </summary>
    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _OTHER As Boolean = False
    Private _HASDATA As Boolean = False

#End Region

#Region "Constructor"

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' MyClass.New runs this class's own parameterless constructor, so InitializeComponent has
        ' run before the control joins the container.
        MyClass.New()

        If (container IsNot Nothing) Then
            ' Adding the control to the container ties its disposal to the container's.
            container.Add(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

#End Region

#Region "Property Conductor and Grid"
    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorSource() As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Get
            Return _Conductor
        End Get
        Set(ByVal Value As R_Conductor)
            ' The two sources exclude each other: while a grid source is held, a non-null value is
            ' refused with a warning and Nothing is a no-op, so R_ConductorGridSource must be
            ' cleared before switching.
            If _ConductorGrid Is Nothing Then
                _Conductor = Value
            Else
                If Not Value Is Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorGridSource() As R_ConductorGrid Implements R_IEnableConductor.R_ConductorGridSource
        Get
            Return _ConductorGrid
        End Get
        Set(ByVal Value As R_ConductorGrid)
            ' This is the same rule in reverse: with a conductor already held, assigning a grid
            ' shows the warning and leaves both fields unchanged.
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

    <Category("Sollania_Enable"), _
    DefaultValue(False)> _
    Public Property R_EnableADD() As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal Value As Boolean)
            ' content is typed Object, so CollectADD below is bound at run time against whichever
            ' source type is held.
            Dim content As Object = Nothing
            If Not (_Conductor Is Nothing AndAlso _ConductorGrid Is Nothing) Then
                ' A plain conductor takes precedence; the grid is used only when _Conductor is
                ' Nothing.
                If Not _Conductor Is Nothing Then
                    content = _Conductor
                Else
                    content = _ConductorGrid
                End If
                If Not content Is Nothing Then
                    ' While EnableOTHER is True, any assignment, False included, is refused with a
                    ' warning and _ADD keeps its value.
                    If Me.R_EnableOTHER = False Then
                        _ADD = Value
                        ' Only True registers the control; setting False clears the flag without
                        ' any call on the source, and each repeated True calls CollectADD again.
                        If _ADD = True Then
                            content.CollectADD(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableADD Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
                    End If
                Else
                End If
            Else
                ' Reached when neither source is set, for example when this flag is assigned
                ' before R_ConductorSource; _ADD is left unchanged.
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    <Category("Sollania_Enable"), _
    DefaultValue(False)> _
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableConductor.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal Value As Boolean)
            ' EnableEDIT repeats the EnableADD steps with _EDIT and CollectEDIT.
            Dim content As Object = Nothing
            If Not (_Conductor Is Nothing AndAlso _ConductorGrid Is Nothing) Then
                If Not _Conductor Is Nothing Then
                    content = _Conductor
                Else
                    content = _ConductorGrid
                End If
                If Not content Is Nothing Then
                    ' EnableOTHER blocks any change to _EDIT here, and only True calls
                    ' CollectEDIT.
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

    <Category("Sollania_Enable"), _
        DefaultValue(False)> _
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
                    ' OTHER excludes both ADD and EDIT; And evaluates both getters. If either is
                    ' True, the assignment is refused even when Value is False.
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
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Warning")
            End If
        End Set
    End Property

    <Category("Sollania_Enable"), _
    DefaultValue(False)> _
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
                    ' HASDATA has no exclusivity check, so it can combine with any other flag;
                    ' only True calls CollectHASDATA.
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

#End Region

#Region "Implement Interface"

#Region "Implement Interface : R_IResourceLanguage"

    Private _ResourceId As String
    <Category("Sollania Resource Language"), _
     Description("Resource Id that will be used to get the related language in resource file.")> _
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value
        End Set
    End Property

#End Region

#Region "Implement Interface : R_IFontType"

    Private _FontType As R_FontTypeEnumeration.eFontType
    <Category("Sollania Font Type"), _
     Description("Font type that will be used in current control.")> _
    Public Property R_FontType() As R_FontTypeEnumeration.eFontType Implements R_IFontType.R_FontType
        Get
            Return _FontType
        End Get
        Set(ByVal value As R_FontTypeEnumeration.eFontType)
            _FontType = value
            ' The field is assigned before setFont runs, so anything setFont reads through
            ' R_FontType sees the new value.
            R_RadControlExt.setFont(Me, Me)
        End Set
    End Property

#End Region

#End Region

#Region "Hide Property"
    ''' <summary>
    ''' Returning the base RadRadioButton type name makes theme lookup treat this control like the
    ''' stock radio button; assignments are ignored.
    ''' </summary>
    Public Overrides Property ThemeClassName() As String
        Get
            Return GetType(RadRadioButton).FullName
        End Get
        Set(value As String)
        End Set
    End Property

#End Region


    Private Sub R_RadRadioButton_Initialized(sender As Object, e As System.EventArgs) Handles Me.Initialized
        ' The call is skipped in the designer and for empty Text, so only runtime captions reach
        ' setTextLanguageBased.
        If Not Me.DesignMode AndAlso Not String.IsNullOrEmpty(Me.Text) Then
            R_RadControlExt.setTextLanguageBased(Me, Me)
        End If
    End Sub
End Class
