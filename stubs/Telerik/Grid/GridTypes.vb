' Stand-in for Telerik UI for WinForms (not the real product): grid enums, event args, the event
' dispatcher and the grid localization provider, written from their callers in src/.
Imports System.ComponentModel

Namespace Telerik.WinControls

    Public Enum RadGridViewBeginEditMode
        BeginEditOnKeystroke
        BeginEditOnKeystrokeOrF2
        BeginEditProgrammatically
    End Enum

End Namespace

Namespace Telerik.WinControls.UI

    Public Enum GridViewAutoSizeColumnsMode
        None
        Fill
    End Enum

    Public Enum RadGridViewEnterKeyMode
        None
        EnterMovesToNextCell
        EnterMovesToNextRow
    End Enum

    Public Enum RadGridViewNewRowEnterKeyMode
        None
        EnterMovesToLastAddedRow
    End Enum

    Public Enum EditMode
        OnValueChange
        OnValidate
    End Enum

    Public Enum GridViewTimeFilteringMode
        [Date]
        Time
        DateTime
    End Enum

    ''' <summary>Args of the cell events (click, value changed, end edit, editor initialized).</summary>
    Public Class GridViewCellEventArgs
        Inherits EventArgs
        Friend Sub New(ByVal poRow As GridViewRowInfo, ByVal poColumn As GridViewColumn, ByVal poEditor As IInputEditor)
            Row = poRow
            Column = poColumn
            ActiveEditor = poEditor
        End Sub
        Public ReadOnly Property Row As GridViewRowInfo
        Public ReadOnly Property Column As GridViewColumn
        Public ReadOnly Property ActiveEditor As IInputEditor
        Public ReadOnly Property ColumnIndex As Integer
            Get
                If Column Is Nothing Then Return -1
                Return Column.Index
            End Get
        End Property
        Public ReadOnly Property Value As Object
            Get
                If Row Is Nothing OrElse Column Is Nothing Then Return Nothing
                Return Row.Cells(Column.Index).Value
            End Get
        End Property
    End Class

    Public Class GridViewCellCancelEventArgs
        Inherits GridViewCellEventArgs
        Friend Sub New(ByVal poRow As GridViewRowInfo, ByVal poColumn As GridViewColumn, ByVal poEditor As IInputEditor)
            MyBase.New(poRow, poColumn, poEditor)
        End Sub
        Public Property Cancel As Boolean
    End Class

    Public Class CellValidatingEventArgs
        Inherits GridViewCellCancelEventArgs
        Friend Sub New(ByVal poRow As GridViewRowInfo, ByVal poColumn As GridViewColumn, ByVal poValue As Object, ByVal poEditor As IInputEditor)
            MyBase.New(poRow, poColumn, poEditor)
            _oValue = poValue
        End Sub
        Private _oValue As Object
        Public Shadows ReadOnly Property Value As Object
            Get
                Return _oValue
            End Get
        End Property
    End Class

    Public Class CellFormattingEventArgs
        Inherits GridViewCellEventArgs
        Friend Sub New(ByVal poCell As GridDataCellElement)
            MyBase.New(poCell.RowInfo, poCell.ColumnInfo, Nothing)
        End Sub
    End Class

    Public Class CurrentRowChangedEventArgs
        Inherits EventArgs
        Friend Sub New(ByVal poCurrentRow As GridViewRowInfo)
            CurrentRow = poCurrentRow
        End Sub
        Public ReadOnly Property CurrentRow As GridViewRowInfo
    End Class

    ''' <summary>CurrentRow is the row being left.</summary>
    Public Class CurrentRowChangingEventArgs
        Inherits CancelEventArgs
        Friend Sub New(ByVal poCurrentRow As GridViewRowInfo)
            CurrentRow = poCurrentRow
        End Sub
        Public ReadOnly Property CurrentRow As GridViewRowInfo
    End Class

    Public Class GridViewRowEventArgs
        Inherits EventArgs
        Friend Sub New(ByVal ParamArray paRows As GridViewRowInfo())
            Rows = paRows
        End Sub
        Public ReadOnly Property Rows As GridViewRowInfo()
        Public ReadOnly Property Row As GridViewRowInfo
            Get
                If Rows Is Nothing OrElse Rows.Length = 0 Then Return Nothing
                Return Rows(0)
            End Get
        End Property
    End Class

    Public Class GridViewRowCancelEventArgs
        Inherits GridViewRowEventArgs
        Friend Sub New(ByVal ParamArray paRows As GridViewRowInfo())
            MyBase.New(paRows)
        End Sub
        Public Property Cancel As Boolean
    End Class

    Public Class RowValidatingEventArgs
        Inherits CancelEventArgs
        Public Sub New(ByVal poRow As GridViewRowInfo)
            Row = poRow
        End Sub
        Public ReadOnly Property Row As GridViewRowInfo
    End Class

    Public Class RowValidatedEventArgs
        Inherits EventArgs
        Public Sub New(ByVal poRow As GridViewRowInfo)
            Row = poRow
        End Sub
        Public ReadOnly Property Row As GridViewRowInfo
    End Class

    ''' <summary>EditorType is the column's default editor; a handler may put its own in Editor.</summary>
    Public Class EditorRequiredEventArgs
        Inherits EventArgs
        Friend Sub New(ByVal poEditorType As Type)
            EditorType = poEditorType
        End Sub
        Public Property EditorType As Type
        Public Property Editor As IInputEditor
    End Class

    Public Class GridViewBindingCompleteEventArgs
        Inherits EventArgs
        Friend Sub New()
        End Sub
    End Class

    Public Class GridViewDataErrorEventArgs
        Inherits EventArgs
        Friend Sub New(ByVal poException As Exception)
            Exception = poException
        End Sub
        Public ReadOnly Property Exception As Exception
        Public Property ThrowException As Boolean
        Public Property Cancel As Boolean
    End Class

    Public Class GridViewCollectionChangingEventArgs
        Inherits CancelEventArgs
        Public ReadOnly Property OldStartingIndex As Integer
    End Class

    ''' <summary>Args of the grid's context menu; handlers may hide its items.</summary>
    Public Class ContextMenuOpeningEventArgs
        Inherits CancelEventArgs
        Friend Sub New(ByVal poMenu As RadDropDownMenu)
            ContextMenu = poMenu
        End Sub
        Public ReadOnly Property ContextMenu As RadDropDownMenu
    End Class

    ''' <summary>
    ''' Raises the grid's events by key, so that code can raise RowValidating/RowValidated as the
    ''' grid does.
    ''' </summary>
    Public Class EventDispatcher
        Public Shared ReadOnly RowValidating As New Object()
        Public Shared ReadOnly RowValidated As New Object()

        Private ReadOnly _oTemplate As GridViewTemplate

        Friend Sub New(ByVal poTemplate As GridViewTemplate)
            _oTemplate = poTemplate
        End Sub

        Public Sub [RaiseEvent](Of T As EventArgs)(ByVal poEventKey As Object, ByVal poSender As Object, ByVal poArgs As T)
            Dim loGrid As RadGridView = _oTemplate.Grid
            If loGrid Is Nothing Then Return
            If poEventKey Is RowValidating Then
                loGrid.RaiseRowValidating(DirectCast(DirectCast(poArgs, Object), RowValidatingEventArgs))
            ElseIf poEventKey Is RowValidated Then
                loGrid.RaiseRowValidated(DirectCast(DirectCast(poArgs, Object), RowValidatedEventArgs))
            End If
        End Sub
    End Class

End Namespace

Namespace Telerik.WinControls.UI.Localization

    ''' <summary>String ids the grid asks its provider for.</summary>
    Public NotInheritable Class RadGridStringId
        Friend Const NoDataText As String = "NoDataText"
        Public Const AddNewRowString As String = "AddNewRowString"
        Friend Const ClearValueMenuItem As String = "ClearValueMenuItem"
        Friend Const ColumnChooserMenuItem As String = "ColumnChooserMenuItem"
        Friend Const HideMenuItem As String = "HideMenuItem"
        Friend Const ConditionalFormattingMenuItem As String = "ConditionalFormattingMenuItem"
        Friend Const PinMenuItem As String = "PinMenuItem"
        Public Const DeleteRowMenuItem As String = "DeleteRowMenuItem"
        Private Sub New()
        End Sub
    End Class

    ''' <summary>Grid texts; the default provider gives English texts.</summary>
    Public Class RadGridLocalizationProvider
        Inherits Telerik.WinControls.Localization.LocalizationProvider(Of RadGridLocalizationProvider)

        Public Overrides Function GetLocalizedString(ByVal id As String) As String
            Select Case id
                Case RadGridStringId.NoDataText : Return "No data to display"
                Case RadGridStringId.AddNewRowString : Return "Click here to add a new row"
                Case RadGridStringId.ClearValueMenuItem : Return "Clear Value"
                Case RadGridStringId.ColumnChooserMenuItem : Return "Column Chooser"
                Case RadGridStringId.HideMenuItem : Return "Hide Column"
                Case RadGridStringId.ConditionalFormattingMenuItem : Return "Conditional Formatting"
                Case RadGridStringId.PinMenuItem : Return "Pinned state"
                Case RadGridStringId.DeleteRowMenuItem : Return "Delete Row"
            End Select
            Return ""
        End Function
    End Class

End Namespace
