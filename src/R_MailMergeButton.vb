' A button that runs a mail merge by handing the work to one R_MailMergeClass instance that it
' owns. Each designer property keeps its own copy of the value and pushes it into that instance as
' soon as it is set. On click, the button passes itself and its form to the instance and then
' starts the merge. Events raised by the instance are raised again from the button, so forms
' handle them on the button alone.
Option Compare Text

#Region "Imports"
Imports R_Common
Imports System.ComponentModel
Imports System.Drawing.Design
#End Region

Public Class R_MailMergeButton
    Inherits R_RadButton

    Private Const C_ServiceName As String = "Helper/R_MailMergeService.svc"

    Private _SplitFile As Boolean
#Region "Dedicated Parameter"
    ''' <summary>
    ''' Starts as View, which matches the DefaultValue attribute on R_MailMergeOutput, so the
    ''' designer does not write View into the form's code.
    ''' </summary>
    Dim _MailMergeOutput As R_eMailMergeOutputOption = R_eMailMergeOutputOption.View
    Dim _MailMergeOption As R_MailMergeOutputOption
    ''' <summary>
    ''' object which holding a data used to load the template
    ''' </summary>
    Dim _MailMergeTemplate As R_MailMergeTemplateDropDownListUC
    Dim _cNodataMessage As String = ""
    Dim _ExportFilePath As String = ""

#End Region

    ''' <summary>
    ''' Created with the button, so the setters below always have a target; WithEvents is what lets
    ''' the Handles clauses at the bottom attach to its events.
    ''' </summary>
    Dim WithEvents _MailMergeCls As New R_MailMergeClass


    Public Sub New()
    End Sub

    <Description("Mail Merge Output"), Category("Sollania Mail Merge"), Bindable(False), DefaultValue(R_eMailMergeOutputOption.View), Browsable(True)>
    Public Property R_MailMergeOutput As R_eMailMergeOutputOption
        Get
            Return _MailMergeOutput
        End Get
        Set(value As R_eMailMergeOutputOption)
            ' The local field and the inner object are written together; the getter reads only the
            ' local field.
            _MailMergeOutput = value
            _MailMergeCls.R_MailMergeOutput = _MailMergeOutput
        End Set
    End Property


    <Description("Choose template to generate mail merge, if choose generate option on mail merge button"), Category("Sollania Mail Merge"), Bindable(False), Browsable(True)>
    Public Property R_MailMergeTemplate As R_MailMergeTemplateDropDownListUC
        Get
            Return _MailMergeTemplate
        End Get
        Set(value As R_MailMergeTemplateDropDownListUC)
            _MailMergeTemplate = value
            _MailMergeCls.R_MailMergeTemplate = _MailMergeTemplate
        End Set
    End Property
    'R_MailMergeTemplate

    <Description("If you choose R_MailMergeOutputOption, R_MailMergeOutput will be overriden by value of R_MailMergeOutputOption"), Category("Sollania Mail Merge"), Bindable(False), Browsable(True)>
    Public Property R_MailMergeOption As R_MailMergeOutputOption
        Get
            Return _MailMergeOption
        End Get
        Set(value As R_MailMergeOutputOption)
            _MailMergeOption = value
            _MailMergeCls.R_MailMergeOption = _MailMergeOption
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid, so it can only be set from code.
    ''' </summary>
    <Description("Set export file path"), Category("Sollania Mail Merge"), Browsable(False)>
    Public Property R_ExportFilePath As String
        Get
            Return _ExportFilePath
        End Get
        Set(value As String)
            _ExportFilePath = value
            _MailMergeCls.R_ExportFilePath = _ExportFilePath
        End Set
    End Property

    <Description("This message will appear if data not found"), Category("Sollania Mail Merge"), DefaultValue("No data to display"), Browsable(True)>
    Public Property R_NoDataMessage As String
        Get
            Return _cNodataMessage
        End Get
        Set(value As String)
            _cNodataMessage = value
            _MailMergeCls.R_NoDataMessage = _cNodataMessage
        End Set
    End Property

    <Description("Set 'true' if want start new document each record"), Category("Sollania Mail Merge"), DefaultValue(False), Browsable(True)>
    Public Property R_SplitFile As Boolean
        Get
            Return _SplitFile
        End Get
        Set(value As Boolean)
            _SplitFile = value
            _MailMergeCls.R_SplitFile = _SplitFile
        End Set
    End Property

#Region "Event"
    ''' <summary>
    ''' ByRef parameters let a consumer's handler hand values back through the button to the code
    ''' that raised the event.
    ''' </summary>
    Public Event R_GetData(ByRef poData As Object)
    Public Event R_After_Open_Form()
    Public Event R_GetByteParameter(ByRef poParameter As Byte())
    Public Event R_Prepare(ByRef plCancel As Boolean, poErrorList As R_Common.R_Exception)
    Public Event R_OverwriteFileName(poData As Object, ByRef pcFileName As String)
#End Region

    Private Sub R_MailMergeButton_Click(sender As Object, e As System.EventArgs) Handles MyBase.Click
        ' The button and its form are set before R_GetMailMerge so they are in place when that
        ' call runs; FindForm returns Nothing if the button is not on a form.
        _MailMergeCls._oButton = Me
        _MailMergeCls._oParentForm = Me.FindForm
        _MailMergeCls.R_GetMailMerge()
    End Sub

    Private Sub _MailMergeCls_R_After_Open_Form() Handles _MailMergeCls.R_After_Open_Form
        RaiseEvent R_After_Open_Form()
    End Sub

    Private Sub _MailMergeCls_R_GetByteParameter(ByRef poParameter() As Byte) Handles _MailMergeCls.R_GetByteParameter
        RaiseEvent R_GetByteParameter(poParameter)
    End Sub

    ''' <summary>
    ''' Because poData is ByRef in both events, an object a handler assigns reaches the inner
    ''' class's raise site.
    ''' </summary>
    Private Sub _MailMergeCls_R_GetData(ByRef poData As Object) Handles _MailMergeCls.R_GetData
        RaiseEvent R_GetData(poData)
    End Sub

    ''' <summary>
    ''' Only pcFileName is ByRef, so a handler can replace the file name but not the data object.
    ''' </summary>
    Private Sub _MailMergeCls_R_OverwriteFileName(poData As Object, ByRef pcFileName As String) Handles _MailMergeCls.R_OverwriteFileName
        RaiseEvent R_OverwriteFileName(poData, pcFileName)
    End Sub

    ''' <summary>
    ''' A handler that sets plCancel to True has that value passed back to the inner class;
    ''' poErrorList is passed by value, but both sides see the same exception object.
    ''' </summary>
    Private Sub _MailMergeCls_R_Prepare(ByRef plCancel As Boolean, poErrorList As R_Exception) Handles _MailMergeCls.R_Prepare
        RaiseEvent R_Prepare(plCancel, poErrorList)
    End Sub

End Class
