Imports Telerik.WinControls.UI.Docking

''' <summary>
''' Main window: a RadDock whose document tab hosts the customer form as R_RunProg hosts a program
''' (a TemplateProgram in the program's tab, the form in a tab of its RadDockTemplate).
''' </summary>
Public Class MainForm
    Inherits Form

    Private WithEvents _oDock As New RadDock()
    Private ReadOnly _oCustomerForm As New CustomerForm()

    Public Sub New()
        Text = "TallaTec example"
        Size = New Size(760, 520)
        _oDock.Dock = DockStyle.Fill
        Controls.Add(_oDock)

        Dim loWindow As New TallaTec.R_DocumentWindow With {.Name = "DockWindowParentCustomerForm", .Text = "Customers", .ToolTipText = "Customers", .R_ProgramId = "CUST01"}
        Dim loProgram As New TallaTec.Controls.Dock.TemplateProgram With {.FormBorderStyle = FormBorderStyle.None, .TopLevel = False, .Dock = DockStyle.Fill}
        loWindow.Controls.Add(loProgram)
        loProgram.Show()

        Dim loChild As New TallaTec.R_DocumentWindow With {.Name = "DockWindowCustomers", .Text = "Customers", .R_Form = _oCustomerForm, .AutoScroll = True}
        CType(_oCustomerForm, TallaTec.R_IFormAccess)._SetAccess("A,U,D,P,V")
        _oCustomerForm.R_ShowCloseConfirmation = True
        _oCustomerForm.FormBorderStyle = FormBorderStyle.None
        _oCustomerForm.TopLevel = False
        loChild.Controls.Add(_oCustomerForm)
        _oCustomerForm.Show()
        loProgram.RadDockTemplate.AddDocument(loChild)
        _oDock.AddDocument(loWindow)
    End Sub

    ' Closing the program's tab goes through the form's own close rules (confirmation, unlock).
    Private Sub _oDock_DockWindowClosing(sender As Object, e As DockWindowCancelEventArgs) Handles _oDock.DockWindowClosing
        If e.DockWindow.Name = "DockWindowParentCustomerForm" Then _oCustomerForm.R_Closing(e)
    End Sub

End Class
