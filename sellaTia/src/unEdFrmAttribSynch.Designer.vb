<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmAttribSynch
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(unEdFrmAttribSynch))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblSourceDataSet = New System.Windows.Forms.Label()
        Me.cbSourceDataSet = New System.Windows.Forms.ComboBox()
        Me.cbTargetDataSet = New System.Windows.Forms.ComboBox()
        Me.lblTargetDataSet = New System.Windows.Forms.Label()
        Me.toolTargetDataSet = New System.Windows.Forms.ToolStrip()
        Me.toolOpenTargetDataSet = New System.Windows.Forms.ToolStripButton()
        Me.txtSourceDataSet = New System.Windows.Forms.TextBox()
        Me.toolOpenSourceDataSet = New System.Windows.Forms.ToolStripButton()
        Me.txtTargetDataSet = New System.Windows.Forms.TextBox()
        Me.toolSourceDataSet = New System.Windows.Forms.ToolStrip()
        Me.bFillTables = New System.Windows.Forms.Button()
        Me.cmbSourceTable = New System.Windows.Forms.ComboBox()
        Me.lblSourceTable = New System.Windows.Forms.Label()
        Me.cmbTargetTable = New System.Windows.Forms.ComboBox()
        Me.lblTargetTable = New System.Windows.Forms.Label()
        Me.gbSet = New System.Windows.Forms.GroupBox()
        Me.btnTransfer = New System.Windows.Forms.Button()
        Me.lstDataFlowDef = New System.Windows.Forms.ListBox()
        Me.gbWhere = New System.Windows.Forms.GroupBox()
        Me.txtSourceColumn = New System.Windows.Forms.TextBox()
        Me.txtTargetColumn = New System.Windows.Forms.TextBox()
        Me.bEqual = New System.Windows.Forms.Button()
        Me.cmbSourceColumn = New System.Windows.Forms.ComboBox()
        Me.lblSourceColumn = New System.Windows.Forms.Label()
        Me.cmbTargetColumn = New System.Windows.Forms.ComboBox()
        Me.lblTargetColumn = New System.Windows.Forms.Label()
        Me.tcTab = New System.Windows.Forms.TabControl()
        Me.tpDataSet = New System.Windows.Forms.TabPage()
        Me.tpTables = New System.Windows.Forms.TabPage()
        Me.bGotoAttrib = New System.Windows.Forms.Button()
        Me.tpAttributes = New System.Windows.Forms.TabPage()
        Me.chbSelectedSourceDataOnly = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.toolTargetDataSet.SuspendLayout()
        Me.toolSourceDataSet.SuspendLayout()
        Me.gbSet.SuspendLayout()
        Me.gbWhere.SuspendLayout()
        Me.tcTab.SuspendLayout()
        Me.tpDataSet.SuspendLayout()
        Me.tpTables.SuspendLayout()
        Me.tpAttributes.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdApply, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(248, 326)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdApply.Location = New System.Drawing.Point(3, 3)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(67, 23)
        Me.cmdApply.TabIndex = 0
        Me.cmdApply.Text = "Použít"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Location = New System.Drawing.Point(76, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(67, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Zavřít"
        '
        'lblSourceDataSet
        '
        Me.lblSourceDataSet.AutoSize = True
        Me.lblSourceDataSet.Location = New System.Drawing.Point(6, 12)
        Me.lblSourceDataSet.Name = "lblSourceDataSet"
        Me.lblSourceDataSet.Size = New System.Drawing.Size(34, 13)
        Me.lblSourceDataSet.TabIndex = 2
        Me.lblSourceDataSet.Text = "Zdroj:"
        '
        'cbSourceDataSet
        '
        Me.cbSourceDataSet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSourceDataSet.FormattingEnabled = True
        Me.cbSourceDataSet.Location = New System.Drawing.Point(46, 9)
        Me.cbSourceDataSet.Name = "cbSourceDataSet"
        Me.cbSourceDataSet.Size = New System.Drawing.Size(144, 21)
        Me.cbSourceDataSet.TabIndex = 3
        '
        'cbTargetDataSet
        '
        Me.cbTargetDataSet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTargetDataSet.FormattingEnabled = True
        Me.cbTargetDataSet.Location = New System.Drawing.Point(47, 62)
        Me.cbTargetDataSet.Name = "cbTargetDataSet"
        Me.cbTargetDataSet.Size = New System.Drawing.Size(144, 21)
        Me.cbTargetDataSet.TabIndex = 5
        '
        'lblTargetDataSet
        '
        Me.lblTargetDataSet.AutoSize = True
        Me.lblTargetDataSet.Location = New System.Drawing.Point(6, 65)
        Me.lblTargetDataSet.Name = "lblTargetDataSet"
        Me.lblTargetDataSet.Size = New System.Drawing.Size(23, 13)
        Me.lblTargetDataSet.TabIndex = 4
        Me.lblTargetDataSet.Text = "Cíl:"
        '
        'toolTargetDataSet
        '
        Me.toolTargetDataSet.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.toolTargetDataSet.Dock = System.Windows.Forms.DockStyle.None
        Me.toolTargetDataSet.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolTargetDataSet.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolOpenTargetDataSet})
        Me.toolTargetDataSet.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.toolTargetDataSet.Location = New System.Drawing.Point(342, 89)
        Me.toolTargetDataSet.Name = "toolTargetDataSet"
        Me.toolTargetDataSet.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.toolTargetDataSet.Size = New System.Drawing.Size(24, 25)
        Me.toolTargetDataSet.TabIndex = 14
        Me.toolTargetDataSet.Text = "ToolStrip1"
        '
        'toolOpenTargetDataSet
        '
        Me.toolOpenTargetDataSet.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolOpenTargetDataSet.Image = CType(resources.GetObject("toolOpenTargetDataSet.Image"), System.Drawing.Image)
        Me.toolOpenTargetDataSet.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOpenTargetDataSet.Name = "toolOpenTargetDataSet"
        Me.toolOpenTargetDataSet.Size = New System.Drawing.Size(22, 20)
        Me.toolOpenTargetDataSet.Text = "Cíl"
        '
        'txtSourceDataSet
        '
        Me.txtSourceDataSet.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSourceDataSet.Enabled = False
        Me.txtSourceDataSet.Location = New System.Drawing.Point(47, 36)
        Me.txtSourceDataSet.Name = "txtSourceDataSet"
        Me.txtSourceDataSet.Size = New System.Drawing.Size(295, 20)
        Me.txtSourceDataSet.TabIndex = 11
        Me.txtSourceDataSet.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'toolOpenSourceDataSet
        '
        Me.toolOpenSourceDataSet.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolOpenSourceDataSet.Image = CType(resources.GetObject("toolOpenSourceDataSet.Image"), System.Drawing.Image)
        Me.toolOpenSourceDataSet.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOpenSourceDataSet.Name = "toolOpenSourceDataSet"
        Me.toolOpenSourceDataSet.Size = New System.Drawing.Size(22, 20)
        Me.toolOpenSourceDataSet.Text = "Zdroj"
        '
        'txtTargetDataSet
        '
        Me.txtTargetDataSet.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTargetDataSet.Enabled = False
        Me.txtTargetDataSet.Location = New System.Drawing.Point(47, 89)
        Me.txtTargetDataSet.Name = "txtTargetDataSet"
        Me.txtTargetDataSet.Size = New System.Drawing.Size(295, 20)
        Me.txtTargetDataSet.TabIndex = 13
        Me.txtTargetDataSet.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'toolSourceDataSet
        '
        Me.toolSourceDataSet.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.toolSourceDataSet.Dock = System.Windows.Forms.DockStyle.None
        Me.toolSourceDataSet.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolSourceDataSet.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolOpenSourceDataSet})
        Me.toolSourceDataSet.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.toolSourceDataSet.Location = New System.Drawing.Point(342, 36)
        Me.toolSourceDataSet.Name = "toolSourceDataSet"
        Me.toolSourceDataSet.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.toolSourceDataSet.Size = New System.Drawing.Size(24, 25)
        Me.toolSourceDataSet.TabIndex = 12
        Me.toolSourceDataSet.Text = "ToolStrip1"
        '
        'bFillTables
        '
        Me.bFillTables.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bFillTables.Location = New System.Drawing.Point(9, 249)
        Me.bFillTables.Name = "bFillTables"
        Me.bFillTables.Size = New System.Drawing.Size(357, 26)
        Me.bFillTables.TabIndex = 16
        Me.bFillTables.Text = "Načíst datové sestavy a vyplnit seznamy tabulek"
        '
        'cmbSourceTable
        '
        Me.cmbSourceTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSourceTable.FormattingEnabled = True
        Me.cmbSourceTable.Location = New System.Drawing.Point(46, 10)
        Me.cmbSourceTable.Name = "cmbSourceTable"
        Me.cmbSourceTable.Size = New System.Drawing.Size(148, 21)
        Me.cmbSourceTable.TabIndex = 3
        '
        'lblSourceTable
        '
        Me.lblSourceTable.AutoSize = True
        Me.lblSourceTable.Location = New System.Drawing.Point(6, 13)
        Me.lblSourceTable.Name = "lblSourceTable"
        Me.lblSourceTable.Size = New System.Drawing.Size(34, 13)
        Me.lblSourceTable.TabIndex = 2
        Me.lblSourceTable.Text = "Zdroj:"
        '
        'cmbTargetTable
        '
        Me.cmbTargetTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTargetTable.FormattingEnabled = True
        Me.cmbTargetTable.Location = New System.Drawing.Point(46, 37)
        Me.cmbTargetTable.Name = "cmbTargetTable"
        Me.cmbTargetTable.Size = New System.Drawing.Size(148, 21)
        Me.cmbTargetTable.TabIndex = 1
        '
        'lblTargetTable
        '
        Me.lblTargetTable.AutoSize = True
        Me.lblTargetTable.Location = New System.Drawing.Point(6, 40)
        Me.lblTargetTable.Name = "lblTargetTable"
        Me.lblTargetTable.Size = New System.Drawing.Size(23, 13)
        Me.lblTargetTable.TabIndex = 0
        Me.lblTargetTable.Text = "Cíl:"
        '
        'gbSet
        '
        Me.gbSet.Controls.Add(Me.btnTransfer)
        Me.gbSet.Controls.Add(Me.lstDataFlowDef)
        Me.gbSet.Location = New System.Drawing.Point(3, 110)
        Me.gbSet.Name = "gbSet"
        Me.gbSet.Size = New System.Drawing.Size(368, 168)
        Me.gbSet.TabIndex = 18
        Me.gbSet.TabStop = False
        '
        'btnTransfer
        '
        Me.btnTransfer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTransfer.Location = New System.Drawing.Point(6, 11)
        Me.btnTransfer.Name = "btnTransfer"
        Me.btnTransfer.Size = New System.Drawing.Size(356, 26)
        Me.btnTransfer.TabIndex = 3
        Me.btnTransfer.Text = "Přidat vybranou dvojici sloupců k synchronizaci"
        Me.btnTransfer.UseVisualStyleBackColor = True
        '
        'lstDataFlowDef
        '
        Me.lstDataFlowDef.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstDataFlowDef.FormattingEnabled = True
        Me.lstDataFlowDef.Location = New System.Drawing.Point(6, 43)
        Me.lstDataFlowDef.Name = "lstDataFlowDef"
        Me.lstDataFlowDef.Size = New System.Drawing.Size(356, 119)
        Me.lstDataFlowDef.TabIndex = 5
        '
        'gbWhere
        '
        Me.gbWhere.Controls.Add(Me.txtSourceColumn)
        Me.gbWhere.Controls.Add(Me.txtTargetColumn)
        Me.gbWhere.Controls.Add(Me.bEqual)
        Me.gbWhere.Location = New System.Drawing.Point(3, 55)
        Me.gbWhere.Name = "gbWhere"
        Me.gbWhere.Size = New System.Drawing.Size(368, 49)
        Me.gbWhere.TabIndex = 17
        Me.gbWhere.TabStop = False
        Me.gbWhere.Text = "Podmínka výběru záznamů"
        '
        'txtSourceColumn
        '
        Me.txtSourceColumn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSourceColumn.Enabled = False
        Me.txtSourceColumn.Location = New System.Drawing.Point(6, 19)
        Me.txtSourceColumn.Name = "txtSourceColumn"
        Me.txtSourceColumn.Size = New System.Drawing.Size(156, 20)
        Me.txtSourceColumn.TabIndex = 14
        Me.txtSourceColumn.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtTargetColumn
        '
        Me.txtTargetColumn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTargetColumn.Enabled = False
        Me.txtTargetColumn.Location = New System.Drawing.Point(206, 19)
        Me.txtTargetColumn.Name = "txtTargetColumn"
        Me.txtTargetColumn.Size = New System.Drawing.Size(156, 20)
        Me.txtTargetColumn.TabIndex = 15
        Me.txtTargetColumn.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'bEqual
        '
        Me.bEqual.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bEqual.Location = New System.Drawing.Point(168, 14)
        Me.bEqual.Name = "bEqual"
        Me.bEqual.Size = New System.Drawing.Size(32, 26)
        Me.bEqual.TabIndex = 16
        Me.bEqual.Text = "="
        Me.bEqual.UseVisualStyleBackColor = True
        '
        'cmbSourceColumn
        '
        Me.cmbSourceColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSourceColumn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmbSourceColumn.FormattingEnabled = True
        Me.cmbSourceColumn.Location = New System.Drawing.Point(9, 28)
        Me.cmbSourceColumn.Name = "cmbSourceColumn"
        Me.cmbSourceColumn.Size = New System.Drawing.Size(156, 21)
        Me.cmbSourceColumn.TabIndex = 4
        '
        'lblSourceColumn
        '
        Me.lblSourceColumn.AutoSize = True
        Me.lblSourceColumn.Location = New System.Drawing.Point(6, 12)
        Me.lblSourceColumn.Name = "lblSourceColumn"
        Me.lblSourceColumn.Size = New System.Drawing.Size(91, 13)
        Me.lblSourceColumn.TabIndex = 1
        Me.lblSourceColumn.Text = "Zdrojový sloupec:"
        '
        'cmbTargetColumn
        '
        Me.cmbTargetColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTargetColumn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmbTargetColumn.FormattingEnabled = True
        Me.cmbTargetColumn.Location = New System.Drawing.Point(209, 28)
        Me.cmbTargetColumn.Name = "cmbTargetColumn"
        Me.cmbTargetColumn.Size = New System.Drawing.Size(156, 21)
        Me.cmbTargetColumn.TabIndex = 2
        '
        'lblTargetColumn
        '
        Me.lblTargetColumn.AutoSize = True
        Me.lblTargetColumn.Location = New System.Drawing.Point(206, 12)
        Me.lblTargetColumn.Name = "lblTargetColumn"
        Me.lblTargetColumn.Size = New System.Drawing.Size(80, 13)
        Me.lblTargetColumn.TabIndex = 0
        Me.lblTargetColumn.Text = "Cílový sloupec:"
        '
        'tcTab
        '
        Me.tcTab.Controls.Add(Me.tpDataSet)
        Me.tcTab.Controls.Add(Me.tpTables)
        Me.tcTab.Controls.Add(Me.tpAttributes)
        Me.tcTab.Location = New System.Drawing.Point(12, 12)
        Me.tcTab.Name = "tcTab"
        Me.tcTab.SelectedIndex = 0
        Me.tcTab.Size = New System.Drawing.Size(384, 307)
        Me.tcTab.TabIndex = 19
        '
        'tpDataSet
        '
        Me.tpDataSet.Controls.Add(Me.chbSelectedSourceDataOnly)
        Me.tpDataSet.Controls.Add(Me.cbSourceDataSet)
        Me.tpDataSet.Controls.Add(Me.bFillTables)
        Me.tpDataSet.Controls.Add(Me.lblSourceDataSet)
        Me.tpDataSet.Controls.Add(Me.toolTargetDataSet)
        Me.tpDataSet.Controls.Add(Me.toolSourceDataSet)
        Me.tpDataSet.Controls.Add(Me.cbTargetDataSet)
        Me.tpDataSet.Controls.Add(Me.txtSourceDataSet)
        Me.tpDataSet.Controls.Add(Me.txtTargetDataSet)
        Me.tpDataSet.Controls.Add(Me.lblTargetDataSet)
        Me.tpDataSet.Location = New System.Drawing.Point(4, 22)
        Me.tpDataSet.Name = "tpDataSet"
        Me.tpDataSet.Padding = New System.Windows.Forms.Padding(3)
        Me.tpDataSet.Size = New System.Drawing.Size(376, 281)
        Me.tpDataSet.TabIndex = 0
        Me.tpDataSet.Text = "Určení datových sestav"
        Me.tpDataSet.UseVisualStyleBackColor = True
        '
        'tpTables
        '
        Me.tpTables.Controls.Add(Me.bGotoAttrib)
        Me.tpTables.Controls.Add(Me.cmbSourceTable)
        Me.tpTables.Controls.Add(Me.lblSourceTable)
        Me.tpTables.Controls.Add(Me.lblTargetTable)
        Me.tpTables.Controls.Add(Me.cmbTargetTable)
        Me.tpTables.Location = New System.Drawing.Point(4, 22)
        Me.tpTables.Name = "tpTables"
        Me.tpTables.Padding = New System.Windows.Forms.Padding(3)
        Me.tpTables.Size = New System.Drawing.Size(376, 281)
        Me.tpTables.TabIndex = 1
        Me.tpTables.Text = "Výběr tabulek"
        Me.tpTables.UseVisualStyleBackColor = True
        '
        'bGotoAttrib
        '
        Me.bGotoAttrib.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bGotoAttrib.Location = New System.Drawing.Point(9, 249)
        Me.bGotoAttrib.Name = "bGotoAttrib"
        Me.bGotoAttrib.Size = New System.Drawing.Size(357, 26)
        Me.bGotoAttrib.TabIndex = 17
        Me.bGotoAttrib.Text = "Přejít na výběr atributů"
        '
        'tpAttributes
        '
        Me.tpAttributes.Controls.Add(Me.gbSet)
        Me.tpAttributes.Controls.Add(Me.lblSourceColumn)
        Me.tpAttributes.Controls.Add(Me.gbWhere)
        Me.tpAttributes.Controls.Add(Me.lblTargetColumn)
        Me.tpAttributes.Controls.Add(Me.cmbSourceColumn)
        Me.tpAttributes.Controls.Add(Me.cmbTargetColumn)
        Me.tpAttributes.Location = New System.Drawing.Point(4, 22)
        Me.tpAttributes.Name = "tpAttributes"
        Me.tpAttributes.Padding = New System.Windows.Forms.Padding(3)
        Me.tpAttributes.Size = New System.Drawing.Size(376, 281)
        Me.tpAttributes.TabIndex = 2
        Me.tpAttributes.Text = "Výběr atributů"
        Me.tpAttributes.UseVisualStyleBackColor = True
        '
        'chbSelectedSourceDataOnly
        '
        Me.chbSelectedSourceDataOnly.AutoSize = True
        Me.chbSelectedSourceDataOnly.Checked = True
        Me.chbSelectedSourceDataOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbSelectedSourceDataOnly.Location = New System.Drawing.Point(9, 217)
        Me.chbSelectedSourceDataOnly.Name = "chbSelectedSourceDataOnly"
        Me.chbSelectedSourceDataOnly.Size = New System.Drawing.Size(149, 17)
        Me.chbSelectedSourceDataOnly.TabIndex = 17
        Me.chbSelectedSourceDataOnly.Text = "Selected source data only"
        Me.chbSelectedSourceDataOnly.UseVisualStyleBackColor = True
        '
        'unEdFrmAttribSynch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(406, 367)
        Me.Controls.Add(Me.tcTab)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmAttribSynch"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Synchronizace atributů datových sestav"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.toolTargetDataSet.ResumeLayout(False)
        Me.toolTargetDataSet.PerformLayout()
        Me.toolSourceDataSet.ResumeLayout(False)
        Me.toolSourceDataSet.PerformLayout()
        Me.gbSet.ResumeLayout(False)
        Me.gbWhere.ResumeLayout(False)
        Me.gbWhere.PerformLayout()
        Me.tcTab.ResumeLayout(False)
        Me.tpDataSet.ResumeLayout(False)
        Me.tpDataSet.PerformLayout()
        Me.tpTables.ResumeLayout(False)
        Me.tpTables.PerformLayout()
        Me.tpAttributes.ResumeLayout(False)
        Me.tpAttributes.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblSourceDataSet As System.Windows.Forms.Label
    Friend WithEvents cbSourceDataSet As System.Windows.Forms.ComboBox
    Friend WithEvents cbTargetDataSet As System.Windows.Forms.ComboBox
    Friend WithEvents lblTargetDataSet As System.Windows.Forms.Label
    Friend WithEvents toolTargetDataSet As System.Windows.Forms.ToolStrip
    Friend WithEvents toolOpenTargetDataSet As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtSourceDataSet As System.Windows.Forms.TextBox
    Friend WithEvents toolOpenSourceDataSet As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtTargetDataSet As System.Windows.Forms.TextBox
    Friend WithEvents toolSourceDataSet As System.Windows.Forms.ToolStrip
    Friend WithEvents bFillTables As System.Windows.Forms.Button
    Friend WithEvents cmbSourceTable As System.Windows.Forms.ComboBox
    Friend WithEvents lblSourceTable As System.Windows.Forms.Label
    Friend WithEvents cmbTargetTable As System.Windows.Forms.ComboBox
    Friend WithEvents lblTargetTable As System.Windows.Forms.Label
    Friend WithEvents lstDataFlowDef As System.Windows.Forms.ListBox
    Friend WithEvents btnTransfer As System.Windows.Forms.Button
    Friend WithEvents cmbSourceColumn As System.Windows.Forms.ComboBox
    Friend WithEvents lblSourceColumn As System.Windows.Forms.Label
    Friend WithEvents cmbTargetColumn As System.Windows.Forms.ComboBox
    Friend WithEvents lblTargetColumn As System.Windows.Forms.Label
    Friend WithEvents bEqual As System.Windows.Forms.Button
    Friend WithEvents txtTargetColumn As System.Windows.Forms.TextBox
    Friend WithEvents txtSourceColumn As System.Windows.Forms.TextBox
    Friend WithEvents gbSet As System.Windows.Forms.GroupBox
    Friend WithEvents gbWhere As System.Windows.Forms.GroupBox
    Friend WithEvents tcTab As System.Windows.Forms.TabControl
    Friend WithEvents tpDataSet As System.Windows.Forms.TabPage
    Friend WithEvents tpTables As System.Windows.Forms.TabPage
    Friend WithEvents tpAttributes As System.Windows.Forms.TabPage
    Friend WithEvents bGotoAttrib As System.Windows.Forms.Button
    Friend WithEvents chbSelectedSourceDataOnly As System.Windows.Forms.CheckBox
End Class
