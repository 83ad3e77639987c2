' Runs a mail merge for a parent form. It gets a template as bytes, from a template drop-down or
' an event, and a data collection, from an event. It then either shows a preview dialog, writes
' .docx output, or writes and prints. R_GetMailMerge is the entry point: it asks R_Prepare
' handlers whether to go on, picks the output mode (a set R_MailMergeOption overrides
' R_MailMergeOutput) and routes to _GenerateMailMerge and _PrintMailMerge. Both of these import
' the bytes as XAML into a rich text editor document and bind the data as its merge source. Errors
' from any step are collected in an R_Exception and shown on the parent form instead of reaching
' the caller.
Option Compare Text

Imports System.ComponentModel
Imports R_Common
Imports System.ServiceModel
Imports Telerik.WinControls
Imports System.IO

Class R_MailMergeClass
    ''' <summary>
    ''' Mode used when _MailMergeOption is Nothing; defaults to View.
    ''' </summary>
    Private _MailMergeOutput As R_eMailMergeOutputOption = R_eMailMergeOutputOption.View
    ''' <summary>
    ''' When set, its R_OutputOption replaces _MailMergeOutput on each call to R_GetMailMerge.
    ''' </summary>
    Private _MailMergeOption As R_MailMergeOutputOption
    ''' <summary>
    ''' When set, template bytes come from its R_GetByteFromCurrentData and the R_GetByteParameter
    ''' event is not raised.
    ''' </summary>
    Private _MailMergeTemplate As R_MailMergeTemplateDropDownListUC
    ''' <summary>
    ''' Text of the exception thrown when the data collection has a count of zero.
    ''' </summary>
    Private _cNodataMessage As String = ""
    ''' <summary>
    ''' Must be non-blank in every mode or EFC016 is thrown; in split mode only its directory and
    ''' base name are used.
    ''' </summary>
    Private _ExportFilePath As String = ""

    Private Const C_ServiceName As String = "Helper/R_MailMergeService.svc"
    ''' <summary>
    ''' True writes one .docx per record instead of one merged file.
    ''' </summary>
    Private _SplitFile As Boolean

    'get Parameter
    Friend _oParentForm As New R_FormBase
    ''' <summary>
    ''' Handed to the preview form's _InitFromMaster in View mode.
    ''' </summary>
    Friend _oButton As New Telerik.WinControls.UI.RadButton

    ''' <summary>
    ''' Handlers return the data ByRef; the code reads its count late bound and enumerates it in
    ''' split mode.
    ''' </summary>
    Friend Event R_GetData(ByRef poData As Object)
    Friend Event R_After_Open_Form()
    Friend Event R_GetByteParameter(ByRef poParameter As Byte())
    ''' <summary>
    ''' A handler stops the merge by setting plCancel or adding an error to poErrorList.
    ''' </summary>
    Friend Event R_Prepare(ByRef plCancel As Boolean, poErrorList As R_Common.R_Exception)
    ''' <summary>
    ''' Raised once per record in split mode with the export base name (no extension); the handler
    ''' may replace it, and ".docx" is appended.
    ''' </summary>
    Friend Event R_OverwriteFileName(poData As Object, ByRef pcFileName As String)

    <Browsable(True)>
    <Bindable(False)>
    <Description("Mail Merge Output")>
    <Category("Sollania Mail Merge")>
    <DefaultValue(1)>
    Friend Property R_MailMergeOutput As R_eMailMergeOutputOption
        Get
            Return _MailMergeOutput
        End Get
        Set(value As R_eMailMergeOutputOption)
            _MailMergeOutput = value
        End Set
    End Property

    <Bindable(False)>
    <Description("Choose template to generate mail merge, if choose generate option on mail merge button")>
    <Category("Sollania Mail Merge")>
    <Browsable(True)>
    Friend Property R_MailMergeTemplate As R_MailMergeTemplateDropDownListUC
        Get
            Return _MailMergeTemplate
        End Get
        Set(value As R_MailMergeTemplateDropDownListUC)
            _MailMergeTemplate = value
        End Set
    End Property
    <Bindable(False)>
    <Description("If you choose R_MailMergeOutputOption, R_MailMergeOutput will be overriden by value of R_MailMergeOutputOption")>
    <Category("Sollania Mail Merge")>
    <Browsable(True)>
    Friend Property R_MailMergeOption As R_MailMergeOutputOption
        Get
            Return _MailMergeOption
        End Get
        Set(value As R_MailMergeOutputOption)
            _MailMergeOption = value
        End Set
    End Property

    <Category("Sollania Mail Merge")>
    <Browsable(False)>
    <Description("Set export file path")>
    Friend Property R_ExportFilePath As String
        Get
            Return _ExportFilePath
        End Get
        Set(value As String)
            _ExportFilePath = value
        End Set
    End Property

    <Category("Sollania Mail Merge")>
    <DefaultValue("No data to display")>
    <Description("This message will appear if data not found")>
    <Browsable(True)>
    Friend Property R_NoDataMessage As String
        Get
            Return _cNodataMessage
        End Get
        Set(ByVal value As String)
            _cNodataMessage = value
        End Set
    End Property


    <Category("Sollania Mail Merge")>
    <Browsable(True)>
    <Description("Set 'true' if want start new document each record")>
    <DefaultValue(False)>
    Friend Property R_SplitFile As Boolean
        Get
            Return _SplitFile
        End Get
        Set(value As Boolean)
            _SplitFile = value
        End Set
    End Property

#Region "Mail Merge"
    ''' <summary>
    ''' Entry point: prepares, resolves the mode, gathers bytes and data, validates them in order
    ''' (bytes, path, data) and runs the chosen output; all failures are shown through _oParentForm.
    ''' </summary>
    Friend Sub R_GetMailMerge()
        Dim loException As New R_Common.R_Exception
        Dim loData As Object = Nothing
        Dim loByteArrayFromService As Byte() = Nothing
        Dim loOption As R_eMailMergeOutputOption
        ' Starts from the property value so a missing option control leaves the designer setting
        ' in force.
        loOption = _MailMergeOutput

        Try

            ' If a R_Prepare handler sets the cancel flag or adds an error, nothing further runs.
            ' Errors from the handler are shown by _Prepare; a cancel alone shows no message.
            If Not _Prepare() Then
                Exit Try
            End If

            If Not _MailMergeOption Is Nothing Then
                loOption = _MailMergeOption.R_OutputOption
            End If

            If loOption = R_eMailMergeOutputOption.View Then
                ' With a template control, data is requested first and bytes are read from the
                ' control; otherwise both come from events, bytes first.
                If Not _MailMergeTemplate Is Nothing Then
                    RaiseEvent R_GetData(loData)
                    loByteArrayFromService = _MailMergeTemplate.R_GetByteFromCurrentData

                Else
                    _GetDataAndParameterFoMailMerge(loByteArrayFromService, loData)
                End If

                If loByteArrayFromService Is Nothing Then
                    Throw New Exception(R_ExternalException.R_GetClassError("EFC015", "", "", "").ErrDescp)
                End If

                If String.IsNullOrWhiteSpace(_ExportFilePath) Then
                    Throw New Exception(R_ExternalException.R_GetClassError("EFC016", "", "", "").ErrDescp)
                End If

                ' Nothing data gives EFC006, while empty data gives the no-data message, so
                ' handlers can signal the two cases apart.
                If loData IsNot Nothing Then
                    If loData.count > 0 Then

                        Dim loMailMergeForm As New R_MailMergeForm

                        If loMailMergeForm IsNot Nothing Then
                            loMailMergeForm.Owner = _oParentForm
                            loMailMergeForm.StartPosition = FormStartPosition.CenterScreen
                            loMailMergeForm.Text = R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "_MailMergeForm", Nothing, "TallaTec_msgrsc")
                            loMailMergeForm.fSetDataMailMerge(loData, loByteArrayFromService, _ExportFilePath)
                            ' The preview form is initialised with the same data, the MailMerge
                            ' form model and the owning button.
                            CType(loMailMergeForm, R_IFormBase)._InitFromMaster(loData, R_eFormModel.MailMerge, _oButton, Nothing)
                            loMailMergeForm.ShowDialog()
                            ' Files are written only when the dialog closes with OK; the form is
                            ' disposed and R_After_Open_Form is raised in either case.
                            If loMailMergeForm.DialogResult = DialogResult.OK Then
                                _GenerateMailMerge(loByteArrayFromService, loData)
                                R_RadMessageBox.Show(R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "_MergedSuccess", Nothing, "TallaTec_msgrsc"), R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "_Info", Nothing, "TallaTec_msgrsc"), MessageBoxButtons.OK)
                            End If

                            loMailMergeForm.Dispose()
                            RaiseEvent R_After_Open_Form()
                        End If
                    Else
                        Throw New Exception(_cNodataMessage.Trim)
                    End If
                Else
                    Throw New Exception(R_ExternalException.R_GetClassError("EFC006", "", "", "").ErrDescp)
                End If
            ElseIf loOption = R_eMailMergeOutputOption.Generate Then

                Dim loByteArray As Byte() = Nothing
                Dim loDataMailMergeCode As Object = Nothing
                ' Template bytes are checked before data is requested, so R_GetData is not raised
                ' when no template is available.
                If Not _MailMergeTemplate Is Nothing Then
                    loByteArray = _MailMergeTemplate.R_GetByteFromCurrentData
                Else
                    RaiseEvent R_GetByteParameter(loByteArray)
                End If

                If loByteArray Is Nothing Then
                    Throw New Exception(R_ExternalException.R_GetClassError("EFC014", "", "", "").ErrDescp)
                End If

                RaiseEvent R_GetData(loDataMailMergeCode)


                If String.IsNullOrWhiteSpace(_ExportFilePath) Then
                    Throw New Exception(R_ExternalException.R_GetClassError("EFC016", "", "", "").ErrDescp)
                End If

                ' No preview here: the merge is written straight to _ExportFilePath (or per record
                ' if split) and a success message follows.
                If loDataMailMergeCode.count > 0 Then
                    _GenerateMailMerge(loByteArray, loDataMailMergeCode)
                    R_RadMessageBox.Show(R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "_MergedSuccess", Nothing, "TallaTec_msgrsc"), R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "_Info", Nothing, "TallaTec_msgrsc"), MessageBoxButtons.OK)
                Else
                    Throw New Exception(_cNodataMessage)
                End If
            ElseIf loOption = R_eMailMergeOutputOption.Print Then

                Dim loByteArray As Byte() = Nothing
                Dim loDataMailMergeCode As Object = Nothing
                If Not _MailMergeTemplate Is Nothing Then
                    loByteArray = _MailMergeTemplate.R_GetByteFromCurrentData
                Else
                    RaiseEvent R_GetByteParameter(loByteArray)
                End If

                If loByteArray Is Nothing Then
                    Throw New Exception(R_ExternalException.R_GetClassError("EFC014", "", "", "").ErrDescp)
                End If

                RaiseEvent R_GetData(loDataMailMergeCode)


                If String.IsNullOrWhiteSpace(_ExportFilePath) Then
                    Throw New Exception(R_ExternalException.R_GetClassError("EFC016", "", "", "").ErrDescp)
                End If

                If loDataMailMergeCode.count > 0 Then
                    _GenerateMailMerge(loByteArray, loDataMailMergeCode)
                    _PrintMailMerge(loByteArray, loDataMailMergeCode)
                Else
                    Throw New Exception(_cNodataMessage)
                End If

            End If

        Catch ex As Exception
            ' Every exception thrown above, including the validation ones, ends here and is
            ' displayed once below.
            loException.Add(ex)
        End Try

        If loException.Haserror Then
            _oParentForm.R_DisplayException(loException)
        End If
    End Sub

    ''' <summary>
    ''' Returns False when a handler cancels, adds any error, or throws; such errors are displayed
    ''' here, so the caller only has to exit.
    ''' </summary>
    Private Function _Prepare() As Boolean
        Dim llRtn As Boolean = True
        Dim loException As New R_Common.R_Exception
        ' Nothing for a Boolean is False, so the merge proceeds unless a handler sets it.
        Dim llCancel As Boolean = Nothing

        Try
            RaiseEvent R_Prepare(llCancel, loException)
            If llCancel OrElse loException.ErrorList.Count > 0 Then
                llRtn = False
            End If
        Catch ex As Exception
            llRtn = False
            loException.Add(ex)
        End Try

        If loException.Haserror Then
            _oParentForm.R_DisplayException(loException)
        End If

        Return llRtn
    End Function

    ''' <summary>
    ''' Raises the byte event before the data event, both writing into the caller's variables by
    ''' reference.
    ''' </summary>
    Private Sub _GetDataAndParameterFoMailMerge(ByRef poByte As Byte(), ByRef poData As Object)
        RaiseEvent R_GetByteParameter(poByte)
        RaiseEvent R_GetData(poData)
    End Sub

    ''' <summary>
    ''' Merges all records into one document and prints it from a second editor, so the template
    ''' document in the first editor stays unmerged.
    ''' </summary>
    Private Sub _PrintMailMerge(ByVal poDocByte As Byte(), poData As Object)
        Dim loRichEditor As New R_RadRichTextEditor
        Dim loRichEditorHelper As New R_RadRichTextEditor
        Dim loXamlImporter As New Telerik.WinForms.Documents.FormatProviders.Xaml.XamlFormatProvider

        Try
            loRichEditor.Document = loXamlImporter.Import(poDocByte)
            loRichEditor.Document.MailMergeDataSource.ItemsSource = poData

            ' True starts each record on a new page in the single merged document, also when the
            ' files were split.
            Dim loDocument = loRichEditor.Document.MailMerge(True)
            loRichEditorHelper.Document = loDocument
            loRichEditorHelper.Print(True)

        Catch ex As Exception
            ' Rethrows unchanged so R_GetMailMerge's catch collects and displays the error.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Imports the template, binds the data, and writes either one merged .docx or one .docx per
    ''' record; any error is gathered and rethrown as an R_Exception.
    ''' </summary>
    Private Sub _GenerateMailMerge(ByVal poDocByte As Byte(), poData As Object)
        Dim loRichEditor As New R_RadRichTextEditor
        Dim loXamlImporter As New Telerik.WinForms.Documents.FormatProviders.Xaml.XamlFormatProvider
        Dim lcFileName As String = ""
        Dim lcOutputFileName As String = ""
        Dim loEx As New R_Common.R_Exception

        Try
            loRichEditor.Document = loXamlImporter.Import(poDocByte)
            loRichEditor.Document.MailMergeDataSource.ItemsSource = poData

            ' One merged document; FileMode.Create replaces any existing file at _ExportFilePath.
            If Not _SplitFile Then
                Dim loDocument = loRichEditor.Document.MailMerge(True)
                Dim provider As New Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.DocxFormatProvider

                Using output As Stream = File.Open(_ExportFilePath, FileMode.Create)
                    provider.Export(loDocument, output)
                End Using

            ElseIf poData.count > 0 Then

                ' The For Each supplies the record for the file name while MoveToNext keeps the
                ' merge source in step, so MailMergeCurrentRecord matches loCurrRecord.
                For Each loCurrRecord As Object In poData

                    Dim loDocument = loRichEditor.Document.MailMergeCurrentRecord()
                    lcFileName = ""
                    lcFileName = Path.GetFileNameWithoutExtension(_ExportFilePath)

                    ' Example: export path D:\Out\Letter.docx and a handler returning "INV-001"
                    ' gives D:\Out\INV-001.docx; with no handler every record targets
                    ' D:\Out\Letter.docx.
                    RaiseEvent R_OverwriteFileName(loCurrRecord, lcFileName)
                    If Not String.IsNullOrWhiteSpace(lcFileName) Then
                        lcOutputFileName = Path.Combine(Path.GetDirectoryName(_ExportFilePath), lcFileName & ".docx")
                    End If

                    Dim provider2 As New Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.DocxFormatProvider
                    Using output As Stream = File.Open(lcOutputFileName, FileMode.Create)
                        provider2.Export(loDocument, output)

                        output.Close()
                    End Using

                    ' Advances only after the current record has been exported; moving earlier
                    ' would pair each file name with the next record's content.
                    loRichEditor.Document.MailMergeDataSource.MoveToNext()
                Next

            End If
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        ' Turns any collected error into an exception for the caller; with none, the method
        ' returns normally.
        loEx.ThrowExceptionIfErrors()
    End Sub
#End Region

End Class
