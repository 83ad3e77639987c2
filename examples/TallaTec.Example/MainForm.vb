Imports Telerik.WinControls.UI.Docking

''' <summary>Main window: a RadDock whose document tab hosts the customer form, as a menu program does.</summary>
Public Class MainForm
    Inherits Form

    Private WithEvents _oDock As New RadDock()

    Public Sub New()
        Text = "TallaTec example"
        Size = New Size(760, 520)
        _oDock.Dock = DockStyle.Fill
        Controls.Add(_oDock)

        Dim loForm As New CustomerForm()
        Dim loWindow As New TallaTec.R_DocumentWindow With {.Name = "DockWindowParentCustomerForm", .Text = "Customers", .R_Form = loForm, .R_ProgramId = "CUST01"}
        CType(loForm, TallaTec.R_IFormAccess)._SetAccess("A,U,D,P,V")
        loForm.FormBorderStyle = FormBorderStyle.None
        loForm.TopLevel = False
        loForm.Dock = DockStyle.Fill
        loWindow.Controls.Add(loForm)
        loForm.Show()
        _oDock.AddDocument(loWindow)
    End Sub

    ' A closing tab goes through the form's own close rules (confirmation, unlock).
    Private Sub _oDock_DockWindowClosing(sender As Object, e As DockWindowCancelEventArgs) Handles _oDock.DockWindowClosing
        Dim loWindow = TryCast(e.DockWindow, TallaTec.R_DocumentWindow)
        If loWindow IsNot Nothing AndAlso loWindow.R_Form IsNot Nothing Then loWindow.R_Form.R_Closing(e)
    End Sub

End Class
