' Stand-in for Telerik UI for WinForms (not the real product): RadMultiColumnComboBox (a text box
' whose drop-down is a grid) and its element, written from their callers in src/.
Imports System.ComponentModel

Namespace Telerik.WinControls.UI

    ''' <summary>The element of a multi-column combo; it is also the grid's editor of such columns.</summary>
    Public Class RadMultiColumnComboBoxElement
        Inherits RadTextBoxEditorElement
        Implements IInputEditor

        Private _oValue As Object

        Public Event ValueChanged As EventHandler Implements IInputEditor.ValueChanged

        Public Property AutoSizeDropDownToBestFit As Boolean
        Friend Property AutoCompleteMode As AutoCompleteMode = AutoCompleteMode.None
        Friend Property DropDownStyle As RadDropDownStyle = RadDropDownStyle.DropDown

        Public Property Value As Object Implements IInputEditor.Value
            Get
                If _oValue IsNot Nothing Then Return _oValue
                Return Text
            End Get
            Set(value As Object)
                _oValue = value
                Text = If(value Is Nothing OrElse value Is DBNull.Value, "", Convert.ToString(value))
                _oValue = Nothing
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Sub BeginEdit() Implements IInputEditor.BeginEdit
        End Sub

        Public Function EndEdit() As Boolean Implements IInputEditor.EndEdit
            Return True
        End Function
    End Class

    ''' <summary>
    ''' A combo whose list is a grid (EditorControl): the button opens the grid, the grid's current
    ''' row is the selection and the text shows its DisplayMember.
    ''' </summary>
    Public Class RadMultiColumnComboBox
        Inherits Telerik.WinControls.RadControl

        Private ReadOnly _oText As TextBox
        Private ReadOnly _oButton As Button
        Private ReadOnly _oGrid As RadGridView
        Private ReadOnly _oElement As RadMultiColumnComboBoxElement
        Private _oPopup As ToolStripDropDown
        Private _nSelected As Integer = -1

        Public Event SelectedValueChanged As EventHandler

        Public Sub New()
            _oGrid = New RadGridView()
            _oGrid.AllowAddNewRow = False
            _oGrid.AllowEditRow = False
            _oGrid.AllowDeleteRow = False
            _oGrid.Size = New Size(320, 180)
            _oElement = New RadMultiColumnComboBoxElement()
            RootElement.Children.Add(_oElement)
            _oText = New TextBox() With {.Dock = DockStyle.Fill, .BorderStyle = BorderStyle.FixedSingle}
            _oButton = New Button() With {.Dock = DockStyle.Right, .Width = 20, .Text = "v", .TabStop = False}
            Controls.Add(_oText)
            Controls.Add(_oButton)
            AddHandler _oButton.Click, Sub(s, e) ShowDropDown()
            AddHandler _oGrid.CurrentRowChanged, AddressOf Grid_CurrentRowChanged
            AddHandler _oGrid.CellDoubleClick, Sub(s, e) CloseDropDown()
            Size = New Size(160, 22)
            DropDownStyle = RadDropDownStyle.DropDown
        End Sub

        ''' <summary>The grid that lists the items.</summary>
        Public ReadOnly Property EditorControl As RadGridView
            Get
                Return _oGrid
            End Get
        End Property

        Public Property AutoCompleteMode As AutoCompleteMode
            Get
                Return _oElement.AutoCompleteMode
            End Get
            Set(value As AutoCompleteMode)
                _oElement.AutoCompleteMode = value
            End Set
        End Property

        Public Property DropDownStyle As RadDropDownStyle
            Get
                Return _oElement.DropDownStyle
            End Get
            Set(value As RadDropDownStyle)
                _oElement.DropDownStyle = value
                _oText.ReadOnly = value = RadDropDownStyle.DropDownList
            End Set
        End Property

        Public Property DataSource As Object
            Get
                Return _oGrid.DataSource
            End Get
            Set(value As Object)
                _oGrid.DataSource = value
                SelectedIndex = If(_oGrid.Rows.Count > 0, 0, -1)
            End Set
        End Property

        Public Property DisplayMember As String
        Public Property ValueMember As String

        Public Property SelectedIndex As Integer
            Get
                Return _nSelected
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= _oGrid.Rows.Count Then value = -1
                If value >= 0 AndAlso _oGrid.CurrentRow IsNot _oGrid.Rows(value) Then _oGrid.CurrentRow = _oGrid.Rows(value)
                SetSelected(value)
            End Set
        End Property

        Friend ReadOnly Property SelectedItem As Object
            Get
                If _nSelected < 0 Then Return Nothing
                Return _oGrid.Rows(_nSelected).DataBoundItem
            End Get
        End Property

        Public Property SelectedValue As Object
            Get
                Return MemberValue(SelectedItem, ValueMember)
            End Get
            Set(value As Object)
                For i As Integer = 0 To _oGrid.Rows.Count - 1
                    If Object.Equals(MemberValue(_oGrid.Rows(i).DataBoundItem, ValueMember), value) Then
                        SelectedIndex = i
                        Return
                    End If
                Next
                SelectedIndex = -1
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                Return _oText.Text
            End Get
            Set(value As String)
                _oText.Text = value
            End Set
        End Property

        Private Shared Function MemberValue(ByVal poItem As Object, ByVal pcMember As String) As Object
            If poItem Is Nothing Then Return Nothing
            If String.IsNullOrEmpty(pcMember) Then Return poItem
            Dim loProp As PropertyDescriptor = TypeDescriptor.GetProperties(poItem).Find(pcMember, True)
            If loProp Is Nothing Then Return Nothing
            Return loProp.GetValue(poItem)
        End Function

        Private Sub SetSelected(ByVal pnIndex As Integer)
            Dim llChanged As Boolean = pnIndex <> _nSelected
            _nSelected = pnIndex
            Dim loDisplay As Object = MemberValue(SelectedItem, DisplayMember)
            _oText.Text = If(loDisplay Is Nothing, "", Convert.ToString(loDisplay))
            _oElement.Text = _oText.Text
            If llChanged Then
                RaiseEvent SelectedValueChanged(Me, EventArgs.Empty)
            End If
        End Sub

        Private Sub Grid_CurrentRowChanged(ByVal sender As Object, ByVal e As CurrentRowChangedEventArgs)
            If e.CurrentRow Is Nothing OrElse e.CurrentRow.Index < 0 Then
                SetSelected(-1)
            Else
                SetSelected(e.CurrentRow.Index)
            End If
        End Sub

        Friend Sub ShowDropDown()
            If _oPopup Is Nothing Then
                _oPopup = New ToolStripDropDown() With {.Padding = Padding.Empty}
                Dim loHost As New ToolStripControlHost(_oGrid) With {.Margin = Padding.Empty, .AutoSize = False, .Size = _oGrid.Size}
                _oPopup.Items.Add(loHost)
                ' Mono's finalizers of these fail at process exit; they hold nothing unmanaged of ours.
                GC.SuppressFinalize(loHost)
                GC.SuppressFinalize(_oPopup)
            End If
            _oPopup.Show(Me, New Point(0, Height))
        End Sub

        Friend Sub CloseDropDown()
            If _oPopup IsNot Nothing Then _oPopup.Close()
        End Sub

    End Class

End Namespace
