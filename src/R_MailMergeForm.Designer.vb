<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class R_MailMergeForm
    Inherits R_FormBase

    'Form overrides dispose to clean up the component list.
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
        Me.rrtePreview = New TallaTec.R_RadRichTextEditor()
        Me.rlblExportFilePath = New TallaTec.R_RadLabel(Me.components)
        Me.btnOK = New TallaTec.R_RadButton(Me.components)
        Me.btnCancel = New TallaTec.R_RadButton(Me.components)
        Me.pnlButtons = New System.Windows.Forms.Panel()
        CType(Me.rrtePreview, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rlblExportFilePath, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnOK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlButtons.SuspendLayout()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rrtePreview
        '
        Me.rrtePreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rrtePreview.Location = New System.Drawing.Point(0, 0)
        Me.rrtePreview.Name = "rrtePreview"
        Me.rrtePreview.Size = New System.Drawing.Size(642, 500)
        Me.rrtePreview.TabIndex = 0
        '
        'rlblExportFilePath
        '
        Me.rlblExportFilePath.Location = New System.Drawing.Point(6, 9)
        Me.rlblExportFilePath.Name = "rlblExportFilePath"
        Me.rlblExportFilePath.R_FontType = TallaTec.R_FontTypeEnumeration.eFontType.Reguler
        Me.rlblExportFilePath.Size = New System.Drawing.Size(394, 18)
        Me.rlblExportFilePath.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(410, 6)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.R_FontType = TallaTec.R_FontTypeEnumeration.eFontType.Reguler
        Me.btnOK.Size = New System.Drawing.Size(110, 24)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(526, 6)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.R_FontType = TallaTec.R_FontTypeEnumeration.eFontType.Reguler
        Me.btnCancel.Size = New System.Drawing.Size(110, 24)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.rlblExportFilePath)
        Me.pnlButtons.Controls.Add(Me.btnOK)
        Me.pnlButtons.Controls.Add(Me.btnCancel)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 500)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(642, 38)
        Me.pnlButtons.TabIndex = 1
        '
        'R_MailMergeForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(642, 538)
        Me.Controls.Add(Me.rrtePreview)
        Me.Controls.Add(Me.pnlButtons)
        Me.Name = "R_MailMergeForm"
        CType(Me.rrtePreview, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rlblExportFilePath, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnOK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlButtons.ResumeLayout(False)
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rrtePreview As R_RadRichTextEditor
    Friend WithEvents rlblExportFilePath As R_RadLabel
    Friend WithEvents btnOK As R_RadButton
    Friend WithEvents btnCancel As R_RadButton
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
End Class
