' Defines the grid columns and cell editors used by R_RadGridView. The text columns carry
' per-column R_EnableADD and R_EnableEDIT flags, which the grid reads to set ReadOnly when it
' enters the new row or a data row. They also carry a resource id for header text, and a
' user-define type whose setter applies a maximum length. The multiline column draws data rows
' with its own cell element, which puts a text element inside a scroll viewer and narrows its
' measured width. The date-time editor ends the grid edit when Right is pressed at the end of its
' text, and the look-up editor element sends browse clicks to the grid's R_OnBeforeOpenLookUpForm.
Option Compare Text
Imports System.ComponentModel

Public Class R_GridViewTextBoxColumn
    Inherits Telerik.WinControls.UI.GridViewTextBoxColumn
    Implements TallaTec.R_IResourceLanguage, TallaTec.R_IUserDefineType, TallaTec.R_IEnableGridViewColumn

#Region "Variable"
    ''' <summary>
    ''' The grid sets this column's ReadOnly to Not R_EnableADD when the new row becomes current, so
    ''' with the default False the column cannot be typed into while adding.
    ''' </summary>
    Private _ADD As Boolean = False
    ''' <summary>
    ''' The grid sets ReadOnly to Not R_EnableEDIT on data rows, so with the default False the
    ''' column stays read-only while editing an existing record.
    ''' </summary>
    Private _EDIT As Boolean = False
    Private _ResourceId As String
    Private _UDT As String
#End Region

#Region "Property"

    <DefaultValue(False), Category("Sollania_Enable")> _
    Public Property R_EnableADD() As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value
        End Set
    End Property

    <DefaultValue(False), Category("Sollania_Enable")> _
    Public Property R_EnableEDIT() As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value
        End Set
    End Property

    <Description("Resource Id that will be used to get the related language in resource file."), Category("Sollania Resource Language")> _
    Public Property R_ResourceId As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value
        End Set
    End Property

    <Description("User define type that will be used in current control, that will set maximum length of current control."), Category("Sollania UserDefineType"), TypeConverter(GetType(R_UserDefineTypeConverter))> _
    Public Property R_UDT() As String Implements R_IUserDefineType.R_UDT
        Get
            Return _UDT
        End Get
        Set(ByVal value As String)
            _UDT = value
            ' An empty or Nothing type leaves the current maximum length as it is. Only a
            ' non-empty type calls setMaxLengthUDTBase, with this column passed as the target.
            If (Not String.IsNullOrEmpty(_UDT)) Then
                Me.setMaxLengthUDTBase(Me)
            End If
        End Set
    End Property
#End Region


    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal pcParam1 As String, ByVal pcParam2 As String)
        MyBase.New(pcParam1, pcParam2)
    End Sub

    ''' <summary>
    ''' Read by the grid's CellValueChanged in add mode, which shows a message for non-ASCII input
    ''' but still keeps the typed value.
    ''' </summary>
    Private _IsSingleByte As Boolean = False
    <DefaultValue(False), Browsable(True), Description("Set true if input only accept single byte character.")>
    Public Property R_IsSingleByte As Boolean
        Get
            Return _IsSingleByte
        End Get
        Set(value As Boolean)
            _IsSingleByte = value
        End Set
    End Property

    ''' <summary>
    ''' Read by the grid's editor KeyPress handler: while this is False, a typed apostrophe is
    ''' swallowed before it reaches the cell.
    ''' </summary>
    Private _AllowSingleQuote As Boolean = False
    <Browsable(True), Description("Set true if allow single quote."), DefaultValue(False)>
    Public Property R_AllowSingleQuote As Boolean
        Get
            Return _AllowSingleQuote
        End Get
        Set(value As Boolean)
            _AllowSingleQuote = value
        End Set
    End Property


End Class
''' <summary>
''' Carries the same flags as R_GridViewTextBoxColumn. It is read-only with wrapping on by default,
''' and its data rows are drawn by R_GridViewTextBoxMultilineEditor.
''' </summary>
Public Class R_GridViewTextBoxMultilineColumn
    Inherits Telerik.WinControls.UI.GridViewTextBoxColumn
    Implements TallaTec.R_IResourceLanguage, TallaTec.R_IUserDefineType, TallaTec.R_IEnableGridViewColumn

#Region "Variable"
    Private _ResourceId As String
    Private _UDT As String
    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
#End Region

#Region "Property"

    <Description("Resource Id that will be used to get the related language in resource file."), Category("Sollania Resource Language")> _
    Public Property R_ResourceId As String Implements R_IResourceLanguage.R_ResourceId
        Get
            Return _ResourceId
        End Get
        Set(ByVal value As String)
            _ResourceId = value
        End Set
    End Property

    <Category("Sollania UserDefineType"), Description("User define type that will be used in current control, that will set maximum length of current control."), TypeConverter(GetType(R_UserDefineTypeConverter))> _
    Public Property R_UDT() As String Implements R_IUserDefineType.R_UDT
        Get
            Return _UDT
        End Get
        Set(ByVal value As String)
            _UDT = value
            If Not String.IsNullOrEmpty(_UDT) Then
                Me.setMaxLengthUDTBase(Me)
            End If
        End Set
    End Property

#End Region

    Public Sub New()
        MyBase.New()
        ' These defaults are set only by the parameterless constructor. The two-argument
        ' constructor keeps the base column's ReadOnly and WrapText values.
        Me.ReadOnly = True
        Me.WrapText = True
    End Sub
    Public Sub New(ByVal pcParam1 As String, ByVal pcParam2 As String)
        MyBase.New(pcParam1, pcParam2)
    End Sub

    Public Overrides Function GetCellType(ByVal row As Telerik.WinControls.UI.GridViewRowInfo) As System.Type
        ' Only data rows get the scrolling multiline cell. Header, filter and new rows fall back
        ' to the base cell type, so the add row still uses a normal editable cell.
        If (TypeOf row Is Telerik.WinControls.UI.GridViewDataRowInfo) Then
            Return GetType(R_GridViewTextBoxMultilineEditor)
        End If
        Return MyBase.GetCellType(row)
    End Function

    Public Property R_EnableADD() As Boolean Implements R_IEnableGridViewColumn.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(ByVal value As Boolean)
            _ADD = value
        End Set
    End Property

    Public Property R_EnableEDIT() As Boolean Implements R_IEnableGridViewColumn.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(ByVal value As Boolean)
            _EDIT = value
        End Set
    End Property
End Class

''' <summary>
''' The grid's EditorRequired handler creates a new instance for each edit of an auto-complete
''' column, passing the column's field name and its table after the merge.
''' </summary>
Public Class R_GridViewAutoCompleteEditor
    Inherits Telerik.WinControls.UI.RadDropDownListEditor

#Region "Property"
    Private gcFieldName As String
    Private goDataTable As DataTable
#End Region

    Public Sub New()
        gcFieldName = ""
        goDataTable = Nothing
    End Sub

    ''' <summary>
    ''' The fields are reset first and then take the given values, so a Nothing table leaves
    ''' goDataTable as Nothing.
    ''' </summary>
    Public Sub New(pcFieldName As String, poDataTable As DataTable)
        gcFieldName = ""
        goDataTable = Nothing
        gcFieldName = pcFieldName
        goDataTable = poDataTable
    End Sub

End Class

Public Class R_GridViewCheckBoxEditor
    Inherits Telerik.WinControls.UI.RadCheckBoxEditor

    Public Sub New()
        MyBase.new()

    End Sub

End Class


''' <summary>
''' Date editor for grid cells. It lets a Right key press at the end of the text leave the cell
''' instead of staying inside the date mask.
''' </summary>
Public Class R_GridViewDateTimeEditor
    Inherits Telerik.WinControls.UI.RadDateTimeEditor

    Public Sub New()
        MyBase.new()
    End Sub

    ''' <summary>
    ''' Set by OnKeyDown when the caret is at the end of the text, and cleared by the next Right
    ''' key-up, which then ends the edit.
    ''' </summary>
    Private _IsRightmostMaskItemSelected As Boolean

    Public Overrides Sub OnKeyDown(e As System.Windows.Forms.KeyEventArgs)

        ' Errors from the cast or the base handler are collected in loEx and rethrown by
        ' ThrowExceptionIfErrors after the Try.
        Dim loEx As R_Common.R_Exception = New R_Common.R_Exception()

        Try
            If e.KeyCode = Keys.Right Then
                Dim loProvider As Telerik.WinControls.UI.FreeFormDateTimeProvider = TryCast(Me.EditorElement, Telerik.WinControls.UI.RadDateTimeEditorElement).TextBoxElement.Provider

                If loProvider IsNot Nothing Then
                    ' SelectionStart equals the text length only when the caret is past the last
                    ' character. For an 8-character text that means position 8; at position 7 the
                    ' flag stays False and the key behaves normally.
                    If (loProvider.TextBoxItem.SelectionStart = loProvider.TextBoxItem.Text.Length) Then
                        _IsRightmostMaskItemSelected = True
                    End If
                End If
            End If

            MyBase.OnKeyDown(e)
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        loEx.ThrowExceptionIfErrors()

    End Sub

    ''' <summary>
    ''' On the Right key-up that follows an end-of-text key-down, the cell edit is committed with
    ''' EndEdit. Right key-ups do not reach the base handler; all other keys do.
    ''' </summary>
    Protected Overrides Sub OnKeyUp(e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Right Then
            If _IsRightmostMaskItemSelected Then
                _IsRightmostMaskItemSelected = False
                ' OwnerElement is a date-time cell only when the editor is hosted in a grid cell.
                ' Otherwise the cast gives Nothing and no edit is ended.
                Dim oCell As Telerik.WinControls.UI.GridDateTimeCellElement = TryCast(OwnerElement, Telerik.WinControls.UI.GridDateTimeCellElement)
                If oCell IsNot Nothing Then
                    oCell.GridControl.EndEdit()
                End If
            End If
        Else
            MyBase.OnKeyUp(e)
        End If
    End Sub

End Class


Public Class R_GridViewLookUpEditor
    Inherits Telerik.WinControls.UI.GridBrowseEditor

    Public Sub New()
        MyBase.new()
    End Sub

    ''' <summary>
    ''' Returning R_GridViewLookUpEditorElement is what sends browse-button clicks to the grid
    ''' instead of opening the base file dialog.
    ''' </summary>
    Protected Overrides Function CreateEditorElement() As Telerik.WinControls.RadElement
        Return New R_GridViewLookUpEditorElement()
    End Function


End Class

''' <summary>
''' Cell element that shows wrapped text inside a scroll viewer, so long text can be scrolled within
''' the cell.
''' </summary>
Public Class R_GridViewTextBoxMultilineEditor
    Inherits Telerik.WinControls.UI.GridDataCellElement
    Private textElement As R_GridViewTextBoxMultilineElement
    Private scrollViewer As Telerik.WinControls.UI.RadScrollViewer

    Public Sub New(ByVal column As Telerik.WinControls.UI.GridViewColumn, ByVal row As Telerik.WinControls.UI.GridRowElement)
        MyBase.New(column, row)
    End Sub

    ''' <summary>
    ''' Theme lookup uses the stock data cell type, so this element is styled like an ordinary data
    ''' cell.
    ''' </summary>
    Protected Overrides ReadOnly Property ThemeEffectiveType() As System.Type
        Get
            Return GetType(Telerik.WinControls.UI.GridDataCellElement)
        End Get
    End Property

    Public Overrides Function IsCompatible(ByVal data As Telerik.WinControls.UI.GridViewColumn, ByVal context As Object) As Boolean
        ' Option Compare Text makes the name test case-insensitive. The element is reused only for
        ' a column with that name, and only in a data row element.
        Return (data.Name = "Text") AndAlso (TypeOf context Is Telerik.WinControls.UI.GridDataRowElement)
    End Function

    Public Overrides Sub Initialize(ByVal column As Telerik.WinControls.UI.GridViewColumn, ByVal row As Telerik.WinControls.UI.GridRowElement)
        MyBase.Initialize(column, row)
        ' textElement is created in CreateChildElements, so Initialize relies on that having run
        ' before it.
        textElement.ColumnInfo = column
        textElement.TextWrap = column.WrapText
    End Sub

    Protected Overrides Sub CreateChildElements()
        MyBase.CreateChildElements()
        textElement = New R_GridViewTextBoxMultilineElement
        textElement.TextAlignment = ContentAlignment.TopLeft
        ' The text element goes inside a borderless, unfilled scroll viewer, so text taller than
        ' the cell can be scrolled while the cell keeps the grid's own look.
        scrollViewer = New Telerik.WinControls.UI.RadScrollViewer(textElement)
        scrollViewer.ShowBorder = False
        scrollViewer.ShowFill = False
        Children.Add(scrollViewer)
    End Sub

    Protected Overrides Sub SetContentCore(ByVal value As Object)
        ' Both Nothing and DBNull show as an empty string, never as the text "DBNull".
        If (value IsNot Nothing) AndAlso (Not value Is DBNull.Value) Then
            textElement.Text = value.ToString()
        Else
            textElement.Text = ""
        End If
    End Sub

    Protected Overrides Sub OnColumnPropertyChanged(ByVal e As Telerik.WinControls.RadPropertyChangedEventArgs)
        MyBase.OnColumnPropertyChanged(e)
        ' A width change forces a new measure and layout, because MeasureOverride derives the
        ' wrapping width from the column width.
        If e.Property Is Telerik.WinControls.UI.GridViewColumn.WidthProperty Then
            Me.InvalidateMeasure(True)
            Me.UpdateLayout()
        End If

        ' A later WrapText change on the column reaches the text element here; Initialize only
        ' copies the value once.
        If e.Property Is Telerik.WinControls.UI.GridViewColumn.WrapTextProperty Then
            textElement.TextWrap = CBool(e.NewValue)
        End If
    End Sub


End Class


''' <summary>
''' Browse editor element whose button hands control to the grid's look-up flow.
''' </summary>
Public Class R_GridViewLookUpEditorElement
    Inherits Telerik.WinControls.UI.GridBrowseEditorElement


    Public Sub New()
        MyBase.new()

    End Sub


    ''' <summary>
    ''' Theme lookup uses RadBrowseEditorElement, so the element is styled like a stock browse
    ''' editor.
    ''' </summary>
    Protected Overrides ReadOnly Property ThemeEffectiveType() As System.Type
        Get
            Return GetType(Telerik.WinControls.UI.RadBrowseEditorElement)
        End Get
    End Property

    ''' <summary>
    ''' Replaces the base click behaviour: the base method is not called, so no file dialog opens.
    ''' When ShortcutsHandler is Nothing, a click does nothing.
    ''' </summary>
    Protected Overrides Sub OnBrowseButtonClick(ByVal e As System.EventArgs)

        If Me.ShortcutsHandler IsNot Nothing Then
            ' ShortcutsHandler has to be the owning R_RadGridView. Any other handler type makes
            ' CType throw.
            CType(Me.ShortcutsHandler, TallaTec.R_RadGridView).R_OnBeforeOpenLookUpForm()
        End If

    End Sub

End Class


Public Class R_GridViewTextBoxMultilineElement
    Inherits Telerik.WinControls.UI.LightVisualElement

    ''' <summary>
    ''' Set by the multiline cell's Initialize. While it is Nothing, MeasureOverride measures with
    ''' the size it is offered.
    ''' </summary>
    Private m_columnInfo As Telerik.WinControls.UI.GridViewColumn
    Public Property ColumnInfo() As Telerik.WinControls.UI.GridViewColumn
        Get
            Return Me.m_columnInfo
        End Get
        Set(ByVal value As Telerik.WinControls.UI.GridViewColumn)
            Me.m_columnInfo = value
        End Set
    End Property

    Protected Overrides Function MeasureOverride(ByVal availableSize As System.Drawing.SizeF) As System.Drawing.SizeF
        If (Not Me.m_columnInfo Is Nothing AndAlso Me.m_columnInfo.WrapText) Then
            ' With wrapping on, 40 is subtracted from the column width and the smaller of that and
            ' the offered width is used. A 200-wide column offered 300 measures at 160; offered
            ' 150, it measures at 150.
            availableSize.Width = Math.Min((Me.m_columnInfo.Width - 40), availableSize.Width)
        End If
        Return MyBase.MeasureOverride(availableSize)
    End Function


End Class
