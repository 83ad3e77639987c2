' Lets the user pick whether a report goes to the screen or a printer, and holds the printer
' settings to use. The two radio-button handlers keep _OutputOption in step with the selection.
' The Properties button opens a print dialog and copies the chosen printer, copies, collate and
' page range into fields that the read-only properties expose. EndInit runs after the designer has
' assigned properties between BeginInit and EndInit. It switches on the radio button matching
' R_OutputOption, loads the default printer settings, and at run time swaps in localized captions.
Imports R_Common
Public Class R_CrystalOption
    Implements ComponentModel.ISupportInitialize
    ''' <summary>
    ''' Starts as View; EndInit switches on the radio button that matches whatever value is here at
    ''' that point.
    ''' </summary>
    Private _OutputOption As R_eCrystalOutputOption = R_eCrystalOutputOption.View
    Private _cPrinterName As String
    Private _oCrystalButton As R_CrystalButton = Nothing
    ''' <summary>
    ''' Seeds the print dialog's Copies and is then overwritten by the dialog's value, both in
    ''' EndInit and after the user confirms the dialog.
    ''' </summary>
    Private _PrinterNumberCopies As Int16 = 1
    Private _PrinterCollate As Boolean = False
    ''' <summary>
    ''' The page range stays 0 until EndInit or the dialog reads it from PrinterSettings; nothing
    ''' here checks that FromPage is not after ToPage.
    ''' </summary>
    Private _PrinterFromPage As Int32 = 0
    Private _PrinterToPage As Int32 = 0

    <System.ComponentModel.DefaultValue(1)> _
    <System.ComponentModel.Category("Sollania CrystalReport")> _
    <System.ComponentModel.Description("Crystal Output Option")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Bindable(False)> _
    Public Property R_OutputOption As R_eCrystalOutputOption
        Get
            Return _OutputOption
        End Get
        Set(ByVal value As R_eCrystalOutputOption)
            _OutputOption = value
        End Set
    End Property

    ''' <summary>
    ''' Has no setter; only EndInit or a confirmed Properties dialog assigns the printer name.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.Description("Printer name that will be use to print")> _
    <System.ComponentModel.Category("Sollania CrystalReport")> _
    Public ReadOnly Property R_PrinterName As String
        Get
            Return _cPrinterName
        End Get
    End Property

    ''' <summary>
    ''' These Friend accessors expose the inner controls to other code in the same assembly without
    ''' making the designer fields public.
    ''' </summary>
    Friend ReadOnly Property _GroupboxCrystalOption As R_RadGroupBox
        Get
            Return R_RadGroupBox1
        End Get
    End Property
    Friend ReadOnly Property _RadioButtonScreen As R_RadRadioButton
        Get
            Return rrrbView
        End Get
    End Property

    Friend ReadOnly Property _RadioButtonPrinter As R_RadRadioButton
        Get
            Return rrrbPrint
        End Get
    End Property
    Friend ReadOnly Property _ButtonProperties As R_RadButton
        Get
            Return rrbProperties
        End Get
    End Property

    <System.ComponentModel.DefaultValue(1S)> _
    <System.ComponentModel.Description("Printer number of copies")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Category("Sollania CrystalReport")> _
    Public Property R_PrinterNumberCopies As Int16
        Get
            Return _PrinterNumberCopies
        End Get
        Set(_Value As Int16)
            _PrinterNumberCopies = _Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.Description("Printer collate")> _
    <System.ComponentModel.Category("Sollania CrystalReport")> _
    Friend ReadOnly Property R_PrinterCollate As Boolean
        Get
            Return _PrinterCollate
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.Description("Printer from page")> _
    <System.ComponentModel.Category("Sollania CrystalReport")> _
    Public ReadOnly Property R_PrinterFromPage As Int32
        Get
            Return _PrinterFromPage
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.Description("Printer to page")> _
    <System.ComponentModel.Category("Sollania CrystalReport")> _
    Public ReadOnly Property R_PrinterToPage As Int32
        Get
            Return _PrinterToPage
        End Get
    End Property

    ''' <summary>
    ''' Acts only when this button turns On. Switching buttons also raises an Off event on the other
    ''' button, which is ignored, so the value follows the newly selected button whatever order the
    ''' events fire in.
    ''' </summary>
    Private Sub rrrbPrint_ToggleStateChanged(ByVal sender As System.Object, ByVal args As Telerik.WinControls.UI.StateChangedEventArgs) Handles rrrbPrint.ToggleStateChanged
        If rrrbPrint.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On Then
            _OutputOption = R_eCrystalOutputOption.Print
        End If
    End Sub

    Private Sub rrrbView_ToggleStateChanged(ByVal sender As System.Object, ByVal args As Telerik.WinControls.UI.StateChangedEventArgs) Handles rrrbView.ToggleStateChanged
        If rrrbView.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On Then
            _OutputOption = R_eCrystalOutputOption.View
        End If
    End Sub

    ''' <summary>
    ''' The dialog is seeded only with the current copies; every other setting starts from the
    ''' dialog's defaults. Cancelling leaves all stored settings and the text box unchanged.
    ''' </summary>
    Private Sub rrbProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rrbProperties.Click
        Dim _PrintDialog As New System.Windows.Forms.PrintDialog
        _PrintDialog.PrinterSettings.Copies = _PrinterNumberCopies
        If _PrintDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me._cPrinterName = _PrintDialog.PrinterSettings.PrinterName
            _PrinterNumberCopies = _PrintDialog.PrinterSettings.Copies
            _PrinterCollate = _PrintDialog.PrinterSettings.Collate
            _PrinterFromPage = _PrintDialog.PrinterSettings.FromPage
            _PrinterToPage = _PrintDialog.PrinterSettings.ToPage

            ' The text box shows the chosen name so the user can see which printer will be used.
            Me.rrtbPrinterName.Text = Me._cPrinterName

        End If
    End Sub

    ''' <summary>
    ''' These English captions are what the designer shows; at run time EndInit replaces them with
    ''' looked-up messages.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        Me.R_RadGroupBox1.Text = "Output To"
        Me.rrrbView.Text = "Screen"
        Me.rrrbPrint.Text = "Printer"
        Me.rrbProperties.Text = "Properties"
    End Sub
    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    ''' <summary>
    ''' If _OutputOption is neither View nor Print, no radio button is forced on, and the field
    ''' keeps its value until the user picks a button.
    ''' </summary>
    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        If _OutputOption = R_eCrystalOutputOption.View Then
            Me.rrrbView.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On
        ElseIf _OutputOption = R_eCrystalOutputOption.Print Then
            Me.rrrbPrint.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On
        End If

        ' The dialog is created but never shown; its PrinterSettings supply the default printer.
        ' Copies is written and then read back, so the designer's copy count is kept in whatever
        ' form PrinterSettings stores it.
        Dim _PrintDialog As New System.Windows.Forms.PrintDialog
        _PrintDialog.PrinterSettings.Copies = _PrinterNumberCopies
        Me._cPrinterName = _PrintDialog.PrinterSettings.PrinterName
        _PrinterNumberCopies = _PrintDialog.PrinterSettings.Copies
        _PrinterCollate = _PrintDialog.PrinterSettings.Collate
        _PrinterFromPage = _PrintDialog.PrinterSettings.FromPage
        _PrinterToPage = _PrintDialog.PrinterSettings.ToPage
        Me.rrtbPrinterName.Text = Me._cPrinterName

        ' At design time the constructor captions stay, and no message lookup is done.
        If Not Me.DesignMode Then
            Me.R_RadGroupBox1.Text = R_Common.R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "OutputTo", Nothing, "TallaTec_msgrsc")
            Me.rrrbView.Text = R_Common.R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "Screen", Nothing, "TallaTec_msgrsc")
            Me.rrrbPrint.Text = R_Common.R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "Printer", Nothing, "TallaTec_msgrsc")
            Me.rrbProperties.Text = R_Common.R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "Properties", Nothing, "TallaTec_msgrsc")
        End If
    End Sub
End Class
