<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Frm_IntersectionAnalysis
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Frm_IntersectionAnalysis))
        Me.lblLAYER = New System.Windows.Forms.Label
        Me.cboLAYER = New System.Windows.Forms.ComboBox
        Me.grpNEAR = New System.Windows.Forms.GroupBox
        Me.cboNMOD = New System.Windows.Forms.ComboBox
        Me.txtNQUERY = New System.Windows.Forms.TextBox
        Me.lblNDIST = New System.Windows.Forms.Label
        Me.lblNUNIT = New System.Windows.Forms.Label
        Me.grpBUFFDIST = New System.Windows.Forms.GroupBox
        Me.txtBDDISTFVAL = New System.Windows.Forms.TextBox
        Me.txtBDDISTVAL = New System.Windows.Forms.TextBox
        Me.txtBDOUT = New System.Windows.Forms.TextBox
        Me.lblBDOUT = New System.Windows.Forms.Label
        Me.lblBDDISTUNIT = New System.Windows.Forms.Label
        Me.radBDDISTF = New System.Windows.Forms.RadioButton
        Me.radBDDIST = New System.Windows.Forms.RadioButton
        Me.radBDFIELD = New System.Windows.Forms.RadioButton
        Me.grpCENTROID = New System.Windows.Forms.GroupBox
        Me.txtCOUT = New System.Windows.Forms.TextBox
        Me.lblCPNTS = New System.Windows.Forms.Label
        Me.lblCOUT = New System.Windows.Forms.Label
        Me.txtCPNUM = New System.Windows.Forms.TextBox
        Me.cboCMOD = New System.Windows.Forms.ComboBox
        Me.splcLAYMER = New System.Windows.Forms.SplitContainer
        Me.txtLMOUT = New System.Windows.Forms.TextBox
        Me.lstbLAYMER = New System.Windows.Forms.ListBox
        Me.lblLMOUT = New System.Windows.Forms.Label
        Me.grpINTERSECT = New System.Windows.Forms.GroupBox
        Me.txtIOUT = New System.Windows.Forms.TextBox
        Me.btnCANCEL = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnSHHELP = New System.Windows.Forms.Button
        Me.splcHELP = New System.Windows.Forms.SplitContainer
        Me.btnLMREM = New System.Windows.Forms.Button
        Me.btnLMADD = New System.Windows.Forms.Button
        Me.chkLAYMERGE = New System.Windows.Forms.CheckBox
        Me.pnlMARGIN2 = New System.Windows.Forms.Panel
        Me.rtxtHELP_CNT = New System.Windows.Forms.RichTextBox
        Me.pnlMARGIN1 = New System.Windows.Forms.Panel
        Me.grpNEAR.SuspendLayout()
        Me.grpBUFFDIST.SuspendLayout()
        Me.grpCENTROID.SuspendLayout()
        Me.splcLAYMER.Panel1.SuspendLayout()
        Me.splcLAYMER.Panel2.SuspendLayout()
        Me.splcLAYMER.SuspendLayout()
        Me.grpINTERSECT.SuspendLayout()
        Me.splcHELP.Panel1.SuspendLayout()
        Me.splcHELP.Panel2.SuspendLayout()
        Me.splcHELP.SuspendLayout()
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
        'grpNEAR
        '
        Me.grpNEAR.Controls.Add(Me.cboNMOD)
        Me.grpNEAR.Controls.Add(Me.txtNQUERY)
        Me.grpNEAR.Controls.Add(Me.lblNDIST)
        Me.grpNEAR.Controls.Add(Me.lblNUNIT)
        Me.grpNEAR.Location = New System.Drawing.Point(7, 56)
        Me.grpNEAR.Name = "grpNEAR"
        Me.grpNEAR.Size = New System.Drawing.Size(338, 50)
        Me.grpNEAR.TabIndex = 1
        Me.grpNEAR.TabStop = False
        Me.grpNEAR.Text = "Nearest neighbor distance"
        '
        'cboNMOD
        '
        Me.cboNMOD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNMOD.FormattingEnabled = True
        Me.cboNMOD.Items.AddRange(New Object() {"=", "<", ">", "<=", ">="})
        Me.cboNMOD.Location = New System.Drawing.Point(156, 18)
        Me.cboNMOD.Name = "cboNMOD"
        Me.cboNMOD.Size = New System.Drawing.Size(35, 21)
        Me.cboNMOD.TabIndex = 0
        '
        'txtNQUERY
        '
        Me.txtNQUERY.Location = New System.Drawing.Point(199, 19)
        Me.txtNQUERY.Name = "txtNQUERY"
        Me.txtNQUERY.Size = New System.Drawing.Size(100, 20)
        Me.txtNQUERY.TabIndex = 1
        Me.txtNQUERY.Text = "30000"
        Me.txtNQUERY.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblNDIST
        '
        Me.lblNDIST.AutoSize = True
        Me.lblNDIST.Location = New System.Drawing.Point(15, 23)
        Me.lblNDIST.Name = "lblNDIST"
        Me.lblNDIST.Size = New System.Drawing.Size(123, 13)
        Me.lblNDIST.TabIndex = 3
        Me.lblNDIST.Text = "Distance to closest point"
        '
        'lblNUNIT
        '
        Me.lblNUNIT.AutoSize = True
        Me.lblNUNIT.Location = New System.Drawing.Point(303, 23)
        Me.lblNUNIT.Name = "lblNUNIT"
        Me.lblNUNIT.Size = New System.Drawing.Size(18, 13)
        Me.lblNUNIT.TabIndex = 2
        Me.lblNUNIT.Text = "m."
        '
        'grpBUFFDIST
        '
        Me.grpBUFFDIST.Controls.Add(Me.txtBDDISTFVAL)
        Me.grpBUFFDIST.Controls.Add(Me.txtBDDISTVAL)
        Me.grpBUFFDIST.Controls.Add(Me.txtBDOUT)
        Me.grpBUFFDIST.Controls.Add(Me.lblBDOUT)
        Me.grpBUFFDIST.Controls.Add(Me.lblBDDISTUNIT)
        Me.grpBUFFDIST.Controls.Add(Me.radBDDISTF)
        Me.grpBUFFDIST.Controls.Add(Me.radBDDIST)
        Me.grpBUFFDIST.Controls.Add(Me.radBDFIELD)
        Me.grpBUFFDIST.Location = New System.Drawing.Point(7, 112)
        Me.grpBUFFDIST.Name = "grpBUFFDIST"
        Me.grpBUFFDIST.Size = New System.Drawing.Size(337, 141)
        Me.grpBUFFDIST.TabIndex = 2
        Me.grpBUFFDIST.TabStop = False
        Me.grpBUFFDIST.Text = "Buffering distance"
        '
        'txtBDDISTFVAL
        '
        Me.txtBDDISTFVAL.Location = New System.Drawing.Point(168, 43)
        Me.txtBDDISTFVAL.Name = "txtBDDISTFVAL"
        Me.txtBDDISTFVAL.Size = New System.Drawing.Size(131, 20)
        Me.txtBDDISTFVAL.TabIndex = 2
        Me.txtBDDISTFVAL.Text = "1.7"
        Me.txtBDDISTFVAL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtBDDISTVAL
        '
        Me.txtBDDISTVAL.Location = New System.Drawing.Point(168, 65)
        Me.txtBDDISTVAL.Name = "txtBDDISTVAL"
        Me.txtBDDISTVAL.Size = New System.Drawing.Size(131, 20)
        Me.txtBDDISTVAL.TabIndex = 4
        Me.txtBDDISTVAL.Text = "50000"
        Me.txtBDDISTVAL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtBDOUT
        '
        Me.txtBDOUT.Location = New System.Drawing.Point(18, 110)
        Me.txtBDOUT.Name = "txtBDOUT"
        Me.txtBDOUT.Size = New System.Drawing.Size(303, 20)
        Me.txtBDOUT.TabIndex = 7
        '
        'lblBDOUT
        '
        Me.lblBDOUT.AutoSize = True
        Me.lblBDOUT.Location = New System.Drawing.Point(15, 94)
        Me.lblBDOUT.Name = "lblBDOUT"
        Me.lblBDOUT.Size = New System.Drawing.Size(140, 13)
        Me.lblBDOUT.TabIndex = 8
        Me.lblBDOUT.Text = "Buffer analysis output name:"
        '
        'lblBDDISTUNIT
        '
        Me.lblBDDISTUNIT.AutoSize = True
        Me.lblBDDISTUNIT.Location = New System.Drawing.Point(303, 69)
        Me.lblBDDISTUNIT.Name = "lblBDDISTUNIT"
        Me.lblBDDISTUNIT.Size = New System.Drawing.Size(18, 13)
        Me.lblBDDISTUNIT.TabIndex = 5
        Me.lblBDDISTUNIT.Text = "m."
        '
        'radBDDISTF
        '
        Me.radBDDISTF.AutoSize = True
        Me.radBDDISTF.Checked = True
        Me.radBDDISTF.Location = New System.Drawing.Point(18, 45)
        Me.radBDDISTF.Name = "radBDDISTF"
        Me.radBDDISTF.Size = New System.Drawing.Size(148, 17)
        Me.radBDDISTF.TabIndex = 1
        Me.radBDDISTF.TabStop = True
        Me.radBDDISTF.Text = "Nearest neighbor field    x "
        Me.radBDDISTF.UseVisualStyleBackColor = True
        '
        'radBDDIST
        '
        Me.radBDDIST.AutoSize = True
        Me.radBDDIST.Location = New System.Drawing.Point(18, 66)
        Me.radBDDIST.Name = "radBDDIST"
        Me.radBDDIST.Size = New System.Drawing.Size(63, 17)
        Me.radBDDIST.TabIndex = 3
        Me.radBDDIST.Text = "Custom:"
        Me.radBDDIST.UseVisualStyleBackColor = True
        '
        'radBDFIELD
        '
        Me.radBDFIELD.AutoSize = True
        Me.radBDFIELD.Location = New System.Drawing.Point(18, 24)
        Me.radBDFIELD.Name = "radBDFIELD"
        Me.radBDFIELD.Size = New System.Drawing.Size(128, 17)
        Me.radBDFIELD.TabIndex = 0
        Me.radBDFIELD.Text = "Nearest neighbor field"
        Me.radBDFIELD.UseVisualStyleBackColor = True
        '
        'grpCENTROID
        '
        Me.grpCENTROID.Controls.Add(Me.txtCOUT)
        Me.grpCENTROID.Controls.Add(Me.lblCPNTS)
        Me.grpCENTROID.Controls.Add(Me.lblCOUT)
        Me.grpCENTROID.Controls.Add(Me.txtCPNUM)
        Me.grpCENTROID.Controls.Add(Me.cboCMOD)
        Me.grpCENTROID.Location = New System.Drawing.Point(7, 259)
        Me.grpCENTROID.Name = "grpCENTROID"
        Me.grpCENTROID.Size = New System.Drawing.Size(337, 93)
        Me.grpCENTROID.TabIndex = 3
        Me.grpCENTROID.TabStop = False
        Me.grpCENTROID.Text = "Intersections cluster centroid"
        '
        'txtCOUT
        '
        Me.txtCOUT.Location = New System.Drawing.Point(18, 63)
        Me.txtCOUT.Name = "txtCOUT"
        Me.txtCOUT.Size = New System.Drawing.Size(303, 20)
        Me.txtCOUT.TabIndex = 5
        '
        'lblCPNTS
        '
        Me.lblCPNTS.AutoSize = True
        Me.lblCPNTS.Location = New System.Drawing.Point(50, 24)
        Me.lblCPNTS.Name = "lblCPNTS"
        Me.lblCPNTS.Size = New System.Drawing.Size(88, 13)
        Me.lblCPNTS.TabIndex = 4
        Me.lblCPNTS.Text = "Points per cluster"
        '
        'lblCOUT
        '
        Me.lblCOUT.AutoSize = True
        Me.lblCOUT.Location = New System.Drawing.Point(15, 47)
        Me.lblCOUT.Name = "lblCOUT"
        Me.lblCOUT.Size = New System.Drawing.Size(151, 13)
        Me.lblCOUT.TabIndex = 10
        Me.lblCOUT.Text = "Centroid analysis output name:"
        '
        'txtCPNUM
        '
        Me.txtCPNUM.Location = New System.Drawing.Point(199, 19)
        Me.txtCPNUM.Name = "txtCPNUM"
        Me.txtCPNUM.Size = New System.Drawing.Size(100, 20)
        Me.txtCPNUM.TabIndex = 1
        Me.txtCPNUM.Text = "5"
        Me.txtCPNUM.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cboCMOD
        '
        Me.cboCMOD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCMOD.FormattingEnabled = True
        Me.cboCMOD.Items.AddRange(New Object() {"=", "<", ">", "<=", ">="})
        Me.cboCMOD.Location = New System.Drawing.Point(157, 18)
        Me.cboCMOD.Name = "cboCMOD"
        Me.cboCMOD.Size = New System.Drawing.Size(36, 21)
        Me.cboCMOD.TabIndex = 0
        '
        'splcLAYMER
        '
        Me.splcLAYMER.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splcLAYMER.IsSplitterFixed = True
        Me.splcLAYMER.Location = New System.Drawing.Point(1, 69)
        Me.splcLAYMER.Name = "splcLAYMER"
        Me.splcLAYMER.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splcLAYMER.Panel1
        '
        Me.splcLAYMER.Panel1.Controls.Add(Me.txtLMOUT)
        Me.splcLAYMER.Panel1.Controls.Add(Me.lstbLAYMER)
        Me.splcLAYMER.Panel1.Controls.Add(Me.lblLMOUT)
        '
        'splcLAYMER.Panel2
        '
        Me.splcLAYMER.Panel2.Controls.Add(Me.grpINTERSECT)
        Me.splcLAYMER.Panel2.Controls.Add(Me.grpNEAR)
        Me.splcLAYMER.Panel2.Controls.Add(Me.grpBUFFDIST)
        Me.splcLAYMER.Panel2.Controls.Add(Me.grpCENTROID)
        Me.splcLAYMER.Size = New System.Drawing.Size(349, 450)
        Me.splcLAYMER.SplitterDistance = 90
        Me.splcLAYMER.SplitterWidth = 2
        Me.splcLAYMER.TabIndex = 0
        '
        'txtLMOUT
        '
        Me.txtLMOUT.Location = New System.Drawing.Point(7, 68)
        Me.txtLMOUT.Name = "txtLMOUT"
        Me.txtLMOUT.Size = New System.Drawing.Size(338, 20)
        Me.txtLMOUT.TabIndex = 12
        '
        'lstbLAYMER
        '
        Me.lstbLAYMER.FormattingEnabled = True
        Me.lstbLAYMER.Location = New System.Drawing.Point(5, 5)
        Me.lstbLAYMER.Name = "lstbLAYMER"
        Me.lstbLAYMER.Size = New System.Drawing.Size(339, 43)
        Me.lstbLAYMER.TabIndex = 9
        '
        'lblLMOUT
        '
        Me.lblLMOUT.AutoSize = True
        Me.lblLMOUT.Location = New System.Drawing.Point(4, 52)
        Me.lblLMOUT.Name = "lblLMOUT"
        Me.lblLMOUT.Size = New System.Drawing.Size(102, 13)
        Me.lblLMOUT.TabIndex = 11
        Me.lblLMOUT.Text = "Merge output name:"
        '
        'grpINTERSECT
        '
        Me.grpINTERSECT.Controls.Add(Me.txtIOUT)
        Me.grpINTERSECT.Location = New System.Drawing.Point(7, 3)
        Me.grpINTERSECT.Name = "grpINTERSECT"
        Me.grpINTERSECT.Size = New System.Drawing.Size(338, 47)
        Me.grpINTERSECT.TabIndex = 13
        Me.grpINTERSECT.TabStop = False
        Me.grpINTERSECT.Text = "Intersect analysis output name"
        '
        'txtIOUT
        '
        Me.txtIOUT.Location = New System.Drawing.Point(18, 18)
        Me.txtIOUT.Name = "txtIOUT"
        Me.txtIOUT.Size = New System.Drawing.Size(303, 20)
        Me.txtIOUT.TabIndex = 11
        '
        'btnCANCEL
        '
        Me.btnCANCEL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCANCEL.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCANCEL.Location = New System.Drawing.Point(183, 527)
        Me.btnCANCEL.Name = "btnCANCEL"
        Me.btnCANCEL.Size = New System.Drawing.Size(75, 23)
        Me.btnCANCEL.TabIndex = 5
        Me.btnCANCEL.Text = "Close"
        Me.btnCANCEL.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(102, 527)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnSHHELP
        '
        Me.btnSHHELP.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSHHELP.Location = New System.Drawing.Point(264, 527)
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
        Me.splcHELP.Panel1.Controls.Add(Me.splcLAYMER)
        Me.splcHELP.Panel1.Controls.Add(Me.btnLMREM)
        Me.splcHELP.Panel1.Controls.Add(Me.btnLMADD)
        Me.splcHELP.Panel1.Controls.Add(Me.chkLAYMERGE)
        Me.splcHELP.Panel1.Controls.Add(Me.lblLAYER)
        Me.splcHELP.Panel1.Controls.Add(Me.cboLAYER)
        Me.splcHELP.Panel1MinSize = 354
        '
        'splcHELP.Panel2
        '
        Me.splcHELP.Panel2.Controls.Add(Me.pnlMARGIN2)
        Me.splcHELP.Panel2.Controls.Add(Me.pnlMARGIN1)
        Me.splcHELP.Panel2MinSize = 0
        Me.splcHELP.Size = New System.Drawing.Size(535, 521)
        Me.splcHELP.SplitterDistance = 357
        Me.splcHELP.SplitterWidth = 1
        Me.splcHELP.TabIndex = 7
        '
        'btnLMREM
        '
        Me.btnLMREM.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnLMREM.Location = New System.Drawing.Point(307, 47)
        Me.btnLMREM.Name = "btnLMREM"
        Me.btnLMREM.Size = New System.Drawing.Size(21, 21)
        Me.btnLMREM.TabIndex = 8
        Me.btnLMREM.Text = "–"
        Me.btnLMREM.UseVisualStyleBackColor = True
        '
        'btnLMADD
        '
        Me.btnLMADD.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnLMADD.Location = New System.Drawing.Point(285, 47)
        Me.btnLMADD.Name = "btnLMADD"
        Me.btnLMADD.Size = New System.Drawing.Size(21, 21)
        Me.btnLMADD.TabIndex = 7
        Me.btnLMADD.Text = "+"
        Me.btnLMADD.UseVisualStyleBackColor = True
        '
        'chkLAYMERGE
        '
        Me.chkLAYMERGE.AutoSize = True
        Me.chkLAYMERGE.Location = New System.Drawing.Point(7, 51)
        Me.chkLAYMERGE.Name = "chkLAYMERGE"
        Me.chkLAYMERGE.Size = New System.Drawing.Size(124, 17)
        Me.chkLAYMERGE.TabIndex = 4
        Me.chkLAYMERGE.Text = "Merge multiple layers"
        Me.chkLAYMERGE.UseVisualStyleBackColor = True
        '
        'pnlMARGIN2
        '
        Me.pnlMARGIN2.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.pnlMARGIN2.Controls.Add(Me.rtxtHELP_CNT)
        Me.pnlMARGIN2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMARGIN2.Location = New System.Drawing.Point(12, 0)
        Me.pnlMARGIN2.Name = "pnlMARGIN2"
        Me.pnlMARGIN2.Size = New System.Drawing.Size(161, 517)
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
        Me.rtxtHELP_CNT.Size = New System.Drawing.Size(161, 517)
        Me.rtxtHELP_CNT.TabIndex = 0
        Me.rtxtHELP_CNT.Text = ""
        '
        'pnlMARGIN1
        '
        Me.pnlMARGIN1.BackColor = System.Drawing.SystemColors.Window
        Me.pnlMARGIN1.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlMARGIN1.Location = New System.Drawing.Point(0, 0)
        Me.pnlMARGIN1.Name = "pnlMARGIN1"
        Me.pnlMARGIN1.Size = New System.Drawing.Size(12, 517)
        Me.pnlMARGIN1.TabIndex = 1
        '
        'Frm_IntersectionAnalysis
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCANCEL
        Me.ClientSize = New System.Drawing.Size(535, 556)
        Me.Controls.Add(Me.splcHELP)
        Me.Controls.Add(Me.btnSHHELP)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCANCEL)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(900, 590)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(365, 590)
        Me.Name = "Frm_IntersectionAnalysis"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MIROVIO Intersection Analysis Tool"
        Me.grpNEAR.ResumeLayout(False)
        Me.grpNEAR.PerformLayout()
        Me.grpBUFFDIST.ResumeLayout(False)
        Me.grpBUFFDIST.PerformLayout()
        Me.grpCENTROID.ResumeLayout(False)
        Me.grpCENTROID.PerformLayout()
        Me.splcLAYMER.Panel1.ResumeLayout(False)
        Me.splcLAYMER.Panel1.PerformLayout()
        Me.splcLAYMER.Panel2.ResumeLayout(False)
        Me.splcLAYMER.ResumeLayout(False)
        Me.grpINTERSECT.ResumeLayout(False)
        Me.grpINTERSECT.PerformLayout()
        Me.splcHELP.Panel1.ResumeLayout(False)
        Me.splcHELP.Panel1.PerformLayout()
        Me.splcHELP.Panel2.ResumeLayout(False)
        Me.splcHELP.ResumeLayout(False)
        Me.pnlMARGIN2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblLAYER As System.Windows.Forms.Label
    Friend WithEvents cboLAYER As System.Windows.Forms.ComboBox
    Friend WithEvents grpNEAR As System.Windows.Forms.GroupBox
    Friend WithEvents lblNDIST As System.Windows.Forms.Label
    Friend WithEvents lblNUNIT As System.Windows.Forms.Label
    Friend WithEvents txtNQUERY As System.Windows.Forms.TextBox
    Friend WithEvents cboNMOD As System.Windows.Forms.ComboBox
    Friend WithEvents grpBUFFDIST As System.Windows.Forms.GroupBox
    Friend WithEvents radBDDISTF As System.Windows.Forms.RadioButton
    Friend WithEvents radBDDIST As System.Windows.Forms.RadioButton
    Friend WithEvents radBDFIELD As System.Windows.Forms.RadioButton
    Friend WithEvents lblBDDISTUNIT As System.Windows.Forms.Label
    Friend WithEvents txtBDDISTVAL As System.Windows.Forms.TextBox
    Friend WithEvents txtBDDISTFVAL As System.Windows.Forms.TextBox
    Friend WithEvents lblBDOUT As System.Windows.Forms.Label
    Friend WithEvents txtBDOUT As System.Windows.Forms.TextBox
    Friend WithEvents grpCENTROID As System.Windows.Forms.GroupBox
    Friend WithEvents lblCPNTS As System.Windows.Forms.Label
    Friend WithEvents txtCPNUM As System.Windows.Forms.TextBox
    Friend WithEvents cboCMOD As System.Windows.Forms.ComboBox
    Friend WithEvents lblCOUT As System.Windows.Forms.Label
    Friend WithEvents txtCOUT As System.Windows.Forms.TextBox
    Friend WithEvents btnCANCEL As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnSHHELP As System.Windows.Forms.Button
    Friend WithEvents splcHELP As System.Windows.Forms.SplitContainer
    Friend WithEvents splcLAYMER As System.Windows.Forms.SplitContainer
    Friend WithEvents rtxtHELP_CNT As System.Windows.Forms.RichTextBox
    Friend WithEvents pnlMARGIN1 As System.Windows.Forms.Panel
    Friend WithEvents pnlMARGIN2 As System.Windows.Forms.Panel
    Friend WithEvents chkLAYMERGE As System.Windows.Forms.CheckBox
    Friend WithEvents btnLMREM As System.Windows.Forms.Button
    Friend WithEvents btnLMADD As System.Windows.Forms.Button
    Friend WithEvents txtIOUT As System.Windows.Forms.TextBox
    Friend WithEvents grpINTERSECT As System.Windows.Forms.GroupBox
    Friend WithEvents txtLMOUT As System.Windows.Forms.TextBox
    Friend WithEvents lblLMOUT As System.Windows.Forms.Label
    Friend WithEvents lstbLAYMER As System.Windows.Forms.ListBox
End Class
