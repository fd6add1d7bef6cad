<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdImportZALBETORSewer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(unEdImportZALBETORSewer))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.ToolDxfFile = New System.Windows.Forms.ToolStrip()
        Me.toolOpenDxfFile = New System.Windows.Forms.ToolStripButton()
        Me.txtDxfFile = New System.Windows.Forms.TextBox()
        Me.lblDxfFile = New System.Windows.Forms.Label()
        Me.ToolExcelFile = New System.Windows.Forms.ToolStrip()
        Me.toolOpenExcelFile = New System.Windows.Forms.ToolStripButton()
        Me.txtExcelFile = New System.Windows.Forms.TextBox()
        Me.rbnTextFiles = New System.Windows.Forms.RadioButton()
        Me.rbnExcelFileExcel = New System.Windows.Forms.RadioButton()
        Me.rbnExcelFileOdbc = New System.Windows.Forms.RadioButton()
        Me.tcTab = New System.Windows.Forms.TabControl()
        Me.tpSingle = New System.Windows.Forms.TabPage()
        Me.tpMultiple = New System.Windows.Forms.TabPage()
        Me.lbExcelFiles = New System.Windows.Forms.ListBox()
        Me.ToolMultipleExcelFile = New System.Windows.Forms.ToolStrip()
        Me.toolOpenMultipleExcelFile = New System.Windows.Forms.ToolStripButton()
        Me.rbnMultipleExcelFileExcel = New System.Windows.Forms.RadioButton()
        Me.rbnMultipleExcelFileOdbc = New System.Windows.Forms.RadioButton()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.ToolDxfFile.SuspendLayout()
        Me.ToolExcelFile.SuspendLayout()
        Me.tcTab.SuspendLayout()
        Me.tpSingle.SuspendLayout()
        Me.tpMultiple.SuspendLayout()
        Me.ToolMultipleExcelFile.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(253, 276)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'ToolDxfFile
        '
        Me.ToolDxfFile.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ToolDxfFile.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolDxfFile.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolDxfFile.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolOpenDxfFile})
        Me.ToolDxfFile.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolDxfFile.Location = New System.Drawing.Point(349, 123)
        Me.ToolDxfFile.Name = "ToolDxfFile"
        Me.ToolDxfFile.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolDxfFile.Size = New System.Drawing.Size(24, 25)
        Me.ToolDxfFile.TabIndex = 21
        Me.ToolDxfFile.Text = "ToolStrip1"
        '
        'toolOpenDxfFile
        '
        Me.toolOpenDxfFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolOpenDxfFile.Image = CType(resources.GetObject("toolOpenDxfFile.Image"), System.Drawing.Image)
        Me.toolOpenDxfFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOpenDxfFile.Name = "toolOpenDxfFile"
        Me.toolOpenDxfFile.Size = New System.Drawing.Size(22, 20)
        Me.toolOpenDxfFile.Text = "Výsledkový soubor splaškového průtoku"
        Me.toolOpenDxfFile.ToolTipText = "AutoCAD DXF file"
        '
        'txtDxfFile
        '
        Me.txtDxfFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDxfFile.Location = New System.Drawing.Point(6, 123)
        Me.txtDxfFile.Name = "txtDxfFile"
        Me.txtDxfFile.Size = New System.Drawing.Size(340, 20)
        Me.txtDxfFile.TabIndex = 20
        '
        'lblDxfFile
        '
        Me.lblDxfFile.AutoSize = True
        Me.lblDxfFile.Location = New System.Drawing.Point(3, 107)
        Me.lblDxfFile.Name = "lblDxfFile"
        Me.lblDxfFile.Size = New System.Drawing.Size(91, 13)
        Me.lblDxfFile.TabIndex = 19
        Me.lblDxfFile.Text = "AutoCAD DXF file"
        '
        'ToolExcelFile
        '
        Me.ToolExcelFile.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ToolExcelFile.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolExcelFile.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolExcelFile.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolOpenExcelFile})
        Me.ToolExcelFile.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolExcelFile.Location = New System.Drawing.Point(349, 75)
        Me.ToolExcelFile.Name = "ToolExcelFile"
        Me.ToolExcelFile.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolExcelFile.Size = New System.Drawing.Size(24, 25)
        Me.ToolExcelFile.TabIndex = 18
        Me.ToolExcelFile.Text = "ToolStrip1"
        '
        'toolOpenExcelFile
        '
        Me.toolOpenExcelFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolOpenExcelFile.Image = CType(resources.GetObject("toolOpenExcelFile.Image"), System.Drawing.Image)
        Me.toolOpenExcelFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOpenExcelFile.Name = "toolOpenExcelFile"
        Me.toolOpenExcelFile.Size = New System.Drawing.Size(22, 20)
        Me.toolOpenExcelFile.Text = "Výsledkový soubor splaškového průtoku"
        Me.toolOpenExcelFile.ToolTipText = "Excel file"
        '
        'txtExcelFile
        '
        Me.txtExcelFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtExcelFile.Location = New System.Drawing.Point(6, 75)
        Me.txtExcelFile.Name = "txtExcelFile"
        Me.txtExcelFile.Size = New System.Drawing.Size(340, 20)
        Me.txtExcelFile.TabIndex = 17
        '
        'rbnTextFiles
        '
        Me.rbnTextFiles.AutoSize = True
        Me.rbnTextFiles.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.rbnTextFiles.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbnTextFiles.Location = New System.Drawing.Point(6, 52)
        Me.rbnTextFiles.Name = "rbnTextFiles"
        Me.rbnTextFiles.Size = New System.Drawing.Size(251, 17)
        Me.rbnTextFiles.TabIndex = 23
        Me.rbnTextFiles.Text = "Text files (*.txt;*.csv;*.prn) - manhole(s) + pipe(s) "
        Me.rbnTextFiles.UseVisualStyleBackColor = True
        '
        'rbnExcelFileExcel
        '
        Me.rbnExcelFileExcel.AutoSize = True
        Me.rbnExcelFileExcel.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.rbnExcelFileExcel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbnExcelFileExcel.Location = New System.Drawing.Point(6, 29)
        Me.rbnExcelFileExcel.Name = "rbnExcelFileExcel"
        Me.rbnExcelFileExcel.Size = New System.Drawing.Size(236, 17)
        Me.rbnExcelFileExcel.TabIndex = 22
        Me.rbnExcelFileExcel.Text = "Excel file using Microsoft.Office.Interop.Excel"
        Me.rbnExcelFileExcel.UseVisualStyleBackColor = True
        '
        'rbnExcelFileOdbc
        '
        Me.rbnExcelFileOdbc.AutoSize = True
        Me.rbnExcelFileOdbc.Checked = True
        Me.rbnExcelFileOdbc.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.rbnExcelFileOdbc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbnExcelFileOdbc.Location = New System.Drawing.Point(6, 6)
        Me.rbnExcelFileOdbc.Name = "rbnExcelFileOdbc"
        Me.rbnExcelFileOdbc.Size = New System.Drawing.Size(133, 17)
        Me.rbnExcelFileOdbc.TabIndex = 24
        Me.rbnExcelFileOdbc.TabStop = True
        Me.rbnExcelFileOdbc.Text = "Excel file using OLEDB"
        Me.rbnExcelFileOdbc.UseVisualStyleBackColor = True
        '
        'tcTab
        '
        Me.tcTab.Controls.Add(Me.tpSingle)
        Me.tcTab.Controls.Add(Me.tpMultiple)
        Me.tcTab.Location = New System.Drawing.Point(12, 12)
        Me.tcTab.Name = "tcTab"
        Me.tcTab.SelectedIndex = 0
        Me.tcTab.Size = New System.Drawing.Size(389, 258)
        Me.tcTab.TabIndex = 25
        '
        'tpSingle
        '
        Me.tpSingle.Controls.Add(Me.rbnExcelFileExcel)
        Me.tpSingle.Controls.Add(Me.rbnExcelFileOdbc)
        Me.tpSingle.Controls.Add(Me.txtExcelFile)
        Me.tpSingle.Controls.Add(Me.rbnTextFiles)
        Me.tpSingle.Controls.Add(Me.ToolExcelFile)
        Me.tpSingle.Controls.Add(Me.lblDxfFile)
        Me.tpSingle.Controls.Add(Me.ToolDxfFile)
        Me.tpSingle.Controls.Add(Me.txtDxfFile)
        Me.tpSingle.Location = New System.Drawing.Point(4, 22)
        Me.tpSingle.Name = "tpSingle"
        Me.tpSingle.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSingle.Size = New System.Drawing.Size(381, 232)
        Me.tpSingle.TabIndex = 0
        Me.tpSingle.Text = "Single"
        Me.tpSingle.UseVisualStyleBackColor = True
        '
        'tpMultiple
        '
        Me.tpMultiple.Controls.Add(Me.lbExcelFiles)
        Me.tpMultiple.Controls.Add(Me.ToolMultipleExcelFile)
        Me.tpMultiple.Controls.Add(Me.rbnMultipleExcelFileExcel)
        Me.tpMultiple.Controls.Add(Me.rbnMultipleExcelFileOdbc)
        Me.tpMultiple.Location = New System.Drawing.Point(4, 22)
        Me.tpMultiple.Name = "tpMultiple"
        Me.tpMultiple.Padding = New System.Windows.Forms.Padding(3)
        Me.tpMultiple.Size = New System.Drawing.Size(381, 232)
        Me.tpMultiple.TabIndex = 1
        Me.tpMultiple.Text = "Multiple"
        Me.tpMultiple.UseVisualStyleBackColor = True
        '
        'lbExcelFiles
        '
        Me.lbExcelFiles.FormattingEnabled = True
        Me.lbExcelFiles.Location = New System.Drawing.Point(6, 52)
        Me.lbExcelFiles.Name = "lbExcelFiles"
        Me.lbExcelFiles.Size = New System.Drawing.Size(339, 173)
        Me.lbExcelFiles.TabIndex = 29
        '
        'ToolMultipleExcelFile
        '
        Me.ToolMultipleExcelFile.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ToolMultipleExcelFile.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolMultipleExcelFile.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolMultipleExcelFile.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolOpenMultipleExcelFile})
        Me.ToolMultipleExcelFile.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolMultipleExcelFile.Location = New System.Drawing.Point(349, 52)
        Me.ToolMultipleExcelFile.Name = "ToolMultipleExcelFile"
        Me.ToolMultipleExcelFile.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolMultipleExcelFile.Size = New System.Drawing.Size(24, 25)
        Me.ToolMultipleExcelFile.TabIndex = 28
        Me.ToolMultipleExcelFile.Text = "ToolStrip1"
        '
        'toolOpenMultipleExcelFile
        '
        Me.toolOpenMultipleExcelFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolOpenMultipleExcelFile.Image = CType(resources.GetObject("toolOpenMultipleExcelFile.Image"), System.Drawing.Image)
        Me.toolOpenMultipleExcelFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOpenMultipleExcelFile.Name = "toolOpenMultipleExcelFile"
        Me.toolOpenMultipleExcelFile.Size = New System.Drawing.Size(22, 20)
        Me.toolOpenMultipleExcelFile.Text = "Výsledkový soubor splaškového průtoku"
        Me.toolOpenMultipleExcelFile.ToolTipText = "Excel files"
        '
        'rbnMultipleExcelFileExcel
        '
        Me.rbnMultipleExcelFileExcel.AutoSize = True
        Me.rbnMultipleExcelFileExcel.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.rbnMultipleExcelFileExcel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbnMultipleExcelFileExcel.Location = New System.Drawing.Point(6, 29)
        Me.rbnMultipleExcelFileExcel.Name = "rbnMultipleExcelFileExcel"
        Me.rbnMultipleExcelFileExcel.Size = New System.Drawing.Size(236, 17)
        Me.rbnMultipleExcelFileExcel.TabIndex = 25
        Me.rbnMultipleExcelFileExcel.Text = "Excel file using Microsoft.Office.Interop.Excel"
        Me.rbnMultipleExcelFileExcel.UseVisualStyleBackColor = True
        '
        'rbnMultipleExcelFileOdbc
        '
        Me.rbnMultipleExcelFileOdbc.AutoSize = True
        Me.rbnMultipleExcelFileOdbc.Checked = True
        Me.rbnMultipleExcelFileOdbc.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.rbnMultipleExcelFileOdbc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbnMultipleExcelFileOdbc.Location = New System.Drawing.Point(6, 6)
        Me.rbnMultipleExcelFileOdbc.Name = "rbnMultipleExcelFileOdbc"
        Me.rbnMultipleExcelFileOdbc.Size = New System.Drawing.Size(133, 17)
        Me.rbnMultipleExcelFileOdbc.TabIndex = 26
        Me.rbnMultipleExcelFileOdbc.TabStop = True
        Me.rbnMultipleExcelFileOdbc.Text = "Excel file using OLEDB"
        Me.rbnMultipleExcelFileOdbc.UseVisualStyleBackColor = True
        '
        'unEdImportZALBETORSewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(411, 317)
        Me.Controls.Add(Me.tcTab)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdImportZALBETORSewer"
        Me.ShowInTaskbar = False
        Me.Text = "Import ZALBETOR sewer survey data"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ToolDxfFile.ResumeLayout(False)
        Me.ToolDxfFile.PerformLayout()
        Me.ToolExcelFile.ResumeLayout(False)
        Me.ToolExcelFile.PerformLayout()
        Me.tcTab.ResumeLayout(False)
        Me.tpSingle.ResumeLayout(False)
        Me.tpSingle.PerformLayout()
        Me.tpMultiple.ResumeLayout(False)
        Me.tpMultiple.PerformLayout()
        Me.ToolMultipleExcelFile.ResumeLayout(False)
        Me.ToolMultipleExcelFile.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents ToolDxfFile As System.Windows.Forms.ToolStrip
    Friend WithEvents toolOpenDxfFile As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtDxfFile As System.Windows.Forms.TextBox
    Friend WithEvents lblDxfFile As System.Windows.Forms.Label
    Friend WithEvents ToolExcelFile As System.Windows.Forms.ToolStrip
    Friend WithEvents toolOpenExcelFile As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtExcelFile As System.Windows.Forms.TextBox
    Friend WithEvents rbnTextFiles As System.Windows.Forms.RadioButton
    Friend WithEvents rbnExcelFileExcel As System.Windows.Forms.RadioButton
    Friend WithEvents rbnExcelFileOdbc As System.Windows.Forms.RadioButton
    Friend WithEvents tcTab As System.Windows.Forms.TabControl
    Friend WithEvents tpSingle As System.Windows.Forms.TabPage
    Friend WithEvents tpMultiple As System.Windows.Forms.TabPage
    Friend WithEvents rbnMultipleExcelFileExcel As System.Windows.Forms.RadioButton
    Friend WithEvents rbnMultipleExcelFileOdbc As System.Windows.Forms.RadioButton
    Friend WithEvents ToolMultipleExcelFile As System.Windows.Forms.ToolStrip
    Friend WithEvents toolOpenMultipleExcelFile As System.Windows.Forms.ToolStripButton
    Friend WithEvents lbExcelFiles As System.Windows.Forms.ListBox

End Class
