Imports Telerik.WinControls.UI.Docking

Namespace Controls.Dock
''' <summary>
''' The form R_RunProg puts in a program's window: a RadDock that holds the program's main form
''' and its predefined tabs.
''' </summary>
Public Class TemplateProgram
    Inherits Form

    Public ReadOnly RadDockTemplate As RadDock

    Public Sub New()
        MyBase.New()
        RadDockTemplate = New RadDock
        RadDockTemplate.Dock = DockStyle.Fill
        Me.Controls.Add(RadDockTemplate)
    End Sub

    ''' <summary>
    ''' Name of the window whose form got control back; that window is activated.
    ''' </summary>
    Public WriteOnly Property R_FormParent As String
        Set(value As String)
            RadDockTemplate.ActiveWindow = RadDockTemplate.DockWindows(value)
        End Set
    End Property

End Class
End Namespace
