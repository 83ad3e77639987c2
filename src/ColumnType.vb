' Defines RadGridView column subclasses and one new-row behavior. Each column class adds the same
' three designer-visible settings: an add-mode enable flag, an edit-mode enable flag and a
' resource id. These are exposed through R_IEnableGridViewColumn and R_IResourceLanguage so grid
' code can read them without knowing the concrete column type; these classes only store them. The
' date and decimal columns rebuild their FormatString in Initialize from
' R_GlobalVar.CultureFormat. Several classes shadow a base property and keep a private copy in
' step with it. R_GridNewRowBehavior changes Enter and Tab handling on an R_RadGridView using its
' R_GridMode, R_FocusedColumn and R_DataAdded members.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports TallaTec.R_SystemResource
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.CellFormatting

''' <summary>
''' Check box column that adds the two mode flags and the resource id and otherwise behaves exactly
''' like its base column.
''' </summary>
Public Class R_GridViewCheckBoxColumn
    Inherits GridViewCheckBoxColumn
    Implements R_IEnableGridViewColumn
    Implements R_IResourceLanguage

    ''' <summary>
    ''' Both flags start False to match their DefaultValue(False) attributes, so the designer writes
    ''' them out only when set to True.
    ''' </summary>
    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    ''' <summary>
    ''' Starts as Nothing and declares no default; it is only stored here and read through
    ''' R_IResourceLanguage.
    ''' </summary>
    Private _ResourceId As String


    <Category("Sollania_Enable"),
     DefaultValue(False)>
    Public Property R_EnableADD() As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value

        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value

        End Set
    End Property

    <Description("Resource Id that will be used to get the related language in resource file.")>
    <Category("Sollania Resource Language")>
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value

        End Set
    End Property

End Class

''' <summary>
''' Second check box column type with the same three settings; unlike R_GridViewCheckBoxColumn, both
''' of its constructors also force EditMode.
''' </summary>
Public Class R_GridViewCheckBoxSelectColumn
    Inherits GridViewCheckBoxColumn
    Implements R_IEnableGridViewColumn
    Implements R_IResourceLanguage

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _ResourceId As String

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableADD As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value
        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value
        End Set
    End Property

    <Description("Resource Id that will be used to get the related language in resource file.")>
    <Category("Sollania Resource Language")>
    Public Property R_ResourceId As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value
        End Set
    End Property

    Public Sub New()
        ' EditMode is set from a raw enum value, and the same value is applied in both
        ' constructors so designer-created and code-created columns edit alike.
        Me.EditMode = CType(1, Telerik.WinControls.UI.EditMode)
    End Sub
    Public Sub New(pcParam1 As String, pcParam2 As String)
        ' The base two-string constructor runs first, so the EditMode assignment below replaces
        ' whatever it set.
        MyBase.New(pcParam1, pcParam2)
        Me.EditMode = CType(1, Telerik.WinControls.UI.EditMode)
    End Sub
End Class

''' <summary>
''' Color picker column carrying only the three shared settings.
''' </summary>
Public Class R_GridViewColorColumn
    Inherits GridViewColorColumn
    Implements R_IEnableGridViewColumn
    Implements R_IResourceLanguage

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _ResourceId As String

    <Category("Sollania_Enable"),
     DefaultValue(False)>
    Public Property R_EnableADD() As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value

        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value

        End Set
    End Property

    <Description("Resource Id that will be used to get the related language in resource file.")>
    <Category("Sollania Resource Language")>
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value

        End Set
    End Property

End Class

''' <summary>
''' Combo box column that adds a mirrored auto-complete mode and a limit-to-list flag to the shared
''' settings.
''' </summary>
Public Class R_GridViewComboBoxColumn
    Inherits GridViewComboBoxColumn
    Implements R_IEnableGridViewColumn
    Implements R_IResourceLanguage

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _ResourceId As String

    <Category("Sollania_Enable"),
   DefaultValue(False)>
    Public Property R_EnableADD() As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value

        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value

        End Set
    End Property

    <Description("Resource Id that will be used to get the related language in resource file.")>
    <Category("Sollania Resource Language")>
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value

        End Set
    End Property
    ''' <summary>
    ''' Local copy of the auto-complete mode; SuggestAppend must agree with the DefaultValue
    ''' attribute below, and both constructors push it to the base.
    ''' </summary>
    Private _AutoComplete As System.Windows.Forms.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
    <Browsable(True), DefaultValue(System.Windows.Forms.AutoCompleteMode.SuggestAppend)>
    Public Overloads Property AutoCompleteMode() As System.Windows.Forms.AutoCompleteMode
        Get
            Return Me._AutoComplete
        End Get
        Set(ByVal value As System.Windows.Forms.AutoCompleteMode)
            Me._AutoComplete = value
            MyBase.AutoCompleteMode = value
        End Set
    End Property

    ''' <summary>
    ''' True matches DefaultValue(True) on R_LimitToList, so the designer serializes the flag only
    ''' when it is turned off.
    ''' </summary>
    Private _Limit As Boolean = True

    <Browsable(True), Description("Set True if limit the input from the list"), DefaultValue(True)>
    Public Property R_LimitToList As Boolean
        Get
            Return Me._Limit
        End Get
        Set(value As Boolean)
            ' Only stored here; this class applies no list restriction itself.
            Me._Limit = value
        End Set
    End Property

    Sub New()
        ' Field initializers have already run by this point, so this copies SuggestAppend into the
        ' base instead of keeping the base's own default.
        MyBase.AutoCompleteMode = Me._AutoComplete
    End Sub

    Sub New(pcParam1 As String, pcParam2 As String)
        MyBase.New(pcParam1, pcParam2)
        ' Placed after MyBase.New so the base constructor cannot leave a different mode behind.
        MyBase.AutoCompleteMode = Me._AutoComplete
    End Sub
End Class

''' <summary>
''' Derives from the plain combo box column, not from R_GridViewComboBoxColumn, so it lacks that
''' class's auto-complete mirroring and limit-to-list flag; it adds a field name and a maximum
''' length.
''' </summary>
Public Class R_GridViewAutoCompleteColumn
    Inherits GridViewComboBoxColumn
    Implements R_IEnableGridViewColumn
    Implements R_IResourceLanguage

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _ResourceId As String

    ''' <summary>
    ''' _FieldName starts as an empty string rather than Nothing and has no DefaultValue;
    ''' _MaxLength's 200 matches its DefaultValue(200).
    ''' </summary>
    Private _FieldName As String = ""
    Private _MaxLength As Integer = 200

    <Category("Sollania_Enable"),
   DefaultValue(False)>
    Public Property R_EnableADD() As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value

        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value

        End Set
    End Property

    <Description("Resource Id that will be used to get the related language in resource file."),
    Category("Sollania Resource Language")> Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value

        End Set
    End Property

    <Category("Sollania Library")>
    Public Property R_FieldName As String
        Get
            Return _FieldName
        End Get
        Set(value As String)
            _FieldName = value
        End Set
    End Property

    <Category("Sollania Library"), DefaultValue(200)> Public Property R_MaxLength As Integer
        Get
            Return _MaxLength
        End Get
        Set(value As Integer)
            ' Any integer is stored as given; no range check is made here.
            _MaxLength = value
        End Set
    End Property

End Class

''' <summary>
''' Browse column carrying only the three shared settings.
''' </summary>
Public Class R_GridViewBrowseColumn
    Inherits GridViewBrowseColumn
    Implements R_IEnableGridViewColumn
    Implements R_IResourceLanguage

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _ResourceId As String

    <Category("Sollania_Enable"),
   DefaultValue(False)>
    Public Property R_EnableADD() As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value

        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value

        End Set
    End Property

    <Category("Sollania Resource Language"),
     Description("Resource Id that will be used to get the related language in resource file.")>
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value

        End Set
    End Property
End Class

''' <summary>
''' Date column that mirrors its picker format locally, can act as a year-month period column, and
''' derives FormatString from the culture in Initialize.
''' </summary>
Public Class R_GridViewDateTimeColumn
    Inherits GridViewDateTimeColumn
    Implements R_IEnableGridViewColumn
    Implements R_IResourceLanguage

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _ResourceId As String

    <Category("Sollania_Enable"),
    DefaultValue(False)>
    Public Property R_EnableADD() As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value

        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value

        End Set
    End Property

    <Description("Resource Id that will be used to get the related language in resource file.")>
    <Category("Sollania Resource Language")>
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value

        End Set
    End Property

    ''' <summary>
    ''' Local mirror of the picker format that Initialize reads; Short agrees with what both
    ''' constructors write to the base.
    ''' </summary>
    Dim goFormat As DateTimePickerFormat = DateTimePickerFormat.Short

    <Browsable(True), DefaultValue(System.Windows.Forms.DateTimePickerFormat.Short)>
    Public Overloads Property Format() As DateTimePickerFormat
        Get
            Return goFormat
        End Get
        Set(ByVal value As DateTimePickerFormat)
            goFormat = value
            MyBase.Format = value
        End Set
    End Property

    ''' <summary>
    ''' False matches DefaultValue(False); when True, Initialize ignores Format and forces a
    ''' year-month display.
    ''' </summary>
    Private _IsPeriod As Boolean = False

    <Browsable(True), Category("Sollania"), DefaultValue(False)>
    Public Property R_IsPeriod() As Boolean
        Get
            Return Me._IsPeriod
        End Get
        Set(value As Boolean)
            Me._IsPeriod = value
        End Set
    End Property

    Public Sub New()

        ' Writes the base directly; goFormat already holds Short from its initializer, so both
        ' copies agree.
        MyBase.Format = DateTimePickerFormat.Short
        ' The filtering mode is set from a raw enum value, the same one used in the two-string
        ' constructor.
        MyBase.FilteringMode = CType(2, GridViewTimeFilteringMode)
    End Sub

    Public Sub New(ByVal pcParam1 As String, ByVal pcParam2 As String)
        ' Base constructor first, then the same format and filtering settings as the parameterless
        ' constructor.
        MyBase.New(pcParam1, pcParam2)

        MyBase.Format = DateTimePickerFormat.Short
        MyBase.FilteringMode = CType(2, GridViewTimeFilteringMode)

    End Sub

    ''' <summary>
    ''' Chooses FormatString once the base column is initialized: period mode takes priority,
    ''' otherwise the branch follows the current Format.
    ''' </summary>
    Protected Overrides Sub Initialize()
        ' Base initialization runs first, so the FormatString chosen below replaces anything it
        ' set.
        MyBase.Initialize()

        ' A period column keeps a caller's FormatString if it is non-blank; every other branch
        ' overwrites FormatString with a pattern from R_GlobalVar.CultureFormat.
        If Me._IsPeriod Then
            ' Goes through the shadowing Format setter, so goFormat and the base both become
            ' Custom.
            Me.Format = DateTimePickerFormat.Custom
            If String.IsNullOrWhiteSpace(Me.FormatString) = True Then
                ' The spaces inside the braces are part of the custom format, so the output is a
                ' four-digit year, a dash and a two-digit month with one space on each side.
                Me.FormatString = "{0: yyyy-MM }"
            End If
        ElseIf Me.Format = DateTimePickerFormat.Short Then
            ' String.Join inserts a space between the parts: a short date pattern of dd/MM/yyyy
            ' yields "{0: dd/MM/yyyy }".
            Me.FormatString = String.Join(" ", "{0:", R_GlobalVar.CultureFormat.DateTimeFormat.ShortDatePattern, "}")
        ElseIf Me.Format = DateTimePickerFormat.Long Then
            Me.FormatString = String.Join(" ", "{0:", R_GlobalVar.CultureFormat.DateTimeFormat.LongDatePattern, "}")
        ElseIf Me.Format = DateTimePickerFormat.Custom Then
            ' Custom outside period mode means date plus time: patterns dd/MM/yyyy and HH:mm yield
            ' "{0: dd/MM/yyyy HH:mm }", replacing any custom FormatString set earlier.
            Me.FormatString = String.Join(" ", "{0:", R_GlobalVar.CultureFormat.DateTimeFormat.ShortDatePattern, R_GlobalVar.CultureFormat.DateTimeFormat.ShortTimePattern, "}")
        End If

    End Sub

End Class

''' <summary>
''' Decimal column that enables thousands separators and, at run time, derives its format and
''' decimal places from the culture unless overriding is switched on.
''' </summary>
Public Class R_GridViewDecimalColumn
    Inherits GridViewDecimalColumn
    Implements R_IEnableGridViewColumn
    Implements R_IResourceLanguage

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _ResourceId As String

    <Category("Sollania_Enable"),
    DefaultValue(False)>
    Public Property R_EnableADD() As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value

        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value

        End Set
    End Property

    <Description("Resource Id that will be used to get the related language in resource file.")>
    <Category("Sollania Resource Language")>
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value

        End Set
    End Property

    ''' <summary>
    ''' False matches DefaultValue(False); while False, Initialize replaces any nonzero
    ''' DecimalPlaces with the culture's digit count.
    ''' </summary>
    Private _OverrideDecimalPlaces As Boolean = False

    ''' <summary>
    ''' Hidden from the property grid; it only forwards to the base and holds no state of its own,
    ''' so it always agrees with R_ThousandsSeparator.
    ''' </summary>
    <Browsable(False)>
    Public Shadows Property ThousandsSeparator() As Boolean
        Get
            Return MyBase.ThousandsSeparator
        End Get
        Set(ByVal value As Boolean)
            MyBase.ThousandsSeparator = value
        End Set

    End Property

    ''' <summary>
    ''' Designer-facing twin of ThousandsSeparator; DefaultValue(True) matches what the
    ''' parameterless constructor sets.
    ''' </summary>
    <DefaultValue(True)>
    Public Property R_ThousandsSeparator As Boolean
        Get
            Return MyBase.ThousandsSeparator
        End Get
        Set(value As Boolean)
            MyBase.ThousandsSeparator = value
        End Set
    End Property

    ''' <summary>
    ''' Lets the column keep its own DecimalPlaces instead of taking the culture's
    ''' NumberDecimalDigits.
    ''' </summary>
    <Browsable(True), DefaultValue(False)>
    Public Property R_OverrideDecimalPlaces As Boolean
        Get
            Return Me._OverrideDecimalPlaces
        End Get
        Set(value As Boolean)
            Me._OverrideDecimalPlaces = value
        End Set
    End Property

    Public Sub New()
        ' Set here so a new column matches R_ThousandsSeparator's DefaultValue(True).
        R_ThousandsSeparator = True
        ' N with no precision uses the culture's digit count; at run time Initialize replaces this
        ' with an explicit count.
        Me.FormatString = "{0:N}"
    End Sub

    Public Sub New(ByVal pcParam1 As String, ByVal pcParam2 As String)
        ' Keeps the separator and format settings the base constructor produces; Initialize still
        ' rewrites FormatString at run time.
        MyBase.New(pcParam1, pcParam2)
    End Sub

    ''' <summary>
    ''' Rewrites FormatString, and sometimes DecimalPlaces, after base initialization, but only
    ''' outside design mode.
    ''' </summary>
    Protected Overrides Sub Initialize()
        MyBase.Initialize()

        ' In design mode the format and DecimalPlaces are left as set; the owner must be a
        ' RadControl or the cast throws InvalidCastException, and a missing OwnerTemplate fails
        ' with NullReferenceException.
        If Not CType(Me.OwnerTemplate.MasterTemplate.Owner, RadControl).IsDesignMode Then
            ' And evaluates both sides; with no override and nonzero DecimalPlaces the culture
            ' wins, so culture digits 2 and DecimalPlaces 4 give "{0:N2}" and DecimalPlaces
            ' becomes 2.
            If Me._OverrideDecimalPlaces = False And Me.DecimalPlaces <> 0 Then
                Me.FormatString = "{0:N" & R_GlobalVar.CultureFormat.NumberFormat.NumberDecimalDigits.ToString & "}"
                Me.DecimalPlaces = R_GlobalVar.CultureFormat.NumberFormat.NumberDecimalDigits
            Else
                ' Reached with override on or with DecimalPlaces 0: DecimalPlaces 4 gives
                ' "{0:N4}", and 0 gives "{0:N0}" even without override.
                Me.FormatString = "{0:N" & Me.DecimalPlaces & "}"
            End If
        End If
    End Sub
End Class

''' <summary>
''' Hyperlink column carrying only the three shared settings, with both base constructors passed
''' through.
''' </summary>
Public Class R_GridViewHyperlinkColumn
    Inherits GridViewHyperlinkColumn
    Implements R_IEnableGridViewColumn
    Implements R_IResourceLanguage

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _ResourceId As String
    <Category("Sollania_Enable"),
   DefaultValue(False)>
    Public Property R_EnableADD() As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value

        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value

        End Set
    End Property


    <Category("Sollania Resource Language"),
     Description("Resource Id that will be used to get the related language in resource file.")>
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value

        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal pcParam1 As String, ByVal pcParam2 As String)
        MyBase.New(pcParam1, pcParam2)
    End Sub

End Class

''' <summary>
''' Masked text column carrying only the three shared settings.
''' </summary>
Public Class R_GridViewMaskBoxColumn
    Inherits GridViewMaskBoxColumn
    Implements R_IEnableGridViewColumn
    Implements R_IResourceLanguage

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _ResourceId As String
    <Category("Sollania_Enable"),
    DefaultValue(False)>
    Public Property R_EnableADD() As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value

        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value

        End Set
    End Property

    <Description("Resource Id that will be used to get the related language in resource file.")>
    <Category("Sollania Resource Language")>
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value

        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal pcParam1 As String, ByVal pcParam2 As String)
        MyBase.New(pcParam1, pcParam2)

    End Sub
End Class

''' <summary>
''' Multi-column combo box column carrying only the three shared settings.
''' </summary>
Public Class R_GridViewMultiComboBoxColumn
    Inherits GridViewMultiComboBoxColumn
    Implements R_IEnableGridViewColumn
    Implements R_IResourceLanguage

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _ResourceId As String

    <Category("Sollania_Enable"),
   DefaultValue(False)>
    Public Property R_EnableADD() As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value

        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value

        End Set
    End Property

    <Category("Sollania Resource Language")>
    <Description("Resource Id that will be used to get the related language in resource file.")>
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value

        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal pcParam1 As String, ByVal pcParam2 As String)
        MyBase.New(pcParam1, pcParam2)

    End Sub
End Class

''' <summary>
''' New-row behavior for an R_RadGridView; every override casts GridControl to that type, so
''' attaching it to any other grid throws InvalidCastException.
''' </summary>
Public Class R_GridNewRowBehavior
    Inherits GridNewRowBehavior

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Lets the base handle Enter, then clears R_DataAdded so a following Tab does not jump to the
    ''' last row.
    ''' </summary>
    Protected Overrides Function ProcessEnterKey(keys As KeyEventArgs) As Boolean
        Dim llRtn As Boolean = MyBase.ProcessEnterKey(keys)

        CType(GridControl, R_RadGridView).R_DataAdded = False

        Return llRtn
    End Function

    ''' <summary>
    ''' In add mode, Tab moves to the next editable visible column or wraps to R_FocusedColumn;
    ''' afterwards a pending R_DataAdded moves the selection to the last row.
    ''' </summary>
    Protected Overrides Function ProcessTabKey(poKeys As KeyEventArgs) As Boolean
        ' KeyData includes modifier keys, so Shift+Tab or Ctrl+Tab fails this test and skips the
        ' add-mode navigation.
        If poKeys.KeyData = Keys.Tab AndAlso CType(GridControl, R_RadGridView).R_GridMode = R_eGridMode.Add Then
            Dim colIndex As Integer = GridControl.CurrentColumn.Index
            Dim lnColCounter As Integer = colIndex + 1
            Dim endColumnIndex As Integer = GridControl.Columns.Count - 1
            ' Scans rightward in column order; from column 1, with column 2 read-only, column 3
            ' hidden and column 4 editable, column 4 becomes current.
            While lnColCounter <= endColumnIndex
                If Not GridControl.CurrentRow.Cells(lnColCounter).ReadOnly AndAlso GridControl.Columns(lnColCounter).IsVisible Then
                    ' Making the column current moves the current cell; returning True reports the
                    ' key as handled and skips the R_DataAdded step below.
                    GridControl.Columns(lnColCounter).IsCurrent = True
                    Return True
                End If
                lnColCounter += 1
            End While

            ' No editable visible column remains to the right, so the pending edit is committed
            ' before wrapping.
            GridControl.EndEdit()

            ' Wraps only while on the new-row line and only if R_FocusedColumn is set; otherwise
            ' the current cell stays where it is.
            If TypeOf GridControl.CurrentRow Is GridViewNewRowInfo AndAlso CType(GridControl, R_RadGridView).R_FocusedColumn IsNot Nothing Then
                GridControl.GridNavigator.Select(GridControl.CurrentRow, CType(GridControl, R_RadGridView).R_FocusedColumn)
            End If

        End If

        ' Checked on every Tab that reaches here, in any grid mode; the flag is cleared before
        ' moving so the jump happens once per addition.
        If CType(GridControl, R_RadGridView).R_DataAdded Then
            CType(GridControl, R_RadGridView).R_DataAdded = False
            ' Scrolls before selecting so the last row is in view when it becomes current.
            GridControl.TableElement.ScrollToRow(GridControl.Rows.Last)
            GridControl.GridNavigator.SelectLastRow()
            GridControl.GridNavigator.SelectFirstColumn()
        End If

        ' Every path reaching here returns False and never calls MyBase.ProcessTabKey, so the
        ' base's Tab navigation does not run.
        Return False
    End Function
End Class

''' <summary>
''' Command button column carrying only the three shared settings.
''' </summary>
Public Class R_GridViewCommandColumn
    Inherits GridViewCommandColumn
    Implements R_IEnableGridViewColumn
    Implements R_IResourceLanguage

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _ResourceId As String
    <Category("Sollania_Enable"),
   DefaultValue(False)>
    Public Property R_EnableADD() As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value

        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value

        End Set
    End Property


    <Description("Resource Id that will be used to get the related language in resource file.")>
    <Category("Sollania Resource Language")>
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value

        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal pcParam1 As String, ByVal pcParam2 As String)
        MyBase.New(pcParam1, pcParam2)

    End Sub
End Class

''' <summary>
''' Image column carrying only the three shared settings.
''' </summary>
Public Class R_GridViewImageColumn
    Inherits GridViewImageColumn
    Implements R_IEnableGridViewColumn
    Implements R_IResourceLanguage

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _ResourceId As String
    <Category("Sollania_Enable"),
   DefaultValue(False)>
    Public Property R_EnableADD() As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value

        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value

        End Set
    End Property

    <Description("Resource Id that will be used to get the related language in resource file.")>
    <Category("Sollania Resource Language")>
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value

        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal pcParam1 As String, ByVal pcParam2 As String)
        MyBase.New(pcParam1, pcParam2)

    End Sub
End Class

''' <summary>
''' Browse column that adds a title string to the shared settings and offers a one-string
''' constructor as well as the two-string one.
''' </summary>
Public Class R_GridViewLookUpColumn
    Inherits GridViewBrowseColumn
    Implements R_IEnableGridViewColumn
    Implements R_IResourceLanguage

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _ResourceId As String
    ''' <summary>
    ''' Starts as Nothing, matching R_Title's DefaultValue(Nothing), so the designer writes a title
    ''' only once one is set.
    ''' </summary>
    Private _Title As String

    <Category("Sollania_Enable"),
   DefaultValue(False)>
    Public Property R_EnableADD() As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value

        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value

        End Set
    End Property

    <Category("Sollania Form Title"),
  DefaultValue(CType(Nothing, String))>
    Public Property R_Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value

        End Set
    End Property

    <Description("Resource Id that will be used to get the related language in resource file.")>
    <Category("Sollania Resource Language")>
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value

        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal pcParam1 As String)
        ' Passes the single string straight to the matching base constructor.
        MyBase.New(pcParam1)
    End Sub

    Public Sub New(ByVal pcParam1 As String, ByVal pcParam2 As String)
        MyBase.New(pcParam1, pcParam2)

    End Sub
End Class

''' <summary>
''' Calculator column carrying only the three shared settings; it offers only the parameterless
''' constructor.
''' </summary>
Public Class R_GridViewCalculatorColumn
    Inherits GridViewCalculatorColumn
    Implements R_IEnableGridViewColumn
    Implements R_IResourceLanguage

    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _ResourceId As String

    <Category("Sollania_Enable"),
   DefaultValue(False)>
    Public Property R_EnableADD() As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value

        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value

        End Set
    End Property

    <Description("Resource Id that will be used to get the related language in resource file.")>
    <Category("Sollania Resource Language")>
    Public Property R_ResourceId() As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value

        End Set
    End Property

    Public Sub New()
    End Sub
End Class
