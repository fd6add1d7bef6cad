<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class unEdObvebexComputation
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tcTab = New System.Windows.Forms.TabControl()
        Me.tpBasic = New System.Windows.Forms.TabPage()
        Me.rbCatchmentLengthSlope = New System.Windows.Forms.RadioButton()
        Me.lblCatchmentLengthSlope = New System.Windows.Forms.Label()
        Me.rbWaterDepth = New System.Windows.Forms.RadioButton()
        Me.lblHmax = New System.Windows.Forms.Label()
        Me.lblAllLinks = New System.Windows.Forms.Label()
        Me.lblQskut = New System.Windows.Forms.Label()
        Me.rbMinQVHRTuI = New System.Windows.Forms.RadioButton()
        Me.rbSkutVHBSR = New System.Windows.Forms.RadioButton()
        Me.rbCapacity = New System.Windows.Forms.RadioButton()
        Me.rbLengthSlope = New System.Windows.Forms.RadioButton()
        Me.tpOverSystem = New System.Windows.Forms.TabPage()
        Me.rbSumLinkArea = New System.Windows.Forms.RadioButton()
        Me.rbSumNodeInhabitants = New System.Windows.Forms.RadioButton()
        Me.rbSumNodeLocalInflow = New System.Windows.Forms.RadioButton()
        Me.rbSumNodeArea = New System.Windows.Forms.RadioButton()
        Me.lblSumAttribute = New System.Windows.Forms.Label()
        Me.rbSumNodeAndLinkAttrib = New System.Windows.Forms.RadioButton()
        Me.cbSumAttribTo = New System.Windows.Forms.ComboBox()
        Me.cbSumAttribFrom = New System.Windows.Forms.ComboBox()
        Me.lblSumPredefined = New System.Windows.Forms.Label()
        Me.lblSumAttrib = New System.Windows.Forms.Label()
        Me.rbSumLinkAttrib = New System.Windows.Forms.RadioButton()
        Me.rbSumNodeAttrib = New System.Windows.Forms.RadioButton()
        Me.tpRationalMethod = New System.Windows.Forms.TabPage()
        Me.cbDistributionChamber_DivideQMaxDNMax = New System.Windows.Forms.CheckBox()
        Me.cbConnectionChamber_IncreaseDNmax = New System.Windows.Forms.CheckBox()
        Me.txtConnectionChamberInflowDNSize = New System.Windows.Forms.TextBox()
        Me.cbNodeWidthLengthReset = New System.Windows.Forms.CheckBox()
        Me.cbPipeWidthHeightReset = New System.Windows.Forms.CheckBox()
        Me.cbWeirDesignDataReset = New System.Windows.Forms.CheckBox()
        Me.txtPipeWidthHeightReset = New System.Windows.Forms.TextBox()
        Me.txtNodeWidthLengthReset = New System.Windows.Forms.TextBox()
        Me.lblRMSettings = New System.Windows.Forms.Label()
        Me.lblRMReset = New System.Windows.Forms.Label()
        Me.lblRationalMethodDuration = New System.Windows.Forms.Label()
        Me.cbRationalMethodDuration = New System.Windows.Forms.ComboBox()
        Me.lblRationalMethodType = New System.Windows.Forms.Label()
        Me.cbRationalMethodType = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tcTab.SuspendLayout()
        Me.tpBasic.SuspendLayout()
        Me.tpOverSystem.SuspendLayout()
        Me.tpRationalMethod.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnApply, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(243, 253)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'btnApply
        '
        Me.btnApply.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnApply.Location = New System.Drawing.Point(3, 3)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(67, 23)
        Me.btnApply.TabIndex = 0
        Me.btnApply.Text = "Použít"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(76, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(67, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Zavřít"
        '
        'tcTab
        '
        Me.tcTab.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tcTab.Controls.Add(Me.tpBasic)
        Me.tcTab.Controls.Add(Me.tpOverSystem)
        Me.tcTab.Controls.Add(Me.tpRationalMethod)
        Me.tcTab.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.tcTab.ItemSize = New System.Drawing.Size(86, 20)
        Me.tcTab.Location = New System.Drawing.Point(3, 7)
        Me.tcTab.Name = "tcTab"
        Me.tcTab.SelectedIndex = 0
        Me.tcTab.Size = New System.Drawing.Size(386, 245)
        Me.tcTab.TabIndex = 0
        '
        'tpBasic
        '
        Me.tpBasic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpBasic.Controls.Add(Me.rbCatchmentLengthSlope)
        Me.tpBasic.Controls.Add(Me.lblCatchmentLengthSlope)
        Me.tpBasic.Controls.Add(Me.rbWaterDepth)
        Me.tpBasic.Controls.Add(Me.lblHmax)
        Me.tpBasic.Controls.Add(Me.lblAllLinks)
        Me.tpBasic.Controls.Add(Me.lblQskut)
        Me.tpBasic.Controls.Add(Me.rbMinQVHRTuI)
        Me.tpBasic.Controls.Add(Me.rbSkutVHBSR)
        Me.tpBasic.Controls.Add(Me.rbCapacity)
        Me.tpBasic.Controls.Add(Me.rbLengthSlope)
        Me.tpBasic.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tpBasic.Location = New System.Drawing.Point(4, 24)
        Me.tpBasic.Name = "tpBasic"
        Me.tpBasic.Padding = New System.Windows.Forms.Padding(3)
        Me.tpBasic.Size = New System.Drawing.Size(378, 217)
        Me.tpBasic.TabIndex = 0
        Me.tpBasic.Text = "Základní"
        Me.tpBasic.UseVisualStyleBackColor = True
        '
        'rbCatchmentLengthSlope
        '
        Me.rbCatchmentLengthSlope.AutoSize = True
        Me.rbCatchmentLengthSlope.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbCatchmentLengthSlope.Location = New System.Drawing.Point(6, 175)
        Me.rbCatchmentLengthSlope.Name = "rbCatchmentLengthSlope"
        Me.rbCatchmentLengthSlope.Size = New System.Drawing.Size(238, 17)
        Me.rbCatchmentLengthSlope.TabIndex = 9
        Me.rbCatchmentLengthSlope.Text = "Délka [m], sklon [‰], doba koncentrace [min]"
        Me.rbCatchmentLengthSlope.UseVisualStyleBackColor = True
        '
        'lblCatchmentLengthSlope
        '
        Me.lblCatchmentLengthSlope.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.lblCatchmentLengthSlope.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblCatchmentLengthSlope.Location = New System.Drawing.Point(-1, 152)
        Me.lblCatchmentLengthSlope.Name = "lblCatchmentLengthSlope"
        Me.lblCatchmentLengthSlope.Size = New System.Drawing.Size(378, 20)
        Me.lblCatchmentLengthSlope.TabIndex = 8
        Me.lblCatchmentLengthSlope.Text = "Povodí: na základě XYZ souřadnic vrcholů povodí a bodu napojení"
        Me.lblCatchmentLengthSlope.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'rbWaterDepth
        '
        Me.rbWaterDepth.AutoSize = True
        Me.rbWaterDepth.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbWaterDepth.Location = New System.Drawing.Point(6, 132)
        Me.rbWaterDepth.Name = "rbWaterDepth"
        Me.rbWaterDepth.Size = New System.Drawing.Size(237, 17)
        Me.rbWaterDepth.TabIndex = 7
        Me.rbWaterDepth.Text = "Hloubka hladiny pod terénem (úroveň vzdutí)"
        Me.rbWaterDepth.UseVisualStyleBackColor = True
        '
        'lblHmax
        '
        Me.lblHmax.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.lblHmax.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblHmax.Location = New System.Drawing.Point(-1, 109)
        Me.lblHmax.Name = "lblHmax"
        Me.lblHmax.Size = New System.Drawing.Size(378, 20)
        Me.lblHmax.TabIndex = 6
        Me.lblHmax.Text = "Potrubí: na základě Hmax [m n.m.]"
        Me.lblHmax.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblAllLinks
        '
        Me.lblAllLinks.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.lblAllLinks.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblAllLinks.Location = New System.Drawing.Point(-1, 0)
        Me.lblAllLinks.Name = "lblAllLinks"
        Me.lblAllLinks.Size = New System.Drawing.Size(378, 20)
        Me.lblAllLinks.TabIndex = 0
        Me.lblAllLinks.Text = "Potrubí: standard"
        Me.lblAllLinks.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblQskut
        '
        Me.lblQskut.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.lblQskut.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblQskut.Location = New System.Drawing.Point(-1, 43)
        Me.lblQskut.Name = "lblQskut"
        Me.lblQskut.Size = New System.Drawing.Size(378, 20)
        Me.lblQskut.TabIndex = 3
        Me.lblQskut.Text = "Potrubí: na základě Qskut [m3/s] - rovnoměrné proudění"
        Me.lblQskut.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'rbMinQVHRTuI
        '
        Me.rbMinQVHRTuI.AutoSize = True
        Me.rbMinQVHRTuI.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbMinQVHRTuI.Location = New System.Drawing.Point(6, 89)
        Me.rbMinQVHRTuI.Name = "rbMinQVHRTuI"
        Me.rbMinQVHRTuI.Size = New System.Drawing.Size(335, 17)
        Me.rbMinQVHRTuI.TabIndex = 5
        Me.rbMinQVHRTuI.Text = "Určení min. sklonu - Q [m3/s], V [m/s], H [m], R [m], Tu [Pa], I [‰]"
        Me.rbMinQVHRTuI.UseVisualStyleBackColor = True
        '
        'rbSkutVHBSR
        '
        Me.rbSkutVHBSR.AutoSize = True
        Me.rbSkutVHBSR.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSkutVHBSR.Location = New System.Drawing.Point(6, 66)
        Me.rbSkutVHBSR.Name = "rbSkutVHBSR"
        Me.rbSkutVHBSR.Size = New System.Drawing.Size(333, 17)
        Me.rbSkutVHBSR.TabIndex = 4
        Me.rbSkutVHBSR.Text = "V [m/s], H [m], Tu [Pa], Fr + charakteristiky profilu podle H (B,S,R)"
        Me.rbSkutVHBSR.UseVisualStyleBackColor = True
        '
        'rbCapacity
        '
        Me.rbCapacity.AutoSize = True
        Me.rbCapacity.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbCapacity.Location = New System.Drawing.Point(187, 23)
        Me.rbCapacity.Name = "rbCapacity"
        Me.rbCapacity.Size = New System.Drawing.Size(141, 17)
        Me.rbCapacity.TabIndex = 2
        Me.rbCapacity.Text = "Qkap [m3/s], Vkap [m/s]"
        Me.rbCapacity.UseVisualStyleBackColor = True
        '
        'rbLengthSlope
        '
        Me.rbLengthSlope.AutoSize = True
        Me.rbLengthSlope.Checked = True
        Me.rbLengthSlope.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbLengthSlope.Location = New System.Drawing.Point(6, 23)
        Me.rbLengthSlope.Name = "rbLengthSlope"
        Me.rbLengthSlope.Size = New System.Drawing.Size(120, 17)
        Me.rbLengthSlope.TabIndex = 1
        Me.rbLengthSlope.TabStop = True
        Me.rbLengthSlope.Text = "Délka [m], sklon [‰]"
        Me.rbLengthSlope.UseVisualStyleBackColor = True
        '
        'tpOverSystem
        '
        Me.tpOverSystem.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpOverSystem.Controls.Add(Me.rbSumLinkArea)
        Me.tpOverSystem.Controls.Add(Me.rbSumNodeInhabitants)
        Me.tpOverSystem.Controls.Add(Me.rbSumNodeLocalInflow)
        Me.tpOverSystem.Controls.Add(Me.rbSumNodeArea)
        Me.tpOverSystem.Controls.Add(Me.lblSumAttribute)
        Me.tpOverSystem.Controls.Add(Me.rbSumNodeAndLinkAttrib)
        Me.tpOverSystem.Controls.Add(Me.cbSumAttribTo)
        Me.tpOverSystem.Controls.Add(Me.cbSumAttribFrom)
        Me.tpOverSystem.Controls.Add(Me.lblSumPredefined)
        Me.tpOverSystem.Controls.Add(Me.lblSumAttrib)
        Me.tpOverSystem.Controls.Add(Me.rbSumLinkAttrib)
        Me.tpOverSystem.Controls.Add(Me.rbSumNodeAttrib)
        Me.tpOverSystem.Location = New System.Drawing.Point(4, 24)
        Me.tpOverSystem.Name = "tpOverSystem"
        Me.tpOverSystem.Padding = New System.Windows.Forms.Padding(3)
        Me.tpOverSystem.Size = New System.Drawing.Size(378, 217)
        Me.tpOverSystem.TabIndex = 1
        Me.tpOverSystem.Text = "Nad stokovým systémem"
        Me.tpOverSystem.UseVisualStyleBackColor = True
        '
        'rbSumLinkArea
        '
        Me.rbSumLinkArea.AutoSize = True
        Me.rbSumLinkArea.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSumLinkArea.Location = New System.Drawing.Point(191, 22)
        Me.rbSumLinkArea.Name = "rbSumLinkArea"
        Me.rbSumLinkArea.Size = New System.Drawing.Size(134, 17)
        Me.rbSumLinkArea.TabIndex = 16
        Me.rbSumLinkArea.Text = "plocha povodí k úseku"
        Me.rbSumLinkArea.UseVisualStyleBackColor = True
        '
        'rbSumNodeInhabitants
        '
        Me.rbSumNodeInhabitants.AutoSize = True
        Me.rbSumNodeInhabitants.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSumNodeInhabitants.Location = New System.Drawing.Point(6, 68)
        Me.rbSumNodeInhabitants.Name = "rbSumNodeInhabitants"
        Me.rbSumNodeInhabitants.Size = New System.Drawing.Size(170, 17)
        Me.rbSumNodeInhabitants.TabIndex = 15
        Me.rbSumNodeInhabitants.Text = "počet obyvatel z povodí k uzlu"
        Me.rbSumNodeInhabitants.UseVisualStyleBackColor = True
        '
        'rbSumNodeLocalInflow
        '
        Me.rbSumNodeLocalInflow.AutoSize = True
        Me.rbSumNodeLocalInflow.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSumNodeLocalInflow.Location = New System.Drawing.Point(6, 45)
        Me.rbSumNodeLocalInflow.Name = "rbSumNodeLocalInflow"
        Me.rbSumNodeLocalInflow.Size = New System.Drawing.Size(167, 17)
        Me.rbSumNodeLocalInflow.TabIndex = 14
        Me.rbSumNodeLocalInflow.Text = "přítok z uzlových vtoků k uzlu"
        Me.rbSumNodeLocalInflow.UseVisualStyleBackColor = True
        '
        'rbSumNodeArea
        '
        Me.rbSumNodeArea.AutoSize = True
        Me.rbSumNodeArea.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSumNodeArea.Location = New System.Drawing.Point(6, 22)
        Me.rbSumNodeArea.Name = "rbSumNodeArea"
        Me.rbSumNodeArea.Size = New System.Drawing.Size(124, 17)
        Me.rbSumNodeArea.TabIndex = 13
        Me.rbSumNodeArea.Text = "plocha povodí k uzlu"
        Me.rbSumNodeArea.UseVisualStyleBackColor = True
        '
        'lblSumAttribute
        '
        Me.lblSumAttribute.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.lblSumAttribute.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblSumAttribute.Location = New System.Drawing.Point(0, 93)
        Me.lblSumAttribute.Name = "lblSumAttribute"
        Me.lblSumAttribute.Size = New System.Drawing.Size(378, 20)
        Me.lblSumAttribute.TabIndex = 12
        Me.lblSumAttribute.Text = "Sumarizace atributu"
        Me.lblSumAttribute.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'rbSumNodeAndLinkAttrib
        '
        Me.rbSumNodeAndLinkAttrib.AutoSize = True
        Me.rbSumNodeAndLinkAttrib.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSumNodeAndLinkAttrib.Location = New System.Drawing.Point(7, 163)
        Me.rbSumNodeAndLinkAttrib.Name = "rbSumNodeAndLinkAttrib"
        Me.rbSumNodeAndLinkAttrib.Size = New System.Drawing.Size(89, 17)
        Me.rbSumNodeAndLinkAttrib.TabIndex = 11
        Me.rbSumNodeAndLinkAttrib.Text = "k uzlu i úseku"
        Me.rbSumNodeAndLinkAttrib.UseVisualStyleBackColor = True
        '
        'cbSumAttribTo
        '
        Me.cbSumAttribTo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSumAttribTo.FormattingEnabled = True
        Me.cbSumAttribTo.Location = New System.Drawing.Point(157, 162)
        Me.cbSumAttribTo.Name = "cbSumAttribTo"
        Me.cbSumAttribTo.Size = New System.Drawing.Size(214, 21)
        Me.cbSumAttribTo.TabIndex = 10
        '
        'cbSumAttribFrom
        '
        Me.cbSumAttribFrom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSumAttribFrom.FormattingEnabled = True
        Me.cbSumAttribFrom.Location = New System.Drawing.Point(157, 116)
        Me.cbSumAttribFrom.Name = "cbSumAttribFrom"
        Me.cbSumAttribFrom.Size = New System.Drawing.Size(214, 21)
        Me.cbSumAttribFrom.TabIndex = 8
        '
        'lblSumPredefined
        '
        Me.lblSumPredefined.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.lblSumPredefined.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblSumPredefined.Location = New System.Drawing.Point(-1, -1)
        Me.lblSumPredefined.Name = "lblSumPredefined"
        Me.lblSumPredefined.Size = New System.Drawing.Size(378, 20)
        Me.lblSumPredefined.TabIndex = 6
        Me.lblSumPredefined.Text = "Předdefinované sumarizace"
        Me.lblSumPredefined.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSumAttrib
        '
        Me.lblSumAttrib.AutoSize = True
        Me.lblSumAttrib.Location = New System.Drawing.Point(154, 143)
        Me.lblSumAttrib.Name = "lblSumAttrib"
        Me.lblSumAttrib.Size = New System.Drawing.Size(28, 13)
        Me.lblSumAttrib.TabIndex = 5
        Me.lblSumAttrib.Text = "? =>"
        '
        'rbSumLinkAttrib
        '
        Me.rbSumLinkAttrib.AutoSize = True
        Me.rbSumLinkAttrib.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSumLinkAttrib.Location = New System.Drawing.Point(7, 140)
        Me.rbSumLinkAttrib.Name = "rbSumLinkAttrib"
        Me.rbSumLinkAttrib.Size = New System.Drawing.Size(62, 17)
        Me.rbSumLinkAttrib.TabIndex = 3
        Me.rbSumLinkAttrib.Text = "k úseku"
        Me.rbSumLinkAttrib.UseVisualStyleBackColor = True
        '
        'rbSumNodeAttrib
        '
        Me.rbSumNodeAttrib.AutoSize = True
        Me.rbSumNodeAttrib.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSumNodeAttrib.Location = New System.Drawing.Point(7, 117)
        Me.rbSumNodeAttrib.Name = "rbSumNodeAttrib"
        Me.rbSumNodeAttrib.Size = New System.Drawing.Size(52, 17)
        Me.rbSumNodeAttrib.TabIndex = 2
        Me.rbSumNodeAttrib.Text = "k uzlu"
        Me.rbSumNodeAttrib.UseVisualStyleBackColor = True
        '
        'tpRationalMethod
        '
        Me.tpRationalMethod.Controls.Add(Me.cbDistributionChamber_DivideQMaxDNMax)
        Me.tpRationalMethod.Controls.Add(Me.cbConnectionChamber_IncreaseDNmax)
        Me.tpRationalMethod.Controls.Add(Me.txtConnectionChamberInflowDNSize)
        Me.tpRationalMethod.Controls.Add(Me.cbNodeWidthLengthReset)
        Me.tpRationalMethod.Controls.Add(Me.cbPipeWidthHeightReset)
        Me.tpRationalMethod.Controls.Add(Me.cbWeirDesignDataReset)
        Me.tpRationalMethod.Controls.Add(Me.txtPipeWidthHeightReset)
        Me.tpRationalMethod.Controls.Add(Me.txtNodeWidthLengthReset)
        Me.tpRationalMethod.Controls.Add(Me.lblRMSettings)
        Me.tpRationalMethod.Controls.Add(Me.lblRMReset)
        Me.tpRationalMethod.Controls.Add(Me.lblRationalMethodDuration)
        Me.tpRationalMethod.Controls.Add(Me.cbRationalMethodDuration)
        Me.tpRationalMethod.Controls.Add(Me.lblRationalMethodType)
        Me.tpRationalMethod.Controls.Add(Me.cbRationalMethodType)
        Me.tpRationalMethod.Location = New System.Drawing.Point(4, 24)
        Me.tpRationalMethod.Name = "tpRationalMethod"
        Me.tpRationalMethod.Padding = New System.Windows.Forms.Padding(3)
        Me.tpRationalMethod.Size = New System.Drawing.Size(378, 217)
        Me.tpRationalMethod.TabIndex = 2
        Me.tpRationalMethod.Text = "Racionální metoda"
        Me.tpRationalMethod.UseVisualStyleBackColor = True
        '
        'cbDistributionChamber_DivideQMaxDNMax
        '
        Me.cbDistributionChamber_DivideQMaxDNMax.AutoSize = True
        Me.cbDistributionChamber_DivideQMaxDNMax.Checked = True
        Me.cbDistributionChamber_DivideQMaxDNMax.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbDistributionChamber_DivideQMaxDNMax.Location = New System.Drawing.Point(3, 170)
        Me.cbDistributionChamber_DivideQMaxDNMax.Name = "cbDistributionChamber_DivideQMaxDNMax"
        Me.cbDistributionChamber_DivideQMaxDNMax.Size = New System.Drawing.Size(249, 17)
        Me.cbDistributionChamber_DivideQMaxDNMax.TabIndex = 48
        Me.cbDistributionChamber_DivideQMaxDNMax.Text = "Rozdělovací komora - rozdělit i DNmax a Qmax"
        Me.cbDistributionChamber_DivideQMaxDNMax.UseVisualStyleBackColor = True
        '
        'cbConnectionChamber_IncreaseDNmax
        '
        Me.cbConnectionChamber_IncreaseDNmax.AutoSize = True
        Me.cbConnectionChamber_IncreaseDNmax.Checked = True
        Me.cbConnectionChamber_IncreaseDNmax.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbConnectionChamber_IncreaseDNmax.Location = New System.Drawing.Point(3, 193)
        Me.cbConnectionChamber_IncreaseDNmax.Name = "cbConnectionChamber_IncreaseDNmax"
        Me.cbConnectionChamber_IncreaseDNmax.Size = New System.Drawing.Size(298, 17)
        Me.cbConnectionChamber_IncreaseDNmax.TabIndex = 47
        Me.cbConnectionChamber_IncreaseDNmax.Text = "Spojná komora - zvětšit DNmax pro soutok potrubí DN >="
        Me.cbConnectionChamber_IncreaseDNmax.UseVisualStyleBackColor = True
        '
        'txtConnectionChamberInflowDNSize
        '
        Me.txtConnectionChamberInflowDNSize.Location = New System.Drawing.Point(335, 191)
        Me.txtConnectionChamberInflowDNSize.Name = "txtConnectionChamberInflowDNSize"
        Me.txtConnectionChamberInflowDNSize.Size = New System.Drawing.Size(40, 20)
        Me.txtConnectionChamberInflowDNSize.TabIndex = 46
        Me.txtConnectionChamberInflowDNSize.Text = "0"
        '
        'cbNodeWidthLengthReset
        '
        Me.cbNodeWidthLengthReset.AutoSize = True
        Me.cbNodeWidthLengthReset.Checked = True
        Me.cbNodeWidthLengthReset.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbNodeWidthLengthReset.Location = New System.Drawing.Point(3, 25)
        Me.cbNodeWidthLengthReset.Name = "cbNodeWidthLengthReset"
        Me.cbNodeWidthLengthReset.Size = New System.Drawing.Size(126, 17)
        Me.cbNodeWidthLengthReset.TabIndex = 44
        Me.cbNodeWidthLengthReset.Text = "Šířka/délka uzlů [m]:"
        Me.cbNodeWidthLengthReset.UseVisualStyleBackColor = True
        '
        'cbPipeWidthHeightReset
        '
        Me.cbPipeWidthHeightReset.AutoSize = True
        Me.cbPipeWidthHeightReset.Checked = True
        Me.cbPipeWidthHeightReset.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbPipeWidthHeightReset.Location = New System.Drawing.Point(3, 48)
        Me.cbPipeWidthHeightReset.Name = "cbPipeWidthHeightReset"
        Me.cbPipeWidthHeightReset.Size = New System.Drawing.Size(143, 17)
        Me.cbPipeWidthHeightReset.TabIndex = 43
        Me.cbPipeWidthHeightReset.Text = "Šířka/výška potrubí [m]:"
        Me.cbPipeWidthHeightReset.UseVisualStyleBackColor = True
        '
        'cbWeirDesignDataReset
        '
        Me.cbWeirDesignDataReset.AutoSize = True
        Me.cbWeirDesignDataReset.Checked = True
        Me.cbWeirDesignDataReset.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbWeirDesignDataReset.Location = New System.Drawing.Point(3, 71)
        Me.cbWeirDesignDataReset.Name = "cbWeirDesignDataReset"
        Me.cbWeirDesignDataReset.Size = New System.Drawing.Size(161, 17)
        Me.cbWeirDesignDataReset.TabIndex = 42
        Me.cbWeirDesignDataReset.Text = "Šířka/úroveň přelivné hrany"
        Me.cbWeirDesignDataReset.UseVisualStyleBackColor = True
        '
        'txtPipeWidthHeightReset
        '
        Me.txtPipeWidthHeightReset.Location = New System.Drawing.Point(335, 46)
        Me.txtPipeWidthHeightReset.Name = "txtPipeWidthHeightReset"
        Me.txtPipeWidthHeightReset.Size = New System.Drawing.Size(40, 20)
        Me.txtPipeWidthHeightReset.TabIndex = 24
        Me.txtPipeWidthHeightReset.Text = "0,1"
        '
        'txtNodeWidthLengthReset
        '
        Me.txtNodeWidthLengthReset.Location = New System.Drawing.Point(335, 23)
        Me.txtNodeWidthLengthReset.Name = "txtNodeWidthLengthReset"
        Me.txtNodeWidthLengthReset.Size = New System.Drawing.Size(40, 20)
        Me.txtNodeWidthLengthReset.TabIndex = 23
        Me.txtNodeWidthLengthReset.Text = "0,8"
        '
        'lblRMSettings
        '
        Me.lblRMSettings.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.lblRMSettings.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblRMSettings.Location = New System.Drawing.Point(0, 91)
        Me.lblRMSettings.Name = "lblRMSettings"
        Me.lblRMSettings.Size = New System.Drawing.Size(378, 20)
        Me.lblRMSettings.TabIndex = 20
        Me.lblRMSettings.Text = "Nastavení výpočtu racionální metody"
        Me.lblRMSettings.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblRMReset
        '
        Me.lblRMReset.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.lblRMReset.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblRMReset.Location = New System.Drawing.Point(0, 0)
        Me.lblRMReset.Name = "lblRMReset"
        Me.lblRMReset.Size = New System.Drawing.Size(378, 20)
        Me.lblRMReset.TabIndex = 19
        Me.lblRMReset.Text = "Reset dat objektů výhledového stavu"
        Me.lblRMReset.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblRationalMethodDuration
        '
        Me.lblRationalMethodDuration.AutoSize = True
        Me.lblRationalMethodDuration.Location = New System.Drawing.Point(6, 144)
        Me.lblRationalMethodDuration.Name = "lblRationalMethodDuration"
        Me.lblRationalMethodDuration.Size = New System.Drawing.Size(181, 13)
        Me.lblRationalMethodDuration.TabIndex = 17
        Me.lblRationalMethodDuration.Text = "Doba trvání návrhového deště [min]:"
        '
        'cbRationalMethodDuration
        '
        Me.cbRationalMethodDuration.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbRationalMethodDuration.FormattingEnabled = True
        Me.cbRationalMethodDuration.Location = New System.Drawing.Point(306, 141)
        Me.cbRationalMethodDuration.Name = "cbRationalMethodDuration"
        Me.cbRationalMethodDuration.Size = New System.Drawing.Size(69, 21)
        Me.cbRationalMethodDuration.TabIndex = 18
        '
        'lblRationalMethodType
        '
        Me.lblRationalMethodType.AutoSize = True
        Me.lblRationalMethodType.Location = New System.Drawing.Point(6, 117)
        Me.lblRationalMethodType.Name = "lblRationalMethodType"
        Me.lblRationalMethodType.Size = New System.Drawing.Size(87, 13)
        Me.lblRationalMethodType.TabIndex = 15
        Me.lblRationalMethodType.Text = "Metoda výpočtu:"
        '
        'cbRationalMethodType
        '
        Me.cbRationalMethodType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbRationalMethodType.FormattingEnabled = True
        Me.cbRationalMethodType.Location = New System.Drawing.Point(164, 114)
        Me.cbRationalMethodType.Name = "cbRationalMethodType"
        Me.cbRationalMethodType.Size = New System.Drawing.Size(211, 21)
        Me.cbRationalMethodType.TabIndex = 16
        '
        'unEdObvebexComputation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(401, 294)
        Me.Controls.Add(Me.tcTab)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdObvebexComputation"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Výpočty"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.tcTab.ResumeLayout(False)
        Me.tpBasic.ResumeLayout(False)
        Me.tpBasic.PerformLayout()
        Me.tpOverSystem.ResumeLayout(False)
        Me.tpOverSystem.PerformLayout()
        Me.tpRationalMethod.ResumeLayout(False)
        Me.tpRationalMethod.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tcTab As System.Windows.Forms.TabControl
    Friend WithEvents tpBasic As System.Windows.Forms.TabPage
    Friend WithEvents tpOverSystem As System.Windows.Forms.TabPage
    Friend WithEvents rbCapacity As System.Windows.Forms.RadioButton
    Friend WithEvents rbLengthSlope As System.Windows.Forms.RadioButton
    Friend WithEvents rbMinQVHRTuI As System.Windows.Forms.RadioButton
    Friend WithEvents rbSkutVHBSR As System.Windows.Forms.RadioButton
    Friend WithEvents lblQskut As System.Windows.Forms.Label
    Friend WithEvents lblAllLinks As System.Windows.Forms.Label
    Friend WithEvents rbSumNodeAttrib As System.Windows.Forms.RadioButton
    Friend WithEvents rbSumLinkAttrib As System.Windows.Forms.RadioButton
    Friend WithEvents lblSumPredefined As System.Windows.Forms.Label
    Friend WithEvents lblSumAttrib As System.Windows.Forms.Label
    Friend WithEvents cbSumAttribTo As System.Windows.Forms.ComboBox
    Friend WithEvents cbSumAttribFrom As System.Windows.Forms.ComboBox
    Friend WithEvents rbSumNodeAndLinkAttrib As System.Windows.Forms.RadioButton
    Friend WithEvents lblSumAttribute As System.Windows.Forms.Label
    Friend WithEvents rbSumNodeLocalInflow As System.Windows.Forms.RadioButton
    Friend WithEvents rbSumNodeArea As System.Windows.Forms.RadioButton
    Friend WithEvents rbSumNodeInhabitants As System.Windows.Forms.RadioButton
    Friend WithEvents tpRationalMethod As System.Windows.Forms.TabPage
    Friend WithEvents rbSumLinkArea As System.Windows.Forms.RadioButton
    Friend WithEvents lblRationalMethodDuration As System.Windows.Forms.Label
    Friend WithEvents cbRationalMethodDuration As System.Windows.Forms.ComboBox
    Friend WithEvents lblRationalMethodType As System.Windows.Forms.Label
    Friend WithEvents cbRationalMethodType As System.Windows.Forms.ComboBox
    Friend WithEvents rbWaterDepth As System.Windows.Forms.RadioButton
    Friend WithEvents lblHmax As System.Windows.Forms.Label
    Friend WithEvents rbCatchmentLengthSlope As System.Windows.Forms.RadioButton
    Friend WithEvents lblCatchmentLengthSlope As System.Windows.Forms.Label
    Friend WithEvents lblRMSettings As System.Windows.Forms.Label
    Friend WithEvents lblRMReset As System.Windows.Forms.Label
    Friend WithEvents txtPipeWidthHeightReset As System.Windows.Forms.TextBox
    Friend WithEvents txtNodeWidthLengthReset As System.Windows.Forms.TextBox
    Friend WithEvents cbWeirDesignDataReset As System.Windows.Forms.CheckBox
    Friend WithEvents cbPipeWidthHeightReset As System.Windows.Forms.CheckBox
    Friend WithEvents cbNodeWidthLengthReset As System.Windows.Forms.CheckBox
    Friend WithEvents cbDistributionChamber_DivideQMaxDNMax As CheckBox
    Friend WithEvents cbConnectionChamber_IncreaseDNmax As CheckBox
    Friend WithEvents txtConnectionChamberInflowDNSize As TextBox
End Class
