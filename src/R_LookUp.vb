' Implements a button that opens a lookup form and writes the object the user picks back into the
' owning form. On click it raises R_Before_Open_Form so that handlers can supply the target form
' and its parameter. It then disables the owning form and shows the target without blocking. The
' lookup side later calls R_ReturnLookUpAndFind with the chosen object. That method re-enables the
' owning form, copies the two named properties into the value and description textboxes, and
' raises R_Return_LookUp. Option Compare Text makes the string comparisons here case-insensitive.
Option Compare Text
Imports System.ComponentModel
Imports Telerik.WinControls.UI
Imports Telerik.WinControls
Partial Public Class R_LookUp
    Inherits R_RadButton
    Implements R_ILookUpAndFindButton 'Interface use when return

    ''' <summary>
    ''' Delegate event on click lookup button from Sollania User
    ''' </summary>
    ''' <param name="poTargetForm">Target Form for Lookup</param>
    ''' <param name="poParameter">Target Form will override parameter</param>
    ''' <remarks>Will Call on Button Click Lookup event</remarks>
    Public Delegate Sub R_Before_Open_FormEventHandler(ByRef poTargetForm As R_FormBase, ByRef poParameter As Object)
    ''' <summary>
    ''' Handlers receive the chosen object only after both textboxes have been filled without error.
    ''' </summary>
    Public Delegate Sub R_Return_LookUpEventHandler(ByVal poReturnObject As Object)

#Region "Variable property"
    Private _ObjectValue As R_RadTextBox = Nothing
    Private _ObjectDescription As R_RadTextBox = Nothing
    ''' <summary>
    ''' An empty field name, or a textbox left Nothing, turns off filling of that textbox.
    ''' </summary>
    Private _FieldValue As String = ""
    Private _FieldDescription As String = ""
    Private _cTitle As String

#End Region

#Region "Constructor or destructor"
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

#End Region

#Region "property"

    ''' <summary>
    ''' 20150204 this is property for value textbox to set value
    ''' </summary>
    <Category("Sollania_LookUp")> _
    Public Property R_TextBox_Value As R_RadTextBox
        Set(value As R_RadTextBox)
            _ObjectValue = value
        End Set
        Get
            Return _ObjectValue
        End Get
    End Property

    ''' <summary>
    ''' 20150204 this property for description 
    ''' </summary>
    <Category("Sollania_LookUp")> _
    Public Property R_TextBox_Description As R_RadTextBox
        Set(value As R_RadTextBox)
            _ObjectDescription = value
        End Set
        Get
            Return _ObjectDescription
        End Get
    End Property

    ''' <summary>
    ''' 20150204 this property used on return function field will taken for showing on textbox
    ''' </summary>
    <Category("Sollania_LookUp")> _
    Public Property R_Field_Value As String
        Set(value As String)
            _FieldValue = value
        End Set
        Get
            Return _FieldValue
        End Get
    End Property

    <Category("Sollania_LookUp")> _
    Public Property R_Field_Description As String
        Set(value As String)
            _FieldDescription = value
        End Set
        Get
            Return _FieldDescription
        End Get
    End Property

    <Description("if true default text is resources ID")> _
    <DefaultValue(False)> _
    <Browsable(True)> _
    Public Property R_OverrideText As Boolean
        Set(value As Boolean)
            _OverrideText = value

            ' Setting this to False resets the caption to "..." and the size to 30x20, discarding
            ' any designer text.
            If Not _OverrideText Then
                Me.Text = "..."
                Me.Size = New Size(30, 20)
            End If
        End Set
        Get
            Return _OverrideText
        End Get
    End Property
    Dim _OverrideText As Boolean = False

#End Region

#Region "Function Method"
    <Category("Sollania Form Title")> _
    <Browsable(True)> _
    <Description("Set title form")> _
    Public Property R_Title As String
        Set(value As String)
            _cTitle = value
        End Set
        Get
            Return _cTitle
        End Get
    End Property

    ''' <summary>
    ''' The owning form is re-enabled first because the click handler disabled it. Any failure stops
    ''' the remaining steps, so R_Return_LookUp is not raised. Errors go into loEx and are shown
    ''' through R_FormBase.R_DisplayException, but only when the button sits on a form.
    ''' </summary>
    Private Sub R_ReturnLookUpAndFind(poReturnObject As Object) Implements R_ILookUpAndFindButton._ReturnLookUpAndFind
        Dim lcStringValue As String
        Dim loEx As New R_Common.R_Exception
        Try
            Me.FindForm().Enabled = True
            'set Value object first
            If _ObjectValue IsNot Nothing AndAlso _FieldValue <> "" Then
                lcStringValue = getPropertyValueFromObject(poReturnObject, _FieldValue)
                ' Nothing means that no property matched the field name or that the property's
                ' value was Nothing. Either case reports error EFC051, formatted with the field
                ' name.
                If lcStringValue Is Nothing Then
                    Throw New Exception(String.Format(R_ExternalException.R_GetClassError("EFC051", "", "", "").ErrDescp, _FieldValue))
                End If
                With _ObjectValue
                    .Focus()
                    .Text = lcStringValue

                End With
            End If

            'set Description object
            If _ObjectDescription IsNot Nothing AndAlso _FieldDescription <> "" Then
                lcStringValue = getPropertyValueFromObject(poReturnObject, _FieldDescription)
                If lcStringValue Is Nothing Then
                    Throw New Exception(String.Format(R_ExternalException.R_GetClassError("EFC051", "", "", "").ErrDescp, _FieldDescription))
                End If
                With _ObjectDescription
                    ' The description box is kept read-only, so it is unlocked only while the text
                    ' is written.
                    .ReadOnly = False
                    .Focus()
                    .Text = lcStringValue
                    .ReadOnly = True
                End With
            End If

            'if return object,function will call
            RaiseEvent R_Return_LookUp(poReturnObject)
        Catch ex As Exception
            loEx.Add(ex)
        End Try
        If Me.FindForm() IsNot Nothing AndAlso loEx.Haserror Then
            DirectCast(Me.FindForm(), R_FormBase).R_DisplayException(loEx)
        End If
    End Sub

    ''' <summary>
    ''' Matches the trimmed names of the object's public properties without regard to case, so "
    ''' CustName" finds custname. The first match in GetProperties order wins, and Nothing comes
    ''' back when there is no match.
    ''' </summary>
    Private Function getPropertyValueFromObject(ByVal poObject As Object, ByVal pcProperty As String) As Object
        Dim loResult As Object = Nothing

        Dim loPropertyInfo As System.Reflection.PropertyInfo()
        Dim loClassType As Type
        loClassType = poObject.GetType

        loPropertyInfo = loClassType.GetProperties()
        For Each lo As System.Reflection.PropertyInfo In loPropertyInfo
            If lo.Name.Trim.ToLower = pcProperty.Trim.ToLower Then
                loResult = lo.GetValue(poObject, Nothing)
                Exit For
            End If
        Next
        Return loResult
    End Function

#End Region

#Region "Global Method"
    Public Event R_Before_Open_Form As R_Before_Open_FormEventHandler 'event for changing Lookup
    Public Event R_Return_LookUp As R_Return_LookUpEventHandler

    ''' <summary>
    ''' Starts as a compact "..." button, 30x20, before the designer or EndInit can change it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        MyBase.Text = "..."
        MyBase.Size = New Size(30, 20)

    End Sub

    Public Overrides Sub EndInit()
        MyBase.EndInit()

        ' At runtime with R_OverrideText True, the text comes from the language resources. In
        ' design mode that case leaves the text unchanged.
        If Not Me.DesignMode And _OverrideText Then
            Call R_RadControlExt.setTextLanguageBased(Me, Me)
        ElseIf Not _OverrideText Then
            Me.Text = "..."
            Me.Size = New Size(30, 20)
        End If
    End Sub

    ''' <summary>
    ''' Handlers fill loTargetForm and loParameter by reference. If none of them sets a form, the
    ''' click does nothing.
    ''' </summary>
    Private Sub R_LookUp_Click(sender As Object, e As EventArgs) Handles Me.Click
        Dim loTargetForm As R_FormBase = Nothing
        Dim loParameter As Object = Nothing

        'raise event Before_Open
        RaiseEvent R_Before_Open_Form(loTargetForm, loParameter)

        If loTargetForm IsNot Nothing Then
            loTargetForm.Owner = Me.FindForm
            loTargetForm.StartPosition = FormStartPosition.CenterScreen

            ' The form keeps its own caption unless R_Title is non-empty.
            If Not String.IsNullOrEmpty(_cTitle) Then
                loTargetForm.Text = _cTitle
            End If


            'CASTING TO R_Iform Interface, not to x=new myform
            DirectCast(loTargetForm, R_IFormBase)._InitFromMaster(loParameter, R_eFormModel.LookUp, Me, Nothing)
            ' Show does not block, so the owning form stays disabled until the lookup calls back
            ' into R_ReturnLookUpAndFind.
            Me.FindForm.Enabled = False
            loTargetForm.Show()

        End If
    End Sub

    Private Sub R_LookUp_Initialized(sender As Object, e As EventArgs) Handles MyBase.Initialized

    End Sub

#End Region
End Class
