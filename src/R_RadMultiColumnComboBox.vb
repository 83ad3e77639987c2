' Wraps the Telerik multi-column combo box so it can register with a conductor and follow the
' shared font and language setup. Only one of two conductor kinds is stored. Each Enable flag
' hands the control to that conductor's Collect method when the flag turns on, and ADD and EDIT
' exclude OTHER. The constructor pushes the shadowed autocomplete and drop-down defaults into the
' base control. At run time, EndInit then localizes column headers, requires every column to
' support resource languages, and makes the drop-down grid read-only.
Option Compare Text
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports R_Common

<ToolboxBitmap(GetType(RadMultiColumnComboBox))>
Public Class R_RadMultiColumnComboBox
    Inherits Telerik.WinControls.UI.RadMultiColumnComboBox
    Implements R_IFontType

    ''' <summary>
    ''' Public, so they can also be assigned directly; through the properties below, at most one of
    ''' this field and _ConductorGrid is set.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid
    ''' <summary>
    ''' Backing flags for the Enable properties; each starts False and reaches the conductor only
    ''' when it becomes True.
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
            ' A plain conductor is accepted only while no grid conductor is set. Assigning Nothing
            ' while a grid conductor exists is silently ignored and leaves the field unchanged;
            ' any other value shows the warning.
            If Me._ConductorGrid Is Nothing Then
                Me._Conductor = value
            Else
                If Not value Is Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorGridSource() As R_ConductorGrid
        Get
            Return Me._ConductorGrid
        End Get
        Set(ByVal value As R_ConductorGrid)
            ' Accepted only while no plain conductor is set, with Nothing ignored and any other
            ' value warned about.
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
            ' Typed as Object so CollectADD binds at run time to whichever conductor type is
            ' present; both types must offer a method of that name taking this control.
            Dim laConductor As Object = Nothing
            If Me._Conductor IsNot Nothing OrElse Me._ConductorGrid IsNot Nothing Then
                If Me._Conductor IsNot Nothing Then
                    laConductor = Me._Conductor
                Else
                    'conductor grid
                    laConductor = Me._ConductorGrid
                End If

                If laConductor IsNot Nothing Then
                    ' ADD is refused while OTHER is on, whatever the value, so even False is
                    ' rejected until OTHER is cleared. Example: with a conductor and OTHER False,
                    ' assigning True stores True and calls CollectADD(Me); assigning False later
                    ' stores False with no conductor call.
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
                    ' EDIT is kept only while OTHER is off, and only True registers the control
                    ' through CollectEDIT.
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
                    ' OTHER is kept only while ADD and EDIT are both off. Example: after
                    ' R_EnableEDIT = True, assigning True here shows the warning and _OTHER stays
                    ' False.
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

                ' HASDATA has no exclusion with the other flags; only a conductor is required.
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
    ''' Theme styling is looked up by this name, so the control takes RadListControl styles;
    ''' assigned values are discarded.
    ''' </summary>
    Public Overrides Property ThemeClassName() As String
        Get
            Return GetType(RadListControl).FullName
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    'sollania Font Type Declaration
    Private _FontType As R_FontTypeEnumeration.eFontType
    <Category("Sollania Font Type")>
    <Description("Font type that will be used in current control.")>
    <DefaultValue(0)>
    Public Property R_FontType As R_FontTypeEnumeration.eFontType Implements R_IFontType.R_FontType
        Get
            Return _FontType
        End Get
        Set(value As R_FontTypeEnumeration.eFontType)
            ' Stored before setFont runs, which is given this control and applies the font for the
            ' current R_FontType.
            _FontType = value
            Call R_RadControlExt.setFont(Me, Me)
        End Set
    End Property

    ''' <summary>
    ''' These copies back the Overloads properties below, whose getters report them rather than the
    ''' base values.
    ''' </summary>
    Private goAutoComplete As AutoCompleteMode = AutoCompleteMode.SuggestAppend
    Private goDropDownStyle As RadDropDownStyle = RadDropDownStyle.DropDownList


    <Browsable(True)> _
    <DefaultValue(AutoCompleteMode.SuggestAppend)> _
    Public Overloads Property AutoCompleteMode() As AutoCompleteMode
        Get
            Return goAutoComplete
        End Get
        Set(ByVal value As AutoCompleteMode)
            goAutoComplete = value
            ' Forwarded so the base control actually changes behaviour, not just the value this
            ' property reports.
            MyBase.AutoCompleteMode = value
        End Set
    End Property


    <Browsable(True)> _
    <DefaultValue(RadDropDownStyle.DropDownList)> _
    Public Overloads Property DropDownStyle() As RadDropDownStyle
        Get
            Return goDropDownStyle
        End Get
        Set(ByVal value As RadDropDownStyle)
            goDropDownStyle = value
            MyBase.DropDownStyle = value
        End Set
    End Property


    Sub New()

        InitializeComponent()

        ' Re-assigned through the properties so the base starts with SuggestAppend and
        ' DropDownList, matching the DefaultValue attributes the designer compares against.
        Me.AutoCompleteMode = goAutoComplete
        Me.DropDownStyle = goDropDownStyle
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Overrides Sub EndInit()
        MyBase.EndInit()

        ' Columns are checked only at run time; the designer never sees these checks or message
        ' boxes.
        If Not Me.DesignMode Then
            Dim loEx As New R_Exception
            Try
                For Each item As GridViewDataColumn In Me.EditorControl.Columns
                    Dim Col As Type = item.GetType()

                    ' The interface is looked up by name, ignoring case. Any column without it
                    ' stops the loop with a message and returns, so the auto-size and read-only
                    ' settings below are not applied.
                    If Col.GetInterface("R_IResourceLanguage", True) IsNot Nothing Then
                        If Not String.IsNullOrEmpty(item.HeaderText) Then
                            ' Late-bound call on the column with the combo box as the second
                            ' argument; columns with empty header text skip this and the id
                            ' default.
                            Call item.setTextLanguageBased(item, Me)

                            With CObj(item)
                                ' A column with no resource id takes its current header text as
                                ' the id.
                                If String.IsNullOrEmpty(.R_ResourceId) Then
                                    .R_ResourceId = .HeaderText
                                End If
                            End With
                        End If
                    Else
                        MsgBox("Developer Error - You have to use R_DataColumn for R_RadMultiColumnComboBox")
                        Exit Sub
                    End If
                Next
                Me.EditorControl.AllowAutoSizeColumns = True

                ' The drop-down grid only serves row picking, so adding, deleting and editing rows
                ' are turned off.
                Me.EditorControl.AllowAddNewRow = False
                Me.EditorControl.AllowDeleteRow = False
                Me.EditorControl.AllowEditRow = False

            Catch ex As Exception
                ' Exceptions are gathered into one R_Exception and shown through the hosting form,
                ' taken as an R_FormBase, instead of leaving EndInit.
                loEx.Add(ex)
            End Try
            If loEx.Haserror = True Then
                CType(Me.FindForm, R_FormBase).R_DisplayException(loEx)
            End If
        End If
    End Sub


End Class
