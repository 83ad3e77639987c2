' Stand-in for Telerik UI for WinForms (not the real product): grid templates (master and
' child), relations and the master view, written from their callers in src/.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel

Namespace Telerik.WinControls.UI

    ''' <summary>Columns, rows and settings of one level of a grid.</summary>
    Public Class GridViewTemplate
        Inherits Component
        Implements ISupportInitialize

        Private _oDataSource As Object
        Private _lAllowAddNewRow As Boolean = True
        Private _nInit As Integer

        Public Sub New()
            Columns = New GridViewColumnCollection(Me)
            Rows = New GridViewRowCollection(Me)
            Templates = New GridViewTemplateCollection(Me)
            EventDispatcher = New EventDispatcher(Me)
        End Sub

        Public ReadOnly Property Columns As GridViewColumnCollection
        Friend ReadOnly Property Rows As GridViewRowCollection
        Public ReadOnly Property Templates As GridViewTemplateCollection
        Public ReadOnly Property EventDispatcher As EventDispatcher

        ''' <summary>The template above this one, Nothing for the master.</summary>
        Public Property Parent As GridViewTemplate

        Public Overridable ReadOnly Property MasterTemplate As MasterGridViewTemplate
            Get
                Dim loTemplate As GridViewTemplate = Me
                While loTemplate.Parent IsNot Nothing
                    loTemplate = loTemplate.Parent
                End While
                Return TryCast(loTemplate, MasterGridViewTemplate)
            End Get
        End Property

        Friend ReadOnly Property Grid As RadGridView
            Get
                Dim loMaster As MasterGridViewTemplate = MasterTemplate
                If loMaster Is Nothing Then Return Nothing
                Return loMaster.Owner
            End Get
        End Property

        Public Property DataSource As Object
            Get
                Return _oDataSource
            End Get
            Set(value As Object)
                _oDataSource = value
                Dim loGrid As RadGridView = Grid
                If loGrid IsNot Nothing AndAlso Me Is loGrid.MasterTemplate Then loGrid.OnDataSourceChanged()
            End Set
        End Property

        Public Property AllowAddNewRow As Boolean
            Get
                Return _lAllowAddNewRow
            End Get
            Set(value As Boolean)
                _lAllowAddNewRow = value
                Dim loGrid As RadGridView = Grid
                If loGrid IsNot Nothing AndAlso Me Is loGrid.MasterTemplate Then loGrid.OnAllowAddNewRowChanged()
            End Set
        End Property

        Public Property AllowEditRow As Boolean = True
        Public Property AllowDeleteRow As Boolean = True
        Public Property [ReadOnly] As Boolean
        Public Property AutoSizeColumnsMode As GridViewAutoSizeColumnsMode = GridViewAutoSizeColumnsMode.None
        Friend Property AutoGenerateColumns As Boolean = True
        Public Property EnableGrouping As Boolean = True
        Friend Property EnableFiltering As Boolean
        Friend Property EnableSorting As Boolean = True
        Friend Property EnableCustomSorting As Boolean
        Friend Property EnableCustomGrouping As Boolean
        Public Property ShowHeaderCellButtons As Boolean
        Public Property ShowFilteringRow As Boolean = True
        Friend Property ShowGroupedColumns As Boolean
        Friend Property AllowRowReorder As Boolean
        Public Property NewRowText As String

        Friend ReadOnly Property IsInitializing As Boolean
            Get
                Return _nInit > 0
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _nInit += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _nInit > 0 Then _nInit -= 1
            If _nInit = 0 Then
                Dim loGrid As RadGridView = Grid
                If loGrid IsNot Nothing AndAlso Me Is loGrid.MasterTemplate Then loGrid.OnTemplateInitialized()
            End If
        End Sub
    End Class

    ''' <summary>The top template of a grid; Owner is the grid.</summary>
    Public Class MasterGridViewTemplate
        Inherits GridViewTemplate

        Friend Sub New(ByVal poOwner As RadGridView)
            Owner = poOwner
        End Sub

        Public ReadOnly Property Owner As RadGridView

        Public Overrides ReadOnly Property MasterTemplate As MasterGridViewTemplate
            Get
                Return Me
            End Get
        End Property
    End Class

    Public Class GridViewTemplateCollection
        Inherits Collection(Of GridViewTemplate)

        Private ReadOnly _oOwner As GridViewTemplate

        Friend Sub New(ByVal poOwner As GridViewTemplate)
            _oOwner = poOwner
        End Sub

        Public Sub AddRange(ByVal ParamArray paTemplates As GridViewTemplate())
            For Each loTemplate As GridViewTemplate In paTemplates
                Add(loTemplate)
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As GridViewTemplate)
            MyBase.InsertItem(index, item)
            item.Parent = _oOwner
        End Sub
    End Class

    ''' <summary>
    ''' Joins a child template to its parent: the parent item's property named by
    ''' ParentColumnNames(0) holds the child items (object-relational hierarchy).
    ''' </summary>
    Public Class GridViewRelation
        Public Sub New()
        End Sub

        Public Sub New(ByVal poParentTemplate As GridViewTemplate)
            ParentTemplate = poParentTemplate
        End Sub

        Public Property RelationName As String
        Public Property ParentTemplate As GridViewTemplate
        Public Property ChildTemplate As GridViewTemplate
        Public Property ParentColumnNames As New StringCollection()
        Public Property ChildColumnNames As New StringCollection()

        ''' <summary>The child items of a parent item (empty when none).</summary>
        Friend Function GetChildItems(ByVal poParentItem As Object) As IList
            Dim loResult As New List(Of Object)
            If poParentItem Is Nothing OrElse ParentColumnNames Is Nothing OrElse ParentColumnNames.Count = 0 Then Return loResult
            Dim loProp As PropertyDescriptor = TypeDescriptor.GetProperties(poParentItem).Find(ParentColumnNames(0), True)
            If loProp Is Nothing Then Return loResult
            Dim loValue As Object = loProp.GetValue(poParentItem)
            If TypeOf loValue Is IEnumerable AndAlso Not TypeOf loValue Is String Then
                For Each loItem As Object In DirectCast(loValue, IEnumerable)
                    loResult.Add(loItem)
                Next
            End If
            Return loResult
        End Function
    End Class

    Public Class GridViewRelationCollection
        Inherits Collection(Of GridViewRelation)

        Public Sub AddRange(ByVal ParamArray paRelations As GridViewRelation())
            For Each loRelation As GridViewRelation In paRelations
                Add(loRelation)
            Next
        End Sub
    End Class

    ''' <summary>The master view of a grid: it holds the new row of the master template.</summary>
    Public Class GridViewInfo
        Friend Sub New(ByVal poTemplate As GridViewTemplate)
            TableAddNewRow = New GridViewNewRowInfo(poTemplate)
        End Sub

        Public ReadOnly Property TableAddNewRow As GridViewNewRowInfo
    End Class

End Namespace
