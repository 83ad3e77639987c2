' Stand-in for Telerik UI for WinForms (not the real product): RadListView with its items,
' elements and drag-drop service, and RadTreeView, written from their callers in src/. The list
' view hosts a ListBox; bound to an IList or BindingSource, its items follow the list.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Telerik.WinControls

Namespace Global.Telerik.WinControls.UI

    ''' <summary>An item of a list view: text, value and the bound data item.</summary>
    Public Class ListViewDataItem
        Public Sub New()
        End Sub

        Friend Sub New(ByVal pcText As String)
            Text = pcText
        End Sub

        Public Property Text As String = ""
        Public Property Value As Object
        Public Property DataBoundItem As Object
        Public Property Owner As RadListViewElement

        Public ReadOnly Property ListView As RadListViewElement
            Get
                Return Owner
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Public Class ListViewDataItemCollection
        Inherits Collection(Of ListViewDataItem)

        Private ReadOnly _oOwner As RadListViewElement
        Friend Event Changed As EventHandler

        Friend Sub New(ByVal poOwner As RadListViewElement)
            _oOwner = poOwner
        End Sub

        Friend Sub Fill(ByVal paItems As IEnumerable(Of ListViewDataItem))
            Items.Clear()
            For Each loItem As ListViewDataItem In paItems
                loItem.Owner = _oOwner
                Items.Add(loItem)
            Next
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As ListViewDataItem)
            item.Owner = _oOwner
            MyBase.InsertItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>The view part of a list view; ViewElement is the list view element it belongs to.</summary>
    Public Class BaseListViewElement
        Inherits LightVisualElement

        Friend Sub New(ByVal poOwner As RadListViewElement)
            ViewElement = poOwner
        End Sub

        Public ReadOnly Property ViewElement As RadListViewElement
    End Class

    Public Class DetailListViewElement
        Inherits BaseListViewElement
        Friend Sub New(ByVal poOwner As RadListViewElement)
            MyBase.New(poOwner)
        End Sub
    End Class

    ''' <summary>The visual row of an item.</summary>
    Public Class BaseListViewVisualItem
        Inherits LightVisualElement

        Public ReadOnly Property Data As ListViewDataItem
    End Class

    Public Class DetailListViewVisualItem
        Inherits BaseListViewVisualItem
    End Class

    ''' <summary>A cell of a detail row: RowElement is the visual row, Row its item.</summary>
    Public Class DetailListViewDataCellElement
        Inherits LightVisualElement

        Public ReadOnly Property RowElement As DetailListViewVisualItem

        Public ReadOnly Property Row As ListViewDataItem
            Get
                Return RowElement.Data
            End Get
        End Property
    End Class

    ''' <summary>The drag-drop service of a list view; Owner is its RadListViewElement.</summary>
    Public Class ListViewDragDropService
        Inherits RadDragDropService

        Friend Sub New(ByVal poOwner As RadListViewElement)
            MyBase.New(poOwner)
        End Sub
    End Class

    ''' <summary>The main element of a list view: items, view element and drag-drop service.</summary>
    Public Class RadListViewElement
        Inherits LightVisualElement

        Public Sub New()
            Items = New ListViewDataItemCollection(Me)
            DragDropService = New ListViewDragDropService(Me)
            ViewElement = New DetailListViewElement(Me)
        End Sub

        Public ReadOnly Property Items As ListViewDataItemCollection
        Public Property DragDropService As RadDragDropService
        Public Property ViewElement As BaseListViewElement
    End Class

    ''' <summary>A list of items (a hosted ListBox), bound or unbound.</summary>
    Public Class RadListView
        Inherits RadControl

        Private ReadOnly _oList As ListBox
        Private _oDataSource As Object
        Private _oBoundList As IBindingList

        Public Sub New()
            ListViewElement = New RadListViewElement()
            RootElement.Children.Add(ListViewElement)
            _oList = New ListBox()
            _oList.IntegralHeight = False
            _oList.SelectionMode = SelectionMode.One
            AddHandler ListViewElement.Items.Changed, AddressOf Items_Changed
            HostControl(_oList)
            Size = New Size(120, 95)
        End Sub

        Public ReadOnly Property ListViewElement As RadListViewElement
        Public Property AllowDragDrop As Boolean
        Public Property DisplayMember As String
        Friend Property ValueMember As String

        Public ReadOnly Property Items As ListViewDataItemCollection
            Get
                Return ListViewElement.Items
            End Get
        End Property

        ''' <summary>An IList or a BindingSource; the items follow the list's changes when it reports them.</summary>
        <AttributeProvider(GetType(IListSource))>
        Public Property DataSource As Object
            Get
                Return _oDataSource
            End Get
            Set(value As Object)
                If _oBoundList IsNot Nothing Then RemoveHandler _oBoundList.ListChanged, AddressOf Bound_ListChanged
                _oDataSource = value
                _oBoundList = TryCast(value, IBindingList)
                If _oBoundList IsNot Nothing Then AddHandler _oBoundList.ListChanged, AddressOf Bound_ListChanged
                Rebind()
            End Set
        End Property

        Private Sub Bound_ListChanged(sender As Object, e As ListChangedEventArgs)
            Rebind()
        End Sub

        ''' <summary>Rebuilds the items from the data source.</summary>
        Friend Sub Rebind()
            If _oDataSource Is Nothing Then Return
            Dim loList As IList = TryCast(_oDataSource, IList)
            If loList Is Nothing AndAlso TypeOf _oDataSource Is IListSource Then loList = CType(_oDataSource, IListSource).GetList()
            Dim laItems As New List(Of ListViewDataItem)
            If loList IsNot Nothing Then
                For Each loRow As Object In loList
                    Dim loItem As New ListViewDataItem(Convert.ToString(ReadMember(loRow, DisplayMember)))
                    loItem.DataBoundItem = loRow
                    loItem.Value = ReadMember(loRow, ValueMember)
                    laItems.Add(loItem)
                Next
            End If
            Items.Fill(laItems)
        End Sub

        Private Shared Function ReadMember(ByVal poRow As Object, ByVal pcMember As String) As Object
            If poRow Is Nothing OrElse String.IsNullOrEmpty(pcMember) Then Return poRow
            Dim loProperty As PropertyDescriptor = TypeDescriptor.GetProperties(poRow).Find(pcMember, True)
            If loProperty Is Nothing Then Return poRow
            Return loProperty.GetValue(poRow)
        End Function

        Private Sub Items_Changed(sender As Object, e As EventArgs)
            _oList.BeginUpdate()
            _oList.Items.Clear()
            For Each loItem As ListViewDataItem In Items
                _oList.Items.Add(loItem)
            Next
            _oList.EndUpdate()
        End Sub

        Public ReadOnly Property SelectedItems As List(Of ListViewDataItem)
            Get
                Return _oList.SelectedItems.Cast(Of ListViewDataItem)().ToList()
            End Get
        End Property
    End Class

    ''' <summary>A tree (a hosted TreeView).</summary>
    Public Class RadTreeView
        Inherits RadControl

        Private ReadOnly _oTree As TreeView

        Public Sub New()
            _oTree = New TreeView()
            HostControl(_oTree)
            Size = New Size(150, 250)
        End Sub

    End Class

End Namespace
