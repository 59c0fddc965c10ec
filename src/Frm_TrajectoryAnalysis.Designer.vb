<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Frm_TrajectoryAnalysis
    Inherits System.Windows.Forms.Form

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Frm_TrajectoryAnalysis))
        Me.lblLAYER = New System.Windows.Forms.Label
        Me.cboLAYER = New System.Windows.Forms.ComboBox
        Me.grpTRAJDIST = New System.Windows.Forms.GroupBox
        Me.radTDDIST = New System.Windows.Forms.RadioButton
        Me.radTDDEG = New System.Windows.Forms.RadioButton
        Me.lblTDDEGUNITS = New System.Windows.Forms.Label
        Me.cboTDDEGVAL = New System.Windows.Forms.ComboBox
        Me.txtTDDISTVAL = New System.Windows.Forms.TextBox
        Me.lblTDDISTUNITS = New System.Windows.Forms.Label
        Me.btnCANCEL = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnSHHELP = New System.Windows.Forms.Button
        Me.splcHELP = New System.Windows.Forms.SplitContainer
        Me.grpTRJAOUT = New System.Windows.Forms.GroupBox
        Me.txtTAOUT = New System.Windows.Forms.TextBox
        Me.grpCOREFF = New System.Windows.Forms.GroupBox
        Me.chkCEEJV = New System.Windows.Forms.CheckBox
        Me.txtCEEJVVAL = New System.Windows.Forms.TextBox
        Me.lblCEEJVUNITS = New System.Windows.Forms.Label
        Me.grpELLIPSE = New System.Windows.Forms.GroupBox
        Me.lblEIFUNITS = New System.Windows.Forms.Label
        Me.lblEMAUNITS = New System.Windows.Forms.Label
        Me.txtEIFVAL = New System.Windows.Forms.TextBox
        Me.txtEMAVAL = New System.Windows.Forms.TextBox
        Me.cboEIFMOD = New System.Windows.Forms.ComboBox
        Me.lblEIF = New System.Windows.Forms.Label
        Me.cboEMAMOD = New System.Windows.Forms.ComboBox
        Me.lblEMA = New System.Windows.Forms.Label
        Me.pnlMARGIN2 = New System.Windows.Forms.Panel
        Me.rtxtHELP_CNT = New System.Windows.Forms.RichTextBox
        Me.pnlMARGIN1 = New System.Windows.Forms.Panel
        Me.grpTRAJDIST.SuspendLayout()
        Me.splcHELP.Panel1.SuspendLayout()
        Me.splcHELP.Panel2.SuspendLayout()
        Me.splcHELP.SuspendLayout()
        Me.grpTRJAOUT.SuspendLayout()
        Me.grpCOREFF.SuspendLayout()
        Me.grpELLIPSE.SuspendLayout()
        Me.pnlMARGIN2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblLAYER
        '
        Me.lblLAYER.AutoSize = True
        Me.lblLAYER.Location = New System.Drawing.Point(4, 5)
        Me.lblLAYER.Name = "lblLAYER"
        Me.lblLAYER.Size = New System.Drawing.Size(36, 13)
        Me.lblLAYER.TabIndex = 0
        Me.lblLAYER.Text = "Layer:"
        '
        'cboLAYER
        '
        Me.cboLAYER.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLAYER.FormattingEnabled = True
        Me.cboLAYER.Location = New System.Drawing.Point(7, 22)
        Me.cboLAYER.Name = "cboLAYER"
        Me.cboLAYER.Size = New System.Drawing.Size(338, 21)
        Me.cboLAYER.TabIndex = 0
        '
        'grpTRAJDIST
        '
        Me.grpTRAJDIST.Controls.Add(Me.radTDDIST)
        Me.grpTRAJDIST.Controls.Add(Me.radTDDEG)
        Me.grpTRAJDIST.Controls.Add(Me.lblTDDEGUNITS)
        Me.grpTRAJDIST.Controls.Add(Me.cboTDDEGVAL)
        Me.grpTRAJDIST.Controls.Add(Me.txtTDDISTVAL)
        Me.grpTRAJDIST.Controls.Add(Me.lblTDDISTUNITS)
        Me.grpTRAJDIST.Location = New System.Drawing.Point(6, 131)
        Me.grpTRAJDIST.Name = "grpTRAJDIST"
        Me.grpTRAJDIST.Size = New System.Drawing.Size(338, 50)
        Me.grpTRAJDIST.TabIndex = 1
        Me.grpTRAJDIST.TabStop = False
        Me.grpTRAJDIST.Text = "Trajectory distance"
        '
        'radTDDIST
        '
        Me.radTDDIST.AutoSize = True
        Me.radTDDIST.Location = New System.Drawing.Point(182, 23)
        Me.radTDDIST.Name = "radTDDIST"
        Me.radTDDIST.Size = New System.Drawing.Size(14, 13)
        Me.radTDDIST.TabIndex = 5
        Me.radTDDIST.UseVisualStyleBackColor = True
        '
        'radTDDEG
        '
        Me.radTDDEG.AutoSize = True
        Me.radTDDEG.Checked = True
        Me.radTDDEG.Location = New System.Drawing.Point(18, 23)
        Me.radTDDEG.Name = "radTDDEG"
        Me.radTDDEG.Size = New System.Drawing.Size(14, 13)
        Me.radTDDEG.TabIndex = 4
        Me.radTDDEG.TabStop = True
        Me.radTDDEG.UseVisualStyleBackColor = True
        '
        'lblTDDEGUNITS
        '
        Me.lblTDDEGUNITS.AutoSize = True
        Me.lblTDDEGUNITS.Location = New System.Drawing.Point(123, 24)
        Me.lblTDDEGUNITS.Name = "lblTDDEGUNITS"
        Me.lblTDDEGUNITS.Size = New System.Drawing.Size(45, 13)
        Me.lblTDDEGUNITS.TabIndex = 3
        Me.lblTDDEGUNITS.Text = "degrees"
        '
        'cboTDDEGVAL
        '
        Me.cboTDDEGVAL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTDDEGVAL.FormattingEnabled = True
        Me.cboTDDEGVAL.Items.AddRange(New Object() {"90", "180", "270", "360"})
        Me.cboTDDEGVAL.Location = New System.Drawing.Point(36, 19)
        Me.cboTDDEGVAL.Name = "cboTDDEGVAL"
        Me.cboTDDEGVAL.Size = New System.Drawing.Size(83, 21)
        Me.cboTDDEGVAL.TabIndex = 0
        '
        'txtTDDISTVAL
        '
        Me.txtTDDISTVAL.Enabled = False
        Me.txtTDDISTVAL.Location = New System.Drawing.Point(202, 20)
        Me.txtTDDISTVAL.Name = "txtTDDISTVAL"
        Me.txtTDDISTVAL.Size = New System.Drawing.Size(100, 20)
        Me.txtTDDISTVAL.TabIndex = 1
        Me.txtTDDISTVAL.Text = "500000"
        Me.txtTDDISTVAL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblTDDISTUNITS
        '
        Me.lblTDDISTUNITS.AutoSize = True
        Me.lblTDDISTUNITS.Location = New System.Drawing.Point(306, 21)
        Me.lblTDDISTUNITS.Name = "lblTDDISTUNITS"
        Me.lblTDDISTUNITS.Size = New System.Drawing.Size(18, 13)
        Me.lblTDDISTUNITS.TabIndex = 2
        Me.lblTDDISTUNITS.Text = "m."
        '
        'btnCANCEL
        '
        Me.btnCANCEL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCANCEL.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCANCEL.Location = New System.Drawing.Point(183, 427)
        Me.btnCANCEL.Name = "btnCANCEL"
        Me.btnCANCEL.Size = New System.Drawing.Size(75, 23)
        Me.btnCANCEL.TabIndex = 5
        Me.btnCANCEL.Text = "Close"
        Me.btnCANCEL.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(102, 427)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnSHHELP
        '
        Me.btnSHHELP.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSHHELP.Location = New System.Drawing.Point(264, 427)
        Me.btnSHHELP.Name = "btnSHHELP"
        Me.btnSHHELP.Size = New System.Drawing.Size(84, 23)
        Me.btnSHHELP.TabIndex = 6
        Me.btnSHHELP.Text = "<< Hide Help"
        Me.btnSHHELP.UseVisualStyleBackColor = True
        '
        'splcHELP
        '
        Me.splcHELP.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.splcHELP.Dock = System.Windows.Forms.DockStyle.Top
        Me.splcHELP.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splcHELP.IsSplitterFixed = True
        Me.splcHELP.Location = New System.Drawing.Point(0, 0)
        Me.splcHELP.Name = "splcHELP"
        '
        'splcHELP.Panel1
        '
        Me.splcHELP.Panel1.Controls.Add(Me.grpTRJAOUT)
        Me.splcHELP.Panel1.Controls.Add(Me.grpCOREFF)
        Me.splcHELP.Panel1.Controls.Add(Me.grpTRAJDIST)
        Me.splcHELP.Panel1.Controls.Add(Me.grpELLIPSE)
        Me.splcHELP.Panel1.Controls.Add(Me.lblLAYER)
        Me.splcHELP.Panel1.Controls.Add(Me.cboLAYER)
        Me.splcHELP.Panel1MinSize = 354
        '
        'splcHELP.Panel2
        '
        Me.splcHELP.Panel2.Controls.Add(Me.pnlMARGIN2)
        Me.splcHELP.Panel2.Controls.Add(Me.pnlMARGIN1)
        Me.splcHELP.Panel2MinSize = 0
        Me.splcHELP.Size = New System.Drawing.Size(535, 419)
        Me.splcHELP.SplitterDistance = 357
        Me.splcHELP.SplitterWidth = 1
        Me.splcHELP.TabIndex = 7
        '
        'grpTRJAOUT
        '
        Me.grpTRJAOUT.Controls.Add(Me.txtTAOUT)
        Me.grpTRJAOUT.Location = New System.Drawing.Point(6, 243)
        Me.grpTRJAOUT.Name = "grpTRJAOUT"
        Me.grpTRJAOUT.Size = New System.Drawing.Size(338, 50)
        Me.grpTRJAOUT.TabIndex = 4
        Me.grpTRJAOUT.TabStop = False
        Me.grpTRJAOUT.Text = "Trajectory analysis output name"
        '
        'txtTAOUT
        '
        Me.txtTAOUT.Location = New System.Drawing.Point(18, 20)
        Me.txtTAOUT.Name = "txtTAOUT"
        Me.txtTAOUT.Size = New System.Drawing.Size(303, 20)
        Me.txtTAOUT.TabIndex = 1
        '
        'grpCOREFF
        '
        Me.grpCOREFF.Controls.Add(Me.chkCEEJV)
        Me.grpCOREFF.Controls.Add(Me.txtCEEJVVAL)
        Me.grpCOREFF.Controls.Add(Me.lblCEEJVUNITS)
        Me.grpCOREFF.Location = New System.Drawing.Point(6, 187)
        Me.grpCOREFF.Name = "grpCOREFF"
        Me.grpCOREFF.Size = New System.Drawing.Size(338, 50)
        Me.grpCOREFF.TabIndex = 3
        Me.grpCOREFF.TabStop = False
        Me.grpCOREFF.Text = "Coriolis effect"
        '
        'chkCEEJV
        '
        Me.chkCEEJV.AutoSize = True
        Me.chkCEEJV.Location = New System.Drawing.Point(18, 21)
        Me.chkCEEJV.Name = "chkCEEJV"
        Me.chkCEEJV.Size = New System.Drawing.Size(137, 17)
        Me.chkCEEJV.TabIndex = 3
        Me.chkCEEJV.Text = "Average ejecta velocity"
        Me.chkCEEJV.UseVisualStyleBackColor = True
        '
        'txtCEEJVVAL
        '
        Me.txtCEEJVVAL.Enabled = False
        Me.txtCEEJVVAL.Location = New System.Drawing.Point(202, 19)
        Me.txtCEEJVVAL.Name = "txtCEEJVVAL"
        Me.txtCEEJVVAL.Size = New System.Drawing.Size(100, 20)
        Me.txtCEEJVVAL.TabIndex = 1
        Me.txtCEEJVVAL.Text = "4000"
        Me.txtCEEJVVAL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblCEEJVUNITS
        '
        Me.lblCEEJVUNITS.AutoSize = True
        Me.lblCEEJVUNITS.Location = New System.Drawing.Point(306, 22)
        Me.lblCEEJVUNITS.Name = "lblCEEJVUNITS"
        Me.lblCEEJVUNITS.Size = New System.Drawing.Size(25, 13)
        Me.lblCEEJVUNITS.TabIndex = 2
        Me.lblCEEJVUNITS.Text = "m/s"
        '
        'grpELLIPSE
        '
        Me.grpELLIPSE.Controls.Add(Me.lblEIFUNITS)
        Me.grpELLIPSE.Controls.Add(Me.lblEMAUNITS)
        Me.grpELLIPSE.Controls.Add(Me.txtEIFVAL)
        Me.grpELLIPSE.Controls.Add(Me.txtEMAVAL)
        Me.grpELLIPSE.Controls.Add(Me.cboEIFMOD)
        Me.grpELLIPSE.Controls.Add(Me.lblEIF)
        Me.grpELLIPSE.Controls.Add(Me.cboEMAMOD)
        Me.grpELLIPSE.Controls.Add(Me.lblEMA)
        Me.grpELLIPSE.Location = New System.Drawing.Point(6, 49)
        Me.grpELLIPSE.Name = "grpELLIPSE"
        Me.grpELLIPSE.Size = New System.Drawing.Size(338, 76)
        Me.grpELLIPSE.TabIndex = 2
        Me.grpELLIPSE.TabStop = False
        Me.grpELLIPSE.Text = "Cluster ellipse requirements"
        '
        'lblEIFUNITS
        '
        Me.lblEIFUNITS.AutoSize = True
        Me.lblEIFUNITS.Location = New System.Drawing.Point(306, 50)
        Me.lblEIFUNITS.Name = "lblEIFUNITS"
        Me.lblEIFUNITS.Size = New System.Drawing.Size(29, 13)
        Me.lblEIFUNITS.TabIndex = 10
        Me.lblEIFUNITS.Text = "units"
        '
        'lblEMAUNITS
        '
        Me.lblEMAUNITS.AutoSize = True
        Me.lblEMAUNITS.Location = New System.Drawing.Point(306, 22)
        Me.lblEMAUNITS.Name = "lblEMAUNITS"
        Me.lblEMAUNITS.Size = New System.Drawing.Size(18, 13)
        Me.lblEMAUNITS.TabIndex = 9
        Me.lblEMAUNITS.Text = "m."
        '
        'txtEIFVAL
        '
        Me.txtEIFVAL.Location = New System.Drawing.Point(202, 47)
        Me.txtEIFVAL.Name = "txtEIFVAL"
        Me.txtEIFVAL.Size = New System.Drawing.Size(100, 20)
        Me.txtEIFVAL.TabIndex = 8
        Me.txtEIFVAL.Text = "1.4"
        Me.txtEIFVAL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtEMAVAL
        '
        Me.txtEMAVAL.Location = New System.Drawing.Point(202, 19)
        Me.txtEMAVAL.Name = "txtEMAVAL"
        Me.txtEMAVAL.Size = New System.Drawing.Size(100, 20)
        Me.txtEMAVAL.TabIndex = 7
        Me.txtEMAVAL.Text = "20000"
        Me.txtEMAVAL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cboEIFMOD
        '
        Me.cboEIFMOD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEIFMOD.FormattingEnabled = True
        Me.cboEIFMOD.Items.AddRange(New Object() {"=", "<", ">", "<=", ">="})
        Me.cboEIFMOD.Location = New System.Drawing.Point(159, 46)
        Me.cboEIFMOD.Name = "cboEIFMOD"
        Me.cboEIFMOD.Size = New System.Drawing.Size(35, 21)
        Me.cboEIFMOD.TabIndex = 6
        '
        'lblEIF
        '
        Me.lblEIF.AutoSize = True
        Me.lblEIF.Location = New System.Drawing.Point(15, 49)
        Me.lblEIF.Name = "lblEIF"
        Me.lblEIF.Size = New System.Drawing.Size(88, 13)
        Me.lblEIF.TabIndex = 5
        Me.lblEIF.Text = "Inverse flattening"
        '
        'cboEMAMOD
        '
        Me.cboEMAMOD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEMAMOD.FormattingEnabled = True
        Me.cboEMAMOD.Items.AddRange(New Object() {"=", "<", ">", "<=", ">="})
        Me.cboEMAMOD.Location = New System.Drawing.Point(159, 19)
        Me.cboEMAMOD.Name = "cboEMAMOD"
        Me.cboEMAMOD.Size = New System.Drawing.Size(35, 21)
        Me.cboEMAMOD.TabIndex = 4
        '
        'lblEMA
        '
        Me.lblEMA.AutoSize = True
        Me.lblEMA.Location = New System.Drawing.Point(15, 22)
        Me.lblEMA.Name = "lblEMA"
        Me.lblEMA.Size = New System.Drawing.Size(86, 13)
        Me.lblEMA.TabIndex = 3
        Me.lblEMA.Text = "Major axis length"
        '
        'pnlMARGIN2
        '
        Me.pnlMARGIN2.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.pnlMARGIN2.Controls.Add(Me.rtxtHELP_CNT)
        Me.pnlMARGIN2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMARGIN2.Location = New System.Drawing.Point(12, 0)
        Me.pnlMARGIN2.Name = "pnlMARGIN2"
        Me.pnlMARGIN2.Size = New System.Drawing.Size(161, 415)
        Me.pnlMARGIN2.TabIndex = 2
        '
        'rtxtHELP_CNT
        '
        Me.rtxtHELP_CNT.BackColor = System.Drawing.SystemColors.Window
        Me.rtxtHELP_CNT.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtxtHELP_CNT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtxtHELP_CNT.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtxtHELP_CNT.HideSelection = False
        Me.rtxtHELP_CNT.Location = New System.Drawing.Point(0, 0)
        Me.rtxtHELP_CNT.Name = "rtxtHELP_CNT"
        Me.rtxtHELP_CNT.ReadOnly = True
        Me.rtxtHELP_CNT.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedVertical
        Me.rtxtHELP_CNT.Size = New System.Drawing.Size(161, 415)
        Me.rtxtHELP_CNT.TabIndex = 0
        Me.rtxtHELP_CNT.Text = ""
        '
        'pnlMARGIN1
        '
        Me.pnlMARGIN1.BackColor = System.Drawing.SystemColors.Window
        Me.pnlMARGIN1.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlMARGIN1.Location = New System.Drawing.Point(0, 0)
        Me.pnlMARGIN1.Name = "pnlMARGIN1"
        Me.pnlMARGIN1.Size = New System.Drawing.Size(12, 415)
        Me.pnlMARGIN1.TabIndex = 1
        '
        'Frm_TrajectoryAnalysis
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCANCEL
        Me.ClientSize = New System.Drawing.Size(535, 456)
        Me.Controls.Add(Me.splcHELP)
        Me.Controls.Add(Me.btnSHHELP)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCANCEL)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(900, 490)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(365, 490)
        Me.Name = "Frm_TrajectoryAnalysis"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MIROVIO Trajectory Analysis Tool"
        Me.grpTRAJDIST.ResumeLayout(False)
        Me.grpTRAJDIST.PerformLayout()
        Me.splcHELP.Panel1.ResumeLayout(False)
        Me.splcHELP.Panel1.PerformLayout()
        Me.splcHELP.Panel2.ResumeLayout(False)
        Me.splcHELP.ResumeLayout(False)
        Me.grpTRJAOUT.ResumeLayout(False)
        Me.grpTRJAOUT.PerformLayout()
        Me.grpCOREFF.ResumeLayout(False)
        Me.grpCOREFF.PerformLayout()
        Me.grpELLIPSE.ResumeLayout(False)
        Me.grpELLIPSE.PerformLayout()
        Me.pnlMARGIN2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblLAYER As System.Windows.Forms.Label
    Friend WithEvents cboLAYER As System.Windows.Forms.ComboBox
    Friend WithEvents grpTRAJDIST As System.Windows.Forms.GroupBox
    Friend WithEvents lblTDDISTUNITS As System.Windows.Forms.Label
    Friend WithEvents txtTDDISTVAL As System.Windows.Forms.TextBox
    Friend WithEvents cboTDDEGVAL As System.Windows.Forms.ComboBox
    Friend WithEvents btnCANCEL As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnSHHELP As System.Windows.Forms.Button
    Friend WithEvents splcHELP As System.Windows.Forms.SplitContainer
    Friend WithEvents grpELLIPSE As System.Windows.Forms.GroupBox
    Friend WithEvents lblEMA As System.Windows.Forms.Label
    Friend WithEvents rtxtHELP_CNT As System.Windows.Forms.RichTextBox
    Friend WithEvents pnlMARGIN1 As System.Windows.Forms.Panel
    Friend WithEvents pnlMARGIN2 As System.Windows.Forms.Panel
    Friend WithEvents cboEMAMOD As System.Windows.Forms.ComboBox
    Friend WithEvents lblEIF As System.Windows.Forms.Label
    Friend WithEvents lblEMAUNITS As System.Windows.Forms.Label
    Friend WithEvents txtEIFVAL As System.Windows.Forms.TextBox
    Friend WithEvents txtEMAVAL As System.Windows.Forms.TextBox
    Friend WithEvents cboEIFMOD As System.Windows.Forms.ComboBox
    Friend WithEvents lblEIFUNITS As System.Windows.Forms.Label
    Friend WithEvents lblTDDEGUNITS As System.Windows.Forms.Label
    Friend WithEvents radTDDIST As System.Windows.Forms.RadioButton
    Friend WithEvents radTDDEG As System.Windows.Forms.RadioButton
    Friend WithEvents grpCOREFF As System.Windows.Forms.GroupBox
    Friend WithEvents txtCEEJVVAL As System.Windows.Forms.TextBox
    Friend WithEvents lblCEEJVUNITS As System.Windows.Forms.Label
    Friend WithEvents chkCEEJV As System.Windows.Forms.CheckBox
    Friend WithEvents grpTRJAOUT As System.Windows.Forms.GroupBox
    Friend WithEvents txtTAOUT As System.Windows.Forms.TextBox

End Class
