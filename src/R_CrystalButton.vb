' A Windows Forms button that hands report generation to a CrystalClass instance when clicked and
' passes that instance's events on to its own subscribers. Each designer property keeps its value
' in a backing field and copies it into _CrystalCls, so the two agree once the setter has run. On
' Click the button gives _CrystalCls itself and its containing form, then calls R_GetReport.
' During that call, _CrystalCls events are caught through the WithEvents field and raised again
' with the same arguments, so ByRef changes made by the button's subscribers reach _CrystalCls.
' The constructors copy three string defaults after InitializeComponent, and the Initialized
' handler can replace the caption at run time.
Imports System.Windows.Forms
Public Class R_CrystalButton
    ''' <summary>
    ''' Has no initializer, so it stays Nothing until the R_CrystalOption setter runs; per the
    ''' property description, a non-Nothing option takes precedence over R_CrystalOutput.
    ''' </summary>
    Private _CrystalOption As R_CrystalOption
    ''' <summary>
    ''' Every setter below copies its value into _CrystalCls, but these field initializers do not.
    ''' Until a setter runs, _CrystalCls keeps its own values, except the three strings that the
    ''' constructor copies. The designer does not write a setter call for a value equal to its
    ''' DefaultValue, so such a setter may never run.
    ''' </summary>
    Private _CrystalOutput As R_eCrystalOutputOption = R_eCrystalOutputOption.View
    Private _lShowReportWithNoData As Boolean = True
    Private _cNodataMessage As String = "No data to display"
    Private _cReportTitle As String = "R_FormBase"
    Private _eText As R_eText.R_TextCrystalButton = R_eText.R_TextCrystalButton.Print
    ''' <summary>
    ''' Created by its field initializer, so it exists before any constructor body or
    ''' designer-generated setter runs. WithEvents is what lets the Handles _CrystalCls clauses
    ''' below bind to it.
    ''' </summary>
    Private WithEvents _CrystalCls As CrystalClass = New CrystalClass
    ''' <summary>
    ''' These Boolean fields start False, which matches their DefaultValue(False) attributes, so the
    ''' designer writes a setter call only for the ones made True.
    ''' </summary>
    Private _ShowExportButton As Boolean
    Private _ShowPrintButton As Boolean
    Private _EnableDrillDown As Boolean
    ''' <summary>
    ''' Starts with the same text as _cReportTitle; the parameterless constructor copies both into
    ''' _CrystalCls.
    ''' </summary>
    Private _cPdfFileName As String = "R_FormBase"
    Private _ShowPrinterOption As Boolean

#Region "Properties"
    <System.ComponentModel.Bindable(False)> _
   <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Description("If you choose R_CrystalOption, R_CrystalOutput will be overriden by value of R_CrystalOption")> _
   <System.ComponentModel.Category("Sollania CrystalReport")> _
   Public Property R_CrystalOption() As R_CrystalOption
        Get
            Return Me._CrystalOption
        End Get
        Set(ByVal value As R_CrystalOption)
            Me._CrystalOption = value
            ' The same object reference goes to _CrystalCls, so the button and the helper share
            ' one option instance; assigning Nothing clears it in both.
            Me._CrystalCls.R_CrystalOption = Me._CrystalOption
        End Set
    End Property

    <System.ComponentModel.Bindable(False)> _
   <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.DefaultValue(R_eCrystalOutputOption.View)> _
   <System.ComponentModel.Description("Crystal Output")> _
   <System.ComponentModel.Category("Sollania CrystalReport")> _
   Public Property R_CrystalOutput() As R_eCrystalOutputOption
        Get
            Return Me._CrystalOutput
        End Get
        Set(ByVal value As R_eCrystalOutputOption)
            Me._CrystalOutput = value
            ' This setter only stores and forwards the value; any overriding by R_CrystalOption is
            ' left to _CrystalCls.
            Me._CrystalCls.R_CrystalOutput = Me._CrystalOutput
        End Set
    End Property

    <System.ComponentModel.Bindable(False)> _
   <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.DefaultValue(True)> _
   <System.ComponentModel.Description("Set this to True if you want to see the report even when data count is 0")> _
   <System.ComponentModel.Category("Sollania CrystalReport")> _
   Public Property R_ShowMainReportWithNoData() As Boolean
        Get
            Return Me._lShowReportWithNoData
        End Get
        Set(ByVal value As Boolean)
            Me._lShowReportWithNoData = value
            ' Forwarded as given; whether an empty report is shown or R_NoDataMessage is used
            ' instead is decided by _CrystalCls.
            Me._CrystalCls.R_ShowMainReportWithNoData = Me._lShowReportWithNoData
        End Set
    End Property


    <System.ComponentModel.Category("Sollania CrystalReport")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.DefaultValue("No data to display")> _
    <System.ComponentModel.Description("This message will appear if R_ShowReportWithNoData = false and report data count = 0")> _
    Public Property R_NoDataMessage() As String
        Get
            Return Me._cNodataMessage
        End Get
        Set(ByVal value As String)
            Me._cNodataMessage = value
            ' Setting a value equal to the default still runs here, but the designer normally
            ' omits that call, so _CrystalCls then relies on the constructor's copy.
            Me._CrystalCls.R_NoDataMessage = Me._cNodataMessage
        End Set
    End Property

    <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Bindable(False)> _
   <System.ComponentModel.Description("Set title form for report")> _
   <System.ComponentModel.Category("Sollania CrystalReport")> _
   <System.ComponentModel.DefaultValue("R_FormBase")> _
   Public Property R_ReportTitle() As String
        Get
            Return Me._cReportTitle
        End Get
        Set(ByVal value As String)
            Me._cReportTitle = value
            Me._CrystalCls.R_ReportTitle = Me._cReportTitle
        End Set
    End Property

    <System.ComponentModel.Description("If set to True, crystal viewer will show export button")> _
    <System.ComponentModel.DefaultValue(False)> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Category("Sollania CrystalReport")> _
    <System.ComponentModel.Bindable(False)> _
    Public Property R_ShowExportButton() As Boolean
        Get
            Return Me._ShowExportButton
        End Get
        Set(ByVal value As Boolean)
            Me._ShowExportButton = value

            Me._CrystalCls.R_ShowExportButton = Me._ShowExportButton
        End Set
    End Property

    <System.ComponentModel.Bindable(False)> _
   <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Description("If set to True, crystal viewer will show print button")> _
   <System.ComponentModel.DefaultValue(False)> _
   <System.ComponentModel.Category("Sollania CrystalReport")> _
   Public Property R_ShowPrintButton() As Boolean
        Get
            Return Me._ShowPrintButton
        End Get
        Set(ByVal value As Boolean)
            Me._ShowPrintButton = value

            Me._CrystalCls.R_ShowPrintButton = Me._ShowPrintButton
        End Set
    End Property

    <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Bindable(False)> _
   <System.ComponentModel.DefaultValue(R_eText.R_TextCrystalButton.Print)> _
   <System.ComponentModel.Description("Text enumeration for this button")> _
   <System.ComponentModel.Category("Sollania CrystalReport")> _
   Public Property R_Text() As R_eText.R_TextCrystalButton
        Get
            Return Me._eText
        End Get
        Set(ByVal value As R_eText.R_TextCrystalButton)
            Me._eText = value
            ' Sets the caption to the enum member's name through MyBase.Text; for example, Print
            ' gives the caption "Print". Unlike the other setters, nothing is forwarded to
            ' _CrystalCls.
            MyBase.Text = value.ToString
        End Set
    End Property

    <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Bindable(False)> _
   <System.ComponentModel.DefaultValue(False)> _
   <System.ComponentModel.Description("Enable drilldown on crystal viewer")> _
   <System.ComponentModel.Category("Sollania CrystalReport")> _
   Public Property R_EnableDrillDown() As Boolean
        Get
            Return Me._EnableDrillDown
        End Get
        Set(ByVal value As Boolean)
            Me._EnableDrillDown = value
            Me._CrystalCls.R_EnableDrillDown = Me._EnableDrillDown
        End Set
    End Property

    <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.DefaultValue("R_FormBase")> _
   <System.ComponentModel.Description("Set user id and file name for Pdf")> _
   <System.ComponentModel.Category("Sollania CrystalReport")> _
   Public Property R_UserAndFileName() As String
        Get
            Return Me._cPdfFileName
        End Get
        Set(ByVal value As String)
            Me._cPdfFileName = value
            ' Forwarded like the other strings; the constructor has already copied the initial
            ' value, so _CrystalCls has a name even if this setter never runs.
            Me._CrystalCls.R_UserAndFileName = Me._cPdfFileName
        End Set
    End Property

    <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Bindable(False)> _
   <System.ComponentModel.DefaultValue(False)> _
   <System.ComponentModel.Description("Set this to True if you want to show printer option, this property only applied if R_CrystalOption is nothing and R_CrystalOutput is print")> _
   <System.ComponentModel.Category("Sollania CrystalReport")> _
   Public Property R_ShowPrinterOption() As Boolean
        Get
            Return Me._ShowPrinterOption
        End Get
        Set(ByVal value As Boolean)
            Me._ShowPrinterOption = value
            ' Forwarded without checking the conditions named in the description; those conditions
            ' are not tested in this class.
            Me._CrystalCls.R_ShowPrinterOption = Me._ShowPrinterOption
        End Set
    End Property
#End Region


#Region "New Events"
    ''' <summary>
    ''' These events mirror the _CrystalCls events one to one. The ByRef parameters let a subscriber
    ''' hand values back, such as setting plCancel to True or assigning a ReportDocument to
    ''' poReportDoc.
    ''' </summary>
    Public Event R_Prepare(ByRef plCancel As Boolean, ByVal poErrorList As R_Common.R_Exception)
    Public Event R_InstantiateReport(ByRef poReportDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument)
    Public Event R_SetParameter(ByRef poReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument)
    Public Event R_SetSubReportParameter(ByRef poMainReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument, ByVal pcSubReportName As String)
    Public Event R_GetData(ByRef poData As Object)
    Public Event R_GetSubReportData(ByRef poData As Object, ByVal pcSubReportName As String)
    Public Event R_SetOutputOption(ByRef peCrystalOutputOption As R_eCrystalOutputOption)
    Public Event R_SetLanguageData(ByRef poLanguageData As Object)
    Public Event R_SetSubReportLanguageData(ByRef poSubLanguageData As Object, ByVal pcSubReportName As String)
    Public Event R_PrintDialogResult(ByVal poResult As System.Windows.Forms.DialogResult)
#End Region

#Region "Eventhandler"
    ''' <summary>
    ''' The button and form are assigned before R_GetReport on every click, so the report always
    ''' uses this button and the form it sits on at that moment. FindForm returns Nothing when the
    ''' button is not on a form.
    ''' </summary>
    Private Sub R_CrystalButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Click
        _CrystalCls._oButton = Me
        _CrystalCls.R_ReportForm = Me.FindForm()
        _CrystalCls.R_GetReport()
    End Sub

    ''' <summary>
    ''' Because llCancel is itself ByRef, a subscriber that sets plCancel to True changes the
    ''' variable owned by _CrystalCls. The handlers below follow the same pattern for their ByRef
    ''' arguments.
    ''' </summary>
    Private Sub _Prepare(ByRef llCancel As Boolean, ByVal loException As R_Common.R_Exception) Handles _CrystalCls.R_Prepare
        RaiseEvent R_Prepare(llCancel, loException)
    End Sub

    ''' <summary>
    ''' A subscriber can assign a new ReportDocument here, and that object is what _CrystalCls
    ''' continues with.
    ''' </summary>
    Private Sub _InstantiateReport(ByRef poReportDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument) Handles _CrystalCls.R_InstantiateReport
        RaiseEvent R_InstantiateReport(poReportDoc)
    End Sub

    ''' <summary>
    ''' poData is ByRef, so the object a subscriber assigns becomes the report's data source in
    ''' _CrystalCls.
    ''' </summary>
    Private Sub _GetDataForReport(ByRef poData As Object) Handles _CrystalCls.R_GetData
        RaiseEvent R_GetData(poData)
    End Sub

    ''' <summary>
    ''' The subreport name is passed through so that one subscriber can supply different data for
    ''' each subreport.
    ''' </summary>
    Private Sub _GetDataForSubReport(ByRef poData As Object, ByVal pcSubReportName As String) Handles _CrystalCls.R_GetSubReportData
        RaiseEvent R_GetSubReportData(poData, pcSubReportName)
    End Sub

    Private Sub _SetParameterForSubReport(ByRef poMainReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument, ByVal pcSubReportName As String) Handles _CrystalCls.R_SetSubReportParameter
        RaiseEvent R_SetSubReportParameter(poMainReportDocument, pcSubReportName)
    End Sub

    ''' <summary>
    ''' Lets a subscriber change the output choice for the current run without changing the
    ''' R_CrystalOutput property.
    ''' </summary>
    Private Sub _SetCrystalOutputOption(ByRef peCrystalOutputOption As R_eCrystalOutputOption) Handles _CrystalCls.R_SetOutputOption
        RaiseEvent R_SetOutputOption(peCrystalOutputOption)
    End Sub

    Private Sub _SetParameterForReport(ByRef poReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument) Handles _CrystalCls.R_SetParameter
        RaiseEvent R_SetParameter(poReportDocument)
    End Sub

    Private Sub _SetLanguageData(ByRef poData As Object) Handles _CrystalCls.R_SetLanguageData
        RaiseEvent R_SetLanguageData(poData)
    End Sub

    Private Sub _R_SetSubReportLanguageData(ByRef poSubLanguageData As Object, ByVal pcSubReportName As String) Handles _CrystalCls.R_SetSubReportLanguageData
        RaiseEvent R_SetSubReportLanguageData(poSubLanguageData, pcSubReportName)
    End Sub

    ''' <summary>
    ''' ByVal only: this relays the print dialog's result to subscribers, and nothing flows back.
    ''' </summary>
    Private Sub _R_SetPrintDialogResult(ByVal poResult As System.Windows.Forms.DialogResult) Handles _CrystalCls.R_PrintDialogResult
        RaiseEvent R_PrintDialogResult(poResult)
    End Sub
#End Region

    ''' <summary>
    ''' MyClass.New runs this class's own parameterless constructor first, so initialization and the
    ''' string copies happen even in a derived class. The button is then added to the designer
    ''' container, which disposes its components when it is disposed itself.
    ''' </summary>
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()
        If container IsNot Nothing Then
            container.Add(Me)
        End If
    End Sub

    ''' <summary>
    ''' InitializeComponent must run before the copies below. Only these three strings are pushed to
    ''' _CrystalCls here; the other fields reach it only through their setters.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me._CrystalCls.R_NoDataMessage = Me._cNodataMessage
        Me._CrystalCls.R_ReportTitle = Me._cReportTitle
        Me._CrystalCls.R_UserAndFileName = Me._cPdfFileName
    End Sub

    Private Sub R_CrystalButton_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' Skipped in the designer, so the caption saved at design time stays the enum name. At run
        ' time it is replaced only while R_Text is Print; any other R_Text value keeps the
        ' enum-name caption set by its setter.
        If Not Me.DesignMode AndAlso Me.R_Text = R_eText.R_TextCrystalButton.Print Then
            ' Assigns Me.Text, not R_Text, so _eText stays Print while the caption shows the
            ' "Print" message from the TallaTec_msgrsc resources.
            Me.Text = R_Common.R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "Print", Nothing, "TallaTec_msgrsc")
        End If
    End Sub
End Class
