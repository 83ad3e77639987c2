' Stand-in for Telerik UI for WinForms (not the real product): RadGridView, written from its
' callers in src/. A plain painted grid: it binds to a BindingSource, IList or DataTable (each
' row's DataBoundItem is the live item), edits one cell at a time through an editor, and raises
' the grid events in the order a user's add, edit and delete raise them.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices

Namespace Telerik.WinControls.UI

    Public Class RadGridView
        Inherits Telerik.WinControls.RadControl

        Private Const HEADER_HEIGHT As Integer = 22

        Private ReadOnly _oMaster As MasterGridViewTemplate
        Private ReadOnly _oView As GridViewInfo
        Private ReadOnly _oElement As RadGridViewElement
        Private ReadOnly _oTable As GridTableElement
        Private ReadOnly _oNavigator As GridNavigator
        Private ReadOnly _oEditManager As GridViewEditManager
        Private ReadOnly _oDragDrop As RadGridViewDragDropService
        Private ReadOnly _oRowElements As New Dictionary(Of GridViewRowInfo, GridRowElement)
        Private ReadOnly _oCellElements As New Dictionary(Of GridViewRowInfo, Dictionary(Of GridViewColumn, GridDataCellElement))
        Private _oBehavior As BaseGridBehavior

        Private _oList As IList
        Private _oBindingSource As BindingSource
        Private _lBindPending As Boolean
        Private _nSuspend As Integer
        Private _nSync As Integer
        Private _nUpdate As Integer

        Private _oCurrentRow As GridViewRowInfo
        Private _oCurrentColumn As GridViewColumn
        Private _oEditor As IInputEditor
        Private _oEditRow As GridViewRowInfo
        Private _oEditColumn As GridViewColumn
        Private _oEditStart As Object

        Private _oMouseDownPoint As Point
        Private _oMouseDownRow As GridViewRowInfo
        Private _oMouseDownColumn As GridViewColumn
        Private _lMouseDownOnCurrent As Boolean

        Public Event CellClick As EventHandler(Of GridViewCellEventArgs)
        Public Event CellDoubleClick As EventHandler(Of GridViewCellEventArgs)
        Public Event CellFormatting As EventHandler(Of CellFormattingEventArgs)
        Public Event CellBeginEdit As EventHandler(Of GridViewCellCancelEventArgs)
        Public Event CellEditorInitialized As EventHandler(Of GridViewCellEventArgs)
        Public Event CellValidating As EventHandler(Of CellValidatingEventArgs)
        Public Event CellValueChanged As EventHandler(Of GridViewCellEventArgs)
        Public Event CellEndEdit As EventHandler(Of GridViewCellEventArgs)
        Public Event CurrentRowChanging As EventHandler(Of CurrentRowChangingEventArgs)
        Public Event CurrentRowChanged As EventHandler(Of CurrentRowChangedEventArgs)
        Public Event DataBindingComplete As EventHandler(Of GridViewBindingCompleteEventArgs)
        Public Event DefaultValuesNeeded As EventHandler(Of GridViewRowEventArgs)
        Public Event EditorRequired As EventHandler(Of EditorRequiredEventArgs)
        Public Event RowValidating As EventHandler(Of RowValidatingEventArgs)
        Public Event RowValidated As EventHandler(Of RowValidatedEventArgs)
        Public Event UserAddedRow As EventHandler(Of GridViewRowEventArgs)
        Public Event UserDeletingRow As EventHandler(Of GridViewRowCancelEventArgs)
        Public Event UserDeletedRow As EventHandler(Of GridViewRowEventArgs)
        Public Event DataError As EventHandler(Of GridViewDataErrorEventArgs)
        Public Event ContextMenuOpening As EventHandler(Of ContextMenuOpeningEventArgs)
        Public Event FilterChanging As EventHandler(Of GridViewCollectionChangingEventArgs)
        ''' <summary>The value of the open editor changed.</summary>
        Public Event ValueChanged As EventHandler

        Public Sub New()
            _oMaster = New MasterGridViewTemplate(Me)
            _oView = New GridViewInfo(_oMaster)
            _oElement = New RadGridViewElement(Me)
            _oTable = New GridTableElement(Me)
            RootElement.Children.Add(_oElement)
            _oElement.Children.Add(_oTable)
            _oNavigator = New GridNavigator(Me)
            _oEditManager = New GridViewEditManager(Me)
            _oDragDrop = New RadGridViewDragDropService(_oElement)
            Relations = New GridViewRelationCollection()
            GridBehavior = New BaseGridBehavior()
            SetStyle(ControlStyles.Selectable Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
            BackColor = SystemColors.Window
            TabStop = True
            Size = New Size(240, 150)
        End Sub

#Region "Structure"
        Public ReadOnly Property MasterTemplate As MasterGridViewTemplate
            Get
                Return _oMaster
            End Get
        End Property

        Public ReadOnly Property MasterView As GridViewInfo
            Get
                Return _oView
            End Get
        End Property

        Public ReadOnly Property GridViewElement As RadGridViewElement
            Get
                Return _oElement
            End Get
        End Property

        Public ReadOnly Property TableElement As GridTableElement
            Get
                Return _oTable
            End Get
        End Property

        Public ReadOnly Property GridNavigator As GridNavigator
            Get
                Return _oNavigator
            End Get
        End Property

        Friend ReadOnly Property DragDropService As RadGridViewDragDropService
            Get
                Return _oDragDrop
            End Get
        End Property

        ''' <summary>The input behaviour; setting one attaches it to this grid.</summary>
        Public Property GridBehavior As BaseGridBehavior
            Get
                Return _oBehavior
            End Get
            Set(value As BaseGridBehavior)
                _oBehavior = value
                If _oBehavior IsNot Nothing Then _oBehavior.Initialize(Me)
            End Set
        End Property

        Public ReadOnly Property Relations As GridViewRelationCollection

        Public ReadOnly Property Columns As GridViewColumnCollection
            Get
                Return _oMaster.Columns
            End Get
        End Property

        Public ReadOnly Property Rows As GridViewRowCollection
            Get
                Return _oMaster.Rows
            End Get
        End Property

        ''' <summary>The data rows as shown.</summary>
        Public ReadOnly Property ChildRows As ReadOnlyCollection(Of GridViewRowInfo)
            Get
                Return New ReadOnlyCollection(Of GridViewRowInfo)(Rows.Items.ToList())
            End Get
        End Property

        Public ReadOnly Property SelectedRows As ReadOnlyCollection(Of GridViewRowInfo)
            Get
                Return New ReadOnlyCollection(Of GridViewRowInfo)(Rows.Items.Where(Function(r) r.IsSelected).ToList())
            End Get
        End Property

        Public ReadOnly Property RowCount As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Public ReadOnly Property ColumnCount As Integer
            Get
                Return Columns.Count
            End Get
        End Property
#End Region

#Region "Settings"
        Public Property DataSource As Object
            Get
                Return _oMaster.DataSource
            End Get
            Set(value As Object)
                _oMaster.DataSource = value
            End Set
        End Property

        Public Property AllowAddNewRow As Boolean
            Get
                Return _oMaster.AllowAddNewRow
            End Get
            Set(value As Boolean)
                _oMaster.AllowAddNewRow = value
            End Set
        End Property

        Public Property AllowEditRow As Boolean
            Get
                Return _oMaster.AllowEditRow
            End Get
            Set(value As Boolean)
                _oMaster.AllowEditRow = value
            End Set
        End Property

        Public Property AllowDeleteRow As Boolean
            Get
                Return _oMaster.AllowDeleteRow
            End Get
            Set(value As Boolean)
                _oMaster.AllowDeleteRow = value
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return _oMaster.ReadOnly
            End Get
            Set(value As Boolean)
                _oMaster.ReadOnly = value
            End Set
        End Property

        Public Property AutoSizeColumnsMode As GridViewAutoSizeColumnsMode
            Get
                Return _oMaster.AutoSizeColumnsMode
            End Get
            Set(value As GridViewAutoSizeColumnsMode)
                _oMaster.AutoSizeColumnsMode = value
                Invalidate()
            End Set
        End Property

        Public Property EnableGrouping As Boolean
            Get
                Return _oMaster.EnableGrouping
            End Get
            Set(value As Boolean)
                _oMaster.EnableGrouping = value
            End Set
        End Property

        Public Property EnableFiltering As Boolean
            Get
                Return _oMaster.EnableFiltering
            End Get
            Set(value As Boolean)
                _oMaster.EnableFiltering = value
            End Set
        End Property

        Public Property EnableSorting As Boolean
            Get
                Return _oMaster.EnableSorting
            End Get
            Set(value As Boolean)
                _oMaster.EnableSorting = value
            End Set
        End Property

        Public Property EnableCustomSorting As Boolean
            Get
                Return _oMaster.EnableCustomSorting
            End Get
            Set(value As Boolean)
                _oMaster.EnableCustomSorting = value
            End Set
        End Property

        Public Property EnableCustomGrouping As Boolean
            Get
                Return _oMaster.EnableCustomGrouping
            End Get
            Set(value As Boolean)
                _oMaster.EnableCustomGrouping = value
            End Set
        End Property

        Public Property ShowFilteringRow As Boolean
            Get
                Return _oMaster.ShowFilteringRow
            End Get
            Set(value As Boolean)
                _oMaster.ShowFilteringRow = value
            End Set
        End Property

        Public Property ShowGroupedColumns As Boolean
            Get
                Return _oMaster.ShowGroupedColumns
            End Get
            Set(value As Boolean)
                _oMaster.ShowGroupedColumns = value
            End Set
        End Property

        Public Property AllowRowReorder As Boolean
            Get
                Return _oMaster.AllowRowReorder
            End Get
            Set(value As Boolean)
                _oMaster.AllowRowReorder = value
            End Set
        End Property

        Public Property ShowGroupPanel As Boolean = True
        Public Property EnableAlternatingRowColor As Boolean
        Public Property EnableFastScrolling As Boolean
        Public Property MultiSelect As Boolean
        Public Property AutoSizeRows As Boolean
        Public Property AllowAutoSizeColumns As Boolean
        Public Property BeginEditMode As Telerik.WinControls.RadGridViewBeginEditMode = Telerik.WinControls.RadGridViewBeginEditMode.BeginEditOnKeystrokeOrF2
        Public Property EnterKeyMode As RadGridViewEnterKeyMode = RadGridViewEnterKeyMode.None
        Public Property NewRowEnterKeyMode As RadGridViewNewRowEnterKeyMode = RadGridViewNewRowEnterKeyMode.None
#End Region

#Region "Current row, column and editor"
        ''' <summary>
        ''' The current row. Setting it is the user's move: the row being left is validated first
        ''' (a pending new row is added then), and CurrentRowChanging may refuse the move.
        ''' </summary>
        Public Property CurrentRow As GridViewRowInfo
            Get
                Return _oCurrentRow
            End Get
            Set(value As GridViewRowInfo)
                ChangeCurrentRow(value)
            End Set
        End Property

        Public Property CurrentColumn As GridViewColumn
            Get
                Return _oCurrentColumn
            End Get
            Set(value As GridViewColumn)
                If value Is _oCurrentColumn Then Return
                If IsInEditMode AndAlso Not EndEdit() Then Return
                _oCurrentColumn = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The element of the current cell.</summary>
        Public ReadOnly Property CurrentCell As GridDataCellElement
            Get
                If _oCurrentRow Is Nothing OrElse _oCurrentColumn Is Nothing Then Return Nothing
                Return GetCellElement(_oCurrentRow, _oCurrentColumn)
            End Get
        End Property

        Public ReadOnly Property ActiveEditor As IInputEditor
            Get
                Return _oEditor
            End Get
        End Property

        Public ReadOnly Property IsInEditMode As Boolean
            Get
                Return _oEditor IsNot Nothing
            End Get
        End Property

        ''' <summary>The rows the current row moves through: the new row (on top) and the data rows.</summary>
        Friend Function NavigableRows() As List(Of GridViewRowInfo)
            Dim loRows As New List(Of GridViewRowInfo)
            If AllowAddNewRow Then loRows.Add(_oView.TableAddNewRow)
            loRows.AddRange(Rows.Items)
            Return loRows
        End Function

        Friend Function VisibleColumns() As List(Of GridViewColumn)
            Dim loColumns As New List(Of GridViewColumn)
            For Each loColumn As GridViewColumn In Columns
                If loColumn.IsVisible Then loColumns.Add(loColumn)
            Next
            Return loColumns
        End Function

        Friend Function ChangeCurrentRow(ByVal poTarget As GridViewRowInfo) As Boolean
            If poTarget Is _oCurrentRow Then Return True
            If TypeOf poTarget Is GridViewNewRowInfo AndAlso Not AllowAddNewRow Then Return False
            Dim loAdded As GridViewRowInfo = Nothing
            Dim llMoveLast As Boolean
            If Not LeaveCurrentRow(loAdded, llMoveLast) Then Return False
            Dim loArgs As New CurrentRowChangingEventArgs(_oCurrentRow)
            RaiseEvent CurrentRowChanging(Me, loArgs)
            If loArgs.Cancel Then Return False
            SetCurrentRowCore(poTarget)
            Return True
        End Function

        ''' <summary>
        ''' Validates the current row before it is left: ends the edit, RowValidating (cancellable),
        ''' for a changed new row the item is added to the data source and UserAddedRow raised,
        ''' then RowValidated.
        ''' </summary>
        Private Function LeaveCurrentRow(ByRef poAdded As GridViewRowInfo, ByRef plMoveLast As Boolean) As Boolean
            Dim loRow As GridViewRowInfo = _oCurrentRow
            If loRow Is Nothing Then Return True
            If IsInEditMode AndAlso Not EndEdit() Then Return False
            Dim loArgs As New RowValidatingEventArgs(loRow)
            RaiseRowValidating(loArgs)
            If loArgs.Cancel Then Return False
            Dim loNewRow As GridViewNewRowInfo = TryCast(loRow, GridViewNewRowInfo)
            If loNewRow IsNot Nothing Then
                If loNewRow.IsModified Then
                    poAdded = AddItemFromNewRow(loNewRow)
                    loNewRow.ClearValues()
                    loNewRow.IsModified = False
                    loNewRow.IsStarted = False
                    If poAdded IsNot Nothing Then
                        RaiseEvent UserAddedRow(Me, New GridViewRowEventArgs(poAdded))
                        plMoveLast = loNewRow.TakeMoveToLastRow()
                    End If
                Else
                    loNewRow.IsStarted = False
                End If
            End If
            RaiseRowValidated(New RowValidatedEventArgs(loRow))
            Return True
        End Function

        ''' <summary>Commits a changed new row (Enter): the added row or the new row stays current.</summary>
        Friend Sub CommitNewRow()
            Dim loNewRow As GridViewNewRowInfo = TryCast(_oCurrentRow, GridViewNewRowInfo)
            If loNewRow Is Nothing OrElse Not loNewRow.IsModified Then Return
            Dim loAdded As GridViewRowInfo = Nothing
            Dim llMoveLast As Boolean
            If Not LeaveCurrentRow(loAdded, llMoveLast) Then Return
            If loAdded IsNot Nothing AndAlso (llMoveLast OrElse NewRowEnterKeyMode = RadGridViewNewRowEnterKeyMode.EnterMovesToLastAddedRow) AndAlso Rows.Contains(loAdded) Then
                Dim loArgs As New CurrentRowChangingEventArgs(_oCurrentRow)
                RaiseEvent CurrentRowChanging(Me, loArgs)
                If Not loArgs.Cancel Then SetCurrentRowCore(loAdded)
            End If
            Invalidate()
        End Sub

        ''' <summary>Makes the row current without validation (data-driven moves), raising CurrentRowChanged.</summary>
        Private Sub SetCurrentRowCore(ByVal poTarget As GridViewRowInfo)
            If poTarget Is _oCurrentRow Then Return
            If IsInEditMode Then CloseEditor()
            _oCurrentRow = poTarget
            If _oView.TableAddNewRow IsNot poTarget Then _oView.TableAddNewRow.IsSelected = False
            Dim llKeep As Boolean = MultiSelect AndAlso (Control.ModifierKeys And Keys.Control) = Keys.Control
            If Not llKeep Then
                For Each loRow As GridViewRowInfo In Rows.Items
                    If loRow IsNot poTarget Then loRow.IsSelected = False
                Next
            End If
            If poTarget IsNot Nothing Then
                poTarget.IsSelected = True
                If _oCurrentColumn Is Nothing OrElse _oCurrentColumn.OwnerTemplate IsNot _oMaster Then
                    Dim loColumns As List(Of GridViewColumn) = VisibleColumns()
                    If loColumns.Count > 0 Then _oCurrentColumn = loColumns(0)
                End If
                If _oBindingSource IsNot Nothing AndAlso poTarget.DataBoundItem IsNot Nothing Then
                    Dim lnIndex As Integer = poTarget.Index
                    If lnIndex >= 0 AndAlso lnIndex < _oBindingSource.Count AndAlso _oBindingSource.Position <> lnIndex Then
                        _nSync += 1
                        Try
                            _oBindingSource.Position = lnIndex
                        Finally
                            _nSync -= 1
                        End Try
                    End If
                End If
                _oTable.ScrollToRow(poTarget)
            End If
            RaiseEvent CurrentRowChanged(Me, New CurrentRowChangedEventArgs(poTarget))
            Invalidate()
        End Sub

        ''' <summary>The user's add (Rows.AddNew): the new row becomes current on its first editable column.</summary>
        Friend Function StartNewRow() As GridViewRowInfo
            If Not AllowAddNewRow Then Return Nothing
            If Not ChangeCurrentRow(_oView.TableAddNewRow) Then Return Nothing
            For Each loColumn As GridViewColumn In VisibleColumns()
                If Not loColumn.ReadOnly AndAlso Not _oView.TableAddNewRow.GetCell(loColumn).ReadOnly Then
                    _oCurrentColumn = loColumn
                    Exit For
                End If
            Next
            Invalidate()
            Return _oView.TableAddNewRow
        End Function

        ''' <summary>Opens the editor of the current cell: EditorRequired, CellBeginEdit (cancellable), CellEditorInitialized.</summary>
        Public Function BeginEdit() As Boolean
            If IsInEditMode Then Return True
            Dim loRow As GridViewRowInfo = _oCurrentRow
            Dim loColumn As GridViewColumn = _oCurrentColumn
            If loRow Is Nothing OrElse loColumn Is Nothing OrElse Not loColumn.IsVisible Then Return False
            If Me.ReadOnly OrElse loColumn.ReadOnly OrElse loRow.GetCell(loColumn).ReadOnly Then Return False
            If TypeOf loRow Is GridViewNewRowInfo Then
                If Not AllowAddNewRow Then Return False
            ElseIf Not AllowEditRow Then
                Return False
            End If

            Dim loRequired As New EditorRequiredEventArgs(loColumn.GetDefaultEditorType())
            RaiseEvent EditorRequired(_oEditManager, loRequired)
            Dim loEditor As IInputEditor = loRequired.Editor
            If loEditor Is Nothing AndAlso loRequired.EditorType IsNot Nothing Then loEditor = TryCast(Activator.CreateInstance(loRequired.EditorType), IInputEditor)
            If loEditor Is Nothing Then loEditor = New RadTextBoxEditor()

            Dim loCell As GridDataCellElement = GetCellElement(loRow, loColumn)
            Dim loKey As RadTextBoxEditorElement = KeyElementOf(loEditor)
            Dim loBase As BaseInputEditor = TryCast(loEditor, BaseInputEditor)
            If loBase IsNot Nothing Then
                loBase.OwnerElement = loCell
                If loBase.EditorElement.Parent IsNot loCell Then loCell.Children.Add(loBase.EditorElement)
            ElseIf TypeOf loEditor Is Telerik.WinControls.RadElement Then
                If DirectCast(loEditor, Telerik.WinControls.RadElement).Parent IsNot loCell Then loCell.Children.Add(DirectCast(loEditor, Telerik.WinControls.RadElement))
            End If
            Dim loBrowse As RadBrowseEditorElement = TryCast(If(loBase IsNot Nothing, loBase.EditorElement, TryCast(loEditor, Telerik.WinControls.RadElement)), RadBrowseEditorElement)
            If loBrowse IsNot Nothing Then loBrowse.ShortcutsHandler = Me
            If loKey IsNot Nothing AndAlso TypeOf loColumn Is GridViewTextBoxColumn Then loKey.TextBoxItem.MaxLength = DirectCast(loColumn, GridViewTextBoxColumn).MaxLength

            Dim loArgs As New GridViewCellCancelEventArgs(loRow, loColumn, loEditor)
            RaiseEvent CellBeginEdit(Me, loArgs)
            If loArgs.Cancel OrElse _oCurrentRow IsNot loRow OrElse _oCurrentColumn IsNot loColumn Then
                DetachEditor(loEditor)
                Return False
            End If
            loEditor.Value = loRow.GetValue(loColumn)
            _oEditStart = loEditor.Value

            _oEditor = loEditor
            _oEditRow = loRow
            _oEditColumn = loColumn
            loEditor.BeginEdit()
            AddHandler loEditor.ValueChanged, AddressOf Editor_ValueChanged
            Dim loNewRow As GridViewNewRowInfo = TryCast(loRow, GridViewNewRowInfo)
            If loNewRow IsNot Nothing AndAlso Not loNewRow.IsStarted Then
                loNewRow.IsStarted = True
                RaiseEvent DefaultValuesNeeded(Me, New GridViewRowEventArgs(loNewRow))
            End If
            If _oEditor Is loEditor Then RaiseEvent CellEditorInitialized(Me, New GridViewCellEventArgs(loRow, loColumn, loEditor))
            Invalidate()
            Return IsInEditMode
        End Function

        ''' <summary>Stores the editor's value: CellValidating (cancellable), CellValueChanged when it changed, CellEndEdit.</summary>
        Public Function EndEdit() As Boolean
            If Not IsInEditMode Then Return True
            Dim loEditor As IInputEditor = _oEditor
            Dim loRow As GridViewRowInfo = _oEditRow
            Dim loColumn As GridViewColumn = _oEditColumn
            Dim loOld As Object = loRow.GetValue(loColumn)
            Dim loNew As Object = loColumn.ParseValue(loEditor.Value)
            Dim loArgs As New CellValidatingEventArgs(loRow, loColumn, loNew, loEditor)
            RaiseEvent CellValidating(Me, loArgs)
            If loArgs.Cancel Then Return False
            If _oEditor IsNot loEditor Then Return True
            ' An untouched editor leaves a value set in code meanwhile (e.g. a lookup's return).
            If Not SameValue(loOld, loNew) AndAlso Not SameValue(loColumn.ParseValue(_oEditStart), loNew) Then
                Try
                    SetCellValue(loRow, loColumn, loNew)
                Catch ex As Exception
                    Dim loError As New GridViewDataErrorEventArgs(ex)
                    RaiseEvent DataError(Me, loError)
                    If loError.ThrowException Then Throw
                    Return False
                End Try
            End If
            CloseEditor()
            RaiseEvent CellEndEdit(Me, New GridViewCellEventArgs(loRow, loColumn, loEditor))
            Invalidate()
            Return True
        End Function

        ''' <summary>Closes the editor without storing its value.</summary>
        Public Function CancelEdit() As Boolean
            If Not IsInEditMode Then Return False
            CloseEditor()
            Invalidate()
            Return True
        End Function

        Private Sub CloseEditor()
            If _oEditor IsNot Nothing Then
                RemoveHandler _oEditor.ValueChanged, AddressOf Editor_ValueChanged
                _oEditor.EndEdit()
                DetachEditor(_oEditor)
            End If
            _oEditor = Nothing
            _oEditRow = Nothing
            _oEditColumn = Nothing
        End Sub

        ''' <summary>Takes the editor's element out of the cell element.</summary>
        Private Shared Sub DetachEditor(ByVal poEditor As IInputEditor)
            Dim loElement As Telerik.WinControls.RadElement = If(TypeOf poEditor Is BaseInputEditor, DirectCast(poEditor, BaseInputEditor).EditorElement, TryCast(poEditor, Telerik.WinControls.RadElement))
            If loElement IsNot Nothing AndAlso loElement.Parent IsNot Nothing Then loElement.Parent.Children.Remove(loElement)
        End Sub

        Private Sub Editor_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
            Invalidate()
        End Sub

        Private Shared Function SameValue(ByVal poA As Object, ByVal poB As Object) As Boolean
            If poA Is DBNull.Value Then poA = Nothing
            If poB Is DBNull.Value Then poB = Nothing
            If poA Is Nothing OrElse poB Is Nothing Then Return poA Is Nothing AndAlso poB Is Nothing
            Return poA.Equals(poB) OrElse String.Equals(Convert.ToString(poA, Globalization.CultureInfo.CurrentCulture), Convert.ToString(poB, Globalization.CultureInfo.CurrentCulture), StringComparison.Ordinal)
        End Function

        ''' <summary>Raises a key event on the editor's element (the date element, or the text element).</summary>
        Private Shared Sub RaiseEditorKey(ByVal poEditor As IInputEditor, ByVal pnKind As Integer, ByVal e As EventArgs)
            Dim loElement As Object = If(TypeOf poEditor Is BaseInputEditor, DirectCast(poEditor, BaseInputEditor).EditorElement, poEditor)
            Dim loDate As RadDateTimeEditorElement = TryCast(loElement, RadDateTimeEditorElement)
            Dim loText As RadTextBoxEditorElement = If(loDate Is Nothing, KeyElementOf(poEditor), Nothing)
            Select Case pnKind
                Case 0
                    If loDate IsNot Nothing Then loDate.RaiseKeyDown(DirectCast(e, KeyEventArgs))
                    If loText IsNot Nothing Then loText.RaiseKeyDown(DirectCast(e, KeyEventArgs))
                Case 2
                    If loText IsNot Nothing Then loText.RaiseKeyPress(DirectCast(e, KeyPressEventArgs))
            End Select
        End Sub

        Friend Shared Function KeyElementOf(ByVal poEditor As IInputEditor) As RadTextBoxEditorElement
            If TypeOf poEditor Is BaseInputEditor Then Return DirectCast(poEditor, BaseInputEditor).KeyElement
            Return TryCast(poEditor, RadTextBoxEditorElement)
        End Function

        ''' <summary>Writes a cell and raises CellValueChanged (sender: the cell element).</summary>
        Friend Sub SetCellValue(ByVal poRow As GridViewRowInfo, ByVal poColumn As GridViewColumn, ByVal poValue As Object)
            poRow.SetValue(poColumn, poValue)
            If TypeOf poRow Is GridViewNewRowInfo Then DirectCast(poRow, GridViewNewRowInfo).IsModified = True
            If poColumn.OwnerTemplate Is _oMaster Then
                RaiseEvent CellValueChanged(GetCellElement(poRow, poColumn), New GridViewCellEventArgs(poRow, poColumn, _oEditor))
            End If
            Invalidate()
        End Sub

        ''' <summary>A typed character: starts the edit (per BeginEditMode) and types into the editor.</summary>
        Friend Function TypeChar(ByVal pcChar As Char) As Boolean
            If Not IsInEditMode Then
                If Char.IsControl(pcChar) Then Return False
                If BeginEditMode <> Telerik.WinControls.RadGridViewBeginEditMode.BeginEditOnKeystroke AndAlso BeginEditMode <> Telerik.WinControls.RadGridViewBeginEditMode.BeginEditOnKeystrokeOrF2 Then Return False
                If Not BeginEdit() Then Return False
                Dim loStart As RadTextBoxEditorElement = KeyElementOf(_oEditor)
                If loStart IsNot Nothing Then loStart.Text = ""
            End If
            Dim loKey As RadTextBoxEditorElement = KeyElementOf(_oEditor)
            Dim loArgs As New KeyPressEventArgs(pcChar)
            RaiseEditorKey(_oEditor, 2, loArgs)
            If loArgs.Handled Then Return True
            If TypeOf _oEditor Is BaseInputEditor Then
                DirectCast(_oEditor, BaseInputEditor).TypeChar(pcChar)
            ElseIf loKey IsNot Nothing AndAlso Not loKey.ReadOnly Then
                If pcChar = ControlChars.Back Then
                    If loKey.Text.Length > 0 Then loKey.Text = loKey.Text.Substring(0, loKey.Text.Length - 1)
                ElseIf Not Char.IsControl(pcChar) Then
                    loKey.Text &= pcChar
                End If
            End If
            Invalidate()
            Return True
        End Function
#End Region

#Region "Events raised from outside the grid"
        Friend Sub RaiseRowValidating(ByVal e As RowValidatingEventArgs)
            RaiseEvent RowValidating(Me, e)
        End Sub

        Friend Sub RaiseRowValidated(ByVal e As RowValidatedEventArgs)
            RaiseEvent RowValidated(Me, e)
        End Sub
#End Region

#Region "Rows: add, delete, move"
        ''' <summary>Adds an item to the data source (or an unbound row) from the new row's values.</summary>
        Private Function AddItemFromNewRow(ByVal poNewRow As GridViewNewRowInfo) As GridViewRowInfo
            Dim loRow As GridViewRowInfo
            If _oList Is Nothing Then
                loRow = New GridViewDataRowInfo(_oMaster)
                For Each loColumn As GridViewColumn In Columns
                    loRow.SetValue(loColumn, poNewRow.GetValue(loColumn))
                Next
                Rows.Items.Add(loRow)
                Return loRow
            End If
            Dim loItem As Object
            _nSuspend += 1
            Try
                Dim loBindingList As IBindingList = TryCast(_oList, IBindingList)
                If loBindingList IsNot Nothing AndAlso loBindingList.AllowNew Then
                    loItem = loBindingList.AddNew()
                Else
                    loItem = Activator.CreateInstance(ListBindingHelper.GetListItemType(_oList))
                    _oList.Add(loItem)
                End If
                loRow = NewDataRow()
                loRow._oDataBoundItem = loItem
                For Each loColumn As GridViewColumn In Columns
                    Dim loValue As Object = poNewRow.GetValue(loColumn)
                    If loValue IsNot Nothing Then loRow.SetValue(loColumn, loValue)
                Next
                If TypeOf loItem Is IEditableObject Then DirectCast(loItem, IEditableObject).EndEdit()
                If TypeOf _oList Is ICancelAddNew Then DirectCast(_oList, ICancelAddNew).EndNew(_oList.IndexOf(loItem))
            Finally
                _nSuspend -= 1
            End Try
            RebuildRows(loRow)
            Invalidate()
            Return FindRow(loItem)
        End Function

        ''' <summary>The user's delete of a row: UserDeletingRow (cancellable), removal, UserDeletedRow.</summary>
        Friend Function DeleteRow(ByVal poRow As GridViewRowInfo) As Boolean
            If poRow Is Nothing OrElse Not Rows.Items.Contains(poRow) Then Return False
            Dim loArgs As New GridViewRowCancelEventArgs(poRow)
            RaiseEvent UserDeletingRow(Me, loArgs)
            If loArgs.Cancel OrElse Not Rows.Items.Contains(poRow) Then Return False
            If IsInEditMode AndAlso _oEditRow Is poRow Then CloseEditor()
            Dim lnIndex As Integer = Rows.Items.IndexOf(poRow)
            Dim llWasCurrent As Boolean = poRow Is _oCurrentRow
            _nSuspend += 1
            Try
                If poRow.DataBoundItem IsNot Nothing AndAlso _oList IsNot Nothing Then
                    If TypeOf poRow.DataBoundItem Is DataRowView Then
                        DirectCast(poRow.DataBoundItem, DataRowView).Delete()
                    Else
                        _oList.Remove(poRow.DataBoundItem)
                    End If
                Else
                    Rows.Items.Remove(poRow)
                End If
            Finally
                _nSuspend -= 1
            End Try
            RebuildRows(Nothing)
            If llWasCurrent Then
                If Rows.Count > 0 Then
                    SetCurrentRowCore(Rows(Math.Min(lnIndex, Rows.Count - 1)))
                ElseIf AllowAddNewRow Then
                    SetCurrentRowCore(_oView.TableAddNewRow)
                Else
                    SetCurrentRowCore(Nothing)
                End If
            End If
            RaiseEvent UserDeletedRow(Me, New GridViewRowEventArgs(poRow))
            Invalidate()
            Return True
        End Function

        ''' <summary>Moves a row of an unbound grid to another position (row reordering).</summary>
        Friend Sub MoveUnboundRow(ByVal poRow As GridViewRowInfo, ByVal pnIndex As Integer)
            If poRow Is Nothing OrElse _oList IsNot Nothing OrElse Not Rows.Items.Contains(poRow) Then Return
            Rows.Items.Remove(poRow)
            Rows.Items.Insert(Math.Max(0, Math.Min(pnIndex, Rows.Items.Count)), poRow)
            Invalidate()
        End Sub

        Friend Sub OnUnboundRowsChanged()
            If _oCurrentRow IsNot Nothing AndAlso Not TypeOf _oCurrentRow Is GridViewNewRowInfo AndAlso Not Rows.Items.Contains(_oCurrentRow) Then
                SetCurrentRowCore(If(Rows.Count > 0, Rows(0), Nothing))
            ElseIf _oCurrentRow Is Nothing AndAlso Rows.Count > 0 Then
                SetCurrentRowCore(Rows(0))
            End If
            Invalidate()
        End Sub

        Private Function NewDataRow() As GridViewRowInfo
            For Each loRelation As GridViewRelation In Relations
                If loRelation.ParentTemplate Is _oMaster Then Return New GridViewHierarchyRowInfo(_oMaster)
            Next
            Return New GridViewDataRowInfo(_oMaster)
        End Function

        ''' <summary>The type of the list items' property that the column shows (Nothing when none).</summary>
        Friend Function FieldType(ByVal poColumn As GridViewColumn) As Type
            If _oList Is Nothing OrElse poColumn.OwnerTemplate IsNot _oMaster OrElse String.IsNullOrEmpty(poColumn.FieldName) Then Return Nothing
            Dim loProps As PropertyDescriptorCollection = ListBindingHelper.GetListItemProperties(_oList)
            If loProps Is Nothing Then Return Nothing
            Dim loProp As PropertyDescriptor = loProps.Find(poColumn.FieldName, True)
            If loProp Is Nothing Then Return Nothing
            Return loProp.PropertyType
        End Function

        Private Function FindRow(ByVal poItem As Object) As GridViewRowInfo
            If poItem Is Nothing Then Return Nothing
            For Each loRow As GridViewRowInfo In Rows.Items
                If loRow.DataBoundItem Is poItem Then Return loRow
            Next
            Return Nothing
        End Function
#End Region

#Region "Binding"
        Friend Sub OnDataSourceChanged()
            If IsInitializing OrElse _oMaster.IsInitializing Then
                _lBindPending = True
            Else
                Bind()
            End If
        End Sub

        Friend Sub OnTemplateInitialized()
            If _lBindPending AndAlso Not IsInitializing Then Bind()
        End Sub

        Public Overrides Sub EndInit()
            MyBase.EndInit()
            If _lBindPending AndAlso Not IsInitializing AndAlso Not _oMaster.IsInitializing Then Bind()
        End Sub

        Friend Sub OnAllowAddNewRowChanged()
            If Not AllowAddNewRow AndAlso TypeOf _oCurrentRow Is GridViewNewRowInfo Then
                If IsInEditMode Then CloseEditor()
                _oView.TableAddNewRow.ClearValues()
                _oView.TableAddNewRow.IsModified = False
                _oView.TableAddNewRow.IsStarted = False
                SetCurrentRowCore(If(Rows.Count > 0, Rows(0), Nothing))
            End If
            Invalidate()
        End Sub

        Friend Sub OnColumnsChanged(ByVal poTemplate As GridViewTemplate)
            If poTemplate Is _oMaster AndAlso _oCurrentColumn IsNot Nothing AndAlso Not Columns.Contains(TryCast(_oCurrentColumn, GridViewDataColumn)) Then
                If IsInEditMode Then CloseEditor()
                Dim loColumns As List(Of GridViewColumn) = VisibleColumns()
                _oCurrentColumn = If(loColumns.Count > 0, loColumns(0), Nothing)
            End If
            Invalidate()
        End Sub

        Private Sub Bind()
            _lBindPending = False
            If IsInEditMode Then CloseEditor()
            If TypeOf _oList Is IBindingList Then RemoveHandler DirectCast(_oList, IBindingList).ListChanged, AddressOf List_ListChanged
            If _oBindingSource IsNot Nothing Then RemoveHandler _oBindingSource.PositionChanged, AddressOf BindingSource_PositionChanged
            Dim loSource As Object = _oMaster.DataSource
            _oBindingSource = TryCast(loSource, BindingSource)
            _oList = ResolveList(loSource)
            If TypeOf _oList Is IBindingList Then AddHandler DirectCast(_oList, IBindingList).ListChanged, AddressOf List_ListChanged
            If _oBindingSource IsNot Nothing Then AddHandler _oBindingSource.PositionChanged, AddressOf BindingSource_PositionChanged
            GenerateColumns()
            RebuildRows(Nothing)
            Dim loTarget As GridViewRowInfo = PositionRow()
            If loTarget Is Nothing AndAlso Rows.Count > 0 Then loTarget = Rows(0)
            SetCurrentRowCore(loTarget)
            RaiseEvent DataBindingComplete(Me, New GridViewBindingCompleteEventArgs())
            Invalidate()
        End Sub

        Private Shared Function ResolveList(ByVal poSource As Object) As IList
            If poSource Is Nothing Then Return Nothing
            If TypeOf poSource Is DataTable Then Return DirectCast(poSource, DataTable).DefaultView
            If TypeOf poSource Is DataSet Then
                Dim loSet As DataSet = DirectCast(poSource, DataSet)
                If loSet.Tables.Count = 0 Then Return Nothing
                Return loSet.Tables(0).DefaultView
            End If
            If TypeOf poSource Is IList Then Return DirectCast(poSource, IList)
            If TypeOf poSource Is IListSource Then Return DirectCast(poSource, IListSource).GetList()
            If TypeOf poSource Is IEnumerable Then
                Dim loList As New ArrayList()
                For Each loItem As Object In DirectCast(poSource, IEnumerable)
                    loList.Add(loItem)
                Next
                Return loList
            End If
            Return Nothing
        End Function

        ''' <summary>Columns from the item properties when the grid has none.</summary>
        Private Sub GenerateColumns()
            If Columns.Count > 0 OrElse Not _oMaster.AutoGenerateColumns OrElse _oList Is Nothing Then Return
            Dim loProps As PropertyDescriptorCollection = ListBindingHelper.GetListItemProperties(_oList)
            If loProps Is Nothing Then Return
            For Each loProp As PropertyDescriptor In loProps
                If Not loProp.IsBrowsable Then Continue For
                Dim loType As Type = If(Nullable.GetUnderlyingType(loProp.PropertyType), loProp.PropertyType)
                Dim loColumn As GridViewDataColumn
                If loType Is GetType(Boolean) Then
                    loColumn = New GridViewCheckBoxColumn()
                ElseIf loType Is GetType(DateTime) Then
                    loColumn = New GridViewDateTimeColumn()
                ElseIf loType Is GetType(Decimal) OrElse loType Is GetType(Double) OrElse loType Is GetType(Single) OrElse loType Is GetType(Integer) OrElse loType Is GetType(Long) OrElse loType Is GetType(Short) Then
                    loColumn = New GridViewDecimalColumn()
                Else
                    loColumn = New GridViewTextBoxColumn()
                End If
                loColumn.Name = loProp.Name
                loColumn.FieldName = loProp.Name
                loColumn.HeaderText = loProp.DisplayName
                loColumn.IsAutoGenerated = True
                Columns.Add(loColumn)
            Next
        End Sub

        ''' <summary>Rebuilds the data rows from the list, keeping the row of each item that stays.</summary>
        Private Sub RebuildRows(ByVal poPending As GridViewRowInfo)
            Dim loOld As New Dictionary(Of Object, GridViewRowInfo)(New ReferenceComparer())
            For Each loRow As GridViewRowInfo In Rows.Items
                If loRow.DataBoundItem IsNot Nothing AndAlso Not loOld.ContainsKey(loRow.DataBoundItem) Then loOld.Add(loRow.DataBoundItem, loRow)
            Next
            If poPending IsNot Nothing AndAlso poPending.DataBoundItem IsNot Nothing Then loOld(poPending.DataBoundItem) = poPending
            If _oList Is Nothing Then
                Rows.Items.RemoveAll(Function(r) r.DataBoundItem IsNot Nothing)
            Else
                Rows.Items.Clear()
                For i As Integer = 0 To _oList.Count - 1
                    Dim loItem As Object = _oList(i)
                    Dim loRow As GridViewRowInfo = Nothing
                    If loItem Is Nothing OrElse Not loOld.TryGetValue(loItem, loRow) Then
                        loRow = NewDataRow()
                        loRow._oDataBoundItem = loItem
                    End If
                    Rows.Items.Add(loRow)
                Next
            End If
            If _oTable.VScrollBar.Value > Rows.Items.Count Then _oTable.VScrollBar.Value = 0
            For Each loRow As GridViewRowInfo In _oRowElements.Keys.ToList()
                If Not TypeOf loRow Is GridViewNewRowInfo AndAlso Not Rows.Items.Contains(loRow) Then
                    _oRowElements.Remove(loRow)
                    _oCellElements.Remove(loRow)
                End If
            Next
        End Sub

        Private Function PositionRow() As GridViewRowInfo
            If _oBindingSource Is Nothing Then Return Nothing
            Dim lnPosition As Integer = _oBindingSource.Position
            If lnPosition < 0 OrElse lnPosition >= Rows.Count Then Return Nothing
            Return Rows(lnPosition)
        End Function

        Private Sub FixCurrentRow(ByVal plReset As Boolean)
            If _oCurrentRow IsNot Nothing AndAlso (TypeOf _oCurrentRow Is GridViewNewRowInfo OrElse Rows.Items.Contains(_oCurrentRow)) Then Return
            Dim llHadRow As Boolean = _oCurrentRow IsNot Nothing
            Dim loTarget As GridViewRowInfo = PositionRow()
            If loTarget Is Nothing AndAlso Rows.Count > 0 Then loTarget = Rows(0)
            If loTarget Is Nothing AndAlso llHadRow AndAlso Not plReset AndAlso AllowAddNewRow Then loTarget = _oView.TableAddNewRow
            SetCurrentRowCore(loTarget)
        End Sub

        Private Sub List_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            If _nSuspend > 0 Then Return
            Select Case e.ListChangedType
                Case ListChangedType.ItemChanged
                Case ListChangedType.ItemAdded
                    RebuildRows(Nothing)
                    If e.NewIndex >= 0 AndAlso e.NewIndex < Rows.Count AndAlso Not (IsInEditMode AndAlso TypeOf _oCurrentRow Is GridViewNewRowInfo) Then
                        SetCurrentRowCore(Rows(e.NewIndex))
                    Else
                        FixCurrentRow(False)
                    End If
                Case Else
                    If Columns.Count = 0 Then GenerateColumns()
                    If IsInEditMode AndAlso e.ListChangedType = ListChangedType.Reset Then CloseEditor()
                    RebuildRows(Nothing)
                    FixCurrentRow(e.ListChangedType = ListChangedType.Reset)
                    If e.ListChangedType = ListChangedType.Reset Then RaiseEvent DataBindingComplete(Me, New GridViewBindingCompleteEventArgs())
            End Select
            Invalidate()
        End Sub

        Private Sub BindingSource_PositionChanged(ByVal sender As Object, ByVal e As EventArgs)
            If _nSuspend > 0 OrElse _nSync > 0 Then Return
            Dim loRow As GridViewRowInfo = PositionRow()
            If loRow Is Nothing OrElse loRow Is _oCurrentRow Then Return
            If IsInEditMode AndAlso TypeOf _oCurrentRow Is GridViewNewRowInfo Then Return
            SetCurrentRowCore(loRow)
        End Sub

        Private Class ReferenceComparer
            Implements IEqualityComparer(Of Object)
            Public Shadows Function Equals(ByVal x As Object, ByVal y As Object) As Boolean Implements IEqualityComparer(Of Object).Equals
                Return x Is y
            End Function
            Public Shadows Function GetHashCode(ByVal obj As Object) As Integer Implements IEqualityComparer(Of Object).GetHashCode
                Return RuntimeHelpers.GetHashCode(obj)
            End Function
        End Class
#End Region

#Region "Elements"
        Friend Function GetRowElement(ByVal poRow As GridViewRowInfo) As GridRowElement
            If poRow Is Nothing Then Return Nothing
            Dim loElement As GridRowElement = Nothing
            If Not _oRowElements.TryGetValue(poRow, loElement) Then
                loElement = DirectCast(Activator.CreateInstance(poRow.RowElementType), GridRowElement)
                loElement.RowInfo = poRow
                _oTable.Children.Add(loElement)
                _oRowElements(poRow) = loElement
            End If
            loElement.Size = New Size(Math.Max(1, ClientSize.Width), _oTable.RowHeight)
            Return loElement
        End Function

        Friend Function GetCellElement(ByVal poRow As GridViewRowInfo, ByVal poColumn As GridViewColumn) As GridDataCellElement
            Dim loCells As Dictionary(Of GridViewColumn, GridDataCellElement) = Nothing
            If Not _oCellElements.TryGetValue(poRow, loCells) Then
                loCells = New Dictionary(Of GridViewColumn, GridDataCellElement)
                _oCellElements(poRow) = loCells
            End If
            Dim loCell As GridDataCellElement = Nothing
            If Not loCells.TryGetValue(poColumn, loCell) Then
                Dim loRowElement As GridRowElement = GetRowElement(poRow)
                Dim loType As Type = poColumn.GetCellType(poRow)
                If loType Is Nothing OrElse Not GetType(GridDataCellElement).IsAssignableFrom(loType) Then loType = GetType(GridDataCellElement)
                loCell = DirectCast(Activator.CreateInstance(loType, poColumn, loRowElement), GridDataCellElement)
                loRowElement.Children.Add(loCell)
                loCells(poColumn) = loCell
            End If
            Return loCell
        End Function

        Friend Sub NotifyColumnPropertyChanged(ByVal poColumn As GridViewColumn, ByVal e As Telerik.WinControls.RadPropertyChangedEventArgs)
            For Each loCells As Dictionary(Of GridViewColumn, GridDataCellElement) In _oCellElements.Values
                Dim loCell As GridDataCellElement = Nothing
                If loCells.TryGetValue(poColumn, loCell) Then loCell.RaiseColumnPropertyChanged(e)
            Next
            Invalidate()
        End Sub
#End Region

#Region "Layout and painting"
        Friend ReadOnly Property VisibleRowCapacity As Integer
            Get
                Return Math.Max(1, (ClientSize.Height - HEADER_HEIGHT) \ _oTable.RowHeight)
            End Get
        End Property

        ''' <summary>One painted line: a row of the grid or a child item under a hierarchy row.</summary>
        Private Class DisplayLine
            Public Row As GridViewRowInfo
            Public ChildTemplate As GridViewTemplate
            Public ChildItem As Object
        End Class

        Private Function DisplayLines() As List(Of DisplayLine)
            Dim loLines As New List(Of DisplayLine)
            For Each loRow As GridViewRowInfo In NavigableRows()
                loLines.Add(New DisplayLine With {.Row = loRow})
                If TypeOf loRow Is GridViewHierarchyRowInfo Then
                    For Each loRelation As GridViewRelation In Relations
                        If loRelation.ParentTemplate IsNot _oMaster OrElse loRelation.ChildTemplate Is Nothing Then Continue For
                        Dim loChildren As IList = loRelation.GetChildItems(loRow.DataBoundItem)
                        If loChildren.Count = 0 Then Continue For
                        loLines.Add(New DisplayLine With {.ChildTemplate = loRelation.ChildTemplate})
                        For Each loItem As Object In loChildren
                            loLines.Add(New DisplayLine With {.ChildTemplate = loRelation.ChildTemplate, .ChildItem = loItem})
                        Next
                    Next
                End If
            Next
            Return loLines
        End Function

        Private Function ColumnBounds(ByVal poColumns As IList(Of GridViewColumn), ByVal pnLeft As Integer, ByVal pnWidth As Integer, ByVal plFill As Boolean) As List(Of Rectangle)
            Dim loResult As New List(Of Rectangle)
            Dim lnTotal As Integer = 0
            For Each loColumn As GridViewColumn In poColumns
                lnTotal += Math.Max(10, loColumn.Width)
            Next
            Dim lnX As Integer = pnLeft
            For Each loColumn As GridViewColumn In poColumns
                Dim lnWidth As Integer = Math.Max(10, loColumn.Width)
                If plFill AndAlso lnTotal > 0 Then lnWidth = CInt(Math.Floor(CDbl(lnWidth) * pnWidth / lnTotal))
                loResult.Add(New Rectangle(lnX, 0, lnWidth, 0))
                lnX += lnWidth
            Next
            Return loResult
        End Function

        Private Function MasterColumnBounds() As List(Of Rectangle)
            Return ColumnBounds(VisibleColumns(), -_oTable.HScrollBar.Value, ClientSize.Width, AutoSizeColumnsMode = GridViewAutoSizeColumnsMode.Fill)
        End Function

        ''' <summary>The row (not a child line) at a point of the grid, Nothing when none.</summary>
        Friend Function GetRowAtPoint(ByVal poPoint As Point) As GridViewRowInfo
            If poPoint.Y < HEADER_HEIGHT Then Return Nothing
            Dim lnLine As Integer = (poPoint.Y - HEADER_HEIGHT) \ _oTable.RowHeight + _oTable.VScrollBar.Value
            Dim loLines As List(Of DisplayLine) = DisplayLines()
            If lnLine < 0 OrElse lnLine >= loLines.Count Then Return Nothing
            Return loLines(lnLine).Row
        End Function

        Friend Function GetColumnAtPoint(ByVal poPoint As Point) As GridViewColumn
            Dim loColumns As List(Of GridViewColumn) = VisibleColumns()
            Dim loBounds As List(Of Rectangle) = MasterColumnBounds()
            For i As Integer = 0 To loColumns.Count - 1
                If poPoint.X >= loBounds(i).Left AndAlso poPoint.X < loBounds(i).Right Then Return loColumns(i)
            Next
            Return Nothing
        End Function

        ''' <summary>The painted line of the row (-1 when not shown).</summary>
        Friend Function DisplayLineOf(ByVal poRow As GridViewRowInfo) As Integer
            Dim loLines As List(Of DisplayLine) = DisplayLines()
            For i As Integer = 0 To loLines.Count - 1
                If loLines(i).Row Is poRow Then Return i
            Next
            Return -1
        End Function

        Private Function RowTop(ByVal poRow As GridViewRowInfo) As Integer
            Dim lnLine As Integer = DisplayLineOf(poRow)
            If lnLine < 0 Then Return -1
            Return HEADER_HEIGHT + (lnLine - _oTable.VScrollBar.Value) * _oTable.RowHeight
        End Function

        Public Sub BeginUpdate()
            _nUpdate += 1
        End Sub

        Public Sub EndUpdate()
            EndUpdate(True)
        End Sub

        Public Sub EndUpdate(ByVal plUpdate As Boolean)
            If _nUpdate > 0 Then _nUpdate -= 1
            If _nUpdate = 0 AndAlso plUpdate Then Invalidate()
        End Sub

        Public Sub ClearSelection()
            For Each loRow As GridViewRowInfo In Rows.Items
                loRow.IsSelected = False
            Next
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _nUpdate > 0 Then Return
            Dim loG As Graphics = e.Graphics
            Dim lnRowHeight As Integer = _oTable.RowHeight
            Dim loColumns As List(Of GridViewColumn) = VisibleColumns()
            Dim loBounds As List(Of Rectangle) = MasterColumnBounds()
            Dim loFormat As New StringFormat(StringFormatFlags.NoWrap) With {.Trimming = StringTrimming.EllipsisCharacter, .LineAlignment = StringAlignment.Center}
            Using loHeaderBrush As New SolidBrush(SystemColors.Control), loGridPen As New Pen(SystemColors.ControlDark), loTextBrush As New SolidBrush(ForeColor), loGrayBrush As New SolidBrush(SystemColors.GrayText)
                loG.FillRectangle(loHeaderBrush, 0, 0, ClientSize.Width, HEADER_HEIGHT)
                For i As Integer = 0 To loColumns.Count - 1
                    Dim loRect As New Rectangle(loBounds(i).X, 0, loBounds(i).Width, HEADER_HEIGHT)
                    loG.DrawRectangle(loGridPen, loRect)
                    loG.DrawString(loColumns(i).HeaderText, Font, loTextBrush, RectangleF.op_Implicit(Rectangle.Inflate(loRect, -3, 0)), loFormat)
                Next
                Dim loLines As List(Of DisplayLine) = DisplayLines()
                If Rows.Count = 0 AndAlso loLines.Count <= 1 Then
                    Dim lcNoData As String = GridText(Telerik.WinControls.UI.Localization.RadGridStringId.NoDataText)
                    loG.DrawString(lcNoData, Font, loGrayBrush, 4, HEADER_HEIGHT + lnRowHeight * loLines.Count + 4)
                End If
                Dim lnY As Integer = HEADER_HEIGHT
                For lnLine As Integer = _oTable.VScrollBar.Value To loLines.Count - 1
                    If lnY > ClientSize.Height Then Exit For
                    Dim loLine As DisplayLine = loLines(lnLine)
                    If loLine.Row IsNot Nothing Then
                        PaintRow(loG, loLine.Row, lnY, loColumns, loBounds, loFormat, loGridPen, loTextBrush, loGrayBrush, lnLine)
                    Else
                        PaintChildLine(loG, loLine, lnY, loFormat, loGridPen, loTextBrush, loHeaderBrush)
                    End If
                    lnY += lnRowHeight
                Next
            End Using
        End Sub

        Private Sub PaintRow(ByVal poG As Graphics, ByVal poRow As GridViewRowInfo, ByVal pnY As Integer, ByVal poColumns As List(Of GridViewColumn), ByVal poBounds As List(Of Rectangle), ByVal poFormat As StringFormat, ByVal poPen As Pen, ByVal poText As Brush, ByVal poGray As Brush, ByVal pnLine As Integer)
            Dim lnHeight As Integer = _oTable.RowHeight
            Dim loRowRect As New Rectangle(0, pnY, ClientSize.Width, lnHeight)
            If poRow.IsSelected OrElse poRow Is _oCurrentRow Then
                Using loBrush As New SolidBrush(If(Focused, Color.FromArgb(204, 228, 247), Color.FromArgb(229, 229, 229)))
                    poG.FillRectangle(loBrush, loRowRect)
                End Using
            ElseIf EnableAlternatingRowColor AndAlso pnLine Mod 2 = 1 Then
                Using loBrush As New SolidBrush(Color.FromArgb(245, 245, 245))
                    poG.FillRectangle(loBrush, loRowRect)
                End Using
            End If
            If Not String.IsNullOrEmpty(poRow.ErrorText) Then
                Using loError As New Pen(Color.Red, 2)
                    poG.DrawRectangle(loError, Rectangle.Inflate(loRowRect, -1, -1))
                End Using
            End If
            Dim loNewRow As GridViewNewRowInfo = TryCast(poRow, GridViewNewRowInfo)
            If loNewRow IsNot Nothing AndAlso Not loNewRow.IsStarted AndAlso Not loNewRow.IsModified AndAlso loNewRow IsNot _oCurrentRow Then
                Dim lcText As String = _oMaster.NewRowText
                If String.IsNullOrEmpty(lcText) Then lcText = GridText(Telerik.WinControls.UI.Localization.RadGridStringId.AddNewRowString)
                poG.DrawRectangle(poPen, loRowRect)
                poG.DrawString(lcText, Font, poGray, RectangleF.op_Implicit(Rectangle.Inflate(loRowRect, -4, 0)), poFormat)
                Return
            End If
            For i As Integer = 0 To poColumns.Count - 1
                Dim loColumn As GridViewColumn = poColumns(i)
                Dim loRect As New Rectangle(poBounds(i).X, pnY, poBounds(i).Width, lnHeight)
                Dim lcText As String
                If poRow Is _oEditRow AndAlso loColumn Is _oEditColumn AndAlso _oEditor IsNot Nothing Then
                    Dim loKey As RadTextBoxEditorElement = KeyElementOf(_oEditor)
                    lcText = If(loKey IsNot Nothing, loKey.Text & "|", loColumn.FormatValue(_oEditor.Value))
                    poG.FillRectangle(Brushes.White, loRect)
                Else
                    Dim loCell As GridDataCellElement = GetCellElement(poRow, loColumn)
                    lcText = loColumn.FormatValue(poRow.GetValue(loColumn))
                    If loColumn.OwnerTemplate Is _oMaster AndAlso Not TypeOf poRow Is GridViewNewRowInfo Then
                        Try
                            RaiseEvent CellFormatting(Me, New CellFormattingEventArgs(loCell))
                        Catch ex As Exception
                        End Try
                    End If
                End If
                poG.DrawRectangle(poPen, loRect)
                If poRow Is _oCurrentRow AndAlso loColumn Is _oCurrentColumn Then
                    Using loFocus As New Pen(SystemColors.Highlight, 2)
                        poG.DrawRectangle(loFocus, Rectangle.Inflate(loRect, -1, -1))
                    End Using
                End If
                poG.DrawString(lcText, Font, poText, RectangleF.op_Implicit(Rectangle.Inflate(loRect, -3, 0)), poFormat)
            Next
        End Sub

        Private Sub PaintChildLine(ByVal poG As Graphics, ByVal poLine As DisplayLine, ByVal pnY As Integer, ByVal poFormat As StringFormat, ByVal poPen As Pen, ByVal poText As Brush, ByVal poHeader As Brush)
            Const INDENT As Integer = 24
            Dim loColumns As New List(Of GridViewColumn)
            For Each loColumn As GridViewColumn In poLine.ChildTemplate.Columns
                If loColumn.IsVisible Then loColumns.Add(loColumn)
            Next
            Dim loBounds As List(Of Rectangle) = ColumnBounds(loColumns, INDENT, ClientSize.Width - INDENT, True)
            For i As Integer = 0 To loColumns.Count - 1
                Dim loRect As New Rectangle(loBounds(i).X, pnY, loBounds(i).Width, _oTable.RowHeight)
                Dim lcText As String
                If poLine.ChildItem Is Nothing Then
                    poG.FillRectangle(poHeader, loRect)
                    lcText = loColumns(i).HeaderText
                Else
                    Dim loProp As PropertyDescriptor = TypeDescriptor.GetProperties(poLine.ChildItem).Find(loColumns(i).FieldName, True)
                    lcText = If(loProp Is Nothing, "", loColumns(i).FormatValue(loProp.GetValue(poLine.ChildItem)))
                End If
                poG.DrawRectangle(poPen, loRect)
                poG.DrawString(lcText, Font, poText, RectangleF.op_Implicit(Rectangle.Inflate(loRect, -3, 0)), poFormat)
            Next
        End Sub
#End Region

#Region "Input"
        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Tab, Keys.Enter, Keys.Escape
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        ''' <summary>Keys go to the open editor first, then to the behaviour of the current row.</summary>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled Then Return
            Dim llEditing As Boolean = IsInEditMode
            If llEditing Then
                RaiseEditorKey(_oEditor, 0, e)
                If Not e.Handled AndAlso TypeOf _oEditor Is BaseInputEditor Then DirectCast(_oEditor, BaseInputEditor).OnKeyDown(e)
                If e.Handled Then Return
                Select Case e.KeyCode
                    Case Keys.Up, Keys.Down, Keys.Left, Keys.Right
                        Return
                End Select
            End If
            If _oBehavior IsNot Nothing AndAlso _oBehavior.ProcessKeyDown(e) Then e.Handled = True
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled Then Return
            If _oBehavior IsNot Nothing AndAlso _oBehavior.ProcessKeyPress(e) Then e.Handled = True
        End Sub

        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
            If IsInEditMode Then
                If IsInEditMode AndAlso TypeOf _oEditor Is BaseInputEditor Then DirectCast(_oEditor, BaseInputEditor).RaiseKeyUp(e)
            End If
            MyBase.OnKeyUp(e)
            If Not e.Handled AndAlso _oBehavior IsNot Nothing Then _oBehavior.ProcessKeyUp(e)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If CanFocus Then Focus()
            _oMouseDownPoint = e.Location
            _oMouseDownRow = GetRowAtPoint(e.Location)
            _oMouseDownColumn = GetColumnAtPoint(e.Location)
            _lMouseDownOnCurrent = _oMouseDownRow IsNot Nothing AndAlso _oMouseDownRow Is _oCurrentRow AndAlso _oMouseDownColumn Is _oCurrentColumn
            If IsInEditMode AndAlso e.Button = MouseButtons.Left AndAlso _lMouseDownOnCurrent Then
                Dim loBrowse As RadBrowseEditorElement = TryCast(If(TypeOf _oEditor Is BaseInputEditor, DirectCast(_oEditor, BaseInputEditor).EditorElement, Nothing), RadBrowseEditorElement)
                If loBrowse IsNot Nothing Then loBrowse.BrowseButton.PerformClick()
                Return
            End If
            If _oBehavior IsNot Nothing Then _oBehavior.OnMouseDown(e)
            If e.Button = MouseButtons.Right AndAlso _oMouseDownRow IsNot Nothing Then _oNavigator.Select(_oMouseDownRow, _oMouseDownColumn)
            If e.Button = MouseButtons.Left AndAlso AllowRowReorder AndAlso Not _oDragDrop.IsDragging AndAlso TypeOf _oMouseDownRow Is GridViewDataRowInfo Then
                _oDragDrop.Start(New SnapshotDragItem(GetRowElement(_oMouseDownRow)))
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button = MouseButtons.Right AndAlso GetRowAtPoint(e.Location) IsNot Nothing Then
                ShowContextMenu(e.Location)
                Return
            End If
            If _oDragDrop.IsDragging Then
                Dim lnMoved As Integer = Math.Abs(e.X - _oMouseDownPoint.X) + Math.Abs(e.Y - _oMouseDownPoint.Y)
                If lnMoved < 4 Then
                    _oDragDrop.Stop(False)
                Else
                    DropAtScreenPoint(PointToScreen(e.Location))
                    Return
                End If
            End If
            If e.Button <> MouseButtons.Left OrElse _oMouseDownRow Is Nothing OrElse _oMouseDownColumn Is Nothing Then Return
            If GetRowAtPoint(e.Location) IsNot _oMouseDownRow Then Return
            RaiseEvent CellClick(Me, New GridViewCellEventArgs(_oMouseDownRow, _oMouseDownColumn, _oEditor))
            If _lMouseDownOnCurrent AndAlso Not IsInEditMode AndAlso BeginEditMode <> Telerik.WinControls.RadGridViewBeginEditMode.BeginEditProgrammatically Then BeginEdit()
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            Dim loRow As GridViewRowInfo = GetRowAtPoint(e.Location)
            If loRow Is Nothing Then Return
            RaiseEvent CellDoubleClick(Me, New GridViewCellEventArgs(loRow, GetColumnAtPoint(e.Location), _oEditor))
        End Sub

        ''' <summary>A text of the current grid localization provider (the default text when it gives none).</summary>
        Friend Shared Function GridText(ByVal pcId As String) As String
            Dim lcText As String = Nothing
            Try
                lcText = Telerik.WinControls.UI.Localization.RadGridLocalizationProvider.CurrentProvider.GetLocalizedString(pcId)
            Catch ex As Exception
            End Try
            If String.IsNullOrEmpty(lcText) Then lcText = New Telerik.WinControls.UI.Localization.RadGridLocalizationProvider().GetLocalizedString(pcId)
            Return lcText
        End Function

        ''' <summary>The cell menu: ContextMenuOpening lets handlers hide or cancel it.</summary>
        Private Sub ShowContextMenu(ByVal poLocation As Point)
            Dim loMenu As New RadDropDownMenu()
            Dim loClear As New RadMenuItem(GridText(Telerik.WinControls.UI.Localization.RadGridStringId.ClearValueMenuItem))
            AddHandler loClear.Click, Sub(s, e)
                                          If _oCurrentRow IsNot Nothing AndAlso _oCurrentColumn IsNot Nothing AndAlso Not _oCurrentColumn.ReadOnly AndAlso Not Me.ReadOnly Then SetCellValue(_oCurrentRow, _oCurrentColumn, Nothing)
                                      End Sub
            Dim loHide As New RadMenuItem(GridText(Telerik.WinControls.UI.Localization.RadGridStringId.HideMenuItem))
            AddHandler loHide.Click, Sub(s, e)
                                         If _oCurrentColumn IsNot Nothing Then _oCurrentColumn.IsVisible = False
                                         Invalidate()
                                     End Sub
            Dim loDelete As New RadMenuItem(GridText(Telerik.WinControls.UI.Localization.RadGridStringId.DeleteRowMenuItem))
            AddHandler loDelete.Click, Sub(s, e)
                                           If AllowDeleteRow AndAlso Not Me.ReadOnly AndAlso _oCurrentRow IsNot Nothing AndAlso Not TypeOf _oCurrentRow Is GridViewNewRowInfo Then Rows.Remove(_oCurrentRow)
                                       End Sub
            loMenu.Items.AddRange(loClear,
                                  New RadMenuItem(GridText(Telerik.WinControls.UI.Localization.RadGridStringId.ColumnChooserMenuItem)),
                                  loHide,
                                  New RadMenuItem(GridText(Telerik.WinControls.UI.Localization.RadGridStringId.ConditionalFormattingMenuItem)),
                                  New RadMenuItem(GridText(Telerik.WinControls.UI.Localization.RadGridStringId.PinMenuItem)),
                                  New RadMenuSeparatorItem(),
                                  loDelete)
            Dim loArgs As New ContextMenuOpeningEventArgs(loMenu)
            RaiseEvent ContextMenuOpening(Me, loArgs)
            If Not loArgs.Cancel Then loMenu.Show(Me, poLocation)
        End Sub

        ''' <summary>Drops the dragged row on the grid (row or table) under the screen point.</summary>
        Private Sub DropAtScreenPoint(ByVal poScreen As Point)
            Dim loForm As Form = FindForm()
            Dim loTarget As RadGridView = If(loForm Is Nothing, Nothing, FindGridAt(loForm, poScreen))
            If loTarget Is Nothing Then
                _oDragDrop.Stop(False)
                Return
            End If
            Dim loLocal As Point = loTarget.PointToClient(poScreen)
            Dim loRow As GridViewRowInfo = loTarget.GetRowAtPoint(loLocal)
            If loRow IsNot Nothing AndAlso Not TypeOf loRow Is GridViewNewRowInfo Then
                Dim lnTop As Integer = loTarget.RowTop(loRow)
                _oDragDrop.DropAt(loTarget.GetRowElement(loRow), New Point(loLocal.X, loLocal.Y - lnTop))
            Else
                _oDragDrop.DropAt(loTarget.TableElement, loLocal)
            End If
        End Sub

        Private Shared Function FindGridAt(ByVal poParent As Control, ByVal poScreen As Point) As RadGridView
            For Each loChild As Control In poParent.Controls
                If Not loChild.Visible Then Continue For
                If Not loChild.RectangleToScreen(loChild.ClientRectangle).Contains(poScreen) Then Continue For
                Dim loInner As RadGridView = FindGridAt(loChild, poScreen)
                If loInner IsNot Nothing Then Return loInner
                If TypeOf loChild Is RadGridView Then Return DirectCast(loChild, RadGridView)
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            Dim lnMax As Integer = Math.Max(0, DisplayLines().Count - VisibleRowCapacity)
            _oTable.VScrollBar.Value = Math.Min(lnMax, Math.Max(0, _oTable.VScrollBar.Value - Math.Sign(e.Delta) * 3))
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            Invalidate()
        End Sub
#End Region

    End Class

End Namespace
