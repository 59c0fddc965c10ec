<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DWin_ExportSel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DWin_ExportSel))
        Me.cmbLAYER = New System.Windows.Forms.ComboBox
        Me.grpALL = New System.Windows.Forms.GroupBox
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.btnEXPORT = New System.Windows.Forms.ToolStripButton
        Me.btnDRAW = New System.Windows.Forms.ToolStripButton
        Me.btnCLEAR = New System.Windows.Forms.ToolStripButton
        Me.txtOUT = New System.Windows.Forms.TextBox
        Me.lblOUT = New System.Windows.Forms.Label
        Me.lblLAYER = New System.Windows.Forms.Label
        Me.grpALL.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmbLAYER
        '
        Me.cmbLAYER.FormattingEnabled = True
        Me.cmbLAYER.Location = New System.Drawing.Point(9, 34)
        Me.cmbLAYER.Name = "cmbLAYER"
        Me.cmbLAYER.Size = New System.Drawing.Size(173, 21)
        Me.cmbLAYER.TabIndex = 0
        '
        'grpALL
        '
        Me.grpALL.Controls.Add(Me.ToolStrip1)
        Me.grpALL.Controls.Add(Me.txtOUT)
        Me.grpALL.Controls.Add(Me.cmbLAYER)
        Me.grpALL.Controls.Add(Me.lblOUT)
        Me.grpALL.Controls.Add(Me.lblLAYER)
        Me.grpALL.Location = New System.Drawing.Point(4, 3)
        Me.grpALL.Name = "grpALL"
        Me.grpALL.Size = New System.Drawing.Size(188, 133)
        Me.grpALL.TabIndex = 1
        Me.grpALL.TabStop = False
        Me.grpALL.Text = "Export selection"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnEXPORT, Me.btnDRAW, Me.btnCLEAR})
        Me.ToolStrip1.Location = New System.Drawing.Point(3, 105)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(182, 25)
        Me.ToolStrip1.TabIndex = 9
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnEXPORT
        '
        Me.btnEXPORT.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btnEXPORT.Image = CType(resources.GetObject("btnEXPORT.Image"), System.Drawing.Image)
        Me.btnEXPORT.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnEXPORT.Name = "btnEXPORT"
        Me.btnEXPORT.Size = New System.Drawing.Size(59, 22)
        Me.btnEXPORT.Text = "Export"
        Me.btnEXPORT.ToolTipText = "Export Selection"
        '
        'btnDRAW
        '
        Me.btnDRAW.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btnDRAW.Image = CType(resources.GetObject("btnDRAW.Image"), System.Drawing.Image)
        Me.btnDRAW.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDRAW.Name = "btnDRAW"
        Me.btnDRAW.Size = New System.Drawing.Size(56, 22)
        Me.btnDRAW.Text = "Select"
        Me.btnDRAW.ToolTipText = "Select by Polygon"
        '
        'btnCLEAR
        '
        Me.btnCLEAR.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btnCLEAR.Image = CType(resources.GetObject("btnCLEAR.Image"), System.Drawing.Image)
        Me.btnCLEAR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCLEAR.Name = "btnCLEAR"
        Me.btnCLEAR.Size = New System.Drawing.Size(52, 22)
        Me.btnCLEAR.Text = "Clear"
        Me.btnCLEAR.ToolTipText = "Clear Selection"
        '
        'txtOUT
        '
        Me.txtOUT.Location = New System.Drawing.Point(9, 75)
        Me.txtOUT.Name = "txtOUT"
        Me.txtOUT.Size = New System.Drawing.Size(173, 20)
        Me.txtOUT.TabIndex = 3
        '
        'lblOUT
        '
        Me.lblOUT.AutoSize = True
        Me.lblOUT.Location = New System.Drawing.Point(6, 58)
        Me.lblOUT.Name = "lblOUT"
        Me.lblOUT.Size = New System.Drawing.Size(71, 13)
        Me.lblOUT.TabIndex = 2
        Me.lblOUT.Text = "Output name:"
        '
        'lblLAYER
        '
        Me.lblLAYER.AutoSize = True
        Me.lblLAYER.Location = New System.Drawing.Point(6, 18)
        Me.lblLAYER.Name = "lblLAYER"
        Me.lblLAYER.Size = New System.Drawing.Size(69, 13)
        Me.lblLAYER.TabIndex = 1
        Me.lblLAYER.Text = "Source layer:"
        '
        'DWin_ExportSel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpALL)
        Me.Name = "DWin_ExportSel"
        Me.Size = New System.Drawing.Size(197, 143)
        Me.grpALL.ResumeLayout(False)
        Me.grpALL.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
