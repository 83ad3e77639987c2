Namespace R_GolfCalendar
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class R_CalendarStatus
    Inherits System.Windows.Forms.UserControl

    'UserControl1 overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me._btnRight = New System.Windows.Forms.Button()
        Me._btnLeft = New System.Windows.Forms.Button()
        Me._contextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me._miNote = New System.Windows.Forms.ToolStripMenuItem()
        Me._contextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_btnRight
        '
        Me._btnRight.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me._btnRight.Location = New System.Drawing.Point(60, 13)
        Me._btnRight.Name = "_btnRight"
        Me._btnRight.Size = New System.Drawing.Size(42, 29)
        Me._btnRight.TabIndex = 4
        Me._btnRight.Text = ">"
        Me._btnRight.UseVisualStyleBackColor = False
        '
        '_btnLeft
        '
        Me._btnLeft.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me._btnLeft.Location = New System.Drawing.Point(12, 13)
        Me._btnLeft.Name = "_btnLeft"
        Me._btnLeft.Size = New System.Drawing.Size(42, 29)
        Me._btnLeft.TabIndex = 3
        Me._btnLeft.Text = "<"
        Me._btnLeft.UseVisualStyleBackColor = False
        '
        '_contextMenuStrip1
        '
        Me._contextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._miNote})
        Me._contextMenuStrip1.Name = "_contextMenuStrip1"
        Me._contextMenuStrip1.Size = New System.Drawing.Size(153, 48)
        '
        '_miNote
        '
        Me._miNote.Name = "_miNote"
        Me._miNote.Size = New System.Drawing.Size(152, 22)
        Me._miNote.Text = "Note..."
        '
        'R_CalendarStatus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._btnRight)
        Me.Controls.Add(Me._btnLeft)
        Me.Name = "R_CalendarStatus"
        Me.Size = New System.Drawing.Size(512, 440)
        Me._contextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _btnRight As System.Windows.Forms.Button
    Friend WithEvents _btnLeft As System.Windows.Forms.Button
    Private WithEvents _contextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Private WithEvents _miNote As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
