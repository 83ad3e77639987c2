<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class R_CrystalOption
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.rrrbPrint = New TallaTec.R_RadRadioButton(Me.components)
        Me.rrrbView = New TallaTec.R_RadRadioButton(Me.components)
        Me.R_RadGroupBox1 = New TallaTec.R_RadGroupBox(Me.components)
        Me.rrbProperties = New TallaTec.R_RadButton(Me.components)
        Me.rrtbPrinterName = New TallaTec.R_RadTextBox(Me.components)
        CType(Me.rrrbPrint, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rrrbView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.R_RadGroupBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.R_RadGroupBox1.SuspendLayout()
        CType(Me.rrbProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rrtbPrinterName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rrrbPrint
        '
        Me.rrrbPrint.Font = New System.Drawing.Font("Calibri", 9.0!)
        Me.rrrbPrint.Location = New System.Drawing.Point(5, 45)
        Me.rrrbPrint.Name = "rrrbPrint"
        Me.rrrbPrint.R_ConductorGridSource = Nothing
        Me.rrrbPrint.R_ConductorSource = Nothing
        Me.rrrbPrint.R_FontType = TallaTec.R_FontTypeEnumeration.eFontType.Reguler
        Me.rrrbPrint.R_ResourceId = Nothing
        Me.rrrbPrint.Size = New System.Drawing.Size(55, 18)
        Me.rrrbPrint.TabIndex = 1
        Me.rrrbPrint.Text = "Printer"
        '
        'rrrbView
        '
        Me.rrrbView.Font = New System.Drawing.Font("Calibri", 9.0!)
        Me.rrrbView.Location = New System.Drawing.Point(5, 21)
        Me.rrrbView.Name = "rrrbView"
        Me.rrrbView.R_ConductorGridSource = Nothing
        Me.rrrbView.R_ConductorSource = Nothing
        Me.rrrbView.R_FontType = TallaTec.R_FontTypeEnumeration.eFontType.Reguler
        Me.rrrbView.R_ResourceId = Nothing
        Me.rrrbView.Size = New System.Drawing.Size(55, 18)
        Me.rrrbView.TabIndex = 0
        Me.rrrbView.Text = "Screen"
        '
        'R_RadGroupBox1
        '
        Me.R_RadGroupBox1.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me.R_RadGroupBox1.Controls.Add(Me.rrbProperties)
        Me.R_RadGroupBox1.Controls.Add(Me.rrtbPrinterName)
        Me.R_RadGroupBox1.Controls.Add(Me.rrrbPrint)
        Me.R_RadGroupBox1.Controls.Add(Me.rrrbView)
        Me.R_RadGroupBox1.Font = New System.Drawing.Font("Calibri", 9.0!)
        Me.R_RadGroupBox1.HeaderText = "Output to"
        Me.R_RadGroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.R_RadGroupBox1.Name = "R_RadGroupBox1"
        Me.R_RadGroupBox1.R_ConductorGridSource = Nothing
        Me.R_RadGroupBox1.R_ConductorSource = Nothing
        Me.R_RadGroupBox1.R_FontType = TallaTec.R_FontTypeEnumeration.eFontType.Reguler
        Me.R_RadGroupBox1.R_ResourceId = Nothing
        Me.R_RadGroupBox1.Size = New System.Drawing.Size(346, 72)
        Me.R_RadGroupBox1.TabIndex = 2
        Me.R_RadGroupBox1.Text = "Output to"
        '
        'rrbProperties
        '
        Me.rrbProperties.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold)
        Me.rrbProperties.Location = New System.Drawing.Point(230, 41)
        Me.rrbProperties.Name = "rrbProperties"
        Me.rrbProperties.R_ConductorGridSource = Nothing
        Me.rrbProperties.R_ConductorSource = Nothing
        Me.rrbProperties.R_DescriptionId = Nothing
        Me.rrbProperties.R_ResourceId = Nothing
        Me.rrbProperties.Size = New System.Drawing.Size(110, 24)
        Me.rrbProperties.TabIndex = 2
        Me.rrbProperties.Text = "Properties"
        '
        'rrtbPrinterName
        '
        Me.rrtbPrinterName.Location = New System.Drawing.Point(81, 43)
        Me.rrtbPrinterName.Name = "rrtbPrinterName"
        Me.rrtbPrinterName.R_ConductorGridSource = Nothing
        Me.rrtbPrinterName.R_ConductorSource = Nothing
        Me.rrtbPrinterName.R_UDT = Nothing
        Me.rrtbPrinterName.ReadOnly = True
        Me.rrtbPrinterName.Size = New System.Drawing.Size(143, 20)
        Me.rrtbPrinterName.TabIndex = 2
        Me.rrtbPrinterName.TabStop = False
        '
        'R_CrystalOption
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.R_RadGroupBox1)
        Me.Name = "R_CrystalOption"
        Me.Size = New System.Drawing.Size(352, 79)
        CType(Me.rrrbPrint, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rrrbView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.R_RadGroupBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.R_RadGroupBox1.ResumeLayout(False)
        Me.R_RadGroupBox1.PerformLayout()
        CType(Me.rrbProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rrtbPrinterName, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rrrbPrint As R_RadRadioButton
    Friend WithEvents rrrbView As R_RadRadioButton
    Friend WithEvents R_RadGroupBox1 As R_RadGroupBox
    Friend WithEvents rrbProperties As R_RadButton
    Friend WithEvents rrtbPrinterName As R_RadTextBox
End Class
