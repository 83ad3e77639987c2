<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class R_MailMergeOutputOption
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.rrrbGenerate = New TallaTec.R_RadRadioButton(Me.components)
        Me.rrrbView = New TallaTec.R_RadRadioButton(Me.components)
        Me.rrrbPrint = New TallaTec.R_RadRadioButton(Me.components)
        Me.R_RadGroupBox1 = New TallaTec.R_RadGroupBox(Me.components)
        CType(Me.rrrbGenerate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rrrbView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rrrbPrint, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.R_RadGroupBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.R_RadGroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'rrrbGenerate
        '
        Me.rrrbGenerate.Font = New System.Drawing.Font("Calibri", 9.0!)
        Me.rrrbGenerate.Location = New System.Drawing.Point(5, 21)
        Me.rrrbGenerate.Name = "rrrbGenerate"
        Me.rrrbGenerate.R_ConductorGridSource = Nothing
        Me.rrrbGenerate.R_ConductorSource = Nothing
        Me.rrrbGenerate.R_FontType = TallaTec.R_FontTypeEnumeration.eFontType.Reguler
        Me.rrrbGenerate.R_ResourceId = Nothing
        Me.rrrbGenerate.Size = New System.Drawing.Size(80, 18)
        Me.rrrbGenerate.TabIndex = 0
        Me.rrrbGenerate.Text = "Generate"
        '
        'rrrbView
        '
        Me.rrrbView.Font = New System.Drawing.Font("Calibri", 9.0!)
        Me.rrrbView.Location = New System.Drawing.Point(5, 45)
        Me.rrrbView.Name = "rrrbView"
        Me.rrrbView.R_ConductorGridSource = Nothing
        Me.rrrbView.R_ConductorSource = Nothing
        Me.rrrbView.R_FontType = TallaTec.R_FontTypeEnumeration.eFontType.Reguler
        Me.rrrbView.R_ResourceId = Nothing
        Me.rrrbView.Size = New System.Drawing.Size(80, 18)
        Me.rrrbView.TabIndex = 1
        Me.rrrbView.Text = "Screen"
        '
        'rrrbPrint
        '
        Me.rrrbPrint.Font = New System.Drawing.Font("Calibri", 9.0!)
        Me.rrrbPrint.Location = New System.Drawing.Point(5, 69)
        Me.rrrbPrint.Name = "rrrbPrint"
        Me.rrrbPrint.R_ConductorGridSource = Nothing
        Me.rrrbPrint.R_ConductorSource = Nothing
        Me.rrrbPrint.R_FontType = TallaTec.R_FontTypeEnumeration.eFontType.Reguler
        Me.rrrbPrint.R_ResourceId = Nothing
        Me.rrrbPrint.Size = New System.Drawing.Size(80, 18)
        Me.rrrbPrint.TabIndex = 2
        Me.rrrbPrint.Text = "Printer"
        '
        'R_RadGroupBox1
        '
        Me.R_RadGroupBox1.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me.R_RadGroupBox1.Controls.Add(Me.rrrbGenerate)
        Me.R_RadGroupBox1.Controls.Add(Me.rrrbView)
        Me.R_RadGroupBox1.Controls.Add(Me.rrrbPrint)
        Me.R_RadGroupBox1.Font = New System.Drawing.Font("Calibri", 9.0!)
        Me.R_RadGroupBox1.HeaderText = "Output to"
        Me.R_RadGroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.R_RadGroupBox1.Name = "R_RadGroupBox1"
        Me.R_RadGroupBox1.R_ConductorGridSource = Nothing
        Me.R_RadGroupBox1.R_ConductorSource = Nothing
        Me.R_RadGroupBox1.R_FontType = TallaTec.R_FontTypeEnumeration.eFontType.Reguler
        Me.R_RadGroupBox1.R_ResourceId = Nothing
        Me.R_RadGroupBox1.Size = New System.Drawing.Size(150, 96)
        Me.R_RadGroupBox1.TabIndex = 0
        Me.R_RadGroupBox1.Text = "Output to"
        '
        'R_MailMergeOutputOption
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.R_RadGroupBox1)
        Me.Name = "R_MailMergeOutputOption"
        Me.Size = New System.Drawing.Size(156, 102)
        CType(Me.rrrbGenerate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rrrbView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rrrbPrint, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.R_RadGroupBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.R_RadGroupBox1.ResumeLayout(False)
        Me.R_RadGroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rrrbGenerate As R_RadRadioButton
    Friend WithEvents rrrbView As R_RadRadioButton
    Friend WithEvents rrrbPrint As R_RadRadioButton
    Friend WithEvents R_RadGroupBox1 As R_RadGroupBox
End Class
