' Wraps an output-option panel (R_CrystalOption1) and a Crystal report button (R_CrystalButton1)
' in one control, and exposes their settings as its own designer properties. Each property reads
' and writes straight through to one of the two child controls. R_Text is the exception: it also
' keeps its own copy. Every report event the inner button raises is raised again here with the
' same arguments, so a form subscribes to this control rather than to the inner button. Because
' the event parameters are ByRef, any value a subscriber assigns flows back through the handler to
' the button that raised the event.
Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine

Public Class R_CrystalOptionButton

    Private WithEvents _CrystalCls As New CrystalClass
    ''' <summary>
    ''' Holds the chosen text enumeration. It starts as Print and is copied to the inner button in
    ''' the constructor.
    ''' </summary>
    Private _eText As R_eText.R_TextCrystalButton = R_eText.R_TextCrystalButton.Print

    ''' <summary>
    ''' plCancel is ByRef, so a True set by a subscriber travels back to the inner button through
    ''' _CrystalCls_R_Prepare.
    ''' </summary>
    Public Event R_Prepare(ByRef plCancel As Boolean, poErrorList As R_Common.R_Exception)
    ''' <summary>
    ''' Subscribers assign the report document to poTargetReport. Because the parameter is ByRef at
    ''' every step, that assignment reaches the inner button.
    ''' </summary>
    Public Event R_InstantiateReport(ByRef poTargetReport As CrystalDecisions.CrystalReports.Engine.ReportDocument)
    Public Event R_SetParameter(ByRef poReport As CrystalDecisions.CrystalReports.Engine.ReportDocument)
    Public Event R_SetSubReportParameter(ByRef poMainReport As CrystalDecisions.CrystalReports.Engine.ReportDocument, pcSubReportName As String)


    ''' <summary>
    ''' poData is ByRef, so a handler can replace it with the report's data object. The sub-report
    ''' variant also passes the sub-report's name.
    ''' </summary>
    Public Event R_GetData(ByRef poData As Object)
    Public Event R_GetSubReportData(ByRef poData As Object, pcSubReportName As String)

    Public Event R_SetOutputOption(ByRef peCrystalOutputOption As R_eCrystalOutputOption)
    Public Event R_SetLanguageData(ByRef poLanguageData As Object)
    Public Event R_SetSubReportLanguageData(ByRef poSubLanguageData As Object, pcSubReportName As String)

    <Browsable(True)> _
    <Bindable(False)> _
    <DefaultValue(1)> _
    <Category("Sollania CrystalReport")> _
    <Description("Crystal Output Option")> _
    Public Property R_OutputOption As R_eCrystalOutputOption
        Get
            ' There is no field behind this property; the value lives in the option panel, so this
            ' property and the panel always show the same setting.
            Return R_CrystalOption1.R_OutputOption
        End Get
        Set(value As R_eCrystalOutputOption)
            R_CrystalOption1.R_OutputOption = value
        End Set
    End Property

    <Browsable(True)> _
    <Bindable(False)> _
    <Category("Sollania CrystalReport")> _
    <Description("Printer name that will be use to print")> _
    Public ReadOnly Property R_PrinterName As String
        Get
            ' This property is read-only here; the printer name is held only by the option panel.
            Return R_CrystalOption1.R_PrinterName
        End Get
    End Property

    <Browsable(True)> _
    <Bindable(False)> _
    <Category("Sollania CrystalReport")> _
    <Description("Set this to True if you want to see the report even when data count is 0")> _
    <DefaultValue(True)> _
    Public Property R_ShowMainReportWithNoData As Boolean
        Get
            ' This property and the viewer properties that follow keep no state in this control;
            ' each one forwards to the inner button.
            Return R_CrystalButton1.R_ShowMainReportWithNoData
        End Get
        Set(value As Boolean)
            R_CrystalButton1.R_ShowMainReportWithNoData = value
        End Set
    End Property

    <Browsable(True)> _
    <Bindable(False)> _
    <Category("Sollania CrystalReport")> _
    <Description("This message will appear if R_ShowReportWithNoData = false and report data count = 0")> _
    <DefaultValue("No data to display")> _
    Public Property R_NoDataMessage As String
        Get
            Return R_CrystalButton1.R_NoDataMessage
        End Get
        Set(value As String)
            R_CrystalButton1.R_NoDataMessage = value
        End Set
    End Property

    <Browsable(True)> _
    <Bindable(False)> _
    <Category("Sollania CrystalReport")> _
    <Description("Set title form for report")> _
    <DefaultValue("R_FormBase")> _
    Public Property R_ReportTitle As String
        Get
            Return R_CrystalButton1.R_ReportTitle
        End Get
        Set(value As String)
            R_CrystalButton1.R_ReportTitle = value
        End Set
    End Property

    <Browsable(True)> _
    <Bindable(False)> _
    <Category("Sollania CrystalReport")> _
    <Description("If set to True, crystal viewer will show export button")> _
    <DefaultValue(False)> _
    Public Property R_ShowExportButton As Boolean
        Get
            Return R_CrystalButton1.R_ShowExportButton
        End Get
        Set(value As Boolean)
            R_CrystalButton1.R_ShowExportButton = value
        End Set
    End Property

    <Browsable(True)> _
    <Bindable(False)> _
     <Category("Sollania CrystalReport")> _
    <Description("If set to True, crystal viewer will show print button")> _
    <DefaultValue(False)> _
    Public Property R_ShowPrintButton As Boolean
        Get
            Return R_CrystalButton1.R_ShowPrintButton
        End Get
        Set(value As Boolean)
            R_CrystalButton1.R_ShowPrintButton = value
        End Set
    End Property

    <Browsable(True)> _
    <Bindable(False)> _
    <Category("Sollania CrystalReport")> _
    <Description("Text enumeration for this button")> _
    <DefaultValue(1)> _
    Public Property R_Text As R_eText.R_TextCrystalButton
        Get
            Return _eText
        End Get
        Set(value As R_eText.R_TextCrystalButton)
            ' Stores the enum and shows its name as the button caption, so Print gives the caption
            ' "Print".
            _eText = value
            R_CrystalButton1.Text = value.ToString()
        End Set
    End Property

    Public Sub New()
        InitializeComponent()

        ' Runs after InitializeComponent has created the child controls, and pushes the initial
        ' _eText (Print unless changed) to the inner button.
        R_CrystalButton1.R_Text = R_Text
        Dim lcOption As R_CrystalOption = R_CrystalOption1

        ' The option panel's captions are assigned only when DesignMode reports True.
        If Me.DesignMode Then
            lcOption._GroupboxCrystalOption.Text = "Output To"
            lcOption._RadioButtonScreen.Text = "Screen"
            lcOption._RadioButtonPrinter.Text = "Printer"
            lcOption._ButtonProperties.Text = "Properties"
        End If

        ' Clears only the local alias; the panel itself stays owned by this control.
        lcOption = Nothing

    End Sub

    ''' <summary>
    ''' These handlers listen to R_CrystalButton1, not to _CrystalCls, whatever their names say.
    ''' Each one raises the matching event again with the same arguments, so ByRef changes made by
    ''' this control's subscribers return to the button.
    ''' </summary>
    Private Sub _CrystalCls_R_InstantiateReport(ByRef poTargetReport As ReportDocument) Handles R_CrystalButton1.R_InstantiateReport
        RaiseEvent R_InstantiateReport(poTargetReport)
    End Sub

    Private Sub _CrystalCls_R_SetParameter(ByRef poReport As ReportDocument) Handles R_CrystalButton1.R_SetParameter
        RaiseEvent R_SetParameter(poReport)
    End Sub

    Private Sub _CrystalCls_R_SetSubReportParameter(ByRef poMainReport As ReportDocument, pcSubReportName As String) Handles R_CrystalButton1.R_SetSubReportParameter
        RaiseEvent R_SetSubReportParameter(poMainReport, pcSubReportName)
    End Sub


    'handle GetDataEvent

    Private Sub _CrystalCls_R_GetData(ByRef poData As Object) Handles R_CrystalButton1.R_GetData
        ' A data object assigned by a subscriber replaces poData and is handed back to the button.
        RaiseEvent R_GetData(poData)
    End Sub

    Private Sub _CrystalCls_R_GetSubReportData(ByRef poData As Object, pcSubReportName As String) Handles R_CrystalButton1.R_GetSubReportData
        RaiseEvent R_GetSubReportData(poData, pcSubReportName)
    End Sub

    ''' <summary>
    ''' A new output option set by a subscriber returns to the button through the ByRef parameter.
    ''' </summary>
    Private Sub _CrystalCls_R_SetOutputOption(ByRef peCrystalOutputOption As R_eCrystalOutputOption) Handles R_CrystalButton1.R_SetOutputOption
        RaiseEvent R_SetOutputOption(peCrystalOutputOption)
    End Sub

    Private Sub _CrystalCls_R_SetLanguageData(ByRef poLanguageData As Object) Handles R_CrystalButton1.R_SetLanguageData
        RaiseEvent R_SetLanguageData(poLanguageData)
    End Sub

    Private Sub _CrystalCls_R_SetSubReportLanguageData(ByRef poSubLanguageData As Object, pcSubReportName As String) Handles R_CrystalButton1.R_SetSubReportLanguageData
        RaiseEvent R_SetSubReportLanguageData(poSubLanguageData, pcSubReportName)
    End Sub

    ''' <summary>
    ''' Passing plCancel ByRef lets a True set by this control's subscribers reach the inner button
    ''' once the handlers return.
    ''' </summary>
    Private Sub _CrystalCls_R_Prepare(ByRef plCancel As Boolean, poErrorList As R_Common.R_Exception) Handles R_CrystalButton1.R_Prepare
        RaiseEvent R_Prepare(plCancel, poErrorList)
    End Sub
   
End Class
