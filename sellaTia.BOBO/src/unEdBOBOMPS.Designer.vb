<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdBOBOMPS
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(unEdBOBOMPS))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnShow = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnRunOverloading = New System.Windows.Forms.Button()
        Me.tcTab = New System.Windows.Forms.TabControl()
        Me.tbOverloading = New System.Windows.Forms.TabPage()
        Me.gbEvaluationMethod = New System.Windows.Forms.GroupBox()
        Me.cbWeirPump = New System.Windows.Forms.CheckBox()
        Me.rbMultipleEvents = New System.Windows.Forms.RadioButton()
        Me.cbMultipleEvents = New System.Windows.Forms.ComboBox()
        Me.rbSingleEvent = New System.Windows.Forms.RadioButton()
        Me.cbSingleEvent = New System.Windows.Forms.ComboBox()
        Me.gbSetOfValues = New System.Windows.Forms.GroupBox()
        Me.ToolSetOfValues = New System.Windows.Forms.ToolStrip()
        Me.toolSetOfValuesFile = New System.Windows.Forms.ToolStripButton()
        Me.txtSetOfValuesFile = New System.Windows.Forms.TextBox()
        Me.gbRegions = New System.Windows.Forms.GroupBox()
        Me.cbRegions = New System.Windows.Forms.ComboBox()
        Me.rbRegionMany = New System.Windows.Forms.RadioButton()
        Me.rbRegionOne = New System.Windows.Forms.RadioButton()
        Me.tbResultFiles = New System.Windows.Forms.TabPage()
        Me.ToolResultsPRF = New System.Windows.Forms.ToolStrip()
        Me.toolOpenExtremPRF = New System.Windows.Forms.ToolStripButton()
        Me.toolRemoveExtremPRF = New System.Windows.Forms.ToolStripButton()
        Me.lstExtremPRF = New System.Windows.Forms.ListBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tcTab.SuspendLayout()
        Me.tbOverloading.SuspendLayout()
        Me.gbEvaluationMethod.SuspendLayout()
        Me.gbSetOfValues.SuspendLayout()
        Me.ToolSetOfValues.SuspendLayout()
        Me.gbRegions.SuspendLayout()
        Me.tbResultFiles.SuspendLayout()
        Me.ToolResultsPRF.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 57.14286!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 42.85714!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 77.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnShow, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnRunOverloading, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(16, 275)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(377, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'btnShow
        '
        Me.btnShow.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnShow.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnShow.Location = New System.Drawing.Point(3, 3)
        Me.btnShow.Name = "btnShow"
        Me.btnShow.Size = New System.Drawing.Size(165, 23)
        Me.btnShow.TabIndex = 3
        Me.btnShow.Text = "Zobrazit vyhodnocená data"
        Me.btnShow.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(304, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(67, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Zavřít"
        '
        'btnRunOverloading
        '
        Me.btnRunOverloading.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnRunOverloading.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRunOverloading.Location = New System.Drawing.Point(174, 3)
        Me.btnRunOverloading.Name = "btnRunOverloading"
        Me.btnRunOverloading.Size = New System.Drawing.Size(122, 23)
        Me.btnRunOverloading.TabIndex = 15
        Me.btnRunOverloading.Text = "Spustit vyhodnocení"
        '
        'tcTab
        '
        Me.tcTab.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tcTab.Controls.Add(Me.tbOverloading)
        Me.tcTab.Controls.Add(Me.tbResultFiles)
        Me.tcTab.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.tcTab.ItemSize = New System.Drawing.Size(86, 20)
        Me.tcTab.Location = New System.Drawing.Point(12, 12)
        Me.tcTab.Name = "tcTab"
        Me.tcTab.SelectedIndex = 0
        Me.tcTab.Size = New System.Drawing.Size(386, 261)
        Me.tcTab.TabIndex = 2
        '
        'tbOverloading
        '
        Me.tbOverloading.Controls.Add(Me.gbEvaluationMethod)
        Me.tbOverloading.Controls.Add(Me.gbSetOfValues)
        Me.tbOverloading.Controls.Add(Me.gbRegions)
        Me.tbOverloading.Location = New System.Drawing.Point(4, 24)
        Me.tbOverloading.Name = "tbOverloading"
        Me.tbOverloading.Size = New System.Drawing.Size(378, 233)
        Me.tbOverloading.TabIndex = 2
        Me.tbOverloading.Text = "Výpočet přetížení sítě"
        Me.tbOverloading.UseVisualStyleBackColor = True
        '
        'gbEvaluationMethod
        '
        Me.gbEvaluationMethod.Controls.Add(Me.cbWeirPump)
        Me.gbEvaluationMethod.Controls.Add(Me.rbMultipleEvents)
        Me.gbEvaluationMethod.Controls.Add(Me.cbMultipleEvents)
        Me.gbEvaluationMethod.Controls.Add(Me.rbSingleEvent)
        Me.gbEvaluationMethod.Controls.Add(Me.cbSingleEvent)
        Me.gbEvaluationMethod.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.gbEvaluationMethod.Location = New System.Drawing.Point(0, 131)
        Me.gbEvaluationMethod.Name = "gbEvaluationMethod"
        Me.gbEvaluationMethod.Size = New System.Drawing.Size(378, 101)
        Me.gbEvaluationMethod.TabIndex = 10
        Me.gbEvaluationMethod.TabStop = False
        Me.gbEvaluationMethod.Text = "Způsob výpočtu"
        '
        'cbWeirPump
        '
        Me.cbWeirPump.AutoSize = True
        Me.cbWeirPump.Location = New System.Drawing.Point(12, 75)
        Me.cbWeirPump.Name = "cbWeirPump"
        Me.cbWeirPump.Size = New System.Drawing.Size(164, 17)
        Me.cbWeirPump.TabIndex = 14
        Me.cbWeirPump.Text = "Včetně vyhodnocení objektů"
        Me.cbWeirPump.UseVisualStyleBackColor = True
        '
        'rbMultipleEvents
        '
        Me.rbMultipleEvents.AutoSize = True
        Me.rbMultipleEvents.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbMultipleEvents.Location = New System.Drawing.Point(12, 47)
        Me.rbMultipleEvents.Name = "rbMultipleEvents"
        Me.rbMultipleEvents.Size = New System.Drawing.Size(88, 17)
        Me.rbMultipleEvents.TabIndex = 13
        Me.rbMultipleEvents.TabStop = True
        Me.rbMultipleEvents.Text = "Více událostí"
        Me.rbMultipleEvents.UseVisualStyleBackColor = True
        '
        'cbMultipleEvents
        '
        Me.cbMultipleEvents.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMultipleEvents.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbMultipleEvents.FormattingEnabled = True
        Me.cbMultipleEvents.Location = New System.Drawing.Point(179, 46)
        Me.cbMultipleEvents.Name = "cbMultipleEvents"
        Me.cbMultipleEvents.Size = New System.Drawing.Size(189, 21)
        Me.cbMultipleEvents.TabIndex = 12
        '
        'rbSingleEvent
        '
        Me.rbSingleEvent.AutoSize = True
        Me.rbSingleEvent.Checked = True
        Me.rbSingleEvent.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSingleEvent.Location = New System.Drawing.Point(12, 20)
        Me.rbSingleEvent.Name = "rbSingleEvent"
        Me.rbSingleEvent.Size = New System.Drawing.Size(161, 17)
        Me.rbSingleEvent.TabIndex = 11
        Me.rbSingleEvent.TabStop = True
        Me.rbSingleEvent.Text = "Samostatná extrémní událost"
        Me.rbSingleEvent.UseVisualStyleBackColor = True
        '
        'cbSingleEvent
        '
        Me.cbSingleEvent.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSingleEvent.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbSingleEvent.FormattingEnabled = True
        Me.cbSingleEvent.Location = New System.Drawing.Point(179, 19)
        Me.cbSingleEvent.Name = "cbSingleEvent"
        Me.cbSingleEvent.Size = New System.Drawing.Size(189, 21)
        Me.cbSingleEvent.TabIndex = 10
        '
        'gbSetOfValues
        '
        Me.gbSetOfValues.Controls.Add(Me.ToolSetOfValues)
        Me.gbSetOfValues.Controls.Add(Me.txtSetOfValuesFile)
        Me.gbSetOfValues.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.gbSetOfValues.Location = New System.Drawing.Point(0, 75)
        Me.gbSetOfValues.Name = "gbSetOfValues"
        Me.gbSetOfValues.Size = New System.Drawing.Size(378, 50)
        Me.gbSetOfValues.TabIndex = 7
        Me.gbSetOfValues.TabStop = False
        Me.gbSetOfValues.Text = "Sestava hodnot pro výpočet přetížení"
        '
        'ToolSetOfValues
        '
        Me.ToolSetOfValues.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ToolSetOfValues.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolSetOfValues.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolSetOfValues.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolSetOfValuesFile})
        Me.ToolSetOfValues.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolSetOfValues.Location = New System.Drawing.Point(346, 18)
        Me.ToolSetOfValues.Name = "ToolSetOfValues"
        Me.ToolSetOfValues.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolSetOfValues.Size = New System.Drawing.Size(24, 25)
        Me.ToolSetOfValues.TabIndex = 8
        Me.ToolSetOfValues.Text = "ToolStrip1"
        '
        'toolSetOfValuesFile
        '
        Me.toolSetOfValuesFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolSetOfValuesFile.Image = CType(resources.GetObject("toolSetOfValuesFile.Image"), System.Drawing.Image)
        Me.toolSetOfValuesFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSetOfValuesFile.Name = "toolSetOfValuesFile"
        Me.toolSetOfValuesFile.Size = New System.Drawing.Size(22, 20)
        Me.toolSetOfValuesFile.Text = "Výsledkový soubor splaškového průtoku"
        '
        'txtSetOfValuesFile
        '
        Me.txtSetOfValuesFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSetOfValuesFile.Location = New System.Drawing.Point(12, 19)
        Me.txtSetOfValuesFile.Name = "txtSetOfValuesFile"
        Me.txtSetOfValuesFile.Size = New System.Drawing.Size(326, 20)
        Me.txtSetOfValuesFile.TabIndex = 7
        '
        'gbRegions
        '
        Me.gbRegions.Controls.Add(Me.cbRegions)
        Me.gbRegions.Controls.Add(Me.rbRegionMany)
        Me.gbRegions.Controls.Add(Me.rbRegionOne)
        Me.gbRegions.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.gbRegions.Location = New System.Drawing.Point(0, 3)
        Me.gbRegions.Name = "gbRegions"
        Me.gbRegions.Size = New System.Drawing.Size(378, 66)
        Me.gbRegions.TabIndex = 0
        Me.gbRegions.TabStop = False
        Me.gbRegions.Text = "Oblasti vyhodnocení"
        '
        'cbRegions
        '
        Me.cbRegions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbRegions.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbRegions.FormattingEnabled = True
        Me.cbRegions.Location = New System.Drawing.Point(239, 18)
        Me.cbRegions.Name = "cbRegions"
        Me.cbRegions.Size = New System.Drawing.Size(129, 21)
        Me.cbRegions.TabIndex = 2
        '
        'rbRegionMany
        '
        Me.rbRegionMany.AutoSize = True
        Me.rbRegionMany.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbRegionMany.Location = New System.Drawing.Point(12, 19)
        Me.rbRegionMany.Name = "rbRegionMany"
        Me.rbRegionMany.Size = New System.Drawing.Size(227, 17)
        Me.rbRegionMany.TabIndex = 1
        Me.rbRegionMany.Text = "Vybrané oblasti jsou definovány ve sloupci:"
        Me.rbRegionMany.UseVisualStyleBackColor = True
        '
        'rbRegionOne
        '
        Me.rbRegionOne.AutoSize = True
        Me.rbRegionOne.Checked = True
        Me.rbRegionOne.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbRegionOne.Location = New System.Drawing.Point(12, 42)
        Me.rbRegionOne.Name = "rbRegionOne"
        Me.rbRegionOne.Size = New System.Drawing.Size(150, 17)
        Me.rbRegionOne.TabIndex = 0
        Me.rbRegionOne.TabStop = True
        Me.rbRegionOne.Text = "Celý system je jedna oblast"
        Me.rbRegionOne.UseVisualStyleBackColor = True
        '
        'tbResultFiles
        '
        Me.tbResultFiles.Controls.Add(Me.ToolResultsPRF)
        Me.tbResultFiles.Controls.Add(Me.lstExtremPRF)
        Me.tbResultFiles.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tbResultFiles.Location = New System.Drawing.Point(4, 24)
        Me.tbResultFiles.Name = "tbResultFiles"
        Me.tbResultFiles.Padding = New System.Windows.Forms.Padding(3)
        Me.tbResultFiles.Size = New System.Drawing.Size(378, 233)
        Me.tbResultFiles.TabIndex = 0
        Me.tbResultFiles.Text = "Výsledkové soubory"
        Me.tbResultFiles.UseVisualStyleBackColor = True
        '
        'ToolResultsPRF
        '
        Me.ToolResultsPRF.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ToolResultsPRF.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolResultsPRF.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolResultsPRF.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolOpenExtremPRF, Me.toolRemoveExtremPRF})
        Me.ToolResultsPRF.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolResultsPRF.Location = New System.Drawing.Point(346, 0)
        Me.ToolResultsPRF.Name = "ToolResultsPRF"
        Me.ToolResultsPRF.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolResultsPRF.Size = New System.Drawing.Size(24, 48)
        Me.ToolResultsPRF.TabIndex = 5
        Me.ToolResultsPRF.Text = "ToolStrip1"
        '
        'toolOpenExtremPRF
        '
        Me.toolOpenExtremPRF.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolOpenExtremPRF.Image = CType(resources.GetObject("toolOpenExtremPRF.Image"), System.Drawing.Image)
        Me.toolOpenExtremPRF.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOpenExtremPRF.Name = "toolOpenExtremPRF"
        Me.toolOpenExtremPRF.Size = New System.Drawing.Size(22, 20)
        Me.toolOpenExtremPRF.Text = "Přidat výsledkové soubory"
        '
        'toolRemoveExtremPRF
        '
        Me.toolRemoveExtremPRF.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolRemoveExtremPRF.Image = CType(resources.GetObject("toolRemoveExtremPRF.Image"), System.Drawing.Image)
        Me.toolRemoveExtremPRF.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolRemoveExtremPRF.Name = "toolRemoveExtremPRF"
        Me.toolRemoveExtremPRF.Size = New System.Drawing.Size(22, 20)
        Me.toolRemoveExtremPRF.Text = "Odebrat vybrané"
        '
        'lstExtremPRF
        '
        Me.lstExtremPRF.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstExtremPRF.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstExtremPRF.FormattingEnabled = True
        Me.lstExtremPRF.ItemHeight = 20
        Me.lstExtremPRF.Location = New System.Drawing.Point(0, 0)
        Me.lstExtremPRF.Name = "lstExtremPRF"
        Me.lstExtremPRF.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstExtremPRF.Size = New System.Drawing.Size(340, 222)
        Me.lstExtremPRF.TabIndex = 0
        '
        'unEdBOBOMPS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(405, 316)
        Me.Controls.Add(Me.tcTab)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdBOBOMPS"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Vyhodnocení přetížení sítě"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.tcTab.ResumeLayout(False)
        Me.tbOverloading.ResumeLayout(False)
        Me.gbEvaluationMethod.ResumeLayout(False)
        Me.gbEvaluationMethod.PerformLayout()
        Me.gbSetOfValues.ResumeLayout(False)
        Me.gbSetOfValues.PerformLayout()
        Me.ToolSetOfValues.ResumeLayout(False)
        Me.ToolSetOfValues.PerformLayout()
        Me.gbRegions.ResumeLayout(False)
        Me.gbRegions.PerformLayout()
        Me.tbResultFiles.ResumeLayout(False)
        Me.tbResultFiles.PerformLayout()
        Me.ToolResultsPRF.ResumeLayout(False)
        Me.ToolResultsPRF.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tcTab As System.Windows.Forms.TabControl
    Friend WithEvents tbResultFiles As System.Windows.Forms.TabPage
    Friend WithEvents lstExtremPRF As System.Windows.Forms.ListBox
    Friend WithEvents tbOverloading As System.Windows.Forms.TabPage
    Friend WithEvents ToolResultsPRF As System.Windows.Forms.ToolStrip
    Friend WithEvents toolOpenExtremPRF As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolRemoveExtremPRF As System.Windows.Forms.ToolStripButton
    Friend WithEvents gbRegions As System.Windows.Forms.GroupBox
    Friend WithEvents rbRegionMany As System.Windows.Forms.RadioButton
    Friend WithEvents rbRegionOne As System.Windows.Forms.RadioButton
    Friend WithEvents cbRegions As System.Windows.Forms.ComboBox
    Friend WithEvents gbSetOfValues As System.Windows.Forms.GroupBox
    Friend WithEvents ToolSetOfValues As System.Windows.Forms.ToolStrip
    Friend WithEvents toolSetOfValuesFile As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtSetOfValuesFile As System.Windows.Forms.TextBox
    Friend WithEvents gbEvaluationMethod As System.Windows.Forms.GroupBox
    Friend WithEvents rbSingleEvent As System.Windows.Forms.RadioButton
    Friend WithEvents cbSingleEvent As System.Windows.Forms.ComboBox
    Friend WithEvents rbMultipleEvents As System.Windows.Forms.RadioButton
    Friend WithEvents cbMultipleEvents As System.Windows.Forms.ComboBox
    Friend WithEvents btnShow As System.Windows.Forms.Button
    Friend WithEvents btnRunOverloading As System.Windows.Forms.Button
    Friend WithEvents cbWeirPump As System.Windows.Forms.CheckBox
End Class
