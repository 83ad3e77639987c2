' Builds a Telerik grid whose columns and rows come from a list of objects rather than from data
' binding. R_RefreshGrid clears the grid, raises the record request, builds one column per
' supported property of the list's item type, then adds one row per item. It also restores the
' add/edit/delete permissions and applies language text to headers. Rows can be reordered by drag
' and drop, but sorting and grouping are turned off. Saving raises R_ServiceSaveBatch and then
' R_AfterSaveBatch with the whole row collection. Option Compare Text makes the name and type-name
' string comparisons below case-insensitive.
Option Compare Text
Imports System.ComponentModel
Imports System.Reflection
Imports R_Common
Imports Telerik.WinControls
Imports Telerik.WinControls.Data
Imports Telerik.WinControls.UI
Public Class R_RadGridUnbound
    Inherits R_RadGridViewBase

    ''' <summary>
    ''' Optional. When set, its buttons are re-evaluated at the end of every refresh that produces a
    ''' list.
    ''' </summary>
    Public _MoverUnbound As R_MoverUnbound = Nothing
    ''' <summary>
    ''' Working copies of the add/edit/delete permissions, reset from the base class's original
    ''' values by _DataAddedComplete after each load.
    ''' </summary>
    Private _lAllowGridAdd As Boolean = False
    Private _lAllowGridEdit As Boolean = False
    Private _lAllowGridDelete As Boolean = False

    Public Delegate Sub R_ServiceSaveBatchEventHandler(ByVal poGridRowCollection As GridViewRowCollection)
    Public Delegate Sub R_AfterSaveBatchEventHandler(ByVal poGridRowCollection As GridViewRowCollection)
    ''' <summary>
    ''' plCancel is ByRef, so a handler can set it to True to cancel the drop. The above and below
    ''' rows are the drop target and the row after it.
    ''' </summary>
    Public Delegate Sub R_PreviewDragDropEventHandler(ByRef plCancel As Boolean, ByVal poCurrentData As GridViewDataRowInfo, ByVal poAboveData As GridViewDataRowInfo, ByVal poBelowData As GridViewDataRowInfo)
    Public Delegate Sub R_DisplayEventHandler(ByVal poGridCellCollection As GridViewCellInfoCollection, peGridMode As R_eGridMode)

    ''' <summary>
    ''' A Nothing entity leaves the grid untouched. Culture is applied after every refresh because
    ''' _RefreshGrid recreates all columns, which drops any earlier header text.
    ''' </summary>
    Public Overrides Sub R_RefreshGrid(ByVal poEntity As Object)
        Dim loEx As R_Exception

        loEx = New R_Exception

        Try
            If Not (poEntity Is Nothing) Then
                _RefreshGrid(poEntity)
                _setCulture()
            End If

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then
            _FormOwner.R_DisplayException(loEx)
        End If
    End Sub

    ''' <summary>
    ''' Any exception from the save handlers is collected and shown on the owning form instead of
    ''' propagating to the caller.
    ''' </summary>
    Protected Friend Overrides Sub R_SaveBatchClick()
        Dim loEx As R_Exception

        loEx = New R_Exception()

        Try
            _SaveBatchClick()
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then
            _FormOwner.R_DisplayException(loEx)
        End If
    End Sub


    ''' <summary>
    ''' Columns and rows are cleared first, so each refresh fully replaces the grid's schema and
    ''' contents.
    ''' </summary>
    Private Sub _RefreshGrid(ByVal poEntity As Object)
        Dim loColumnDTO As Object = Nothing

        'Clear Existing
        Me.Columns.Clear()
        Me.Rows.Clear()

        ' loColumnDTO starts as Nothing. If it is still Nothing after this call, no columns are
        ' built and the EFC043 error below is thrown.
        _RaiseServiceGetListRecord(poEntity, loColumnDTO)

        'Buat Column
        _createColumn(loColumnDTO)

        'Parsing Result dan masukkan ke Grid
        If loColumnDTO Is Nothing Then
            Throw New Exception(R_ExternalException.R_GetClassError("EFC043", "", "", "").ErrDescp)
        Else
            ' Each item's values are collected with the same filter used for columns:
            ' ExtensionData is skipped, and only String, Int32, DateTime, Boolean and Decimal
            ' properties are kept. Rows.Add then places the values by column position, so value
            ' order must match column order.
            For Each loItem In loColumnDTO
                Dim loType As Type
                loType = loItem.GetType()

                Dim loArrProperties As PropertyDescriptorCollection
                loArrProperties = TypeDescriptor.GetProperties(loType)
                Dim loResultList As New List(Of String)
                For Each loProperty As PropertyDescriptor In loArrProperties
                    If Not (loProperty.Name = "ExtensionData") Then
                        Dim lcFieldColumnName As String = ""

                        lcFieldColumnName = loProperty.Name
                        Dim loValue As Object
                        loValue = loProperty.GetValue(loItem)
                        Select Case loProperty.PropertyType.Name
                            Case "String", "Int32", "DateTime", "Boolean", "Decimal"
                                loResultList.Add(loValue)
                        End Select
                    End If

                Next loProperty
                Me.Rows.Add(loResultList.ToArray)

            Next loItem

            ' Permissions are restored only after all rows are added.
            _DataAddedComplete()

            ' When the list is empty, the current row is cleared and any pending new row is
            ' cancelled, so no phantom row stays selected.
            If Me.Rows.Count = 0 Then
                Me.CurrentRow = Nothing
                Me.MasterView.TableAddNewRow.CancelAddNewRow()
                Me.TableElement.UpdateView()
            End If

            If Not (_ConductorGrid Is Nothing) Then
                _ConductorGrid.R_NotifyAll(R_eGridStatus.Normal)
            End If

            If Not _MoverUnbound Is Nothing Then
                _MoverUnbound.EnableDisableButton()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing is raised for an empty grid. If a R_ServiceSaveBatch handler throws,
    ''' R_AfterSaveBatch is skipped.
    ''' </summary>
    Private Sub _SaveBatchClick()
        If Me.Rows.Count > 0 Then
            RaiseEvent R_ServiceSaveBatch(Me.Rows)

            RaiseEvent R_AfterSaveBatch(Me.Rows)
        End If
    End Sub



    Public Event R_ServiceSaveBatch As R_ServiceSaveBatchEventHandler

    Public Event R_AfterSaveBatch As R_AfterSaveBatchEventHandler

    Public Event R_PreviewDragDrop As R_PreviewDragDropEventHandler


    Public Event R_Display As R_DisplayEventHandler


    Private Sub svc_PreviewDragDrop(sender As Object, e As Telerik.WinControls.RadDropEventArgs)
        Dim loEx As New R_Exception

        Try
            Dim loSourceRow As GridViewDataRowInfo
            Dim loTargetRow As GridViewDataRowInfo
            Dim loBelowRow As GridViewDataRowInfo

            ' The dragged row comes from the snapshot drag item's row element, and the target is
            ' the row element under the pointer. Any other drag or hit shape fails the cast, which
            ' the Catch below turns into a cancelled drop.
            loSourceRow = DirectCast(DirectCast(DirectCast(e.DragInstance, SnapshotDragItem).Item, GridDataRowElement).RowInfo, GridViewDataRowInfo)
            loTargetRow = DirectCast(DirectCast(e.HitTarget, GridDataRowElement).RowInfo, GridViewDataRowInfo)
            ' Example: with 5 rows and the target at index 4, 4+1 is not less than 5, so
            ' loBelowRow stays Nothing.
            If loTargetRow.Index + 1 < Me.Rows.Count Then
                loBelowRow = Me.Rows(loTargetRow.Index + 1)
            End If

            ' Passing e.Handled ByRef lets a handler's plCancel = True mark the drop as handled,
            ' which cancels the default reorder.
            RaiseEvent R_PreviewDragDrop(e.Handled, loSourceRow, loTargetRow, loBelowRow)

        Catch ex As Exception
            loEx.Add(ex)
            e.Handled = True
        End Try

        If loEx.Haserror Then
            ' Errors are shown through the containing form rather than _FormOwner.
            DirectCast(Me.FindForm(), R_FormBase).R_DisplayException(loEx)
        End If
    End Sub

    ''' <summary>
    ''' Uses two passes. The first checks that every column implements R_IResourceLanguage and fills
    ''' any empty R_ResourceId from the header text. On the first column that fails, a message box
    ''' is shown and the method exits before any header text is translated. The second pass sets
    ''' header text by language for each column that has a header.
    ''' </summary>
    Private Sub _setCulture()
        Dim loEx As R_Exception

        loEx = New R_Exception()

        Try
            For Each loColumn As GridViewDataColumn In Me.Columns
                Dim loType As Type

                loType = loColumn.GetType()

                If Not (loType.GetInterface("R_IResourceLanguage", True) Is Nothing) Then
                    If Not String.IsNullOrEmpty(loColumn.HeaderText) Then
                        ' Late-bound access through CObj, because R_ResourceId is not a member of
                        ' GridViewDataColumn.
                        With CObj(loColumn)
                            If String.IsNullOrEmpty(.R_ResourceId) Then
                                .R_ResourceId = .HeaderText
                            End If
                        End With
                    End If
                Else
                    MsgBox("Developer Error - You have to use R_DataColumn for R_RadGridViewMover")
                    Exit Sub
                End If

            Next

            For Each loColumn As GridViewDataColumn In Me.Columns
                If Not String.IsNullOrEmpty(loColumn.HeaderText) Then
                    R_RadGridViewDataColumnExt.setTextLanguageBased(loColumn, CType(loColumn, R_IResourceLanguage), Nothing)
                End If
            Next

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then
            _FormOwner.R_DisplayException(loEx)
        End If
    End Sub

    ''' <summary>
    ''' The column type comes from the list's first generic argument, so DTOParam must be a generic
    ''' collection. Example: a List(Of X) where X has Name As String, Qty As Int32 and Flag As
    ''' Boolean gives a text column, a decimal column with 0 places, and a checkbox column. Each
    ''' one's name, field name, header and resource id equal the property name. Properties of any
    ''' other type get no column.
    ''' </summary>
    Private Sub _createColumn(ByVal DTOParam As Object)
        Dim loResultList As Object = DTOParam
        If loResultList Is Nothing Then
            Exit Sub
        End If
        'Get Column Class
        Dim loinstanceListType As Type = loResultList.[GetType]()
        Dim loinstanceItemType As Type = loinstanceListType.GetGenericArguments()(0)

        'Create grid from the loResult' properties
        For Each loProperty As PropertyInfo In loinstanceItemType.GetProperties()
            'Pengecualian ExtensionData
            If Not (loProperty.Name = "ExtensionData") Then

                Select Case loProperty.PropertyType.Name.ToString()
                    Case "String"
                        Dim loName As String
                        loName = loProperty.Name

                        'Object Grid Holder
                        Dim loGridColumn As New R_GridViewTextBoxColumn

                        'SetValue
                        loGridColumn.HeaderText = loName
                        loGridColumn.Name = loName
                        loGridColumn.FieldName = loName
                        loGridColumn.R_ResourceId = loName

                        Columns.Add(loGridColumn)

                    Case "Int32"
                        Dim loGridColumn As R_GridViewDecimalColumn
                        loGridColumn = New R_GridViewDecimalColumn
                        Dim loName As String
                        loName = loProperty.Name

                        loGridColumn.HeaderText = loName
                        loGridColumn.Name = loName
                        loGridColumn.FieldName = loName
                        loGridColumn.R_ResourceId = loName

                        loGridColumn.DecimalPlaces = 0


                        Columns.Add(loGridColumn)

                    Case ("DateTime")
                        Dim loGridColumn As New R_GridViewDateTimeColumn
                        Dim lcName As String
                        lcName = loProperty.Name

                        loGridColumn.HeaderText = lcName
                        loGridColumn.Name = lcName
                        loGridColumn.FieldName = lcName
                        ' Dates are shown and edited as two-digit day, two-digit month and
                        ' four-digit year, whatever the current culture.
                        loGridColumn.CustomFormat = "dd/MM/yyyy"
                        loGridColumn.Format = DateTimePickerFormat.Custom
                        loGridColumn.FormatString = "{0:dd/MM/yyyy}"
                        loGridColumn.R_ResourceId = lcName

                        Columns.Add(loGridColumn)

                    Case ("Boolean")
                        Dim loGridColumn As New R_GridViewCheckBoxColumn
                        Dim lcName As String
                        lcName = loProperty.Name

                        loGridColumn.HeaderText = lcName
                        loGridColumn.Name = lcName
                        loGridColumn.FieldName = lcName
                        loGridColumn.R_ResourceId = lcName

                        Columns.Add(loGridColumn)

                    ' Unlike the Int32 case, DecimalPlaces is not set here, so the column keeps
                    ' its default precision.
                    Case ("Decimal")
                        Dim loGridColumn As New R_GridViewDecimalColumn
                        Dim lcName As String
                        lcName = loProperty.Name

                        loGridColumn.HeaderText = lcName
                        loGridColumn.Name = lcName
                        loGridColumn.FieldName = lcName
                        loGridColumn.R_ResourceId = lcName

                        Columns.Add(loGridColumn)


                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each flag is the original setting ANDed with the access right. Example: original
    ''' AllowGridEdit True with _lAccessAllowEditRow False gives AllowEditRow False.
    ''' </summary>
    Private Sub _DataAddedComplete()
        _lAllowGridAdd = _lOriginalAllowGridAdd
        _lAllowGridEdit = _lOriginalAllowGridEdit
        _lAllowGridDelete = _lOriginalAllowGridDelete

        Me.AllowAddNewRow = _lAllowGridAdd And _lAccessAllowAddNewRow
        Me.AllowEditRow = _lAllowGridEdit And _lAccessAllowEditRow
        Me.AllowDeleteRow = _lAllowGridDelete And _lAccessAllowDeleteRow
    End Sub

    ''' <summary>
    ''' Maps column name to target index. Moves run in dictionary enumeration order, and each move
    ''' shifts other columns. Example: columns A,B,C with {"C":0} become C,A,B. Adding {"A":2}
    ''' afterwards then gives C,B,A. Unknown names are skipped.
    ''' </summary>
    Public Sub R_ReorderingColumns(poParam As Dictionary(Of String, Integer))
        Dim loColumn As GridViewDataColumn = Nothing
        Dim loEx As R_Exception
        Dim llNeedToChange As Boolean

        loEx = New R_Exception()

        Try
            'Kalau tidak ada data , kalau ada Count lebih banyak dari Column
            llNeedToChange = Not (poParam Is Nothing OrElse ColumnCount <= 0)
            If llNeedToChange Then
                For Each loItem In poParam
                    loColumn = Nothing
                    'Cari  column untuk di move ke posisi yang lain
                    loColumn = Columns.Where(Function(x) x.Name = loItem.Key).FirstOrDefault()

                    'Pindahin berdasarkan dari Backend
                    If Not (loColumn Is Nothing) Then
                        MasterTemplate.Columns.Move(loColumn.Index, loItem.Value)
                    End If
                Next
            End If
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then
            _FormOwner.R_DisplayException(loEx)
        End If
    End Sub

    ''' <summary>
    ''' R_Display fires only when the current row's type is exactly GridViewDataRowInfo. Derived row
    ''' types do not fire it, and neither does design mode.
    ''' </summary>
    Private Sub R_RadGridUnbound_CurrentRowChanged(sender As Object, e As Telerik.WinControls.UI.CurrentRowChangedEventArgs) Handles Me.CurrentRowChanged
        If Not Me.DesignMode Then
            If Not CType(sender, RadGridView).CurrentRow Is Nothing Then
                If CType(sender, RadGridView).CurrentRow.[GetType]().Equals(GetType(GridViewDataRowInfo)) Then
                    RaiseEvent R_Display(e.CurrentRow.Cells, R_GridMode)
                End If
            End If
        End If

    End Sub

    'Disable the grid sorting
    Private Sub R_RadGridView_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' Grouping and sorting are disabled so the row order is set only by loading and by drag
        ' reordering.
        Dim loEx As R_Exception = New R_Exception
        Try
            Me.ShowGroupedColumns = False
            Me.ShowGroupPanel = False
            Me.EnableSorting = False
            Me.EnableCustomSorting = False
        Catch ex As Exception
            loEx.Add(ex)
        End Try
        If loEx.Haserror Then
            _FormOwner.R_DisplayException(loEx)
        End If
    End Sub


    Public Sub New()

        Dim service As RadDragDropService

        ' Hooks the grid element's drag-drop service once per instance, so every row drop first
        ' goes through svc_PreviewDragDrop.
        service = Me.GridViewElement.GetService(Of RadDragDropService)()
        AddHandler service.PreviewDragDrop, AddressOf svc_PreviewDragDrop
    End Sub

    Public Overrides Sub EndInit()
        MyBase.EndInit()

        'Grid Unbound
        Me.AllowDrop = True
        Me.AllowRowReorder = True

        Me.MultiSelect = False
        Me.EnableGrouping = False
        Me.EnableCustomGrouping = False
    End Sub

End Class
