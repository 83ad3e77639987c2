' Hosts a pivot grid and a linked chart, lets the user save, load, update and delete layout
' templates through the pivot WCF service, and exports the grid to Excel or PDF.
' R_Init_From_Master is the entry point: it stores the session fields, picks the template to apply
' through the template drop-down control, configures the chart, loads the layout and finally
' creates the exporter. fSetDataToPivot supplies the rows, and the toggle handlers change totals
' and header layout on the live grid. goPivotPar is the shared record of the current template.
' Every path that sets it repeats the same ownership test, which enables or disables the update
' and delete buttons.
Option Compare Text

Imports Telerik.Pivot.Core
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.Localization
Imports Telerik.WinControls.UI.Localization
Imports Telerik.WinControls.Enumerations
Imports Telerik.WinControls.UI.Export
Imports Telerik.Charting

Imports R_Common
Imports TallaTec.R_ServiceClientWrapper

Imports System.ServiceModel

Public Class R_PivotForm
    Inherits R_FormBase

    ''' <summary>
    ''' Created once and reused. fSetDataToPivot only replaces its ItemsSource, so the grid keeps
    ''' the same provider instance between data loads.
    ''' </summary>
    Private goDataSourceProvider As LocalDataSourceProvider = New LocalDataSourceProvider
    ''' <summary>
    ''' gcCompanyId, gcCurrentUser and gcProgramId are copied, trimmed, from the init parameter.
    ''' Init mode overwrites gcCurrentUser with "SYSTEM".
    ''' </summary>
    Private gcCompanyId As String = ""
    Private gcCurrentUser As String = ""
    Private gcProgramId As String = ""
    ''' <summary>
    ''' Controls whether the broadcast checkbox is enabled. Init mode forces it to True, and it is
    ''' passed on to the save form.
    ''' </summary>
    Private glCurrentUserBroadcast As Boolean = False
    ''' <summary>
    ''' True only when the "R_InitPivot" app setting equals "INITIALIZE". In that mode the template
    ''' button groups stay disabled and the after-save handler does not refresh the list.
    ''' </summary>
    Private glInitPivot As Boolean = False
    ''' <summary>
    ''' The template currently applied. It stays Nothing when no template was passed and the list
    ''' could not supply one. The update and delete handlers read its fields directly.
    ''' </summary>
    Private goPivotPar As R_Common.R_PivotPar
    ''' <summary>
    ''' Relative service address passed to every R_GetServiceClient call in this class.
    ''' </summary>
    Private Const C_ServiceName As String = "Helper/R_PivotService.svc"
    ''' <summary>
    ''' Assigned only at the very end of R_Init_From_Master. If init fails earlier it remains
    ''' Nothing, and _ExportToExcel then fails inside its Try and reports the error.
    ''' </summary>
    Private loExporter As PivotExportToExcelML

    Private _OwnerForm As R_FormBase = Nothing
    Friend Property R_OwnerForm As R_FormBase
        Get
            Return _OwnerForm
        End Get
        Set(value As R_FormBase)
            _OwnerForm = value
        End Set
    End Property

    ''' <summary>
    ''' The localization provider is shared and static. It is assigned before InitializeComponent so
    ''' the pivot controls built there already use R_RadPivotLocalization for their texts.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.

        Telerik.WinControls.Localization.LocalizationProvider(Of PivotGridLocalizationProvider).CurrentProvider = New R_RadPivotLocalization

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' ItemsSource is set first and the provider is then reassigned to the grid, so the grid
    ''' re-reads the new rows. Any source accepted by LocalDataSourceProvider can be passed.
    ''' </summary>
    Friend Sub fSetDataToPivot(poData As Object)

        goDataSourceProvider.ItemsSource = poData
        rrpgPivot.DataProvider = goDataSourceProvider

    End Sub

    ''' <summary>
    ''' Turning these radio buttons On raises their ToggleStateChanged handlers. As a result, row
    ''' grand totals and row subtotals start at Last, and column grand totals and column subtotals
    ''' start at None.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        rrrbRGTLast.ToggleState = ToggleState.On
        rrrbRSTLast.ToggleState = ToggleState.On
        rrrbCGTNone.ToggleState = ToggleState.On
        rrrbCSTNone.ToggleState = ToggleState.On

        ' Best-fit runs after the totals positions are set, so column widths and row header sizes
        ' match the layout that results from them.
        rrpgPivot.PivotGridElement.BestFitHelper.BestFitColumns()
        rrpgPivot.PivotGridElement.BestFitHelper.BestFitRowHeaders()

    End Sub

    ''' <summary>
    ''' Runs when the save popup closes. After an OK outside init mode, it reloads the template list
    ''' for the saved key, selects the saved template, applies its layout from the service and
    ''' re-evaluates the button states.
    ''' </summary>
    Private Sub rpuSave_R_After_Open_Form(poPopUpResult As DialogResult, poPopUpEntityResult As Object) Handles rpuSave.R_After_Open_Form
        Dim loEx As New R_Exception
        Dim loPar As R_Common.R_PivotPar
        Dim loClient As R_PivotServiceClient = R_GetServiceClient(Of IR_PivotService, R_PivotServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        Dim loParMaster As R_Common.R_PivotPar
        Try

            If poPopUpResult = Windows.Forms.DialogResult.OK AndAlso glInitPivot = False Then

                ' Reset to the state where no owned template is selected. The ownership test below
                ' may re-enable update and delete.
                rrgbLoadTemplate.Enabled = True
                rrgbUpdateTemplate.Enabled = False
                rrgbDeleteTemplate.Enabled = False

                loPar = DirectCast(poPopUpEntityResult, R_Common.R_PivotPar)

                ' R_LoadPivotTemplate fills the drop-down for the key in loPar. R_GetCurrentData
                ' returns the selected entry, and Nothing means no entry is available, which leads
                ' to the EFC014 error below.
                R_PivotTemplateDropDownListUC1.R_LoadPivotTemplate(loPar)
                loParMaster = R_PivotTemplateDropDownListUC1.R_GetCurrentData()

                If (IsNothing(loParMaster) = False) Then

                    goPivotPar = loPar
                    R_PivotTemplateDropDownListUC1.R_SetCurrentData(goPivotPar)

                    ' The layout bytes come from the service's copy of the template rather than
                    ' from the popup result, and LoadLayout deserializes them into the grid.
                    Dim loPivot As R_Common.R_PivotPar = loClient.Svc_R_LoadPivotTemplate(goPivotPar)
                    rrpgPivot.LoadLayout(New IO.MemoryStream(loPivot.OTEMPLATE_DATA))

                    ' Ownership test. Update and delete are enabled only when the template has a
                    ' non-blank owner that is not "SYSTEM" and equals the current user. Option
                    ' Compare Text makes these comparisons case-insensitive, so "admin" and
                    ' "ADMIN" count as the same owner.
                    If String.IsNullOrEmpty(goPivotPar.CUSER_ID.Trim) OrElse goPivotPar.CUSER_ID = "SYSTEM" OrElse goPivotPar.CUSER_ID <> gcCurrentUser Then
                        rrgbUpdateTemplate.Enabled = False
                        rrgbDeleteTemplate.Enabled = False
                    Else
                        rrgbUpdateTemplate.Enabled = True
                        rrgbDeleteTemplate.Enabled = True
                    End If

                    rrccbBroadcast.Checked = goPivotPar.LTEMPLATE_BROADCAST

                Else
                    ' Raised as an exception so the catch below collects it into loEx. It is then
                    ' shown once, after the client is closed.
                    Throw New Exception(R_ExternalException.R_GetClassError("EFC014", "", "", "").ErrDescp)
                End If

            End If

        Catch ex As FaultException(Of R_Common.R_ServiceExceptions)
            ' A typed service fault carries a list of errors, and each one is merged into loEx
            ' rather than added as a single entry.
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As FaultException
            loEx.Add(ex)
        Catch ex As Exception
            loEx.Add(ex)
        Finally
            ' The Finally closes the client on success, on failure and on early exit alike.
            R_CloseServiceClient(loClient)
        End Try

        If loEx.Haserror Then R_DisplayException(loEx)

    End Sub

    ''' <summary>
    ''' Runs before the save popup opens. It passes the session fields plus a new R_PivotPar holding
    ''' the serialized current layout, and no CTEMPLATE_ID is set here. The framework then opens
    ''' poTargetForm with poParameter.
    ''' </summary>
    Private Sub rpuSave_R_Before_Open_Form(ByRef poTargetForm As TallaTec.R_FormBase, ByRef poParameter As Object) Handles rpuSave.R_Before_Open_Form
        Dim loPivotPar As R_Common.R_PivotPar
        Dim loMs As IO.MemoryStream


        poParameter = New R_PivotFormPar

        With DirectCast(poParameter, R_PivotFormPar)
            .CCOMPANY_ID = Me.gcCompanyId
            .CCURRENT_USER = Me.gcCurrentUser
            .CPROGRAM_ID = Me.gcProgramId
            .LCURRENT_USER_BROADCAST = Me.glCurrentUserBroadcast

            loMs = New IO.MemoryStream

            ' SaveLayout writes the grid's current layout into the stream. ToArray copies the
            ' whole buffer regardless of the stream position.
            rrpgPivot.SaveLayout(loMs)


            loPivotPar = New R_Common.R_PivotPar
            loPivotPar.CCOMPANY_ID = gcCompanyId
            loPivotPar.CUSER_ID = gcCurrentUser
            loPivotPar.CPROGRAM_ID = gcProgramId
            ' The broadcast flag is taken from the checkbox, not from glCurrentUserBroadcast,
            ' which only controls whether the checkbox can be changed.
            loPivotPar.LTEMPLATE_BROADCAST = rrccbBroadcast.Checked
            loPivotPar.OTEMPLATE_DATA = loMs.ToArray
            loPivotPar.CBY = gcCurrentUser

            .OPIVOT_PAR = loPivotPar

        End With

        poTargetForm = New R_PivotFormSave()

    End Sub

    ''' <summary>
    ''' Writes the grid to an .xls file in an ExportExcel folder under the current working
    ''' directory, creating the folder when needed. It returns the full path without its extension.
    ''' On any error it shows the error and, because no Return is reached, returns Nothing.
    ''' </summary>
    Private Function _ExportToExcel() As String
        Dim loEx As New R_Exception
        Dim lcPath As String
        Dim lcDirectory As String

        Try
            lcDirectory = System.IO.Path.Combine(System.IO.Directory.GetCurrentDirectory, "ExportExcel")

            If System.IO.Directory.Exists(lcDirectory) = False Then
                System.IO.Directory.CreateDirectory(lcDirectory)
            End If


            ' The name has one-second resolution. For example, an export at 09:30:05 yields
            ' "Pivot-" plus the date, then "-093005.xls"; HH is the 24-hour clock.
            lcPath = System.IO.Path.Combine(lcDirectory, "Pivot-" + Now.ToString("yyyyMMdd-HHmmss").Trim + ".xls")

            loExporter.SheetName = "Exported From Pivot"
            loExporter.ExportVisualSettings = True
            loExporter.RunExport(lcPath)

            ' The path is rebuilt without ".xls" so the PDF export can append ".xls" or ".pdf" to
            ' the same base name.
            Dim lcResult As String = System.IO.Path.Combine(lcDirectory, System.IO.Path.GetFileNameWithoutExtension(lcPath))

            Return lcResult

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then R_DisplayException(loEx)

    End Function

    ''' <summary>
    ''' Looks up a localized message by its resource ID in the "TallaTec_msgrsc" resource set,
    ''' located through the resources class type.
    ''' </summary>
    Private Function GetResources(pcResID As String) As String

        GetResources = R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), pcResID, Nothing, "TallaTec_msgrsc")

    End Function

    Private Sub rrbExportToExcel_Click(sender As Object, e As EventArgs) Handles rrbExportToExcel.Click

        ' Nothing is returned only on failure, after the error was already displayed, so the
        ' completion message appears only on success.
        If _ExportToExcel() IsNot Nothing Then
            R_RadMessageBox.Show(GetResources("_ExportExcelCompleted"))
        End If

    End Sub

    ''' <summary>
    ''' Exports to .xls first, opens that file in a COM-automated Excel instance, saves it as a PDF
    ''' with the same base name, closes and quits Excel, then deletes the intermediate .xls so only
    ''' the PDF remains.
    ''' </summary>
    Private Sub btnExportPDF_Click(sender As Object, e As EventArgs) Handles btnExportPDF.Click
        Dim loEx As New R_Exception


        Try
            ' Late-bound creation through the "Excel.Application" ProgID. It throws when Excel is
            ' not installed, and the catch below reports that.
            Dim loExcel = DirectCast(CreateObject("Excel.Application"), Microsoft.Office.Interop.Excel.Application)
            Dim lcResult As String


            ' Turns off screen redraw in the automated Excel instance while the workbook is opened
            ' and exported.
            loExcel.ScreenUpdating = False
            lcResult = _ExportToExcel()

            Dim loWorkbook As Microsoft.Office.Interop.Excel.Workbook

            loWorkbook = loExcel.Workbooks.Open(lcResult + ".xls", False, False)

            ' The arguments are PDF type, output path, standard quality, include document
            ' properties, ignore print areas, all pages (From and To are Missing), and do not open
            ' the PDF afterwards.
            loWorkbook.ExportAsFixedFormat(Microsoft.Office.Interop.Excel.XlFixedFormatType.xlTypePDF, _
                                           lcResult + ".pdf", _
                                           Microsoft.Office.Interop.Excel.XlFixedFormatQuality.xlQualityStandard, _
                                           True, _
                                           True, _
                                           Type.Missing, _
                                           Type.Missing, _
                                           False)


            ' Closes without saving, because the workbook was only opened to be converted.
            loWorkbook.Close(False)
            loExcel.Quit()

            If System.IO.File.Exists(lcResult + ".xls") Then
                System.IO.File.Delete(lcResult + ".xls")
            End If

            R_RadMessageBox.Show(GetResources("_ExportPdfCompleted"))
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then R_DisplayException(loEx)

    End Sub

    ''' <summary>
    ''' Runs after each chart regeneration. Series of any type other than Bar are stacked, and Bar
    ''' series keep their default combine mode.
    ''' </summary>
    Private Sub ChartDataProvider_UpdateCompleted(sender As Object, e As EventArgs)
        If rrpgPivot.ChartDataProvider.GeneratedSeriesType <> GeneratedSeriesType.Bar Then
            For Each series As CartesianSeries In rrcvPivot.Series
                series.CombineMode = Telerik.Charting.ChartSeriesCombineMode.Stack
            Next
        End If
    End Sub

    ''' <summary>
    ''' Called by the framework with an R_PivotFormPar. It sets the dock rules, reads init mode,
    ''' stores the session fields, chooses the template, builds the chart axes and provider
    ''' settings, loads the layout, binds the chart and creates the exporter, in that order.
    ''' </summary>
    Private Sub R_PivotForm_R_Init_From_Master(poParameter As Object) Handles Me.R_Init_From_Master
        Dim loEx As New R_Exception
        Dim loClient As R_PivotServiceClient = R_GetServiceClient(Of IR_PivotService, R_PivotServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)
        Dim loPivot As R_Common.R_PivotPar
        Dim loParMaster As R_Common.R_PivotPar

        Try

            With RadDock1
                ' Not on the flag enum value is a bitwise complement. It allows every dock state
                ' except Hidden, so these tool windows cannot be hidden.
                .DockWindows.Item("ToolWindowFieldList").AllowedDockState = Not Telerik.WinControls.UI.Docking.AllowedDockState.Hidden
                .DockWindows.Item("ToolWindowOption").AllowedDockState = Not Telerik.WinControls.UI.Docking.AllowedDockState.Hidden
                .DockWindows.Item("ToolWindowTemplate").AllowedDockState = Not Telerik.WinControls.UI.Docking.AllowedDockState.Hidden
                .DockWindows.Item("ToolWindowChart").AllowedDockState = Not Telerik.WinControls.UI.Docking.AllowedDockState.Hidden
                .DockWindows.Item("ToolWindowLayout").AllowedDockState = Not Telerik.WinControls.UI.Docking.AllowedDockState.Hidden
            End With

            Try
                ' A missing key returns Nothing, so Trim throws and the catch turns that into
                ' False. Under Option Compare Text, "initialize" in any case also matches.
                glInitPivot = IIf(System.Configuration.ConfigurationManager.AppSettings("R_InitPivot").Trim = "INITIALIZE", True, False)
            Catch ex As Exception
                glInitPivot = False
            End Try

            ' DirectCast requires an R_PivotFormPar. The ToString.Trim calls mean the three ID
            ' fields must not be Nothing.
            With DirectCast(poParameter, R_PivotFormPar)
                gcCompanyId = .CCOMPANY_ID.ToString.Trim
                gcCurrentUser = .CCURRENT_USER.ToString.Trim
                gcProgramId = .CPROGRAM_ID.ToString.Trim
                glCurrentUserBroadcast = .LCURRENT_USER_BROADCAST

                goPivotPar = .OPIVOT_PAR
            End With

            ' In init mode the form acts as the SYSTEM user with broadcast rights and all template
            ' groups are disabled. A passed OPIVOT_PAR is still applied by the layout load further
            ' down.
            If glInitPivot Then
                gcCurrentUser = "SYSTEM"
                glCurrentUserBroadcast = True

                rrgbLoadTemplate.Enabled = False
                rrgbUpdateTemplate.Enabled = False
                rrgbDeleteTemplate.Enabled = False
            Else
                rrccbBroadcast.Enabled = glCurrentUserBroadcast

                ' There are three cases. A template with an ID was passed, a template with a blank
                ' ID was passed, or no template was passed. Each case ends with goPivotPar set, or
                ' with the EFC014 error when the list is empty.
                If (IsNothing(goPivotPar) = False) Then

                    If String.IsNullOrEmpty(goPivotPar.CUSER_ID.Trim) OrElse goPivotPar.CUSER_ID = "SYSTEM" OrElse goPivotPar.CUSER_ID <> gcCurrentUser Then
                        rrgbUpdateTemplate.Enabled = False
                        rrgbDeleteTemplate.Enabled = False
                    Else
                        rrgbUpdateTemplate.Enabled = True
                        rrgbDeleteTemplate.Enabled = True
                    End If

                    ' A blank template ID falls back to the default entry in the current user's
                    ' template list for this company and program.
                    If (String.IsNullOrEmpty(goPivotPar.CTEMPLATE_ID.Trim)) Then

                        rrgbLoadTemplate.Enabled = True
                        rrgbUpdateTemplate.Enabled = False
                        rrgbDeleteTemplate.Enabled = False

                        loPivot = New R_Common.R_PivotPar()
                        loPivot.CCOMPANY_ID = gcCompanyId
                        loPivot.CUSER_ID = gcCurrentUser
                        loPivot.CPROGRAM_ID = gcProgramId

                        R_PivotTemplateDropDownListUC1.R_LoadPivotTemplate(loPivot)
                        loParMaster = R_PivotTemplateDropDownListUC1.R_GetCurrentData()

                        If (IsNothing(loParMaster) = False) Then
                            goPivotPar = loParMaster

                            ' The layout is applied here, and because goPivotPar is now set it is
                            ' loaded again before the chart is bound.
                            Dim loPivotMaster As R_Common.R_PivotPar = loClient.Svc_R_LoadPivotTemplate(loParMaster)

                            Dim looMs As System.IO.MemoryStream = New System.IO.MemoryStream(loPivotMaster.OTEMPLATE_DATA)
                            rrpgPivot.LoadLayout(looMs)

                            If String.IsNullOrEmpty(goPivotPar.CUSER_ID.Trim) OrElse goPivotPar.CUSER_ID = "SYSTEM" OrElse goPivotPar.CUSER_ID <> gcCurrentUser Then
                                rrgbUpdateTemplate.Enabled = False
                                rrgbDeleteTemplate.Enabled = False
                            Else
                                rrgbUpdateTemplate.Enabled = True
                                rrgbDeleteTemplate.Enabled = True
                            End If

                            rrccbBroadcast.Checked = goPivotPar.LTEMPLATE_BROADCAST

                        Else
                            Throw New Exception(R_ExternalException.R_GetClassError("EFC014", "", "", "").ErrDescp)
                        End If

                    Else
                        ' The list uses the company and program of the passed template but the
                        ' session user. The passed template becomes the selection, and its layout
                        ' is loaded once the chart is configured.
                        loPivot = New R_Common.R_PivotPar()
                        loPivot.CCOMPANY_ID = goPivotPar.CCOMPANY_ID.ToString.Trim
                        loPivot.CUSER_ID = gcCurrentUser
                        loPivot.CPROGRAM_ID = goPivotPar.CPROGRAM_ID.ToString.Trim

                        R_PivotTemplateDropDownListUC1.R_LoadPivotTemplate(loPivot)
                        loParMaster = R_PivotTemplateDropDownListUC1.R_GetCurrentData()

                        If (IsNothing(loParMaster) = False) Then
                            R_PivotTemplateDropDownListUC1.R_SetCurrentData(goPivotPar)

                            If String.IsNullOrEmpty(goPivotPar.CUSER_ID.Trim) OrElse goPivotPar.CUSER_ID = "SYSTEM" OrElse goPivotPar.CUSER_ID <> gcCurrentUser Then
                                rrgbUpdateTemplate.Enabled = False
                                rrgbDeleteTemplate.Enabled = False
                            Else
                                rrgbUpdateTemplate.Enabled = True
                                rrgbDeleteTemplate.Enabled = True
                            End If

                            rrccbBroadcast.Checked = goPivotPar.LTEMPLATE_BROADCAST


                        Else
                            Throw New Exception(R_ExternalException.R_GetClassError("EFC014", "", "", "").ErrDescp)
                        End If
                    End If

                Else
                    ' With no template passed, the list's default entry becomes goPivotPar. Its
                    ' layout is applied by the load before the chart is bound.
                    rrgbLoadTemplate.Enabled = True
                    rrgbUpdateTemplate.Enabled = False
                    rrgbDeleteTemplate.Enabled = False

                    loPivot = New R_Common.R_PivotPar()
                    loPivot.CCOMPANY_ID = gcCompanyId
                    loPivot.CUSER_ID = gcCurrentUser
                    loPivot.CPROGRAM_ID = gcProgramId

                    R_PivotTemplateDropDownListUC1.R_LoadPivotTemplate(loPivot)
                    loParMaster = R_PivotTemplateDropDownListUC1.R_GetCurrentData()

                    If (IsNothing(loParMaster) = False) Then
                        goPivotPar = loParMaster

                        If String.IsNullOrEmpty(goPivotPar.CUSER_ID.Trim) OrElse goPivotPar.CUSER_ID = "SYSTEM" OrElse goPivotPar.CUSER_ID <> gcCurrentUser Then
                            rrgbUpdateTemplate.Enabled = False
                            rrgbDeleteTemplate.Enabled = False
                        Else
                            rrgbUpdateTemplate.Enabled = True
                            rrgbDeleteTemplate.Enabled = True
                        End If

                        rrccbBroadcast.Checked = goPivotPar.LTEMPLATE_BROADCAST

                    Else
                        Throw New Exception(R_ExternalException.R_GetClassError("EFC014", "", "", "").ErrDescp)
                    End If
                End If

            End If


            ' The categorical axis is added first. The PlotMode code below relies on Axes(0) being
            ' that categorical axis.
            Dim cLinear As New LinearAxis
            cLinear.AxisType = AxisType.Second
            Dim cCategory As New CategoricalAxis
            cCategory.LabelFitMode = AxisLabelFitMode.MultiLine

            rrcvPivot.Area.Axes.Add(cCategory)
            rrcvPivot.Area.Axes.Add(cLinear)

            ' Totals are excluded so only detail cells become chart points, and row members become
            ' the series. DelayUpdate with DelayAmount 500 waits 500 ms after changes before
            ' regenerating the chart, and UpdateCompleted then applies the stacking rule.
            With rrpgPivot.ChartDataProvider
                .IncludeColumnSubTotals = False
                .IncludeRowSubTotals = False
                .IncludeColumnGrandTotals = False
                .IncludeRowGrandTotals = False
                .GeneratedSeriesType = GeneratedSeriesType.Bar
                .SeriesAxis = Telerik.Pivot.Core.PivotAxis.Rows
                .SelectionOnly = False
                .DelayUpdate = True
                .DelayAmount = 500
                AddHandler .UpdateCompleted, AddressOf ChartDataProvider_UpdateCompleted
            End With

            ' The series type was just set to Bar, so BetweenTicks is chosen here. OnTicksPadded
            ' applies only to other series types.
            Dim looAxis As CategoricalAxis = TryCast(rrcvPivot.Axes(0), CategoricalAxis)
            If looAxis IsNot Nothing Then
                If rrpgPivot.ChartDataProvider.GeneratedSeriesType = GeneratedSeriesType.Bar Then
                    looAxis.PlotMode = Telerik.Charting.AxisPlotMode.BetweenTicks
                Else
                    looAxis.PlotMode = Telerik.Charting.AxisPlotMode.OnTicksPadded
                End If
            End If

            ' The layout is loaded before the chart is bound, so the chart is generated from the
            ' final grid state. The data source is cleared first and then set to the grid.
            With rrcvPivot
                If goPivotPar IsNot Nothing Then
                    Dim loPivotMaster As R_Common.R_PivotPar = loClient.Svc_R_LoadPivotTemplate(goPivotPar)
                    Dim looMs As System.IO.MemoryStream = New System.IO.MemoryStream(loPivotMaster.OTEMPLATE_DATA)
                    rrpgPivot.LoadLayout(looMs)
                End If
                .DataSource = Nothing
                .DataSource = rrpgPivot
                .ChartElement.LegendPosition = LegendPosition.Right
                .ChartElement.LegendElement.Alignment = ContentAlignment.TopCenter
            End With

            ' Created last, so it only exists when every earlier init step succeeded. The cell
            ' formatting handler is attached once here.
            loExporter = New PivotExportToExcelML(rrpgPivot)
            AddHandler loExporter.PivotExcelCellFormatting, AddressOf Exporter_PivotExcelCellFormatting

        Catch ex As FaultException(Of R_Common.R_ServiceExceptions)
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As FaultException
            loEx.Add(ex)
        Catch ex As Exception
            loEx.Add(ex)
        Finally
            R_CloseServiceClient(loClient)
        End Try

        If loEx.Haserror Then R_DisplayException(loEx)

    End Sub

    ''' <summary>
    ''' Only cells whose DataType is "Number" and whose text is not blank are touched, and their
    ''' text is trimmed of surrounding whitespace. All other cells export unchanged.
    ''' </summary>
    Private Sub Exporter_PivotExcelCellFormatting(sender As Object, e As ExcelPivotCellExportingEventArgs)
        Dim lcRes As String

        If e.DataType = "Number" Then
            lcRes = e.Cell.Text

            If Not String.IsNullOrWhiteSpace(lcRes) Then
                lcRes = lcRes.Trim
                e.Cell.Text = lcRes
            End If
        End If

    End Sub

    ''' <summary>
    ''' Overwrites the current template in "EDIT" mode with the grid's layout and the checkbox flag.
    ''' The key comes from the session fields plus goPivotPar's template ID, with the current user
    ''' as owner. The button is only enabled after the ownership test has passed.
    ''' </summary>
    Private Sub rrbUpdate_Click(sender As Object, e As EventArgs) Handles rrbUpdate.Click
        Dim loEx As New R_Exception
        Dim loPar As R_Common.R_PivotPar
        Dim loClient As R_PivotServiceClient = R_GetServiceClient(Of IR_PivotService, R_PivotServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        Try
            Dim loMs As New IO.MemoryStream

            rrpgPivot.SaveLayout(loMs)
            loPar = New R_Common.R_PivotPar
            loPar.CCOMPANY_ID = gcCompanyId
            loPar.CUSER_ID = gcCurrentUser
            loPar.CPROGRAM_ID = gcProgramId
            loPar.CTEMPLATE_ID = goPivotPar.CTEMPLATE_ID.ToString.Trim
            loPar.LTEMPLATE_BROADCAST = rrccbBroadcast.Checked
            loPar.OTEMPLATE_DATA = loMs.ToArray
            loPar.CBY = gcCurrentUser

            loClient.Svc_R_SavePivotTemplate(loPar, "EDIT")
            ' Keeps the drop-down entry's broadcast flag in step with what was just saved, without
            ' reloading the list.
            R_PivotTemplateDropDownListUC1._UpdateCurrentData(rrccbBroadcast.Checked)
            Telerik.WinControls.RadMessageBox.Show(GetResources("_TemplateUpdated"), "Info", MessageBoxButtons.OK)
        Catch ex As FaultException(Of R_Common.R_ServiceExceptions)
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As FaultException
            loEx.Add(ex)
        Catch ex As Exception
            loEx.Add(ex)
        Finally
            R_CloseServiceClient(loClient)
        End Try

        If loEx.Haserror Then R_DisplayException(loEx)

    End Sub

    ''' <summary>
    ''' After confirmation, deletes the template identified by goPivotPar's own company, owner,
    ''' program and ID. It then reloads the user's list, applies the default entry's layout and
    ''' re-evaluates the buttons.
    ''' </summary>
    Private Sub rrbDelete_Click(sender As Object, e As EventArgs) Handles rrbDelete.Click
        Dim loEx As New R_Exception
        Dim loPar As R_Common.R_PivotPar
        Dim loClient As R_PivotServiceClient = R_GetServiceClient(Of IR_PivotService, R_PivotServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)
        Dim loPivot As R_Common.R_PivotPar
        Dim loParMaster As R_Common.R_PivotPar

        Try

            If (Telerik.WinControls.RadMessageBox.Show(GetResources("DelConf"), GetResources("DelHeader"), MessageBoxButtons.YesNo) = DialogResult.No) Then
                ' Answering No leaves the Try at once, so nothing is deleted and the Finally still
                ' closes the client.
                Exit Try
            End If

            loPar = New R_Common.R_PivotPar
            loPar.CCOMPANY_ID = goPivotPar.CCOMPANY_ID.ToString.Trim
            loPar.CUSER_ID = goPivotPar.CUSER_ID.ToString.Trim
            loPar.CPROGRAM_ID = goPivotPar.CPROGRAM_ID.ToString.Trim
            loPar.CTEMPLATE_ID = goPivotPar.CTEMPLATE_ID.ToString.Trim
            loClient.Svc_R_DeletePivotTemplate(loPar)

            rrgbLoadTemplate.Enabled = True
            rrgbUpdateTemplate.Enabled = False
            rrgbDeleteTemplate.Enabled = False

            loPivot = New R_Common.R_PivotPar
            loPivot.CCOMPANY_ID = gcCompanyId
            loPivot.CUSER_ID = gcCurrentUser
            loPivot.CPROGRAM_ID = gcProgramId

            R_PivotTemplateDropDownListUC1.R_LoadPivotTemplate(loPivot)
            loParMaster = R_PivotTemplateDropDownListUC1.R_GetCurrentData()

            If (IsNothing(loParMaster) = False) Then
                goPivotPar = loParMaster

                Dim loPivotMaster As R_Common.R_PivotPar = loClient.Svc_R_LoadPivotTemplate(loParMaster)

                Dim looMs As System.IO.MemoryStream = New System.IO.MemoryStream(loPivotMaster.OTEMPLATE_DATA)
                rrpgPivot.LoadLayout(looMs)

                If String.IsNullOrEmpty(goPivotPar.CUSER_ID.Trim) OrElse goPivotPar.CUSER_ID = "SYSTEM" OrElse goPivotPar.CUSER_ID <> gcCurrentUser Then
                    rrgbUpdateTemplate.Enabled = False
                    rrgbDeleteTemplate.Enabled = False
                Else
                    rrgbUpdateTemplate.Enabled = True
                    rrgbDeleteTemplate.Enabled = True
                End If

                rrccbBroadcast.Checked = goPivotPar.LTEMPLATE_BROADCAST

            Else
                ' Reaching this line means the delete already succeeded but the reloaded list has
                ' no entry. The error is reported while goPivotPar still names the deleted
                ' template.
                Throw New Exception(R_ExternalException.R_GetClassError("EFC014", "", "", "").ErrDescp)
            End If

        Catch ex As FaultException(Of R_Common.R_ServiceExceptions)
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As FaultException
            loEx.Add(ex)
        Catch ex As Exception
            loEx.Add(ex)
        Finally
            R_CloseServiceClient(loClient)
        End Try

        If loEx.Haserror Then R_DisplayException(loEx)


    End Sub

    ''' <summary>
    ''' Applies the layout of the template selected in the drop-down. goPivotPar takes the drop-down
    ''' entry, not the service result, so the ownership test and the broadcast checkbox use the
    ''' entry's fields.
    ''' </summary>
    Private Sub rrbLoad_Click(sender As Object, e As EventArgs) Handles rrbLoad.Click
        Dim loEx As New R_Exception
        Dim loPar As R_Common.R_PivotPar
        Dim loPivot As R_Common.R_PivotPar
        Dim loClient As R_PivotServiceClient = R_GetServiceClient(Of IR_PivotService, R_PivotServiceClient)(e_ServiceClientType.RegularService, C_ServiceName)

        Try

            loPar = R_PivotTemplateDropDownListUC1.R_GetCurrentData()
            loPivot = loClient.Svc_R_LoadPivotTemplate(loPar)

            Dim looMs As System.IO.MemoryStream = New System.IO.MemoryStream(loPivot.OTEMPLATE_DATA)
            rrpgPivot.LoadLayout(looMs)
            goPivotPar = loPar

            If String.IsNullOrEmpty(goPivotPar.CUSER_ID.Trim) OrElse goPivotPar.CUSER_ID = "SYSTEM" OrElse goPivotPar.CUSER_ID <> gcCurrentUser Then
                rrgbUpdateTemplate.Enabled = False
                rrgbDeleteTemplate.Enabled = False
            Else
                rrgbUpdateTemplate.Enabled = True
                rrgbDeleteTemplate.Enabled = True
            End If

            rrccbBroadcast.Checked = goPivotPar.LTEMPLATE_BROADCAST

        Catch ex As FaultException(Of R_Common.R_ServiceExceptions)
            loEx.ErrorList.AddRange(ex.Detail.Exceptions)
        Catch ex As FaultException
            loEx.Add(ex)
        Catch ex As Exception
            loEx.Add(ex)
        Finally
            R_CloseServiceClient(loClient)
        End Try

        If loEx.Haserror Then R_DisplayException(loEx)

    End Sub

    ''' <summary>
    ''' Each position option is a radio button, and switching options also raises this event on the
    ''' button being turned off. Acting only on On applies each choice exactly once. The handlers
    ''' below follow the same pattern for column subtotals and for row totals.
    ''' </summary>
    Private Sub ColumnGrandTotalFirst_ToggleStateChanged(sender As Object, args As StateChangedEventArgs) Handles rrrbCGTFirst.ToggleStateChanged
        If args.ToggleState = ToggleState.On Then
            rrpgPivot.ColumnGrandTotalsPosition = TotalsPos.First
        End If
    End Sub

    Private Sub ColumnGrandTotalLast_ToggleStateChanged(sender As Object, args As StateChangedEventArgs) Handles rrrbCGTLast.ToggleStateChanged
        If args.ToggleState = ToggleState.On Then
            rrpgPivot.ColumnGrandTotalsPosition = TotalsPos.Last
        End If
    End Sub

    Private Sub ColumnGrandTotalNone_ToggleStateChanged(sender As Object, args As StateChangedEventArgs) Handles rrrbCGTNone.ToggleStateChanged
        If args.ToggleState = ToggleState.On Then
            rrpgPivot.ColumnGrandTotalsPosition = TotalsPos.None
        End If
    End Sub

    Private Sub ColumnSubTotalFirst_ToggleStateChanged(sender As Object, args As StateChangedEventArgs) Handles rrrbCSTFirst.ToggleStateChanged
        If args.ToggleState = ToggleState.On Then
            rrpgPivot.ColumnsSubTotalsPosition = TotalsPos.First
        End If
    End Sub

    Private Sub ColumnSubTotalLast_ToggleStateChanged(sender As Object, args As StateChangedEventArgs) Handles rrrbCSTLast.ToggleStateChanged
        If args.ToggleState = ToggleState.On Then
            rrpgPivot.ColumnsSubTotalsPosition = TotalsPos.Last
        End If
    End Sub

    Private Sub ColumnSubTotalNone_ToggleStateChanged(sender As Object, args As StateChangedEventArgs) Handles rrrbCSTNone.ToggleStateChanged
        If args.ToggleState = ToggleState.On Then
            rrpgPivot.ColumnsSubTotalsPosition = TotalsPos.None
        End If
    End Sub

    ''' <summary>
    ''' Row grand totals are placed First, Last or None on the grid. OnLoad starts them at Last.
    ''' </summary>
    Private Sub RowGrandTotalFirst_ToggleStateChanged(sender As Object, args As StateChangedEventArgs) Handles rrrbRGTFirst.ToggleStateChanged
        If args.ToggleState = ToggleState.On Then
            rrpgPivot.RowGrandTotalsPosition = TotalsPos.First
        End If
    End Sub
    Private Sub RowGrandTotalLast_ToggleStateChanged(sender As Object, args As StateChangedEventArgs) Handles rrrbRGTLast.ToggleStateChanged
        If args.ToggleState = ToggleState.On Then
            rrpgPivot.RowGrandTotalsPosition = TotalsPos.Last
        End If
    End Sub

    Private Sub RowGrandTotalNone_ToggleStateChanged(sender As Object, args As StateChangedEventArgs) Handles rrrbRGTNone.ToggleStateChanged
        If args.ToggleState = ToggleState.On Then
            rrpgPivot.RowGrandTotalsPosition = TotalsPos.None
        End If
    End Sub

    ''' <summary>
    ''' Row subtotals are placed First, Last or None. OnLoad also starts these at Last.
    ''' </summary>
    Private Sub RowSubTotalFirst_ToggleStateChanged(sender As Object, args As StateChangedEventArgs) Handles rrrbRSTFirst.ToggleStateChanged
        If args.ToggleState = ToggleState.On Then
            rrpgPivot.RowsSubTotalsPosition = TotalsPos.First
        End If
    End Sub
    Private Sub RowSubTotalLast_ToggleStateChanged(sender As Object, args As StateChangedEventArgs) Handles rrrbRSTLast.ToggleStateChanged
        If args.ToggleState = ToggleState.On Then
            rrpgPivot.RowsSubTotalsPosition = TotalsPos.Last
        End If
    End Sub

    Private Sub RowSubTotalNone_ToggleStateChanged(sender As Object, args As StateChangedEventArgs) Handles rrrbRSTNone.ToggleStateChanged
        If args.ToggleState = ToggleState.On Then
            rrpgPivot.RowsSubTotalsPosition = TotalsPos.None
        End If
    End Sub

    ''' <summary>
    ''' When checked, the chart is generated only from the selected grid cells. Init starts this
    ''' setting as False.
    ''' </summary>
    Private Sub cbSelection_CheckStateChanged(sender As Object, e As EventArgs) Handles cbSelection.CheckStateChanged
        rrpgPivot.ChartDataProvider.SelectionOnly = cbSelection.Checked
    End Sub

    ''' <summary>
    ''' Tabular gives each row field its own header column, and Compact, handled next, nests them in
    ''' one column. Only the button turned On changes the layout.
    ''' </summary>
    Private Sub rbRowTabular_ToggleStateChanged(sender As Object, args As StateChangedEventArgs) Handles rbRowTabular.ToggleStateChanged
        If args.ToggleState = ToggleState.On Then
            rrpgPivot.RowHeadersLayout = PivotLayout.Tabular
        End If

    End Sub

    Private Sub rbRowCompact_ToggleStateChanged(sender As Object, args As StateChangedEventArgs) Handles rbRowCompact.ToggleStateChanged
        If args.ToggleState = ToggleState.On Then
            rrpgPivot.RowHeadersLayout = PivotLayout.Compact
        End If
    End Sub

    ''' <summary>
    ''' The same On-only pattern applies to the column header layout, independently of the row
    ''' header setting.
    ''' </summary>
    Private Sub rbColumnTabular_ToggleStateChanged(sender As Object, args As StateChangedEventArgs) Handles rbColumnTabular.ToggleStateChanged
        If args.ToggleState = ToggleState.On Then
            rrpgPivot.ColumnHeadersLayout = PivotLayout.Tabular
        End If
    End Sub
    Private Sub rbColumnCompact_ToggleStateChanged(sender As Object, args As StateChangedEventArgs) Handles rbColumnCompact.ToggleStateChanged
        If args.ToggleState = ToggleState.On Then
            rrpgPivot.ColumnHeadersLayout = PivotLayout.Compact
        End If
    End Sub

End Class
