' Stand-in for Telerik UI for WinForms (not the real product): list items, drop-down lists,
' checked drop-down list and list control, written from their callers in src/. The drop-down
' element holds a real ComboBox; the list control hosts a ListBox.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Telerik.WinControls
Imports Telerik.WinControls.Enumerations

Namespace Global.Telerik.WinControls

    Public Enum RadDropDownStyle
        DropDown
        DropDownList
    End Enum

    Public Enum RadEasingType
        Linear
        InQuad
    End Enum

End Namespace

Namespace Global.Telerik.WinControls.UI

    ''' <summary>An item of a list: text and value, or a bound data item.</summary>
    Public Class RadListDataItem
        Inherits LightVisualElement

        Private _oValue As Object

        Public Sub New()
        End Sub

        Public Sub New(ByVal pcText As String)
            Text = pcText
        End Sub

        ''' <summary>The value; without one set, the text.</summary>
        Public Property Value As Object
            Get
                If _oValue Is Nothing AndAlso DataBoundItem Is Nothing Then Return Text
                Return _oValue
            End Get
            Set(value As Object)
                _oValue = value
            End Set
        End Property

        Public Property DataBoundItem As Object

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Public Class DescriptionTextListDataItem
        Inherits RadListDataItem

    End Class

    ''' <summary>An item with a check box; changing Checked tells its list.</summary>
    Public Class RadCheckedListDataItem
        Inherits RadListDataItem

        Private _lChecked As Boolean

        Friend Event CheckedChanged As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(ByVal pcText As String)
            MyBase.New(pcText)
        End Sub

        Public Sub New(ByVal pcText As String, ByVal plChecked As Boolean)
            MyBase.New(pcText)
            _lChecked = plChecked
        End Sub

        Public Property Checked As Boolean
            Get
                Return _lChecked
            End Get
            Set(value As Boolean)
                If value = _lChecked Then Return
                _lChecked = value
                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    ''' <summary>The items of a list; every change is reported to the list that owns them.</summary>
    Public Class RadListDataItemCollection
        Inherits Collection(Of RadListDataItem)

        Friend Event Changed As EventHandler

        Public Overloads Sub Add(ByVal pcText As String, ByVal plChecked As Boolean)
            Add(New RadCheckedListDataItem(pcText, plChecked))
        End Sub

        Friend Sub Fill(ByVal paItems As IEnumerable(Of RadListDataItem))
            Items.Clear()
            For Each loItem As RadListDataItem In paItems
                Items.Add(loItem)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As RadListDataItem)
            MyBase.InsertItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As RadListDataItem)
            MyBase.SetItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class AutoCompleteAppendHelper
        Public Property LimitToList As Boolean
    End Class

    Public Class AutoCompleteSuggestHelper
    End Class

    ''' <summary>
    ''' The element of a drop-down list: a real ComboBox. Unbound, the combo shows the Items;
    ''' bound (DataSource), it binds the data itself and Items mirrors its rows.
    ''' </summary>
    Public Class RadDropDownListElement
        Inherits LightVisualElement

        Private _oCombo As ComboBox
        Private _oItems As RadListDataItemCollection
        Private _lSyncing As Boolean
        Private _eDropDownStyle As RadDropDownStyle = RadDropDownStyle.DropDown

        Public Event SelectedIndexChanged As EventHandler

        Public Sub New()
            _oItems = New RadListDataItemCollection()
            _oCombo = New ComboBox()
            _oCombo.DropDownStyle = ComboBoxStyle.DropDown
            AddHandler _oItems.Changed, AddressOf Items_Changed
            AddHandler _oCombo.SelectedIndexChanged, AddressOf Combo_SelectedIndexChanged
            AddHandler _oCombo.TextChanged, Sub(s, e) OnTextChanged(EventArgs.Empty)
        End Sub

        ''' <summary>The real ComboBox that takes the input.</summary>
        Public ReadOnly Property HostedControl As ComboBox
            Get
                Return _oCombo
            End Get
        End Property

        Public ReadOnly Property Items As RadListDataItemCollection
            Get
                If _oCombo.DataSource IsNot Nothing Then MirrorBoundItems()
                Return _oItems
            End Get
        End Property

        Private Sub Items_Changed(sender As Object, e As EventArgs)
            If _lSyncing OrElse _oCombo.DataSource IsNot Nothing Then Return
            Dim lnIndex As Integer = _oCombo.SelectedIndex
            _oCombo.BeginUpdate()
            _oCombo.Items.Clear()
            For Each loItem As RadListDataItem In _oItems
                _oCombo.Items.Add(loItem)
            Next
            _oCombo.EndUpdate()
            If lnIndex < _oCombo.Items.Count Then _oCombo.SelectedIndex = lnIndex
        End Sub

        Private Sub MirrorBoundItems()
            Dim laItems As New List(Of RadListDataItem)
            For Each loRow As Object In _oCombo.Items
                Dim loItem As New RadListDataItem(_oCombo.GetItemText(loRow))
                loItem.DataBoundItem = loRow
                loItem.Value = ReadMember(loRow, ValueMember)
                laItems.Add(loItem)
            Next
            _lSyncing = True
            _oItems.Fill(laItems)
            _lSyncing = False
        End Sub

        Private Shared Function ReadMember(ByVal poRow As Object, ByVal pcMember As String) As Object
            If poRow Is Nothing OrElse String.IsNullOrEmpty(pcMember) Then Return poRow
            Dim loProperty As PropertyDescriptor = TypeDescriptor.GetProperties(poRow).Find(pcMember, True)
            If loProperty Is Nothing Then Return poRow
            Return loProperty.GetValue(poRow)
        End Function

        Private Sub Combo_SelectedIndexChanged(sender As Object, e As EventArgs)
            OnSelectedIndexChanged(EventArgs.Empty)
        End Sub

        Friend Overridable Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            RaiseEvent SelectedIndexChanged(Me, e)
        End Sub

        Public Property DataSource As Object
            Get
                Return _oCombo.DataSource
            End Get
            Set(value As Object)
                _oCombo.DataSource = value
            End Set
        End Property

        Public Property DisplayMember As String
            Get
                Return _oCombo.DisplayMember
            End Get
            Set(value As String)
                _oCombo.DisplayMember = If(value, "")
            End Set
        End Property

        Public Property ValueMember As String
            Get
                Return _oCombo.ValueMember
            End Get
            Set(value As String)
                _oCombo.ValueMember = If(value, "")
            End Set
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return _oCombo.SelectedIndex
            End Get
            Set(value As Integer)
                _oCombo.SelectedIndex = value
            End Set
        End Property

        Friend Property SelectedItem As RadListDataItem
            Get
                Dim lnIndex As Integer = _oCombo.SelectedIndex
                Dim loItems As RadListDataItemCollection = Items
                If lnIndex < 0 OrElse lnIndex >= loItems.Count Then Return Nothing
                Return loItems(lnIndex)
            End Get
            Set(value As RadListDataItem)
                SelectedIndex = If(value Is Nothing, -1, Items.IndexOf(value))
            End Set
        End Property

        Public Property SelectedValue As Object
            Get
                If _oCombo.DataSource IsNot Nothing Then Return _oCombo.SelectedValue
                Dim loItem As RadListDataItem = SelectedItem
                Return If(loItem Is Nothing, Nothing, loItem.Value)
            End Get
            Set(value As Object)
                If _oCombo.DataSource IsNot Nothing Then
                    _oCombo.SelectedValue = value
                Else
                    SelectedIndex = -1
                    For lnI As Integer = 0 To _oItems.Count - 1
                        If Object.Equals(_oItems(lnI).Value, value) Then
                            SelectedIndex = lnI
                            Exit For
                        End If
                    Next
                End If
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                Return _oCombo.Text
            End Get
            Set(value As String)
                _oCombo.Text = value
            End Set
        End Property

        Public Property DropDownStyle As RadDropDownStyle
            Get
                Return _eDropDownStyle
            End Get
            Set(value As RadDropDownStyle)
                _eDropDownStyle = value
                _oCombo.DropDownStyle = If(value = RadDropDownStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property

        Public Property AutoCompleteMode As AutoCompleteMode
            Get
                Return _oCombo.AutoCompleteMode
            End Get
            Set(value As AutoCompleteMode)
                _oCombo.AutoCompleteMode = value
                If value <> AutoCompleteMode.None Then _oCombo.AutoCompleteSource = AutoCompleteSource.ListItems
            End Set
        End Property

        Public Property MaxLength As Integer
            Get
                Return _oCombo.MaxLength
            End Get
            Set(value As Integer)
                _oCombo.MaxLength = value
            End Set
        End Property

        Public Property MaxDropDownItems As Integer
            Get
                Return _oCombo.MaxDropDownItems
            End Get
            Set(value As Integer)
                If value > 0 Then _oCombo.MaxDropDownItems = value
            End Set
        End Property

        Public Property ItemHeight As Integer
            Get
                Return _oCombo.ItemHeight
            End Get
            Set(value As Integer)
                If value > 0 Then _oCombo.ItemHeight = value
            End Set
        End Property

        Public Property FormatString As String
            Get
                Return _oCombo.FormatString
            End Get
            Set(value As String)
                _oCombo.FormatString = value
            End Set
        End Property

        Public Property FormattingEnabled As Boolean
            Get
                Return _oCombo.FormattingEnabled
            End Get
            Set(value As Boolean)
                _oCombo.FormattingEnabled = value
            End Set
        End Property

        Public Property SortStyle As SortStyle
            Get
                Return If(_oCombo.Sorted, SortStyle.Ascending, SortStyle.None)
            End Get
            Set(value As SortStyle)
                If _oCombo.DataSource Is Nothing Then _oCombo.Sorted = (value <> SortStyle.None)
            End Set
        End Property

        Public Property AutoCompleteAppend As AutoCompleteAppendHelper = New AutoCompleteAppendHelper()
        Public Property AutoCompleteSuggest As AutoCompleteSuggestHelper = New AutoCompleteSuggestHelper()
        Public Property AutoCompleteDataSource As Object
        Friend Property AutoCompleteDisplayMember As String
        Friend Property AutoCompleteValueMember As String
        Public Property DataMember As String
        Public Property DefaultValue As Object
        Public Property DropDownAnimationEasing As RadEasingType
        Public Property DropDownAnimationEnabled As Boolean
        Public Property EditableElementText As String
        Public Property EditorElement As RadElement
        Public Property EditorManager As Object
        Public Property Filter As Object
        Public Property FilterExpression As String
        Public Property Focusable As Boolean = True
        Public Property MaxValue As Object
        Public Property MinValue As Object
        Public Property NullValue As Object
        Public Property OwnerOffset As Integer
        Public Property ShowImageInEditorArea As Boolean
        Public Property Value As Object
    End Class

    ''' <summary>A drop-down list control: hosts its element's ComboBox.</summary>
    Public Class RadDropDownList
        Inherits RadControl

        Private ReadOnly _oElement As RadDropDownListElement

        Public Sub New()
            _oElement = CreateDropDownListElement()
            RootElement.Children.Add(_oElement)
            AddHandler _oElement.TextChanged, Sub(s, e) OnTextChanged(e)
            HostControl(_oElement.HostedControl)
            Size = New Size(125, 20)
        End Sub

        Friend Overridable Function CreateDropDownListElement() As RadDropDownListElement
            Return New RadDropDownListElement()
        End Function

        Public ReadOnly Property DropDownListElement As RadDropDownListElement
            Get
                Return _oElement
            End Get
        End Property

        Public ReadOnly Property Items As RadListDataItemCollection
            Get
                Return _oElement.Items
            End Get
        End Property

        <AttributeProvider(GetType(IListSource))>
        Public Property DataSource As Object
            Get
                Return _oElement.DataSource
            End Get
            Set(value As Object)
                _oElement.DataSource = value
            End Set
        End Property

        Public Property DisplayMember As String
            Get
                Return _oElement.DisplayMember
            End Get
            Set(value As String)
                _oElement.DisplayMember = value
            End Set
        End Property

        Public Property ValueMember As String
            Get
                Return _oElement.ValueMember
            End Get
            Set(value As String)
                _oElement.ValueMember = value
            End Set
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return _oElement.SelectedIndex
            End Get
            Set(value As Integer)
                _oElement.SelectedIndex = value
            End Set
        End Property

        <Bindable(True)>
        Public Property SelectedValue As Object
            Get
                Return _oElement.SelectedValue
            End Get
            Set(value As Object)
                _oElement.SelectedValue = value
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                Return _oElement.Text
            End Get
            Set(value As String)
                _oElement.Text = value
            End Set
        End Property

        Friend Property DropDownStyle As RadDropDownStyle
            Get
                Return _oElement.DropDownStyle
            End Get
            Set(value As RadDropDownStyle)
                _oElement.DropDownStyle = value
            End Set
        End Property

        Public Property AutoCompleteDisplayMember As String
            Get
                Return _oElement.AutoCompleteDisplayMember
            End Get
            Set(value As String)
                _oElement.AutoCompleteDisplayMember = value
            End Set
        End Property

        Public Property AutoCompleteValueMember As String
            Get
                Return _oElement.AutoCompleteValueMember
            End Get
            Set(value As String)
                _oElement.AutoCompleteValueMember = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A drop-down list of check items. Picking an item in the list toggles its check. The text
    ''' is the checked items joined by ";" (with DropDown style the user may type more after them).
    ''' </summary>
    Public Class RadCheckedDropDownList
        Inherits RadDropDownList

        Public Sub New()
            AddHandler DropDownListElement.Items.Changed, AddressOf Items_Changed
            AddHandler DropDownListElement.HostedControl.SelectionChangeCommitted, AddressOf Combo_SelectionChangeCommitted
        End Sub

        Private Sub Items_Changed(sender As Object, e As EventArgs)
            For Each loItem As RadCheckedListDataItem In DropDownListElement.Items.OfType(Of RadCheckedListDataItem)()
                RemoveHandler loItem.CheckedChanged, AddressOf Item_CheckedChanged
                AddHandler loItem.CheckedChanged, AddressOf Item_CheckedChanged
            Next
            WriteCheckedText()
        End Sub

        Private Sub Item_CheckedChanged(sender As Object, e As EventArgs)
            WriteCheckedText()
            OnTextChanged(EventArgs.Empty)
        End Sub

        Private Sub WriteCheckedText()
            If DropDownStyle = RadDropDownStyle.DropDown Then
                DropDownListElement.HostedControl.Text = String.Join(";", CheckedItems.Select(Function(x) x.Text))
            End If
        End Sub

        Private Sub Combo_SelectionChangeCommitted(sender As Object, e As EventArgs)
            Dim loItem As RadCheckedListDataItem = TryCast(DropDownListElement.SelectedItem, RadCheckedListDataItem)
            If loItem IsNot Nothing Then loItem.Checked = Not loItem.Checked
        End Sub

        Public ReadOnly Property CheckedItems As List(Of RadCheckedListDataItem)
            Get
                Return DropDownListElement.Items.OfType(Of RadCheckedListDataItem)().Where(Function(x) x.Checked).ToList()
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                If DropDownStyle = RadDropDownStyle.DropDownList Then
                    Return String.Join(";", CheckedItems.Select(Function(x) x.Text))
                End If
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
            End Set
        End Property
    End Class

    ''' <summary>A list box control (a hosted ListBox over the DataSource).</summary>
    Public Class RadListControl
        Inherits RadControl

        Private ReadOnly _oList As ListBox

        Public Sub New()
            _oList = New ListBox()
            _oList.IntegralHeight = False
            HostControl(_oList)
            Size = New Size(120, 95)
        End Sub

        Public Property DataSource As Object
            Get
                Return _oList.DataSource
            End Get
            Set(value As Object)
                _oList.DataSource = value
            End Set
        End Property

        Public Property SelectedValue As Object
            Get
                If _oList.DataSource IsNot Nothing Then Return _oList.SelectedValue
                Dim loItem As RadListDataItem = TryCast(_oList.SelectedItem, RadListDataItem)
                Return If(loItem Is Nothing, Nothing, loItem.Value)
            End Get
            Set(value As Object)
                If _oList.DataSource IsNot Nothing Then
                    _oList.SelectedValue = value
                Else
                    _oList.SelectedItem = Nothing
                End If
            End Set
        End Property
    End Class

End Namespace
