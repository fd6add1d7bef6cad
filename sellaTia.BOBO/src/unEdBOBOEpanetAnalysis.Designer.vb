<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdBOBOEpanetAnalysis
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(unEdBOBOEpanetAnalysis))
        Me.tcTab = New System.Windows.Forms.TabControl()
        Me.tpStandard = New System.Windows.Forms.TabPage()
        Me.gbResulFile = New System.Windows.Forms.GroupBox()
        Me.txtResultFile = New System.Windows.Forms.TextBox()
        Me.ToolSetOfValues = New System.Windows.Forms.ToolStrip()
        Me.toolResultFile = New System.Windows.Forms.ToolStripButton()
        Me.rbSPA = New System.Windows.Forms.RadioButton()
        Me.rbEPA = New System.Windows.Forms.RadioButton()
        Me.tpRemainingCapacity = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblRCStepDemand = New System.Windows.Forms.Label()
        Me.lblRCMinDemand = New System.Windows.Forms.Label()
        Me.nudRCStepDemand = New System.Windows.Forms.NumericUpDown()
        Me.txtRCMinDemand = New System.Windows.Forms.TextBox()
        Me.lblRCMaxDemand = New System.Windows.Forms.Label()
        Me.txtRCMaxDemand = New System.Windows.Forms.TextBox()
        Me.cbHeightAttribure = New System.Windows.Forms.ComboBox()
        Me.lblHeightAttribure = New System.Windows.Forms.Label()
        Me.lblRCPressure = New System.Windows.Forms.Label()
        Me.txtRCPressure = New System.Windows.Forms.TextBox()
        Me.lblRCRadius = New System.Windows.Forms.Label()
        Me.txtRCRadius = New System.Windows.Forms.TextBox()
        Me.lblRCNode = New System.Windows.Forms.Label()
        Me.txtRCNode = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tcTab.SuspendLayout()
        Me.tpStandard.SuspendLayout()
        Me.gbResulFile.SuspendLayout()
        Me.ToolSetOfValues.SuspendLayout()
        Me.tpRemainingCapacity.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.nudRCStepDemand, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tcTab
        '
        Me.tcTab.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tcTab.Controls.Add(Me.tpStandard)
        Me.tcTab.Controls.Add(Me.tpRemainingCapacity)
        Me.tcTab.Location = New System.Drawing.Point(12, 12)
        Me.tcTab.Name = "tcTab"
        Me.tcTab.SelectedIndex = 0
        Me.tcTab.Size = New System.Drawing.Size(342, 246)
        Me.tcTab.TabIndex = 0
        '
        'tpStandard
        '
        Me.tpStandard.Controls.Add(Me.gbResulFile)
        Me.tpStandard.Controls.Add(Me.rbSPA)
        Me.tpStandard.Controls.Add(Me.rbEPA)
        Me.tpStandard.Location = New System.Drawing.Point(4, 25)
        Me.tpStandard.Name = "tpStandard"
        Me.tpStandard.Padding = New System.Windows.Forms.Padding(3)
        Me.tpStandard.Size = New System.Drawing.Size(334, 217)
        Me.tpStandard.TabIndex = 0
        Me.tpStandard.Text = "Standard"
        Me.tpStandard.UseVisualStyleBackColor = True
        '
        'gbResulFile
        '
        Me.gbResulFile.Controls.Add(Me.txtResultFile)
        Me.gbResulFile.Controls.Add(Me.ToolSetOfValues)
        Me.gbResulFile.Location = New System.Drawing.Point(3, 161)
        Me.gbResulFile.Name = "gbResulFile"
        Me.gbResulFile.Size = New System.Drawing.Size(325, 50)
        Me.gbResulFile.TabIndex = 19
        Me.gbResulFile.TabStop = False
        Me.gbResulFile.Text = "Vyhodnocovaný výsledkový soubor"
        '
        'txtResultFile
        '
        Me.txtResultFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtResultFile.Enabled = False
        Me.txtResultFile.Location = New System.Drawing.Point(6, 19)
        Me.txtResultFile.Name = "txtResultFile"
        Me.txtResultFile.Size = New System.Drawing.Size(281, 20)
        Me.txtResultFile.TabIndex = 16
        '
        'ToolSetOfValues
        '
        Me.ToolSetOfValues.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ToolSetOfValues.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolSetOfValues.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolSetOfValues.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolResultFile})
        Me.ToolSetOfValues.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolSetOfValues.Location = New System.Drawing.Point(290, 16)
        Me.ToolSetOfValues.Name = "ToolSetOfValues"
        Me.ToolSetOfValues.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolSetOfValues.Size = New System.Drawing.Size(32, 44)
        Me.ToolSetOfValues.TabIndex = 17
        Me.ToolSetOfValues.Text = "ToolStrip1"
        '
        'toolResultFile
        '
        Me.toolResultFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolResultFile.Image = CType(resources.GetObject("toolResultFile.Image"), System.Drawing.Image)
        Me.toolResultFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolResultFile.Name = "toolResultFile"
        Me.toolResultFile.Size = New System.Drawing.Size(30, 20)
        Me.toolResultFile.Text = "Výsledkový soubor simulace"
        '
        'rbSPA
        '
        Me.rbSPA.AutoSize = True
        Me.rbSPA.Checked = True
        Me.rbSPA.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSPA.Location = New System.Drawing.Point(6, 6)
        Me.rbSPA.Name = "rbSPA"
        Me.rbSPA.Size = New System.Drawing.Size(200, 17)
        Me.rbSPA.TabIndex = 14
        Me.rbSPA.TabStop = True
        Me.rbSPA.Text = "Ustálený stav (Single Period Analysis)"
        Me.rbSPA.UseVisualStyleBackColor = True
        '
        'rbEPA
        '
        Me.rbEPA.AutoSize = True
        Me.rbEPA.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbEPA.Location = New System.Drawing.Point(6, 33)
        Me.rbEPA.Name = "rbEPA"
        Me.rbEPA.Size = New System.Drawing.Size(230, 17)
        Me.rbEPA.TabIndex = 15
        Me.rbEPA.TabStop = True
        Me.rbEPA.Text = "Simulace v čase (Extended Period Analysis)"
        Me.rbEPA.UseVisualStyleBackColor = True
        '
        'tpRemainingCapacity
        '
        Me.tpRemainingCapacity.Controls.Add(Me.GroupBox1)
        Me.tpRemainingCapacity.Controls.Add(Me.cbHeightAttribure)
        Me.tpRemainingCapacity.Controls.Add(Me.lblHeightAttribure)
        Me.tpRemainingCapacity.Controls.Add(Me.lblRCPressure)
        Me.tpRemainingCapacity.Controls.Add(Me.txtRCPressure)
        Me.tpRemainingCapacity.Controls.Add(Me.lblRCRadius)
        Me.tpRemainingCapacity.Controls.Add(Me.txtRCRadius)
        Me.tpRemainingCapacity.Controls.Add(Me.lblRCNode)
        Me.tpRemainingCapacity.Controls.Add(Me.txtRCNode)
        Me.tpRemainingCapacity.Location = New System.Drawing.Point(4, 25)
        Me.tpRemainingCapacity.Name = "tpRemainingCapacity"
        Me.tpRemainingCapacity.Padding = New System.Windows.Forms.Padding(3)
        Me.tpRemainingCapacity.Size = New System.Drawing.Size(334, 217)
        Me.tpRemainingCapacity.TabIndex = 1
        Me.tpRemainingCapacity.Text = "Zbytková kapacita"
        Me.tpRemainingCapacity.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblRCStepDemand)
        Me.GroupBox1.Controls.Add(Me.lblRCMinDemand)
        Me.GroupBox1.Controls.Add(Me.nudRCStepDemand)
        Me.GroupBox1.Controls.Add(Me.txtRCMinDemand)
        Me.GroupBox1.Controls.Add(Me.lblRCMaxDemand)
        Me.GroupBox1.Controls.Add(Me.txtRCMaxDemand)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 32)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(318, 99)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Nastavení vyšetřovaného odběru"
        '
        'lblRCStepDemand
        '
        Me.lblRCStepDemand.AutoSize = True
        Me.lblRCStepDemand.Location = New System.Drawing.Point(6, 72)
        Me.lblRCStepDemand.Name = "lblRCStepDemand"
        Me.lblRCStepDemand.Size = New System.Drawing.Size(127, 13)
        Me.lblRCStepDemand.TabIndex = 25
        Me.lblRCStepDemand.Text = "Krok změny hodnoty [l/s]:"
        '
        'lblRCMinDemand
        '
        Me.lblRCMinDemand.AutoSize = True
        Me.lblRCMinDemand.Location = New System.Drawing.Point(6, 21)
        Me.lblRCMinDemand.Name = "lblRCMinDemand"
        Me.lblRCMinDemand.Size = New System.Drawing.Size(115, 13)
        Me.lblRCMinDemand.TabIndex = 20
        Me.lblRCMinDemand.Text = "Minimální hodnota [l/s]"
        '
        'nudRCStepDemand
        '
        Me.nudRCStepDemand.DecimalPlaces = 2
        Me.nudRCStepDemand.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.nudRCStepDemand.Location = New System.Drawing.Point(265, 70)
        Me.nudRCStepDemand.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudRCStepDemand.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.nudRCStepDemand.Name = "nudRCStepDemand"
        Me.nudRCStepDemand.Size = New System.Drawing.Size(47, 20)
        Me.nudRCStepDemand.TabIndex = 24
        Me.nudRCStepDemand.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'txtRCMinDemand
        '
        Me.txtRCMinDemand.Location = New System.Drawing.Point(265, 18)
        Me.txtRCMinDemand.Name = "txtRCMinDemand"
        Me.txtRCMinDemand.Size = New System.Drawing.Size(47, 20)
        Me.txtRCMinDemand.TabIndex = 21
        Me.txtRCMinDemand.Text = "1"
        '
        'lblRCMaxDemand
        '
        Me.lblRCMaxDemand.AutoSize = True
        Me.lblRCMaxDemand.Location = New System.Drawing.Point(6, 47)
        Me.lblRCMaxDemand.Name = "lblRCMaxDemand"
        Me.lblRCMaxDemand.Size = New System.Drawing.Size(121, 13)
        Me.lblRCMaxDemand.TabIndex = 22
        Me.lblRCMaxDemand.Text = "Maximální hodnota [l/s]:"
        '
        'txtRCMaxDemand
        '
        Me.txtRCMaxDemand.Location = New System.Drawing.Point(265, 44)
        Me.txtRCMaxDemand.Name = "txtRCMaxDemand"
        Me.txtRCMaxDemand.Size = New System.Drawing.Size(47, 20)
        Me.txtRCMaxDemand.TabIndex = 23
        Me.txtRCMaxDemand.Text = "100"
        '
        'cbHeightAttribure
        '
        Me.cbHeightAttribure.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbHeightAttribure.FormattingEnabled = True
        Me.cbHeightAttribure.Location = New System.Drawing.Point(228, 189)
        Me.cbHeightAttribure.Name = "cbHeightAttribure"
        Me.cbHeightAttribure.Size = New System.Drawing.Size(100, 21)
        Me.cbHeightAttribure.TabIndex = 19
        '
        'lblHeightAttribure
        '
        Me.lblHeightAttribure.AutoSize = True
        Me.lblHeightAttribure.Location = New System.Drawing.Point(7, 192)
        Me.lblHeightAttribure.Name = "lblHeightAttribure"
        Me.lblHeightAttribure.Size = New System.Drawing.Size(173, 13)
        Me.lblHeightAttribure.TabIndex = 18
        Me.lblHeightAttribure.Text = "Atribut stanovující výšku zástavby:"
        '
        'lblRCPressure
        '
        Me.lblRCPressure.AutoSize = True
        Me.lblRCPressure.Location = New System.Drawing.Point(7, 166)
        Me.lblRCPressure.Name = "lblRCPressure"
        Me.lblRCPressure.Size = New System.Drawing.Size(200, 13)
        Me.lblRCPressure.TabIndex = 7
        Me.lblRCPressure.Text = "Limitní tlaková výška nad zástavbou [m]:"
        '
        'txtRCPressure
        '
        Me.txtRCPressure.Location = New System.Drawing.Point(281, 163)
        Me.txtRCPressure.Name = "txtRCPressure"
        Me.txtRCPressure.Size = New System.Drawing.Size(47, 20)
        Me.txtRCPressure.TabIndex = 8
        Me.txtRCPressure.Text = "15"
        '
        'lblRCRadius
        '
        Me.lblRCRadius.AutoSize = True
        Me.lblRCRadius.Location = New System.Drawing.Point(7, 140)
        Me.lblRCRadius.Name = "lblRCRadius"
        Me.lblRCRadius.Size = New System.Drawing.Size(160, 13)
        Me.lblRCRadius.TabIndex = 5
        Me.lblRCRadius.Text = "Poloměr vyšetřované oblasti [m]:"
        '
        'txtRCRadius
        '
        Me.txtRCRadius.Location = New System.Drawing.Point(281, 137)
        Me.txtRCRadius.Name = "txtRCRadius"
        Me.txtRCRadius.Size = New System.Drawing.Size(47, 20)
        Me.txtRCRadius.TabIndex = 6
        Me.txtRCRadius.Text = "300"
        '
        'lblRCNode
        '
        Me.lblRCNode.AutoSize = True
        Me.lblRCNode.Location = New System.Drawing.Point(7, 9)
        Me.lblRCNode.Name = "lblRCNode"
        Me.lblRCNode.Size = New System.Drawing.Size(82, 13)
        Me.lblRCNode.TabIndex = 3
        Me.lblRCNode.Text = "Sledovaný uzel:"
        '
        'txtRCNode
        '
        Me.txtRCNode.Location = New System.Drawing.Point(228, 6)
        Me.txtRCNode.Name = "txtRCNode"
        Me.txtRCNode.Size = New System.Drawing.Size(100, 20)
        Me.txtRCNode.TabIndex = 4
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnOK, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(203, 262)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOK.Location = New System.Drawing.Point(3, 3)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(67, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "Spustit"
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
        'unEdBOBOEpanetAnalysis
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(361, 303)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.tcTab)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdBOBOEpanetAnalysis"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Vyhodnocení EPANET"
        Me.tcTab.ResumeLayout(False)
        Me.tpStandard.ResumeLayout(False)
        Me.tpStandard.PerformLayout()
        Me.gbResulFile.ResumeLayout(False)
        Me.gbResulFile.PerformLayout()
        Me.ToolSetOfValues.ResumeLayout(False)
        Me.ToolSetOfValues.PerformLayout()
        Me.tpRemainingCapacity.ResumeLayout(False)
        Me.tpRemainingCapacity.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.nudRCStepDemand, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tcTab As System.Windows.Forms.TabControl
    Friend WithEvents tpStandard As System.Windows.Forms.TabPage
    Friend WithEvents tpRemainingCapacity As System.Windows.Forms.TabPage
    Friend WithEvents rbEPA As System.Windows.Forms.RadioButton
    Friend WithEvents rbSPA As System.Windows.Forms.RadioButton
    Friend WithEvents gbResulFile As System.Windows.Forms.GroupBox
    Friend WithEvents txtResultFile As System.Windows.Forms.TextBox
    Friend WithEvents ToolSetOfValues As System.Windows.Forms.ToolStrip
    Friend WithEvents toolResultFile As System.Windows.Forms.ToolStripButton
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblRCNode As System.Windows.Forms.Label
    Friend WithEvents txtRCNode As System.Windows.Forms.TextBox
    Friend WithEvents lblRCRadius As System.Windows.Forms.Label
    Friend WithEvents txtRCRadius As System.Windows.Forms.TextBox
    Friend WithEvents lblRCPressure As System.Windows.Forms.Label
    Friend WithEvents txtRCPressure As System.Windows.Forms.TextBox
    Friend WithEvents cbHeightAttribure As System.Windows.Forms.ComboBox
    Friend WithEvents lblHeightAttribure As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblRCStepDemand As System.Windows.Forms.Label
    Friend WithEvents lblRCMinDemand As System.Windows.Forms.Label
    Friend WithEvents nudRCStepDemand As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtRCMinDemand As System.Windows.Forms.TextBox
    Friend WithEvents lblRCMaxDemand As System.Windows.Forms.Label
    Friend WithEvents txtRCMaxDemand As System.Windows.Forms.TextBox
End Class
