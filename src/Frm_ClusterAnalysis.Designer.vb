<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Frm_ClusterAnalysis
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Frm_ClusterAnalysis))
        Me.lblLAYER = New System.Windows.Forms.Label()
        Me.cboLAYER = New System.Windows.Forms.ComboBox()
        Me.grpNEAR = New System.Windows.Forms.GroupBox()
        Me.cboNMOD = New System.Windows.Forms.ComboBox()
        Me.txtNQUERY = New System.Windows.Forms.TextBox()
        Me.lblNDIST = New System.Windows.Forms.Label()
        Me.lblNUNIT = New System.Windows.Forms.Label()
        Me.grpBUFFDIST = New System.Windows.Forms.GroupBox()
        Me.txtBDDISTFVAL = New System.Windows.Forms.TextBox()
        Me.txtBDDISTVAL = New System.Windows.Forms.TextBox()
        Me.txtBDOUT = New System.Windows.Forms.TextBox()
        Me.lblBDOUT = New System.Windows.Forms.Label()
        Me.lblBDDISTUNIT = New System.Windows.Forms.Label()
        Me.radBDDISTF = New System.Windows.Forms.RadioButton()
        Me.radBDDIST = New System.Windows.Forms.RadioButton()
        Me.radBDFIELD = New System.Windows.Forms.RadioButton()
        Me.grpDIRDIS = New System.Windows.Forms.GroupBox()
        Me.splcPNTDENS = New System.Windows.Forms.SplitContainer()
        Me.lblDDPNTS = New System.Windows.Forms.Label()
        Me.txtDDPNUM = New System.Windows.Forms.TextBox()
        Me.cboDDMOD = New System.Windows.Forms.ComboBox()
        Me.txtDDOUT = New System.Windows.Forms.TextBox()
        Me.lblDDELLS = New System.Windows.Forms.Label()
        Me.lblDDOUT = New System.Windows.Forms.Label()
        Me.rad1SD = New System.Windows.Forms.RadioButton()
        Me.rad3SD = New System.Windows.Forms.RadioButton()
        Me.rad2SD = New System.Windows.Forms.RadioButton()
        Me.btnCANCEL = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnSHHELP = New System.Windows.Forms.Button()
        Me.splcHELP = New System.Windows.Forms.SplitContainer()
        Me.radMETHCID = New System.Windows.Forms.RadioButton()
        Me.radMETHNN = New System.Windows.Forms.RadioButton()
        Me.splcCLUSTID = New System.Windows.Forms.SplitContainer()
        Me.grpCLUSTID = New System.Windows.Forms.GroupBox()
        Me.cboCIDFIELD = New System.Windows.Forms.ComboBox()
        Me.lblCIDFIELD = New System.Windows.Forms.Label()
        Me.splcDIRDIS = New System.Windows.Forms.SplitContainer()
        Me.lblMETHOD = New System.Windows.Forms.Label()
        Me.pnlMARGIN2 = New System.Windows.Forms.Panel()
        Me.rtxtHELP_CNT = New System.Windows.Forms.RichTextBox()
        Me.pnlMARGIN1 = New System.Windows.Forms.Panel()
        Me.grpNEAR.SuspendLayout()
        Me.grpBUFFDIST.SuspendLayout()
        Me.grpDIRDIS.SuspendLayout()
        Me.splcPNTDENS.Panel1.SuspendLayout()
        Me.splcPNTDENS.Panel2.SuspendLayout()
        Me.splcPNTDENS.SuspendLayout()
        Me.splcHELP.Panel1.SuspendLayout()
        Me.splcHELP.Panel2.SuspendLayout()
        Me.splcHELP.SuspendLayout()
        Me.splcCLUSTID.Panel1.SuspendLayout()
        Me.splcCLUSTID.Panel2.SuspendLayout()
        Me.splcCLUSTID.SuspendLayout()
        Me.grpCLUSTID.SuspendLayout()
        Me.splcDIRDIS.Panel1.SuspendLayout()
        Me.splcDIRDIS.Panel2.SuspendLayout()
        Me.splcDIRDIS.SuspendLayout()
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
        Me.grpNEAR.Location = New System.Drawing.Point(3, 3)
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
        Me.txtNQUERY.Text = "1500"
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
        Me.grpBUFFDIST.Location = New System.Drawing.Point(3, 59)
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
        Me.txtBDDISTFVAL.Text = "1.5"
        Me.txtBDDISTFVAL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtBDDISTVAL
        '
        Me.txtBDDISTVAL.Location = New System.Drawing.Point(168, 65)
        Me.txtBDDISTVAL.Name = "txtBDDISTVAL"
        Me.txtBDDISTVAL.Size = New System.Drawing.Size(131, 20)
        Me.txtBDDISTVAL.TabIndex = 4
        Me.txtBDDISTVAL.Text = "1700"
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
        'grpDIRDIS
        '
        Me.grpDIRDIS.Controls.Add(Me.splcPNTDENS)
        Me.grpDIRDIS.Location = New System.Drawing.Point(3, 3)
        Me.grpDIRDIS.Name = "grpDIRDIS"
        Me.grpDIRDIS.Size = New System.Drawing.Size(337, 132)
        Me.grpDIRDIS.TabIndex = 3
        Me.grpDIRDIS.TabStop = False
        Me.grpDIRDIS.Text = "Cluster directional distribution"
        '
        'splcPNTDENS
        '
        Me.splcPNTDENS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splcPNTDENS.IsSplitterFixed = True
        Me.splcPNTDENS.Location = New System.Drawing.Point(3, 16)
        Me.splcPNTDENS.Name = "splcPNTDENS"
        Me.splcPNTDENS.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splcPNTDENS.Panel1
        '
        Me.splcPNTDENS.Panel1.Controls.Add(Me.lblDDPNTS)
        Me.splcPNTDENS.Panel1.Controls.Add(Me.txtDDPNUM)
        Me.splcPNTDENS.Panel1.Controls.Add(Me.cboDDMOD)
        '
        'splcPNTDENS.Panel2
        '
        Me.splcPNTDENS.Panel2.Controls.Add(Me.txtDDOUT)
        Me.splcPNTDENS.Panel2.Controls.Add(Me.lblDDELLS)
        Me.splcPNTDENS.Panel2.Controls.Add(Me.lblDDOUT)
        Me.splcPNTDENS.Panel2.Controls.Add(Me.rad1SD)
        Me.splcPNTDENS.Panel2.Controls.Add(Me.rad3SD)
        Me.splcPNTDENS.Panel2.Controls.Add(Me.rad2SD)
        Me.splcPNTDENS.Size = New System.Drawing.Size(331, 113)
        Me.splcPNTDENS.SplitterDistance = 33
        Me.splcPNTDENS.SplitterWidth = 2
        Me.splcPNTDENS.TabIndex = 0
        '
        'lblDDPNTS
        '
        Me.lblDDPNTS.AutoSize = True
        Me.lblDDPNTS.Location = New System.Drawing.Point(47, 9)
        Me.lblDDPNTS.Name = "lblDDPNTS"
        Me.lblDDPNTS.Size = New System.Drawing.Size(88, 13)
        Me.lblDDPNTS.TabIndex = 4
        Me.lblDDPNTS.Text = "Points per cluster"
        '
        'txtDDPNUM
        '
        Me.txtDDPNUM.Location = New System.Drawing.Point(196, 4)
        Me.txtDDPNUM.Name = "txtDDPNUM"
        Me.txtDDPNUM.Size = New System.Drawing.Size(100, 20)
        Me.txtDDPNUM.TabIndex = 1
        Me.txtDDPNUM.Text = "10"
        Me.txtDDPNUM.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cboDDMOD
        '
        Me.cboDDMOD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDDMOD.FormattingEnabled = True
        Me.cboDDMOD.Items.AddRange(New Object() {"=", "<", ">", "<=", ">="})
        Me.cboDDMOD.Location = New System.Drawing.Point(154, 3)
        Me.cboDDMOD.Name = "cboDDMOD"
        Me.cboDDMOD.Size = New System.Drawing.Size(36, 21)
        Me.cboDDMOD.TabIndex = 0
        '
        'txtDDOUT
        '
        Me.txtDDOUT.Location = New System.Drawing.Point(15, 51)
        Me.txtDDOUT.Name = "txtDDOUT"
        Me.txtDDOUT.Size = New System.Drawing.Size(303, 20)
        Me.txtDDOUT.TabIndex = 5
        '
        'lblDDELLS
        '
        Me.lblDDELLS.AutoSize = True
        Me.lblDDELLS.Location = New System.Drawing.Point(12, 7)
        Me.lblDDELLS.Name = "lblDDELLS"
        Me.lblDDELLS.Size = New System.Drawing.Size(167, 13)
        Me.lblDDELLS.TabIndex = 5
        Me.lblDDELLS.Text = "Ellipse size in standard deviaitons:"
        '
        'lblDDOUT
        '
        Me.lblDDOUT.AutoSize = True
        Me.lblDDOUT.Location = New System.Drawing.Point(12, 35)
        Me.lblDDOUT.Name = "lblDDOUT"
        Me.lblDDOUT.Size = New System.Drawing.Size(215, 13)
        Me.lblDDOUT.TabIndex = 10
        Me.lblDDOUT.Text = "Directional distribution analysis output name:"
        '
        'rad1SD
        '
        Me.rad1SD.AutoSize = True
        Me.rad1SD.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rad1SD.Checked = True
        Me.rad1SD.Location = New System.Drawing.Point(191, 5)
        Me.rad1SD.Name = "rad1SD"
        Me.rad1SD.Size = New System.Drawing.Size(31, 17)
        Me.rad1SD.TabIndex = 2
        Me.rad1SD.TabStop = True
        Me.rad1SD.Text = "1"
        Me.rad1SD.UseVisualStyleBackColor = True
        '
        'rad3SD
        '
        Me.rad3SD.AutoSize = True
        Me.rad3SD.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rad3SD.Location = New System.Drawing.Point(265, 5)
        Me.rad3SD.Name = "rad3SD"
        Me.rad3SD.Size = New System.Drawing.Size(31, 17)
        Me.rad3SD.TabIndex = 4
        Me.rad3SD.Text = "3"
        Me.rad3SD.UseVisualStyleBackColor = True
        '
        'rad2SD
        '
        Me.rad2SD.AutoSize = True
        Me.rad2SD.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.rad2SD.Location = New System.Drawing.Point(228, 5)
        Me.rad2SD.Name = "rad2SD"
        Me.rad2SD.Size = New System.Drawing.Size(31, 17)
        Me.rad2SD.TabIndex = 3
        Me.rad2SD.Text = "2"
        Me.rad2SD.UseVisualStyleBackColor = True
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
        Me.splcHELP.Panel1.Controls.Add(Me.radMETHCID)
        Me.splcHELP.Panel1.Controls.Add(Me.radMETHNN)
        Me.splcHELP.Panel1.Controls.Add(Me.splcCLUSTID)
        Me.splcHELP.Panel1.Controls.Add(Me.lblLAYER)
        Me.splcHELP.Panel1.Controls.Add(Me.lblMETHOD)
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
        'radMETHCID
        '
        Me.radMETHCID.AutoSize = True
        Me.radMETHCID.Location = New System.Drawing.Point(201, 52)
        Me.radMETHCID.Name = "radMETHCID"
        Me.radMETHCID.Size = New System.Drawing.Size(85, 17)
        Me.radMETHCID.TabIndex = 12
        Me.radMETHCID.Text = "By cluster ID"
        Me.radMETHCID.UseVisualStyleBackColor = True
        '
        'radMETHNN
        '
        Me.radMETHNN.AutoSize = True
        Me.radMETHNN.Checked = True
        Me.radMETHNN.Location = New System.Drawing.Point(76, 52)
        Me.radMETHNN.Name = "radMETHNN"
        Me.radMETHNN.Size = New System.Drawing.Size(119, 17)
        Me.radMETHNN.TabIndex = 11
        Me.radMETHNN.TabStop = True
        Me.radMETHNN.Text = "By nearest neighbor"
        Me.radMETHNN.UseVisualStyleBackColor = True
        '
        'splcCLUSTID
        '
        Me.splcCLUSTID.IsSplitterFixed = True
        Me.splcCLUSTID.Location = New System.Drawing.Point(-2, 71)
        Me.splcCLUSTID.Name = "splcCLUSTID"
        Me.splcCLUSTID.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splcCLUSTID.Panel1
        '
        Me.splcCLUSTID.Panel1.Controls.Add(Me.grpCLUSTID)
        '
        'splcCLUSTID.Panel2
        '
        Me.splcCLUSTID.Panel2.Controls.Add(Me.splcDIRDIS)
        Me.splcCLUSTID.Size = New System.Drawing.Size(359, 413)
        Me.splcCLUSTID.SplitterDistance = 55
        Me.splcCLUSTID.SplitterWidth = 2
        Me.splcCLUSTID.TabIndex = 8
        '
        'grpCLUSTID
        '
        Me.grpCLUSTID.Controls.Add(Me.cboCIDFIELD)
        Me.grpCLUSTID.Controls.Add(Me.lblCIDFIELD)
        Me.grpCLUSTID.Location = New System.Drawing.Point(11, 3)
        Me.grpCLUSTID.Name = "grpCLUSTID"
        Me.grpCLUSTID.Size = New System.Drawing.Size(338, 50)
        Me.grpCLUSTID.TabIndex = 2
        Me.grpCLUSTID.TabStop = False
        Me.grpCLUSTID.Text = "Cluster ID"
        '
        'cboCIDFIELD
        '
        Me.cboCIDFIELD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCIDFIELD.FormattingEnabled = True
        Me.cboCIDFIELD.Location = New System.Drawing.Point(99, 21)
        Me.cboCIDFIELD.Name = "cboCIDFIELD"
        Me.cboCIDFIELD.Size = New System.Drawing.Size(223, 21)
        Me.cboCIDFIELD.TabIndex = 12
        '
        'lblCIDFIELD
        '
        Me.lblCIDFIELD.AutoSize = True
        Me.lblCIDFIELD.Location = New System.Drawing.Point(15, 24)
        Me.lblCIDFIELD.Name = "lblCIDFIELD"
        Me.lblCIDFIELD.Size = New System.Drawing.Size(78, 13)
        Me.lblCIDFIELD.TabIndex = 3
        Me.lblCIDFIELD.Text = "Cluster ID field:"
        '
        'splcDIRDIS
        '
        Me.splcDIRDIS.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splcDIRDIS.IsSplitterFixed = True
        Me.splcDIRDIS.Location = New System.Drawing.Point(8, 3)
        Me.splcDIRDIS.Name = "splcDIRDIS"
        Me.splcDIRDIS.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splcDIRDIS.Panel1
        '
        Me.splcDIRDIS.Panel1.Controls.Add(Me.grpNEAR)
        Me.splcDIRDIS.Panel1.Controls.Add(Me.grpBUFFDIST)
        '
        'splcDIRDIS.Panel2
        '
        Me.splcDIRDIS.Panel2.Controls.Add(Me.grpDIRDIS)
        Me.splcDIRDIS.Size = New System.Drawing.Size(343, 345)
        Me.splcDIRDIS.SplitterDistance = 201
        Me.splcDIRDIS.SplitterWidth = 2
        Me.splcDIRDIS.TabIndex = 9
        '
        'lblMETHOD
        '
        Me.lblMETHOD.AutoSize = True
        Me.lblMETHOD.Location = New System.Drawing.Point(16, 52)
        Me.lblMETHOD.Name = "lblMETHOD"
        Me.lblMETHOD.Size = New System.Drawing.Size(46, 13)
        Me.lblMETHOD.TabIndex = 10
        Me.lblMETHOD.Text = "Method:"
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
        'Frm_ClusterAnalysis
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
        Me.Name = "Frm_ClusterAnalysis"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MIROVIO Cluster Analysis Tool"
        Me.grpNEAR.ResumeLayout(False)
        Me.grpNEAR.PerformLayout()
        Me.grpBUFFDIST.ResumeLayout(False)
        Me.grpBUFFDIST.PerformLayout()
        Me.grpDIRDIS.ResumeLayout(False)
        Me.splcPNTDENS.Panel1.ResumeLayout(False)
        Me.splcPNTDENS.Panel1.PerformLayout()
        Me.splcPNTDENS.Panel2.ResumeLayout(False)
        Me.splcPNTDENS.Panel2.PerformLayout()
        Me.splcPNTDENS.ResumeLayout(False)
        Me.splcHELP.Panel1.ResumeLayout(False)
        Me.splcHELP.Panel1.PerformLayout()
        Me.splcHELP.Panel2.ResumeLayout(False)
        Me.splcHELP.ResumeLayout(False)
        Me.splcCLUSTID.Panel1.ResumeLayout(False)
        Me.splcCLUSTID.Panel2.ResumeLayout(False)
        Me.splcCLUSTID.ResumeLayout(False)
        Me.grpCLUSTID.ResumeLayout(False)
        Me.grpCLUSTID.PerformLayout()
        Me.splcDIRDIS.Panel1.ResumeLayout(False)
        Me.splcDIRDIS.Panel2.ResumeLayout(False)
        Me.splcDIRDIS.ResumeLayout(False)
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
    Friend WithEvents grpDIRDIS As System.Windows.Forms.GroupBox
    Friend WithEvents lblDDPNTS As System.Windows.Forms.Label
    Friend WithEvents txtDDPNUM As System.Windows.Forms.TextBox
    Friend WithEvents cboDDMOD As System.Windows.Forms.ComboBox
    Friend WithEvents rad3SD As System.Windows.Forms.RadioButton
    Friend WithEvents rad2SD As System.Windows.Forms.RadioButton
    Friend WithEvents rad1SD As System.Windows.Forms.RadioButton
    Friend WithEvents lblDDELLS As System.Windows.Forms.Label
    Friend WithEvents lblDDOUT As System.Windows.Forms.Label
    Friend WithEvents txtDDOUT As System.Windows.Forms.TextBox
    Friend WithEvents btnCANCEL As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnSHHELP As System.Windows.Forms.Button
    Friend WithEvents splcHELP As System.Windows.Forms.SplitContainer
    Friend WithEvents splcCLUSTID As System.Windows.Forms.SplitContainer
    Friend WithEvents splcDIRDIS As System.Windows.Forms.SplitContainer
    Friend WithEvents lblMETHOD As System.Windows.Forms.Label
    Friend WithEvents grpCLUSTID As System.Windows.Forms.GroupBox
    Friend WithEvents cboCIDFIELD As System.Windows.Forms.ComboBox
    Friend WithEvents lblCIDFIELD As System.Windows.Forms.Label
    Friend WithEvents radMETHCID As System.Windows.Forms.RadioButton
    Friend WithEvents radMETHNN As System.Windows.Forms.RadioButton
    Friend WithEvents splcPNTDENS As System.Windows.Forms.SplitContainer
    Friend WithEvents rtxtHELP_CNT As System.Windows.Forms.RichTextBox
    Friend WithEvents pnlMARGIN1 As System.Windows.Forms.Panel
    Friend WithEvents pnlMARGIN2 As System.Windows.Forms.Panel
End Class
