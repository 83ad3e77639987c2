' Stand-in for Telerik UI for WinForms (not the real product): the grid's cell editors and their
' elements, written from their callers in src/. An editor keeps the value being typed; the grid
' sends it the keys while a cell is in edit mode and stores its value at EndEdit.
Imports System.ComponentModel
Imports System.Globalization

Namespace Telerik.WinControls.UI

    Public Interface IInputEditor
        Property Value As Object
        Sub BeginEdit()
        Function EndEdit() As Boolean
        Event ValueChanged As EventHandler
    End Interface

    ''' <summary>The hidden text box that holds an editor's text.</summary>
    Public Class HostedTextBoxBase
        Inherits TextBox
    End Class

    ''' <summary>The text part of an editor element.</summary>
    Public Class GridTextBoxItem
        Inherits Telerik.WinControls.RadItem

        Public Sub New()
            TextBoxControl = New HostedTextBoxBase()
        End Sub

        Public ReadOnly Property TextBoxControl As HostedTextBoxBase

        Public Overrides Property Text As String
            Get
                Return TextBoxControl.Text
            End Get
            Set(value As String)
                TextBoxControl.Text = If(value, "")
                TextBoxControl.SelectionStart = TextBoxControl.Text.Length
            End Set
        End Property

        Public Property SelectionStart As Integer
            Get
                Return TextBoxControl.SelectionStart
            End Get
            Set(value As Integer)
                TextBoxControl.SelectionStart = value
            End Set
        End Property

        Friend Property MaxLength As Integer
            Get
                Return TextBoxControl.MaxLength
            End Get
            Set(value As Integer)
                TextBoxControl.MaxLength = If(value <= 0, 32767, value)
            End Set
        End Property
    End Class

    ''' <summary>The element of a text editor; raises the keys the grid sends it.</summary>
    Public Class RadTextBoxEditorElement
        Inherits Telerik.WinControls.RadItem

        Public Event KeyDown As KeyEventHandler
        Public Event KeyPress As KeyPressEventHandler

        Public Sub New()
            TextBoxItem = New GridTextBoxItem()
            Children.Add(TextBoxItem)
        End Sub

        Public ReadOnly Property TextBoxItem As GridTextBoxItem

        Public Overrides Property Text As String
            Get
                Return TextBoxItem.Text
            End Get
            Set(value As String)
                TextBoxItem.Text = value
            End Set
        End Property

        Public Property [ReadOnly] As Boolean

        Friend Sub RaiseKeyDown(ByVal e As KeyEventArgs)
            RaiseEvent KeyDown(Me, e)
        End Sub

        Friend Sub RaiseKeyPress(ByVal e As KeyPressEventArgs)
            RaiseEvent KeyPress(Me, e)
        End Sub
    End Class

    ''' <summary>Reads the typed date text of a date editor.</summary>
    Public Class FreeFormDateTimeProvider
        Friend Sub New(ByVal poItem As GridTextBoxItem)
            TextBoxItem = poItem
        End Sub
        Public ReadOnly Property TextBoxItem As GridTextBoxItem
    End Class

    ''' <summary>The text part of a date editor.</summary>
    Public Class GridDateTimeTextBoxElement
        Inherits RadTextBoxEditorElement
        Public Sub New()
            Provider = New FreeFormDateTimeProvider(TextBoxItem)
        End Sub
        Public ReadOnly Property Provider As FreeFormDateTimeProvider
    End Class

    Public Class RadDateTimeEditorElement
        Inherits Telerik.WinControls.RadItem

        Public Event KeyDown As KeyEventHandler

        Friend Sub RaiseKeyDown(ByVal e As KeyEventArgs)
            RaiseEvent KeyDown(Me, e)
        End Sub

        Public Sub New()
            TextBoxElement = New GridDateTimeTextBoxElement()
            Children.Add(TextBoxElement)
        End Sub

        Public ReadOnly Property TextBoxElement As GridDateTimeTextBoxElement

        ''' <summary>Empties the editor: its value becomes Nothing.</summary>
        Public Sub SetToNullValue()
            TextBoxElement.Text = ""
        End Sub
    End Class

    ''' <summary>The element of a browse editor; its button raises OnBrowseButtonClick.</summary>
    Public Class RadBrowseEditorElement
        Inherits RadTextBoxEditorElement

        Public Sub New()
            BrowseButton = New Telerik.WinControls.RadItem()
            BrowseButton.Text = "..."
            Children.Add(BrowseButton)
            AddHandler BrowseButton.Click, Sub(s, e) OnBrowseButtonClick(e)
        End Sub

        Public ReadOnly Property BrowseButton As Telerik.WinControls.RadItem

        ''' <summary>The control the editor works for (the grid while a cell is edited).</summary>
        Public Property ShortcutsHandler As Object

        Protected Overridable Sub OnBrowseButtonClick(ByVal e As EventArgs)
            Dim loDialog As New OpenFileDialog()
            If loDialog.ShowDialog() = DialogResult.OK Then Text = loDialog.FileName
        End Sub

        Protected Overridable ReadOnly Property ThemeEffectiveType As Type
            Get
                Return Me.GetType()
            End Get
        End Property
    End Class

    Public Class GridBrowseEditorElement
        Inherits RadBrowseEditorElement
        Public Sub New()
        End Sub
    End Class

    ''' <summary>Base of the editors: a value, an element, and the cell it edits.</summary>
    Public Class BaseInputEditor
        Implements IInputEditor

        Private _oElement As Telerik.WinControls.RadElement
        Private _oValue As Object

        Public Event ValueChanged As EventHandler Implements IInputEditor.ValueChanged

        Public ReadOnly Property EditorElement As Telerik.WinControls.RadElement
            Get
                If _oElement Is Nothing Then _oElement = CreateEditorElement()
                Return _oElement
            End Get
        End Property

        Protected Overridable Function CreateEditorElement() As Telerik.WinControls.RadElement
            Return New RadTextBoxEditorElement()
        End Function

        ''' <summary>The cell element being edited.</summary>
        Public Property OwnerElement As Telerik.WinControls.RadElement

        Public Overridable Property Value As Object Implements IInputEditor.Value
            Get
                Dim loText As RadTextBoxEditorElement = KeyElement
                If loText IsNot Nothing Then Return loText.Text
                Return _oValue
            End Get
            Set(value As Object)
                Dim loText As RadTextBoxEditorElement = KeyElement
                If loText IsNot Nothing Then
                    loText.Text = FormatForText(value)
                Else
                    _oValue = value
                End If
                OnValueChanged(EventArgs.Empty)
            End Set
        End Property

        Friend Overridable Function FormatForText(ByVal poValue As Object) As String
            If poValue Is Nothing OrElse poValue Is DBNull.Value Then Return ""
            Return Convert.ToString(poValue, CultureInfo.CurrentCulture)
        End Function

        Friend Overridable Sub OnValueChanged(ByVal e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub

        Public Overridable Sub BeginEdit() Implements IInputEditor.BeginEdit
        End Sub

        Public Overridable Function EndEdit() As Boolean Implements IInputEditor.EndEdit
            Return True
        End Function

        ''' <summary>The element that gets the keys (the text part), Nothing for non-text editors.</summary>
        Friend Overridable ReadOnly Property KeyElement As RadTextBoxEditorElement
            Get
                Return TryCast(EditorElement, RadTextBoxEditorElement)
            End Get
        End Property

        Public Overridable Sub OnKeyDown(ByVal e As KeyEventArgs)
        End Sub

        Protected Overridable Sub OnKeyUp(ByVal e As KeyEventArgs)
        End Sub

        Friend Sub RaiseKeyUp(ByVal e As KeyEventArgs)
            OnKeyUp(e)
        End Sub

        ''' <summary>A typed character: text editors add it to their text.</summary>
        Friend Overridable Sub TypeChar(ByVal pcChar As Char)
            Dim loText As RadTextBoxEditorElement = KeyElement
            If loText Is Nothing OrElse loText.ReadOnly Then Return
            Dim lcText As String = loText.Text
            If pcChar = ControlChars.Back Then
                If lcText.Length > 0 Then loText.Text = lcText.Substring(0, lcText.Length - 1)
            ElseIf Not Char.IsControl(pcChar) Then
                Dim lnMax As Integer = loText.TextBoxItem.TextBoxControl.MaxLength
                If lnMax > 0 AndAlso lcText.Length >= lnMax Then Return
                loText.Text = lcText & pcChar
            Else
                Return
            End If
            OnValueChanged(EventArgs.Empty)
        End Sub
    End Class

    Public Class RadTextBoxEditor
        Inherits BaseInputEditor
    End Class

    Friend Class GridSpinEditor
        Inherits BaseInputEditor
    End Class

    Public Class RadDropDownListEditor
        Inherits BaseInputEditor
        Public Sub New()
        End Sub
    End Class

    Public Class RadCheckBoxEditor
        Inherits BaseInputEditor

        Public Sub New()
        End Sub

        Protected Overrides Function CreateEditorElement() As Telerik.WinControls.RadElement
            Return New Telerik.WinControls.RadItem()
        End Function

        Friend Overrides ReadOnly Property KeyElement As RadTextBoxEditorElement
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>A space toggles the value.</summary>
        Friend Overrides Sub TypeChar(ByVal pcChar As Char)
            If pcChar = " "c Then
                Value = Not (Value IsNot Nothing AndAlso Value IsNot DBNull.Value AndAlso CBool(Value))
            End If
        End Sub
    End Class

    Public Class RadDateTimeEditor
        Inherits BaseInputEditor

        Public Sub New()
        End Sub

        Protected Overrides Function CreateEditorElement() As Telerik.WinControls.RadElement
            Return New RadDateTimeEditorElement()
        End Function

        Friend Overrides ReadOnly Property KeyElement As RadTextBoxEditorElement
            Get
                Return DirectCast(EditorElement, RadDateTimeEditorElement).TextBoxElement
            End Get
        End Property

        Friend Overrides Function FormatForText(ByVal poValue As Object) As String
            If TypeOf poValue Is DateTime Then Return DirectCast(poValue, DateTime).ToString(CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern, CultureInfo.CurrentCulture)
            Return MyBase.FormatForText(poValue)
        End Function
    End Class

    Public Class GridBrowseEditor
        Inherits BaseInputEditor

        Public Sub New()
        End Sub

        Protected Overrides Function CreateEditorElement() As Telerik.WinControls.RadElement
            Return New GridBrowseEditorElement()
        End Function
    End Class

    ''' <summary>Sender of EditorRequired: gives access to the grid element.</summary>
    Public Class GridViewEditManager
        Friend Sub New(ByVal poGrid As RadGridView)
            GridViewElement = poGrid.GridViewElement
        End Sub
        Public ReadOnly Property GridViewElement As RadGridViewElement
    End Class

End Namespace
