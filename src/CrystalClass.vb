' Runs one Crystal Reports job for a host form. R_GetReport gets the report document, the main and
' subreport data, the language tables, the output choice and the parameters from handlers of its
' events. It then shows the report in an R_CrystalForm viewer, sends it to a printer, or exports
' it as PDF or .rpt. The public properties supply the settings, and an R_CrystalOption object,
' when set, takes precedence over R_CrystalOutput. The export helpers rebind the data and raise
' the parameter events again before writing. _SettingReportFormat rewrites date, time and number
' field formats from the current thread culture through the report client document. Errors from
' each stage are collected in an R_Exception and shown on R_ReportForm, or thrown when that form
' is Nothing.
Option Compare Text

Imports System.ComponentModel
Imports Telerik.WinControls.UI
Imports R_Common
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportAppServer

''' <summary>
''' R_GetReport raises its events in this order: R_Prepare, R_InstantiateReport, R_GetData, then for
''' each subreport R_GetSubReportData and, when it has a second table, R_SetSubReportLanguageData,
''' then R_SetOutputOption and R_SetLanguageData. The parameter events come last, inside the chosen
''' output branch or the export helpers. A handler that replaces the ByRef document, data or output
''' argument changes what the later steps use.
''' </summary>
Public Class CrystalClass

    ''' <summary>
    ''' This event is executed before report is refreshed
    ''' </summary>
    ''' <param name="plCancel"></param>
    ''' <param name="poErrorList"></param>
    ''' <remarks></remarks>
    Public Event R_Prepare(ByRef plCancel As Boolean, ByVal poErrorList As R_Common.R_Exception)

    ''' <summary>
    ''' This event is executed to instantiate report
    ''' </summary>
    ''' <param name="poReportDoc"></param>
    ''' <remarks></remarks>
    Public Event R_InstantiateReport(ByRef poReportDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument)

    ''' <summary>
    ''' In this event, application program may write code to set parameter for main report
    ''' </summary>
    ''' <param name="poReportDocument"></param>
    ''' <remarks></remarks>
    Public Event R_SetParameter(ByRef poReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument)

    ''' <summary>
    ''' In this event, application program may write code to set parameter for subreport
    ''' </summary>
    ''' <param name="poMainReportDocument"></param>
    ''' <param name="pcSubReportName"></param>
    ''' <remarks></remarks>
    Public Event R_SetSubReportParameter(ByRef poMainReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument, ByVal pcSubReportName As String)

    ''' <summary>
    ''' In this event, application program may write code to pass data for main report
    ''' </summary>
    ''' <param name="poData"></param>
    ''' <remarks></remarks>
    Public Event R_GetData(ByRef poData As Object)

    ''' <summary>
    ''' In this event, application program may write code to pass data for subreport
    ''' </summary>
    ''' <param name="poData"></param>
    ''' <remarks></remarks>
    Public Event R_GetSubReportData(ByRef poData As Object, ByVal pcSubReportName As String)

    ''' <summary>
    ''' In this event, application may write code to set crystal report output option programatically
    ''' </summary>
    ''' <param name="peCrystalOutputOption"></param>
    ''' <remarks></remarks>
    Public Event R_SetOutputOption(ByRef peCrystalOutputOption As R_eCrystalOutputOption)

    ''' <summary>
    ''' In this event, application may write code to change data for crystal report languages
    ''' </summary>
    ''' <param name="poLanguageData"></param>
    ''' <remarks></remarks>
    Public Event R_SetLanguageData(ByRef poLanguageData As Object)

    ''' <summary>
    ''' In this event, application may write code to change subreport data for crystal report languages
    ''' </summary>
    ''' <param name="poSubLanguageData"></param>
    ''' <remarks></remarks>
    Public Event R_SetSubReportLanguageData(ByRef poSubLanguageData As Object, ByVal pcSubReportName As String)

    ''' <summary>
    ''' In this event, application may write code to prepare target from user when user has been choosen a button
    ''' </summary>
    ''' <param name="poResult"></param>
    ''' <remarks></remarks>
    Public Event R_PrintDialogResult(ByVal poResult As System.Windows.Forms.DialogResult)

    Private _CrystalOption As R_CrystalOption
    ''' <summary>
    ''' Used when R_CrystalOption is Nothing; it starts as View, so a class left with no settings
    ''' opens the viewer.
    ''' </summary>
    Private _CrystalOutput As R_eCrystalOutputOption = R_eCrystalOutputOption.View
    ''' <summary>
    ''' Read wherever a data count is tested. When True, a list whose Count is zero is still bound
    ''' and output. When False, R_GetReport throws R_NoDataMessage instead of producing any output.
    ''' </summary>
    Private _lShowReportWithNoData As Boolean = True
    Private _cNodataMessage As String = ""
    Private _cReportTitle As String
    ''' <summary>
    ''' Starts as a new R_FormBase, so errors are displayed unless the property is set to Nothing;
    ''' it also becomes the popup owner of the viewer form in the View branch.
    ''' </summary>
    Private _oParentForm As R_FormBase = New R_FormBase()
    ''' <summary>
    ''' Passed to the viewer form's _InitFromMaster in the View branch, together with the report
    ''' document.
    ''' </summary>
    Friend _oButton As RadButton = New RadButton()
    ''' <summary>
    ''' Written only by R_GetReport's PDF branch with the path returned from _CrystalRptToPdf, which
    ''' is empty when that export failed and the error was displayed.
    ''' </summary>
    Private _cPdfPath As String
    ''' <summary>
    ''' Base name for PDFs written to the temporary folder; when blank, PDF output goes to
    ''' R_ExportFileFullName instead.
    ''' </summary>
    Private _cPdfFileName As String
    Private _ShowExportButton As Boolean
    Private _ShowPrintButton As Boolean
    Private _oldCulture As R_Common.eCulture
    Private _EnableDrillDown As Boolean
    Private _ShowPrinterOption As Boolean

    <Category("Sollania CrystalReport"), Bindable(False), Browsable(True), Description("Report Form")>
    Public Property R_ReportForm() As R_FormBase
        Get
            Return _oParentForm
        End Get
        Set(ByVal value As R_FormBase)
            ' Setting this to Nothing makes every error path in the class throw through
            ' ThrowExceptionIfErrors instead of displaying the errors.
            _oParentForm = value
        End Set
    End Property

    Private _ExportFileFullName As String
    ''' <summary>
    ''' Export File (Full path File Name), it will emptying property R_UserAndFileName 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Sollania CrystalReport"), Bindable(False), Browsable(True), Description("Export File (Full path File Name), it will emptying property R_UserAndFileName ")>
    Public Property R_ExportFileFullName() As String
        Get
            Return _ExportFileFullName
        End Get
        Set(ByVal value As String)
            _ExportFileFullName = value
            ' Clearing the PDF name makes R_GetReport send PDF output through _CrystalRptToFile to
            ' this path with the extension added. Setting R_UserAndFileName afterwards switches
            ' PDF output back to the temporary folder.
            R_UserAndFileName = ""
        End Set

    End Property

    ''' <summary>
    ''' If you choose R_CrystalOption, R_CrystalOutput will be overriden by value of R_CrystalOption
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Sollania CrystalReport"), Bindable(False), Browsable(True), Description("If you choose R_CrystalOption, R_CrystalOutput will be overriden by value of R_CrystalOption")>
    Public Property R_CrystalOption() As R_CrystalOption
        Get
            Return _CrystalOption
        End Get
        Set(ByVal value As R_CrystalOption)
            ' Read at the start of each run and again inside _CrystalRptToFile. Its R_OutputOption
            ' replaces R_CrystalOutput, and in the Print branch its printer name, copies,
            ' collation and page range are used in place of any dialog.
            _CrystalOption = value
        End Set
    End Property

    ''' <summary>
    ''' Crystal Output 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Sollania CrystalReport") _
    , Description("Crystal Output") _
    , DefaultValue(1) _
    , Bindable(False) _
    , Browsable(True)> _
    Public Property R_CrystalOutput() As R_eCrystalOutputOption
        Get
            Return _CrystalOutput
        End Get
        Set(ByVal value As R_eCrystalOutputOption)
            ' An R_SetOutputOption handler can still change the chosen value for R_GetReport,
            ' because that event is raised after the data is bound.
            _CrystalOutput = value
        End Set
    End Property

    ''' <summary>
    ''' Set this to True if you want to see the report even when data count is 0
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Sollania CrystalReport"), Description("Set this to True if you want to see the report even when data count is 0"), Bindable(False), Browsable(True), DefaultValue(True)>
    Public Property R_ShowMainReportWithNoData() As Boolean
        Get
            Return _lShowReportWithNoData
        End Get
        Set(ByVal value As Boolean)
            _lShowReportWithNoData = value
        End Set
    End Property

    ''' <summary>
    ''' This message will appear if R_ShowReportWithNoData = false and report data count = 0
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Sollania CrystalReport"), Description("This message will appear if R_ShowReportWithNoData = false and report data count = 0"), Bindable(False), Browsable(True), DefaultValue("No data to display")>
    Public Property R_NoDataMessage() As String
        Get
            Return _cNodataMessage
        End Get
        Set(ByVal value As String)
            ' Trimmed and used as the exception message when the main data is empty and
            ' R_ShowMainReportWithNoData is False.
            _cNodataMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Set title form for report
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Sollania CrystalReport"), Description("Set title form for report"), Browsable(True), DefaultValue("R_FormBase")>
    Public Property R_ReportTitle() As String
        Get
            Return _cReportTitle
        End Get
        Set(ByVal value As String)
            ' Applied to the viewer form's caption only when not blank; print and export output do
            ' not read it.
            _cReportTitle = value
        End Set
    End Property

    ''' <summary>
    ''' This property is readonly and only can be read if output option is register
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property R_PdfFilePath() As String
        Get
            Return _cPdfPath
        End Get
    End Property

    ''' <summary>
    ''' Set user id and file name for Pdf
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Sollania CrystalReport"), Description("Set user id and file name for Pdf"), Browsable(True), DefaultValue("R_FormBase")>
    Public Property R_UserAndFileName() As String
        Get
            Return _cPdfFileName
        End Get
        Set(ByVal value As String)
            ' Stored as given; _CrystalRptToPdf combines it with the temporary path and appends
            ' .pdf, so the value should be a bare file name without extension.
            _cPdfFileName = value
        End Set
    End Property


    ''' <summary>
    ''' If set to True, crystal viewer will show export button
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Sollania CrystalReport"), DefaultValue(False), Bindable(False), Browsable(True), Description("If set to True, crystal viewer will show export button")>
    Public Property R_ShowExportButton() As Boolean
        Get
            Return _ShowExportButton
        End Get
        Set(value As Boolean)
            ' This flag, the print-button flag and the drill-down flag are passed to the viewer
            ' only in the View branch; they have no effect on print or export output.
            _ShowExportButton = value
        End Set
    End Property

    ''' <summary>
    ''' If set to True, crystal viewer will show print button
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Sollania CrystalReport"), DefaultValue(False), Bindable(False), Browsable(True), Description("If set to True, crystal viewer will show print button")>
    Public Property R_ShowPrintButton() As Boolean
        Get
            Return _ShowPrintButton
        End Get
        Set(value As Boolean)
            _ShowPrintButton = value
        End Set
    End Property

    <Category("Sollania CrystalReport"), DefaultValue(False), Bindable(False), Browsable(True), Description("Enable drilldown on crystal viewer")>
    Public Property R_EnableDrillDown() As Boolean
        Get
            Return _EnableDrillDown
        End Get
        Set(value As Boolean)
            _EnableDrillDown = value
        End Set
    End Property

    ''' <summary>
    ''' Set this to True if you want to show printer option, this property only applied if R_CrystalOption is nothing and R_CrystalOutput is print
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Sollania CrystalReport"), Description("Set this to True if you want to show printer option, this property only applied if R_CrystalOption is nothing and R_CrystalOutput is print"), Bindable(False), Browsable(True), DefaultValue(False)>
    Public Property R_ShowPrinterOption() As Boolean
        Get
            Return _ShowPrinterOption
        End Get
        Set(ByVal value As Boolean)
            ' Read only in the Print branch and only when R_CrystalOption is Nothing, because the
            ' option object's printer settings take precedence there.
            _ShowPrinterOption = value
        End Set
    End Property

    ''' <summary>
    ''' Exports the bound report to the path in R_ExportFileFullName, adding .pdf or .rpt according
    ''' to the output option. R_GetReport calls it for Crystal output, and for PDF output when
    ''' R_UserAndFileName is blank. Before writing, it rebinds the data, refreshes, raises the
    ''' parameter events again and reformats the main report's fields, so the file carries the
    ''' handlers' final settings.
    ''' </summary>
    Private Sub _CrystalRptToFile(ByVal poData As Object, ByVal poReportDoc As ReportDocument)
        Dim lcExtension As String = Nothing
        Dim lcFileName As String
        Dim lcPath As String
        Dim leOutput As R_eCrystalOutputOption
        Dim loEx As R_Exception
        Dim loReport As ReportDocument = poReportDoc
        loEx = New R_Exception()
        lcPath = IO.Path.GetDirectoryName(R_ExportFileFullName)
        ' The output is read again from the fields rather than taken from R_GetReport's local
        ' value, so a change made by an R_SetOutputOption handler is not seen here.
        leOutput = _CrystalOutput
        Dim loObject As Object

        Try
            If _CrystalOption IsNot Nothing Then leOutput = _CrystalOption.R_OutputOption
            If String.IsNullOrWhiteSpace(R_ExportFileFullName) Then Throw New Exception("Please set R_ExportFileFullName property on crystal class!")
            ' Creates every missing folder in the directory part of the name; for
            ' Reports\Monthly\Sales only Reports\Monthly is created, and Sales becomes the file
            ' name.
            If Not IO.Directory.Exists(lcPath) Then IO.Directory.CreateDirectory(lcPath)

            With loReport
                ' Checked before the Count read below, which would fail on Nothing.
                If poData Is Nothing Then Throw New Exception(R_ExternalException.R_GetClassError("EFC006", "", "", "").ErrDescp)
                ' Count is late-bound, so the data must expose a Count member. Zero rows reach
                ' here only when the report is shown with no data, and then get the parameters and
                ' culture formats too.
                If poData.count > 0 OrElse _lShowReportWithNoData Then
                    ' R_GetReport has already bound this same data. After this refresh, the
                    ' parameter and subreport parameter events are raised again on the same
                    ' document. Fields are reformatted only for the main report, because a blank
                    ' subreport name is passed.
                    .SetDataSource(poData)
                    .Refresh()
                    _SetParameterForReport(loReport)
                    _SetParameterForSubReport(loReport)
                    _SettingReportFormat(loReport, "")
                End If

                ' Only PDF and Crystal give an extension. For any other value the name keeps no
                ' extension, and the export Select below matches no case, so nothing is written.
                Select Case leOutput
                    Case R_eCrystalOutputOption.PDF
                        lcExtension = ".pdf"
                    Case R_eCrystalOutputOption.Crystal
                        lcExtension = ".rpt"
                End Select

                ' Every text and field object in the main report's sections gets Arial Unicode MS
                ' at its current size; objects inside subreports are not visited. Kind, Font and
                ' ApplyFont are reached through late binding on Object.
                For lnSection As Integer = 0 To .ReportDefinition.Sections.Count - 1
                    For lnObject As Integer = 0 To .ReportDefinition.Sections(lnSection).ReportObjects.Count - 1
                        loObject = .ReportDefinition.Sections(lnSection).ReportObjects(lnObject)
                        If loObject.Kind = ReportObjectKind.TextObject Or loObject.Kind = ReportObjectKind.FieldObject Then
                            loObject.ApplyFont(New Font("Arial Unicode MS", CSng(loObject.Font.Size)))
                        End If
                        loObject = Nothing
                    Next
                Next

                ' Example: Reports\Sales with PDF output gives Reports\Sales.pdf. A name that
                ' already ends in .pdf gets a second extension, because the extension is always
                ' appended.
                lcFileName = R_ExportFileFullName.Trim() & lcExtension
                Select Case leOutput
                    Case R_eCrystalOutputOption.PDF
                        .ExportToDisk(ExportFormatType.PortableDocFormat, lcFileName)
                    Case R_eCrystalOutputOption.Crystal
                        .ExportToDisk(ExportFormatType.CrystalReport, lcFileName)
                End Select
            End With
        Catch ex As Exception
            ' Errors are collected rather than thrown at once, so the display-or-throw choice
            ' below handles them in one place.
            loEx.Add(ex)
        End Try

        ' The Else belongs to the inner If. With errors and a form, the errors are displayed and
        ' the method returns normally. With errors and no form, they are thrown to the caller.
        If loEx.Haserror Then If _oParentForm IsNot Nothing Then _oParentForm.R_DisplayException(loEx) Else loEx.ThrowExceptionIfErrors()
    End Sub

    ''' <summary>
    ''' Exports the report as PDF into R_GlobalVar.TemporaryPath, named R_UserAndFileName plus .pdf,
    ''' and returns the full path. It returns an empty string when any step failed and the error was
    ''' displayed. It repeats the rebinding, parameter, format and font steps of _CrystalRptToFile.
    ''' </summary>
    Private Function _CrystalRptToPdf(ByVal poData As Object, ByVal poReportDoc As ReportDocument) As String
        Dim lcFileName As String
        Dim lcResult As String
        Dim lcPath As String
        Dim loEx As R_Exception
        Dim loReport As ReportDocument = poReportDoc
        loEx = New R_Exception()
        lcResult = ""
        ' Whatever TemporaryPath holds, converted with CStr, is used as the folder and created
        ' when missing.
        lcPath = CStr(R_GlobalVar.TemporaryPath)
        Dim loObject As Object

        Try
            If Not IO.Directory.Exists(lcPath) Then IO.Directory.CreateDirectory(lcPath)

            With loReport
                If poData Is Nothing Then Throw New Exception(R_ExternalException.R_GetClassError("EFC006", "", "", "").ErrDescp)
                If poData.count > 0 OrElse _lShowReportWithNoData Then
                    .SetDataSource(poData)
                    .Refresh()
                    _SetParameterForReport(loReport)
                    _SetParameterForSubReport(loReport)
                    _SettingReportFormat(loReport, "")
                End If

                ' R_GetReport calls this method only when the name is not blank, so on that path
                ' this check does not fail. When it fails, the data has already been bound and the
                ' parameter events raised.
                If String.IsNullOrEmpty(_cPdfFileName) Then Throw New Exception(R_ExternalException.R_GetClassError("EFC007", "", "", "").ErrDescp)

                For lnSection As Integer = 0 To .ReportDefinition.Sections.Count - 1
                    For lnObject As Integer = 0 To .ReportDefinition.Sections(lnSection).ReportObjects.Count - 1
                        loObject = .ReportDefinition.Sections(lnSection).ReportObjects(lnObject)
                        If loObject.Kind = ReportObjectKind.TextObject Or loObject.Kind = ReportObjectKind.FieldObject Then
                            loObject.ApplyFont(New Font("Arial Unicode MS", CSng(loObject.Font.Size)))
                        End If
                        loObject = Nothing
                    Next
                Next

                lcFileName = IO.Path.Combine(lcPath, _cPdfFileName & ".pdf")
                .ExportToDisk(ExportFormatType.PortableDocFormat, lcFileName)
                ' Assigned only after ExportToDisk returns, so an exception anywhere earlier
                ' leaves the result empty.
                lcResult = lcFileName
            End With
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then If _oParentForm IsNot Nothing Then _oParentForm.R_DisplayException(loEx) Else loEx.ThrowExceptionIfErrors()
        Return lcResult
    End Function

    ''' <summary>
    ''' Runs one report from start to finish: the event sequence, the output branch, cleanup of the
    ''' document and error reporting all happen in this call. A viewer opened in the View branch
    ''' stays open after the method returns; every other branch completes its output before
    ''' returning.
    ''' </summary>
    Public Sub R_GetReport()
        Dim leOutput As R_eCrystalOutputOption
        Dim loData As Object
        Dim loEx As New R_Exception()
        Dim loLanguageData As Object
        ' Kept in loOriginalReport as well. An R_InstantiateReport handler may load a report into
        ' it or replace it, and the cleanup after the Try compares the two references to decide
        ' what to close and dispose.
        Dim loReport As New ReportDocument()
        loData = Nothing
        leOutput = _CrystalOutput
        loLanguageData = Nothing
        Dim loSubLanguageData As Object = Nothing
        Dim loSubReport As ReportDocument
        Dim loSubData As Object
        Dim loReportObj As Object
        Dim loForm As R_CrystalForm
        Dim loPrintDialog As System.Windows.Forms.PrintDialog
        Dim loOriginalReport As ReportDocument = loReport
        Dim llShown As Boolean = False

        Try
            ' A cancel, an error added to the list or an exception in the handler ends the run
            ' here. Errors are shown on R_ReportForm or rethrown.
            If Not _Prepare() Then
                Exit Try
            End If

            ' The option object takes precedence over R_CrystalOutput, but the later
            ' R_SetOutputOption event can still override both.
            If _CrystalOption IsNot Nothing Then leOutput = _CrystalOption.R_OutputOption

            ' A handler may set the ByRef argument to Nothing, which skips the locale and data
            ' steps and ends in error EFC012.
            _InstantiateReport(loReport)

            ' Set on the document from the instantiate handler. Any
            ' ReportLanguage other than these three leaves the locale unset here.
            If loReport IsNot Nothing AndAlso R_GlobalVar.ReportLanguage = eCulture.English Then
                loReport.ReportClientDocument.PreferredViewingLocaleID = DataDefModel.CeLocale.ceLocaleEnglish
                loReport.ReportClientDocument.LocaleID = DataDefModel.CeLocale.ceLocaleEnglish
                loReport.ReportClientDocument.ProductLocaleID = DataDefModel.CeLocale.ceLocaleEnglish
            ElseIf loReport IsNot Nothing AndAlso R_GlobalVar.ReportLanguage = eCulture.Indonesian Then
                loReport.ReportClientDocument.PreferredViewingLocaleID = DataDefModel.CeLocale.ceLocaleIndonesian
                loReport.ReportClientDocument.LocaleID = DataDefModel.CeLocale.ceLocaleIndonesian
                loReport.ReportClientDocument.ProductLocaleID = DataDefModel.CeLocale.ceLocaleIndonesian
            ElseIf loReport IsNot Nothing AndAlso R_GlobalVar.ReportLanguage = eCulture.Japanese Then
                loReport.ReportClientDocument.PreferredViewingLocaleID = DataDefModel.CeLocale.ceLocaleJapanese
                loReport.ReportClientDocument.LocaleID = DataDefModel.CeLocale.ceLocaleJapanese
                loReport.ReportClientDocument.ProductLocaleID = DataDefModel.CeLocale.ceLocaleJapanese
            End If

            If loReport IsNot Nothing Then
                ' The main data comes back by reference from R_GetData; leaving it as Nothing ends
                ' the run with EFC006.
                _GetDataForReport(loData)
                If loData IsNot Nothing Then
                    If loData.count > 0 OrElse _lShowReportWithNoData Then
                        loReport.SetDataSource(loData)
                        ' Each subreport that has at least one table gets its own data from
                        ' R_GetSubReportData by name. One with a second table may also get
                        ' language data for its table at index 1; Nothing skips that table, and an
                        ' empty list raises EFC008. Subreports with no tables get only the format
                        ' pass.
                        If loReport.Subreports.Count > 0 Then
                            For Each loSubReport In loReport.Subreports
                                ' Reset for each subreport, so a handler that ignores a name hands
                                ' back Nothing rather than the previous subreport's data.
                                loSubData = Nothing
                                loSubLanguageData = Nothing
                                If loSubReport.Database.Tables.Count > 0 Then
                                    _GetDataForSubReport(loSubData, loSubReport.Name)
                                    loSubReport.SetDataSource(loSubData)
                                    If loSubReport.Database.Tables.Count > 1 Then
                                        _SetSubLanguageData(loSubLanguageData, loSubReport.Name)
                                        If loSubLanguageData IsNot Nothing Then
                                            If loSubLanguageData.Count = 0 Then Throw New Exception(R_ExternalException.R_GetClassError("EFC008", "", "", "").ErrDescp)
                                            loSubReport.Database.Tables(1).SetDataSource(loSubLanguageData)
                                        End If
                                    End If
                                End If
                                ' Formats this subreport's fields; the main report's fields are
                                ' formatted later, in the chosen branch or export helper.
                                _SettingReportFormat(loReport, loSubReport.Name)
                            Next
                        End If

                        ' Raised after all data is bound, so a handler can pick the output from
                        ' the loaded data; its ByRef change drives the Select below.
                        _SetCrystalOutputOption(leOutput)
                        ' When returned, language data goes to the main report's second table
                        ' (index 1) in every branch; Nothing means no language table is bound.
                        _SetLanguageData(loLanguageData)

                        Select Case leOutput
                            Case R_eCrystalOutputOption.View
                                loForm = New R_CrystalForm()
                                loReportObj = loReport
                                If loForm IsNot Nothing Then
                                    If loLanguageData IsNot Nothing Then
                                        ' Only the View branch rejects an empty language list
                                        ' (EFC010). Every branch rejects a report that has just
                                        ' one table when language data is given (EFC011).
                                        If loLanguageData.Count = 0 Then Throw New Exception(R_ExternalException.R_GetClassError("EFC010", "", "", "").ErrDescp)
                                        If loReport.Database.Tables.Count = 1 Then Throw New Exception(R_ExternalException.R_GetClassError("EFC011", "", "", "").ErrDescp)
                                        loReport.Database.Tables(1).SetDataSource(loLanguageData)
                                    End If
                                    loForm._SetPopupOwner(_oParentForm)
                                    loForm.StartPosition = FormStartPosition.CenterScreen
                                    If Not String.IsNullOrEmpty(_cReportTitle) Then loForm.Text = _cReportTitle
                                    loForm.sShowExportButton(_ShowExportButton)
                                    loForm.sShowPrintButton(_ShowPrintButton)
                                    loForm.sEnableDrillDown(_EnableDrillDown)
                                    ' Parameters, subreport parameters and main-report formats are
                                    ' applied after all data sources are set and just before the
                                    ' viewer receives the document.
                                    _SetParameterForReport(loReportObj)
                                    _SetParameterForSubReport(loReport)
                                    _SettingReportFormat(loReport, "")
                                    ' Hands the document to the viewer with the Print form model
                                    ' and _oButton. From here the viewer uses the document, which
                                    ' is why llShown keeps the cleanup below from closing it.
                                    DirectCast(loForm, R_IFormBase)._InitFromMaster(loReportObj, R_eFormModel.Print, _oButton, Nothing)
                                    loForm.Show()
                                    llShown = True
                                End If

                            Case R_eCrystalOutputOption.Print
                                If loLanguageData IsNot Nothing Then
                                    If loReport.Database.Tables.Count = 1 Then Throw New Exception(R_ExternalException.R_GetClassError("EFC011", "", "", "").ErrDescp)
                                    loReport.Database.Tables(1).SetDataSource(loLanguageData)
                                End If
                                ' The Print branch does not go through the export helpers, so
                                ' parameters and formats are applied here instead.
                                _SetParameterForReport(loReport)
                                _SetParameterForSubReport(loReport)
                                _SettingReportFormat(loReport, "")
                                If _CrystalOption IsNot Nothing Then
                                    ' With an option object, the printer name, copies, collation
                                    ' and page range all come from it, and no dialog is shown even
                                    ' when R_ShowPrinterOption is True.
                                    loReport.PrintOptions.PrinterName = _CrystalOption.R_PrinterName
                                    With _CrystalOption
                                        loReport.PrintToPrinter(.R_PrinterNumberCopies, .R_PrinterCollate, .R_PrinterFromPage, .R_PrinterToPage)
                                    End With
                                Else
                                    If _ShowPrinterOption Then
                                        ' On OK, R_PrintDialogResult is raised before printing,
                                        ' with the dialog's printer, copies, collation and pages.
                                        ' On Cancel, the event is raised with Cancel and nothing
                                        ' is printed.
                                        loPrintDialog = New System.Windows.Forms.PrintDialog()
                                        If loPrintDialog.ShowDialog() = DialogResult.OK Then
                                            RaiseEvent R_PrintDialogResult(DialogResult.OK)
                                            loReport.PrintOptions.PrinterName = loPrintDialog.PrinterSettings.PrinterName
                                            With loPrintDialog.PrinterSettings
                                                loReport.PrintToPrinter(.Copies, .Collate, .FromPage, .ToPage)
                                            End With
                                        Else
                                            RaiseEvent R_PrintDialogResult(DialogResult.Cancel)
                                        End If
                                        loPrintDialog.Dispose()
                                    Else
                                        ' With neither an option object nor the dialog, one
                                        ' uncollated copy goes to the document's current printer,
                                        ' with page arguments 0 and 0.
                                        loReport.PrintToPrinter(1, False, 0, 0)
                                    End If
                                End If

                            Case R_eCrystalOutputOption.PDF
                                If loLanguageData IsNot Nothing Then
                                    If loReport.Database.Tables.Count = 1 Then Throw New Exception(R_ExternalException.R_GetClassError("EFC011", "", "", "").ErrDescp)
                                    loReport.Database.Tables(1).SetDataSource(loLanguageData)
                                End If
                                ' Routes by R_UserAndFileName. When it is blank, _CrystalRptToFile
                                ' writes the PDF to R_ExportFileFullName. Otherwise
                                ' _CrystalRptToPdf writes into the temporary folder, and its
                                ' returned path becomes R_PdfFilePath; for example, u7_sales sets
                                ' R_PdfFilePath to the temporary path plus u7_sales.pdf.
                                If String.IsNullOrWhiteSpace(R_UserAndFileName) Then _CrystalRptToFile(loData, loReport) Else _cPdfPath = _CrystalRptToPdf(loData, loReport)

                            Case R_eCrystalOutputOption.Crystal
                                If loLanguageData IsNot Nothing Then
                                    If loReport.Database.Tables.Count = 1 Then Throw New Exception(R_ExternalException.R_GetClassError("EFC011", "", "", "").ErrDescp)
                                    loReport.Database.Tables(1).SetDataSource(loLanguageData)
                                End If
                                ' Crystal output always goes through R_ExportFileFullName; unlike
                                ' PDF, there is no temporary-folder route.
                                _CrystalRptToFile(loData, loReport)
                        End Select
                    Else
                        ' Reached only when Count is not above zero and the flag is False, so this
                        ' always throws the trimmed R_NoDataMessage.
                        If Not _lShowReportWithNoData Then Throw New Exception(_cNodataMessage.Trim())
                    End If
                Else
                    Throw New Exception(R_ExternalException.R_GetClassError("EFC006", "", "", "").ErrDescp)
                End If
            Else
                ' Reached when an R_InstantiateReport handler set the document to Nothing.
                Throw New Exception(R_ExternalException.R_GetClassError("EFC012", "", "", "").ErrDescp)
            End If
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        ' Runs on every path, before errors are shown or thrown. When the handler replaced the
        ' document, including with Nothing, the original is disposed. When it was not replaced,
        ' the document is closed and disposed unless the viewer was shown with it.
        If loOriginalReport IsNot loReport Then
            loOriginalReport.Dispose()
        ElseIf Not llShown Then
            loOriginalReport.Close()
            loOriginalReport.Dispose()
        End If

        ' When R_ReportForm is Nothing the collected errors are thrown, so callers without a form
        ' must catch them.
        If loEx.Haserror Then
            If _oParentForm IsNot Nothing Then
                _oParentForm.R_DisplayException(loEx)
            Else
                loEx.ThrowExceptionIfErrors()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raises R_Prepare with a cancel flag and an error list that the handler may fill. The run
    ''' continues only when the flag stays False, the list stays empty and the handler does not
    ''' throw. Errors are reported here; with no form set, the thrown errors are caught by
    ''' R_GetReport and thrown again from there.
    ''' </summary>
    Private Function _Prepare() As Boolean
        Dim llCancel As Boolean
        Dim llReturn As Boolean = True
        Dim loEx As New R_Exception()
        llCancel = False

        Try
            RaiseEvent R_Prepare(llCancel, loEx)
            ' A handler can stop the run quietly by setting the flag, or with a message by adding
            ' to the list; both return False.
            If llCancel OrElse loEx.ErrorList.Count > 0 Then
                llReturn = False
            End If
        Catch ex As Exception
            llReturn = False
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then If _oParentForm IsNot Nothing Then _oParentForm.R_DisplayException(loEx) Else loEx.ThrowExceptionIfErrors()
        Return llReturn
    End Function

    ''' <summary>
    ''' ByRef lets a handler's new document, or Nothing, reach R_GetReport; with no handler, the
    ''' empty document created there is kept.
    ''' </summary>
    Private Sub _InstantiateReport(ByRef poReportDoc As ReportDocument)
        RaiseEvent R_InstantiateReport(poReportDoc)
    End Sub

    ''' <summary>
    ''' ByVal here means a handler that assigns a new document to its ByRef argument changes only
    ''' this call's copy; changes to the document's own parameters do reach the caller.
    ''' </summary>
    Private Sub _SetParameterForReport(ByVal poReportDocument As ReportDocument)
        RaiseEvent R_SetParameter(poReportDocument)
    End Sub

    ''' <summary>
    ''' Raises R_SetSubReportParameter once per subreport, passing the main document and the
    ''' subreport's name, so handlers set subreport parameters through the main document; with no
    ''' subreports, nothing is raised.
    ''' </summary>
    Private Sub _SetParameterForSubReport(ByVal poMainReportDocument As ReportDocument)
        Dim loSubReport As ReportDocument
        For Each loSubReport In poMainReportDocument.Subreports
            RaiseEvent R_SetSubReportParameter(poMainReportDocument, loSubReport.Name)
        Next
    End Sub

    ''' <summary>
    ''' ByRef in both this wrapper and the event, so the object a handler assigns is the object
    ''' R_GetReport binds.
    ''' </summary>
    Private Sub _GetDataForReport(ByRef poData As Object)
        RaiseEvent R_GetData(poData)
    End Sub

    Private Sub _GetDataForSubReport(ByRef poData As Object, ByVal pcSubReportName As String)
        RaiseEvent R_GetSubReportData(poData, pcSubReportName)
    End Sub

    Private Sub _SetCrystalOutputOption(ByRef peCrystalOutputOption As R_eCrystalOutputOption)
        RaiseEvent R_SetOutputOption(peCrystalOutputOption)
    End Sub

    Private Sub _SetLanguageData(ByRef poData As Object)
        RaiseEvent R_SetLanguageData(poData)
    End Sub

    Private Sub _SetSubLanguageData(ByRef poData As Object, ByVal pcSubReportName As String)
        RaiseEvent R_SetSubReportLanguageData(poData, pcSubReportName)
    End Sub

    ''' <summary>
    ''' Rewrites the format of date, date-time, time and number fields so they follow the current
    ''' thread culture. It works on the main report when pcSubReport is blank, or on the named
    ''' subreport otherwise. Each matching field gets a fresh FieldFormat with system defaults off,
    ''' filled from the culture and R_DateTimeFormat, then copied onto the field and applied with
    ''' the controller's Modify.
    ''' </summary>
    Private Sub _SettingReportFormat(ByRef poReport As ReportDocument, Optional ByVal pcSubReport As String = "")
        Dim loClientDoc As ClientDoc.ISCDReportClientDocument = poReport.ReportClientDocument
        Dim loReportObjects As ReportDefModel.ReportObjects
        Dim loSubReportDoc As Controllers.SubreportClientDocument = Nothing
        Dim loReportObject As ReportDefModel.ReportObject
        Dim loFieldObject As ReportDefModel.ISCRFieldObject
        Dim loFieldFormat As ReportDefModel.FieldFormat
        Dim loNewFieldObject As ReportDefModel.ISCRFieldObject
        Dim loDateTimeFormat As Globalization.DateTimeFormatInfo
        Dim loTimeFormat As Globalization.DateTimeFormatInfo
        Dim loNumberFormat As Globalization.NumberFormatInfo

        Try
            If Not String.IsNullOrWhiteSpace(pcSubReport) Then
                ' Subreport objects are reached through the subreport's own client document, and
                ' the Modify below uses that document's controller rather than the main one.
                loSubReportDoc = poReport.ReportClientDocument.SubreportController.GetSubreport(pcSubReport)
                loReportObjects = loSubReportDoc.ReportDefController.ReportObjectController.GetReportObjectsByKind(ReportDefModel.CrReportObjectKindEnum.crReportObjectKindField)
            Else
                loReportObjects = loClientDoc.ReportDefController.ReportObjectController.GetReportObjectsByKind(ReportDefModel.CrReportObjectKindEnum.crReportObjectKindField)
            End If

            For Each loReportObject In loReportObjects
                ' Field objects of other value types, such as strings, keep their existing format.
                If loReportObject IsNot Nothing And loReportObject.Kind = ReportDefModel.CrReportObjectKindEnum.crReportObjectKindField Then
                    loFieldObject = CType(loReportObject, ReportDefModel.ISCRFieldObject)
                    If loFieldObject.FieldValueType = DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeDateField Or loFieldObject.FieldValueType = DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeDateTimeField Or loFieldObject.FieldValueType = DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeNumberField Or loFieldObject.FieldValueType = DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeTimeField Then
                        ' The same object as loFieldObject; the new format is copied onto it
                        ' before Modify is called with both.
                        loNewFieldObject = CType(loReportObject, ReportDefModel.ISCRFieldObject)
                        loFieldFormat = New ReportDefModel.FieldFormat
                        ' Turned off so the explicit settings below are used rather than system
                        ' defaults.
                        loFieldFormat.CommonFormat.EnableSystemDefault = False

                        If loFieldObject.FieldValueType = DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeDateField Or loFieldObject.FieldValueType = DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeDateTimeField Then
                            ' Only date-only and time-only orders are carried over; any other
                            ' order, such as date and time together, is not set on the new format
                            ' by this code.
                            If loFieldObject.FieldFormat.DateTimeFormat.DateTimeOrder = ReportDefModel.CrDateTimeOrderEnum.crDateTimeOrderDateOnly Then
                                loFieldFormat.DateTimeFormat.DateTimeOrder = ReportDefModel.CrDateTimeOrderEnum.crDateTimeOrderDateOnly
                            ElseIf loFieldObject.FieldFormat.DateTimeFormat.DateTimeOrder = ReportDefModel.CrDateTimeOrderEnum.crDateTimeOrderTimeOnly Then
                                ' A time-only date-time field takes its separators and AM/PM
                                ' strings from the culture, and seconds are always hidden.
                                loDateTimeFormat = Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat
                                loFieldFormat.DateTimeFormat.DateTimeOrder = ReportDefModel.CrDateTimeOrderEnum.crDateTimeOrderTimeOnly
                                R_DateTimeFormat.R_GetFormatTimeEnum(Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortTimePattern)
                                loFieldFormat.TimeFormat.HourMinuteSeparator = loDateTimeFormat.TimeSeparator
                                loFieldFormat.TimeFormat.MinuteSecondSeparator = loDateTimeFormat.TimeSeparator
                                loFieldFormat.TimeFormat.AMString = loDateTimeFormat.AMDesignator
                                loFieldFormat.TimeFormat.PMString = loDateTimeFormat.PMDesignator
                                ' Hour style, minute style and time base are read from
                                ' R_DateTimeFormat after the short time pattern call. HalfDay maps
                                ' to a 12-hour base and any other value to 24-hour.
                                loFieldFormat.TimeFormat.HourFormat = IIf(R_DateTimeFormat.R_HourEnum = R_HourFormat.NumericHour, ReportDefModel.CrHourFormatEnum.crHourFormatNumericHour, ReportDefModel.CrHourFormatEnum.crHourFormatNoLeadingZeroNumericHour)
                                loFieldFormat.TimeFormat.MinuteFormat = IIf(R_DateTimeFormat.R_MinuteEnum = R_MinuteFormat.NumericMinute, ReportDefModel.CrMinuteFormatEnum.crMinuteFormatNumericMinute, ReportDefModel.CrMinuteFormatEnum.crMinuteFormatNoLeadingZeroNumericMinute)
                                loFieldFormat.TimeFormat.SecondFormat = ReportDefModel.CrSecondFormatEnum.crSecondFormatNoSecond
                                loFieldFormat.TimeFormat.TimeBase = IIf(R_DateTimeFormat.R_TimeBaseEnum = R_TimeBaseFormat.HalfDay, ReportDefModel.CrTimeBaseEnum.crTimeBase12Hour, ReportDefModel.CrTimeBaseEnum.crTimeBase24Hour)
                            End If

                            ' The date parts below are read from R_DateTimeFormat right after this
                            ' call with the culture's short date pattern. They are set even for
                            ' time-only fields, since this step sits outside the order test.
                            R_DateTimeFormat.R_GetFormatDateEnum(Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern)
                            loFieldFormat.DateFormat.DayFormat = IIf(R_DateTimeFormat.R_DayEnum = R_DayFormat.LeadingZeroNumericDay, DayFormat.LeadingZeroNumericDay, DayFormat.NumericDay)
                            ' Month maps three ways: leading-zero numeric, short month name, or
                            ' otherwise plain numeric. Days map to leading-zero or plain numeric,
                            ' and years to short or long.
                            loFieldFormat.DateFormat.MonthFormat = IIf(R_DateTimeFormat.R_MonthEnum = R_MonthFormat.LeadingZeroNumericMonth, MonthFormat.LeadingZeroNumericMonth, IIf(R_DateTimeFormat.R_MonthEnum = R_MonthFormat.ShortMonth, MonthFormat.ShortMonth, MonthFormat.NumericMonth))
                            loFieldFormat.DateFormat.YearFormat = IIf(R_DateTimeFormat.R_YearEnum = R_YearFormat.ShortYear, YearFormat.ShortYear, YearFormat.LongYear)
                            ' Both separators are the same: a hyphen when R_SeparatorFormat is
                            ' Hyphen, and a slash for any other value.
                            loFieldFormat.DateFormat.DateFirstSeparator = IIf(R_DateTimeFormat.R_SeparatorFormat = R_DateSeparator.Hyphen, "-", "/")
                            loFieldFormat.DateFormat.DateSecondSeparator = IIf(R_DateTimeFormat.R_SeparatorFormat = R_DateSeparator.Hyphen, "-", "/")
                            ' Day-month-year and month-day-year map directly, and any other order
                            ' becomes year-month-day. Example: DayMonthYear with leading zeros, a
                            ' hyphen and a long year gives the dd-MM-yyyy layout.
                            loFieldFormat.DateFormat.DateOrder = IIf(R_DateTimeFormat.R_OrderFormat = R_DateOrder.DayMonthYear, ReportDefModel.CrDateOrderEnum.crDateOrderDayMonthYear, IIf(R_DateTimeFormat.R_OrderFormat = R_DateOrder.MonthDayYear, ReportDefModel.CrDateOrderEnum.crDateOrderMonthDayYear, ReportDefModel.CrDateOrderEnum.crDateOrderYearMonthDay))
                        End If

                        ' Pure time fields get the same time settings as time-only date-time
                        ' fields above.
                        If loFieldObject.FieldValueType = DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeTimeField Then
                            loTimeFormat = Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat
                            R_DateTimeFormat.R_GetFormatTimeEnum(Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortTimePattern)
                            loFieldFormat.TimeFormat.HourMinuteSeparator = loTimeFormat.TimeSeparator
                            loFieldFormat.TimeFormat.MinuteSecondSeparator = loTimeFormat.TimeSeparator
                            loFieldFormat.TimeFormat.AMString = loTimeFormat.AMDesignator
                            loFieldFormat.TimeFormat.PMString = loTimeFormat.PMDesignator
                            loFieldFormat.TimeFormat.HourFormat = IIf(R_DateTimeFormat.R_HourEnum = R_HourFormat.NumericHour, ReportDefModel.CrHourFormatEnum.crHourFormatNumericHour, ReportDefModel.CrHourFormatEnum.crHourFormatNoLeadingZeroNumericHour)
                            loFieldFormat.TimeFormat.MinuteFormat = IIf(R_DateTimeFormat.R_MinuteEnum = R_MinuteFormat.NumericMinute, ReportDefModel.CrMinuteFormatEnum.crMinuteFormatNumericMinute, ReportDefModel.CrMinuteFormatEnum.crMinuteFormatNoLeadingZeroNumericMinute)
                            loFieldFormat.TimeFormat.SecondFormat = ReportDefModel.CrSecondFormatEnum.crSecondFormatNoSecond
                            loFieldFormat.TimeFormat.TimeBase = IIf(R_DateTimeFormat.R_TimeBaseEnum = R_TimeBaseFormat.HalfDay, ReportDefModel.CrTimeBaseEnum.crTimeBase12Hour, ReportDefModel.CrTimeBaseEnum.crTimeBase24Hour)
                        End If

                        If loFieldObject.FieldValueType = DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeNumberField Then
                            ' Example: a culture with comma decimals, dot grouping and two decimal
                            ' digits shows 1234.5 as 1.234,50; zero values print as 0.
                            loNumberFormat = Threading.Thread.CurrentThread.CurrentCulture.NumberFormat
                            loFieldFormat.NumericFormat.DecimalSymbol = loNumberFormat.NumberDecimalSeparator
                            loFieldFormat.NumericFormat.NDecimalPlaces = loNumberFormat.NumberDecimalDigits
                            loFieldFormat.NumericFormat.ThousandsSeparator = True
                            loFieldFormat.NumericFormat.ThousandSymbol = loNumberFormat.NumberGroupSeparator
                            loFieldFormat.NumericFormat.ZeroValueString = "0"
                        End If

                        CType(loFieldFormat, ReportDefModel.ISCRFieldFormat).CopyTo(loNewFieldObject.FieldFormat, True)

                        If Not String.IsNullOrWhiteSpace(pcSubReport) Then
                            ' The change is applied through the controller matching where the
                            ' objects were read: the subreport's for a named subreport, the main
                            ' document's otherwise.
                            If loSubReportDoc IsNot Nothing Then loSubReportDoc.ReportDefController.ReportObjectController.Modify(loFieldObject, loNewFieldObject)
                        Else
                            poReport.ReportClientDocument.ReportDefController.ReportObjectController.Modify(loFieldObject, loNewFieldObject)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' Callers receive a plain Exception carrying only the original message. R_GetReport
            ' and the export helpers add it to their error list for display or rethrow.
            Throw New Exception(ex.Message)
        End Try
    End Sub

End Class
