' A Telerik menu combo item that ties itself to one of two conductor kinds and lets its ADD, EDIT,
' OTHER and HASDATA flags register it with that conductor. Only one source may be held at a time:
' each source setter refuses a non-null value while the other is set. Each enable flag needs a
' source to be assigned first. Otherwise the setter shows a warning and leaves the flag unchanged.
' Setting a flag to True hands the item to the conductor through a late-bound Collect call. The
' auto-complete, drop-down style and limit-to-list settings are kept in fields and copied onto the
' inner ComboBoxElement.
Imports System.Windows.Forms
Imports System.Data
Imports System.ComponentModel
Imports Telerik.WinControls
Imports Telerik.WinControls.UI

Public Class R_RadMenuComboItem
    Inherits RadMenuComboItem
    Implements R_IFontType, R_IEnableConductor, R_IRadItem

#Region "Member"
    ''' <summary>
    ''' Both conductor fields are public. The property setters below keep them exclusive, but direct
    ''' writes to these fields bypass that check.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid

    ''' <summary>
    ''' Enable flags. Each setter changes its flag only once a conductor is held. ADD and EDIT
    ''' exclude OTHER.
    ''' </summary>
    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _OTHER As Boolean = False
    Private _HASDATA As Boolean = False
    Private _FontType As R_FontTypeEnumeration.eFontType

    ''' <summary>
    ''' Backing values that the constructor and the AutoCompleteMode and DropDownStyle setters push
    ''' into ComboBoxElement. The getters return these copies, not the element's live values.
    ''' </summary>
    Private goAutoComplete As AutoCompleteMode = AutoCompleteMode.SuggestAppend
    Private goDropDownStyle As RadDropDownStyle = RadDropDownStyle.DropDownList

    Private _Limit As Boolean = True
    ''' <summary>
    ''' Stays Nothing until R_SetFormParent is called.
    ''' </summary>
    Private _FormParent As R_FormBase = Nothing
#End Region

#Region "Properties"
    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorSource() As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Get
            Return _Conductor
        End Get
        Set(ByVal poValue As R_Conductor)
            ' Assignment succeeds only while no grid conductor is held. With one held, a non-null
            ' value is dropped with a warning, and Nothing is ignored without a message.
            If _ConductorGrid Is Nothing Then
                _Conductor = poValue
            Else
                If poValue IsNot Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    <Category("Sollania Conductor Source")> _
    Public Property R_ConductorGridSource() As R_ConductorGrid Implements R_IEnableConductor.R_ConductorGridSource
        Get
            Return _ConductorGrid
        End Get
        Set(ByVal poValue As R_ConductorGrid)
            ' Mirror of R_ConductorSource: this setter accepts a value only while no plain
            ' conductor is held.
            If _Conductor Is Nothing Then
                _ConductorGrid = poValue
            Else
                If poValue IsNot Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation, "Warning")
                End If
            End If
        End Set
    End Property

    <Category("Sollania_Enable")> _
    <DefaultValue(False)> _
    Public Property R_EnableADD() As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal pbValue As Boolean)
            ' Typed Object so that CollectADD binds late and works for either conductor type. The
            ' plain conductor is used when both fields happen to be set.
            Dim loConductor As Object = Nothing
            ' With no conductor yet, the setter warns and leaves _ADD unchanged, so a source must
            ' be assigned before this flag.
            If _Conductor Is Nothing And _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            Else
                If _Conductor IsNot Nothing Then
                    loConductor = _Conductor
                Else
                    loConductor = _ConductorGrid
                End If

                'Jika sudah assign di data source
                If loConductor IsNot Nothing Then
                    'Conductor akan ditambahkan ke object Conductor
                    If R_EnableOTHER = False Then
                        ' Each True assignment calls CollectADD again. Setting False only clears
                        ' the field and makes no call to the conductor.
                        _ADD = pbValue
                        If _ADD = True Then
                            loConductor.CollectADD(Me)
                        End If
                    Else
                        ' Reached for any value, True or False, while OTHER is set, so ADD cannot
                        ' even be cleared in that state.
                        MsgBox("You cannot set EnableADD Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            End If
        End Set
    End Property

    <Category("Sollania_Enable")> _
    <DefaultValue(False)> _
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableConductor.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal pbValue As Boolean)
            Dim loConductor As Object = Nothing
            If _Conductor Is Nothing And _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            Else

                If _Conductor IsNot Nothing Then
                    loConductor = _Conductor
                Else
                    loConductor = _ConductorGrid
                End If


                'Jika sudah assign di data source
                If loConductor IsNot Nothing Then
                    'Conductor akan ditambahkan ke object Conductor
                    If R_EnableOTHER = False Then
                        ' Same rules as R_EnableADD, but the item registers through CollectEDIT.
                        _EDIT = pbValue
                        If _EDIT = True Then
                            loConductor.CollectEDIT(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableEDIT Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            End If
        End Set
    End Property

    <Category("Sollania_Enable")> _
    <DefaultValue(False)> _
    Public Property R_EnableOTHER() As Boolean Implements R_IEnableConductor.R_EnableOTHER
        Get
            Return _OTHER
        End Get
        Set(ByVal pbValue As Boolean)

            Dim loConductor As Object = Nothing

            If _Conductor Is Nothing And _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            Else

                If _Conductor IsNot Nothing Then
                    loConductor = _Conductor
                Else
                    loConductor = _ConductorGrid
                End If


                'Jika sudah assign di data source
                If loConductor IsNot Nothing Then
                    'Conductor akan ditambahkan ke object Conductor
                    If R_EnableADD = False And R_EnableEDIT = False Then
                        ' OTHER is exclusive with ADD and EDIT and can be assigned only while both
                        ' are False. For example, ADD=True followed by OTHER=True leaves OTHER
                        ' False and shows this warning.
                        _OTHER = pbValue
                        If _OTHER = True Then
                            loConductor.CollectOTHER(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableOTHER Value as [TRUE] if you already set EnableADD or EnableEDIT", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            End If
        End Set
    End Property

    <Category("Sollania_Enable")> _
    <DefaultValue(False)> _
    Public Property R_EnableHASDATA() As Boolean Implements R_IEnableConductor.R_EnableHASDATA
        Get
            Return _HASDATA
        End Get
        Set(ByVal pbValue As Boolean)

            Dim loConductor As Object = Nothing
            If _Conductor Is Nothing And _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            Else

                If _Conductor IsNot Nothing Then
                    loConductor = _Conductor
                Else
                    loConductor = _ConductorGrid
                End If

                'Jika sudah assign di data source
                If loConductor IsNot Nothing Then
                    'Conductor akan ditambahkan ke object Conductor
                    _HASDATA = pbValue
                    ' HASDATA has no exclusivity check; it only needs a conductor to be held.
                    If _HASDATA = True Then
                        loConductor.CollectHASDATA(Me)
                    End If
                End If
            End If
        End Set
    End Property

    <Browsable(False)> _
    Public Property R_FontType As R_FontTypeEnumeration.eFontType Implements R_IFontType.R_FontType
        Get
            Return _FontType
        End Get
        Set(ByVal value As R_FontTypeEnumeration.eFontType)
            _FontType = value
            ' Reapplies the font at once, passing this item as both arguments.
            Call R_RadItemExt.setFont(Me, Me)
        End Set
    End Property

    <Browsable(True)> _
    <DefaultValue(AutoCompleteMode.SuggestAppend)> _
    Public Property AutoCompleteMode As AutoCompleteMode
        Get
            Return goAutoComplete
        End Get
        Set(ByVal value As AutoCompleteMode)
            goAutoComplete = value
            ' Forwarded to the inner combo element so the change takes effect immediately.
            ComboBoxElement.AutoCompleteMode = value
        End Set
    End Property

    <Browsable(True)> _
    <DefaultValue(RadDropDownStyle.DropDownList)> _
    Public Property DropDownStyle() As RadDropDownStyle
        Get
            Return goDropDownStyle
        End Get
        Set(ByVal value As RadDropDownStyle)
            goDropDownStyle = value
            ComboBoxElement.DropDownStyle = value
        End Set
    End Property

    <Browsable(True)> _
    <DefaultValue(True)> _
    <Description("Set True if limit the input from the list")> _
    Public Property R_LimitToList As Boolean
        Get
            Return _Limit
        End Get
        Set(value As Boolean)
            _Limit = value
            ' Written straight to the element's auto-complete append helper; the field only keeps
            ' the value for the getter.
            ComboBoxElement.AutoCompleteAppend.LimitToList = _Limit
        End Set
    End Property

    Public ReadOnly Property R_FormParent() As R_FormBase Implements R_IRadItem.R_FormParent
        Get
            Return _FormParent
        End Get
    End Property

#End Region

    Public Sub New()
        MyBase.New()
        ' Runs the setters with the field defaults (SuggestAppend, DropDownList, limit True) so
        ' that the element starts in the same state the getters report.
        Me.AutoCompleteMode = goAutoComplete
        Me.DropDownStyle = goDropDownStyle
        Me.ComboBoxElement.AutoCompleteAppend.LimitToList = _Limit

        ' Outside design mode, the item's border is hidden from painting. Only the first
        ' BorderPrimitive among the direct children is affected.
        If DesignMode = False Then
            Dim poBorderPrimitive = TryCast(Me.Children.Where(Function(x) TypeOf x Is Telerik.WinControls.Primitives.BorderPrimitive).FirstOrDefault(), Telerik.WinControls.Primitives.BorderPrimitive)
            If poBorderPrimitive IsNot Nothing Then
                poBorderPrimitive.ShouldPaint = False
            End If
        End If
    End Sub

    Friend Sub R_SetFormParent(poFormParent As R_FormBase) Implements R_IRadItem.R_SetFormParent
        _FormParent = poFormParent
    End Sub

    ''' <summary>
    ''' Empty: this item applies no resource text.
    ''' </summary>
    Public Sub R_SetResourcesId() Implements R_IRadItem.R_SetResourcesId

    End Sub

    Public Sub R_SetSizeItem(poSize As System.Drawing.Size) Implements R_IRadItem.R_SetSizeItem
        ' Caps only the inner combo element, not the whole item.
        Me.ComboBoxElement.MaxSize = poSize
    End Sub

End Class
