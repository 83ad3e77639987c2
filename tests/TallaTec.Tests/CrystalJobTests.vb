Imports System.Globalization
Imports System.Reflection
Imports System.Threading
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportAppServer
Imports TallaTec

''' <summary>R1 and R2: Crystal reports from a host screen (CrystalClass through its buttons) and R_CrystalAssemblyBase.</summary>
Public Class CrystalJobTests

    Public Sub New()
        TestSession.InitGlobals()
    End Sub

    Public Class SalesLine
        Public Property Item As String
        Public Property Qty As Integer
        Public Property Amount As Decimal
    End Class

    ''' <summary>What a caller's report screen does: hands the report, its data and its language texts to the button's events.</summary>
    Private Class ReportHost
        Inherits R_FormBase

        Public WithEvents Button As New R_CrystalButton()
        Public ReadOnly Events As New List(Of String)
        Public Report As ReportDocument
        Public Data As Object = New List(Of SalesLine) From {
            New SalesLine With {.Item = "Widget", .Qty = 3, .Amount = 1234.5D},
            New SalesLine With {.Item = "Gadget", .Qty = 1, .Amount = 99D}}
        Public LanguageData As Object = New List(Of String) From {"Sales report"}
        Public SubLanguageData As Object = New List(Of String) From {"Details"}
        Public NoReport As Boolean

        Public Sub New()
            Controls.Add(Button)
        End Sub

        Private Sub Button_R_Prepare(ByRef plCancel As Boolean, poErrorList As R_Common.R_Exception) Handles Button.R_Prepare
            Events.Add("Prepare")
        End Sub

        Private Sub Button_R_InstantiateReport(ByRef poReportDoc As ReportDocument) Handles Button.R_InstantiateReport
            Events.Add("InstantiateReport")
            If NoReport Then
                poReportDoc = Nothing
                Return
            End If
            Report = poReportDoc
            NewSalesReport(poReportDoc)
        End Sub

        Private Sub Button_R_GetData(ByRef poData As Object) Handles Button.R_GetData
            Events.Add("GetData")
            poData = Data
        End Sub

        Private Sub Button_R_GetSubReportData(ByRef poData As Object, pcSubReportName As String) Handles Button.R_GetSubReportData
            Events.Add("GetSubReportData " & pcSubReportName)
            poData = New List(Of String) From {"sub line"}
        End Sub

        Private Sub Button_R_SetSubReportLanguageData(ByRef poSubLanguageData As Object, pcSubReportName As String) Handles Button.R_SetSubReportLanguageData
            Events.Add("SetSubReportLanguageData " & pcSubReportName)
            poSubLanguageData = SubLanguageData
        End Sub

        Private Sub Button_R_SetOutputOption(ByRef peCrystalOutputOption As R_eCrystalOutputOption) Handles Button.R_SetOutputOption
            Events.Add("SetOutputOption " & peCrystalOutputOption.ToString())
        End Sub

        Private Sub Button_R_SetLanguageData(ByRef poLanguageData As Object) Handles Button.R_SetLanguageData
            Events.Add("SetLanguageData")
            poLanguageData = LanguageData
        End Sub

        Private Sub Button_R_SetParameter(ByRef poReportDocument As ReportDocument) Handles Button.R_SetParameter
            Events.Add("SetParameter")
        End Sub

        Private Sub Button_R_SetSubReportParameter(ByRef poMainReportDocument As ReportDocument, pcSubReportName As String) Handles Button.R_SetSubReportParameter
            Events.Add("SetSubReportParameter " & pcSubReportName)
        End Sub
    End Class

    ''' <summary>A sales template: a data and a language table, a date, a time and an amount field, and a subreport with the same.</summary>
    Friend Shared Sub NewSalesReport(ByVal poReport As ReportDocument)
        poReport.Name = "SalesReport"
        poReport.Database.Tables.Add(New Table With {.Name = "Sales"})
        poReport.Database.Tables.Add(New Table With {.Name = "Language"})
        Dim loSection As New Section()
        loSection.ReportObjects.Add(New ReportObject(CrystalDecisions.Shared.ReportObjectKind.FieldObject, "Amount"))
        poReport.ReportDefinition.Sections.Add(loSection)
        AddFields(poReport)
        Dim loSub As New ReportDocument With {.Name = "Details"}
        loSub.Database.Tables.Add(New Table With {.Name = "Lines"})
        loSub.Database.Tables.Add(New Table With {.Name = "Language"})
        AddFields(loSub)
        poReport.Subreports.Add(loSub)
    End Sub

    Private Shared Sub AddFields(ByVal poReport As ReportDocument)
        Dim loController = poReport.ReportClientDocument.ReportDefController.ReportObjectController
        loController.Add(New ReportDefModel.FieldObject With {.FieldValueType = DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeDateField})
        loController.Add(New ReportDefModel.FieldObject With {.FieldValueType = DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeTimeField})
        loController.Add(New ReportDefModel.FieldObject With {.FieldValueType = DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeNumberField})
    End Sub

    Private Shared Function Field(ByVal poReport As ReportDocument, ByVal peType As DataDefModel.CrFieldValueTypeEnum) As ReportDefModel.FieldObject
        Return poReport.ReportClientDocument.ReportDefController.ReportObjectController _
            .GetReportObjectsByKind(ReportDefModel.CrReportObjectKindEnum.crReportObjectKindField) _
            .Cast(Of ReportDefModel.FieldObject).First(Function(f) f.FieldValueType = peType)
    End Function

    ''' <summary>Runs poAct under poCulture and puts back the thread culture and the R_DateTimeFormat statics.</summary>
    Friend Shared Sub UnderCulture(ByVal pcCulture As String, ByVal poAct As Action)
        Dim loCulture = Thread.CurrentThread.CurrentCulture
        Dim loFields = GetType(R_DateTimeFormat).GetFields(BindingFlags.NonPublic Or BindingFlags.Static)
        Dim loValues = loFields.Select(Function(f) f.GetValue(Nothing)).ToArray()
        Try
            Thread.CurrentThread.CurrentCulture = New CultureInfo(pcCulture)
            poAct()
        Finally
            Thread.CurrentThread.CurrentCulture = loCulture
            For i = 0 To loFields.Length - 1
                If Not loFields(i).IsInitOnly Then loFields(i).SetValue(Nothing, loValues(i))
            Next
        End Try
    End Sub

    Private Shared Function ErrorTexts(ByVal poForm As R_ErrorForm) As List(Of String)
        Return CType(poForm.bsErrorHeader.DataSource, List(Of R_Common.R_Error)).Select(Function(e) e.ErrDescp.Trim()).ToList()
    End Function

    <Fact>
    Public Sub CrystalButtonWritesThePdfOfTheCallersData()
        Dim lcName As String = "ADMIN_Sales_" & Guid.NewGuid().ToString("N")
        Dim lcPdf As String = IO.Path.Combine(IO.Path.GetTempPath(), lcName & ".pdf")
        Try
            UnderCulture("id-ID",
                Sub()
                    Using loHost As New ReportHost(), loErrors = Modal.Forms(Of R_ErrorForm)()
                        loHost.Button.R_CrystalOutput = R_eCrystalOutputOption.PDF
                        loHost.Button.R_UserAndFileName = lcName
                        loHost.Button.PerformClick()
                        Assert.Equal("", String.Join("; ", loErrors.Seen.Cast(Of R_ErrorForm).SelectMany(AddressOf ErrorTexts)))

                        Assert.Equal(New String() {"Prepare", "InstantiateReport", "GetData", "GetSubReportData Details", "SetSubReportLanguageData Details",
                                                   "SetOutputOption Pdf", "SetLanguageData", "SetParameter", "SetSubReportParameter Details"}, loHost.Events)
                        Dim loReport = loHost.Report
                        Assert.Equal(DataDefModel.CeLocale.ceLocaleEnglish, loReport.ReportClientDocument.LocaleID)
                        Assert.Same(loHost.Data, loReport.Database.Tables(0).DataSource)
                        Assert.Same(loHost.LanguageData, loReport.Database.Tables(1).DataSource)
                        Assert.Same(loHost.SubLanguageData, loReport.Subreports(0).Database.Tables(1).DataSource)

                        ' Formats of the culture (id-ID: dd/MM/yyyy, HH.mm, 1.234,50) in the report and in its subreport.
                        For Each loDoc In {loReport, loReport.Subreports(0)}
                            With Field(loDoc, DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeDateField).FieldFormat
                                Assert.False(.CommonFormat.EnableSystemDefault)
                                Assert.Equal(ReportDefModel.CrDateOrderEnum.crDateOrderDayMonthYear, .DateFormat.DateOrder)
                                Assert.Equal("/", .DateFormat.DateFirstSeparator)
                                Assert.Equal(CrystalDecisions.Shared.DayFormat.LeadingZeroNumericDay, .DateFormat.DayFormat)
                                Assert.Equal(CrystalDecisions.Shared.YearFormat.LongYear, .DateFormat.YearFormat)
                            End With
                            With Field(loDoc, DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeTimeField).FieldFormat
                                Assert.Equal(CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator, .TimeFormat.HourMinuteSeparator)
                                Assert.Equal(ReportDefModel.CrTimeBaseEnum.crTimeBase24Hour, .TimeFormat.TimeBase)
                            End With
                            With Field(loDoc, DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeNumberField).FieldFormat
                                Assert.Equal(",", .NumericFormat.DecimalSymbol)
                                Assert.Equal(".", .NumericFormat.ThousandSymbol)
                                Assert.Equal(2, .NumericFormat.NDecimalPlaces)
                            End With
                        Next
                    End Using
                End Sub)

            Assert.True(IO.File.Exists(lcPdf), "no PDF at " & lcPdf)
            Dim lcText As String = IO.File.ReadAllText(lcPdf)
            Assert.StartsWith("%PDF", lcText)
            Assert.Contains("Widget | 3 | 1234", lcText)
            Assert.Contains("Sales report", lcText)
        Finally
            IO.File.Delete(lcPdf)
        End Try
    End Sub

    <Fact>
    Public Sub CrystalOptionButtonPrintsWithThePrinterOptions()
        Dim loReport As ReportDocument = Nothing
        Using loHost As New R_FormBase(), loButton As New R_CrystalOptionButton()
            loHost.Controls.Add(loButton)
            AddHandler loButton.R_InstantiateReport, Sub(ByRef poReport As ReportDocument)
                                                         NewSalesReport(poReport)
                                                         loReport = poReport
                                                     End Sub
            AddHandler loButton.R_GetData, Sub(ByRef poData As Object) poData = New List(Of SalesLine) From {New SalesLine With {.Item = "Widget"}}
            ' The user picks the printer and sets the copies.
            loButton.R_CrystalOption1.rrrbPrint.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On
            loButton.R_CrystalOption1.R_PrinterNumberCopies = 2
            loButton.R_CrystalButton1.PerformClick()

            Assert.Equal(R_eCrystalOutputOption.Print, loButton.R_OutputOption)
            Assert.Equal(1, loReport.PrintOptions.PrintCount)
            Assert.Equal(2, loReport.PrintOptions.Copies)
            Assert.Equal(loButton.R_PrinterName, loReport.PrintOptions.PrinterName)
            Assert.Equal(loButton.R_CrystalOption1.R_PrinterCollate, loReport.PrintOptions.Collated)
            Assert.Equal(loButton.R_CrystalOption1.R_PrinterFromPage, loReport.PrintOptions.StartPage)
        End Using
    End Sub

    <Fact>
    Public Sub RptGoesToTheExportFileAndViewOpensTheViewer()
        Dim lcFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "tallatec-crystal-" & Guid.NewGuid().ToString("N"))
        Try
            ' .rpt through CrystalClass: R_ExportFileFullName (without extension) takes over from R_UserAndFileName; the folder is made.
            Using loHost As New R_FormBase()
                Dim loCls As New CrystalClass With {.R_ReportForm = loHost, .R_CrystalOutput = R_eCrystalOutputOption.Crystal, .R_UserAndFileName = "ignored"}
                AddHandler loCls.R_InstantiateReport, Sub(ByRef poReport As ReportDocument) NewSalesReport(poReport)
                AddHandler loCls.R_GetData, Sub(ByRef poData As Object) poData = New List(Of SalesLine) From {New SalesLine With {.Item = "Widget"}}
                loCls.R_ExportFileFullName = IO.Path.Combine(lcFolder, "Sales")
                loCls.R_GetReport()
                Assert.Equal("", loCls.R_UserAndFileName)
                Assert.Contains("Widget", IO.File.ReadAllText(IO.Path.Combine(lcFolder, "Sales.rpt")))
                Assert.False(IO.File.Exists(IO.Path.Combine(IO.Path.GetTempPath(), "ignored.pdf")))
            End Using

            ' View: the viewer form shows the report with the button settings and the title.
            Using loHost As New ReportHost()
                loHost.Button.R_ReportTitle = "Sales"
                loHost.Button.R_ShowExportButton = True
                loHost.Button.PerformClick()
                Using loForm = Application.OpenForms.OfType(Of R_CrystalForm)().Single()
                    Assert.Equal("Sales", loForm.Text)
                    Assert.Same(loHost.Report, loForm.CrystalReportViewer1.ReportSource)
                    Assert.True(loForm.CrystalReportViewer1.ShowExportButton)
                    Assert.False(loForm.CrystalReportViewer1.ShowPrintButton)
                    Assert.Same(loHost.LanguageData, loHost.Report.Database.Tables(1).DataSource)
                    loForm.Close()
                End Using
            End Using
        Finally
            If IO.Directory.Exists(lcFolder) Then IO.Directory.Delete(lcFolder, True)
        End Try
    End Sub

    <Fact>
    Public Sub MissingDataAndReportAreShownOnTheReportForm()
        Using loErrors = Modal.Forms(Of R_ErrorForm)()
            ' Empty list and no report with no data allowed: R_NoDataMessage.
            Using loHost As New ReportHost()
                loHost.Data = New List(Of SalesLine)
                loHost.Button.R_ShowMainReportWithNoData = False
                loHost.Button.R_NoDataMessage = "Nothing sold"
                loHost.Button.PerformClick()
                Assert.Equal({"Prepare", "InstantiateReport", "GetData"}, loHost.Events)
            End Using
            ' No data at all: EFC006.
            Using loHost As New ReportHost()
                loHost.Data = Nothing
                loHost.Button.PerformClick()
            End Using
            ' No report document: EFC012.
            Using loHost As New ReportHost()
                loHost.NoReport = True
                loHost.Button.PerformClick()
                Assert.DoesNotContain("GetData", loHost.Events)
            End Using
            ' The viewer refuses an empty language list: EFC010.
            Using loHost As New ReportHost()
                loHost.LanguageData = New List(Of String)
                loHost.Button.PerformClick()
                Assert.Empty(Application.OpenForms.OfType(Of R_CrystalForm)())
            End Using
            ' An empty list written to a PDF file anyway still gets its parameters.
            Dim lcName As String = "ADMIN_Empty_" & Guid.NewGuid().ToString("N")
            Using loHost As New ReportHost()
                loHost.Data = New List(Of SalesLine)
                loHost.Button.R_CrystalOutput = R_eCrystalOutputOption.PDF
                loHost.Button.R_UserAndFileName = lcName
                loHost.Button.PerformClick()
                Assert.Contains("SetParameter", loHost.Events)
            End Using
            IO.File.Delete(IO.Path.Combine(IO.Path.GetTempPath(), lcName & ".pdf"))
            Assert.Equal({"Nothing sold", "There is no data to show.", "No report document was given.", "The language data of the report is empty."},
                         loErrors.Seen.Cast(Of R_ErrorForm).Select(Function(f) ErrorTexts(f).Single()).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub PrepareStopsTheRunAndErrorsGoToTheCallerWithoutAReportForm()
        ' A handler that cancels stops the report silently; one that adds an error stops it too,
        ' and the error goes to the caller.
        Dim loCls As New CrystalClass With {.R_ReportForm = Nothing}
        Dim lnData As Integer = 0
        Dim llCancel As Boolean = True
        AddHandler loCls.R_Prepare, Sub(ByRef plCancel As Boolean, poErrors As R_Common.R_Exception)
                                        If llCancel Then plCancel = True Else poErrors.Add("X01", "Closed period")
                                    End Sub
        AddHandler loCls.R_GetData, Sub(ByRef poData As Object) lnData += 1
        loCls.R_GetReport()
        llCancel = False
        Dim loPrepareEx = Assert.Throws(Of R_Common.R_Exception)(Sub() loCls.R_GetReport())
        Assert.Equal("Closed period", loPrepareEx.ErrorList(0).ErrDescp)
        Assert.Equal(0, lnData)

        ' With R_ReportForm Nothing the errors are thrown to the caller (no data: EFC006).
        Dim loPdf As New CrystalClass With {.R_ReportForm = Nothing, .R_CrystalOutput = R_eCrystalOutputOption.PDF}
        AddHandler loPdf.R_GetData, Sub(ByRef poData As Object) poData = Nothing
        Dim loEx = Assert.Throws(Of R_Common.R_Exception)(Sub() loPdf.R_GetReport())
        Assert.Equal("There is no data to show.", loEx.ErrorList(0).ErrDescp.Trim())
    End Sub

    ''' <summary>A caller's report assembly: logs through its own logger.</summary>
    Private Class SalesAssembly
        Inherits R_CrystalAssemblyBase

        Public ReadOnly Lines As New List(Of String)
        Public Saved As String
        Private ReadOnly _oLog As New ListLogger(Lines)

        Protected Overrides ReadOnly Property GetLog As R_Common.R_LoggerBase
            Get
                Return _oLog
            End Get
        End Property

        Public Overrides Sub SetParameters(ParamArray pcParameters() As String)
        End Sub

        Protected Overrides Sub OnRunIt()
            Lines.Add("run")
        End Sub

        Protected Overrides Sub OnSaveAsFile(pcFullFileName As String)
            Saved = pcFullFileName
            Lines.Add("save")
        End Sub
    End Class

    Private Class ListLogger
        Inherits R_Common.R_LoggerBase
        Private ReadOnly _oLines As List(Of String)
        Public Sub New(ByVal poLines As List(Of String))
            _oLines = poLines
        End Sub
        Public Overrides Sub Debug(pcMessage As String)
            _oLines.Add(pcMessage)
        End Sub
    End Class

    <Fact>
    Public Sub CrystalAssemblyRunsAndSavesBetweenTheLoggerLines()
        Dim loAssembly As New SalesAssembly()
        loAssembly.RunIt()
        loAssembly.SaveAsFile("/tmp/sales.rpt")
        Assert.Equal({"Start RunIt", "run", "Finish RunIt", "Start SaveAsCrystal", "save", "Finish SaveAsCrystal"}, loAssembly.Lines)
        Assert.Equal("/tmp/sales.rpt", loAssembly.Saved)
    End Sub

End Class
