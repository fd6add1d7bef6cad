<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdBOBOTSCompare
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(unEdBOBOTSCompare))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ToolExtremPRF = New System.Windows.Forms.ToolStrip()
        Me.toolOpenExtremPRF = New System.Windows.Forms.ToolStripButton()
        Me.txtExtremPRF = New System.Windows.Forms.TextBox()
        Me.lblExtremPRF = New System.Windows.Forms.Label()
        Me.ToolCompareXML = New System.Windows.Forms.ToolStrip()
        Me.toolOpenCompareXML = New System.Windows.Forms.ToolStripButton()
        Me.toolSaveCompareXML = New System.Windows.Forms.ToolStripButton()
        Me.txtCompareXML = New System.Windows.Forms.TextBox()
        Me.lblCompareXML = New System.Windows.Forms.Label()
        Me.gbFiles = New System.Windows.Forms.GroupBox()
        Me.gbItems = New System.Windows.Forms.GroupBox()
        Me.lblEngine = New System.Windows.Forms.Label()
        Me.cbEngine = New System.Windows.Forms.ComboBox()
        Me.gbItem = New System.Windows.Forms.GroupBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.toolSaveItemChanges = New System.Windows.Forms.ToolStripButton()
        Me.lblBasicTSFileName = New System.Windows.Forms.Label()
        Me.ToolBasicTS = New System.Windows.Forms.ToolStrip()
        Me.toolOpenBasicTS = New System.Windows.Forms.ToolStripButton()
        Me.tbComparedTSName = New System.Windows.Forms.TextBox()
        Me.tbBasicTSFileName = New System.Windows.Forms.TextBox()
        Me.lblComparedTSName = New System.Windows.Forms.Label()
        Me.lblComparedTSEnumType = New System.Windows.Forms.Label()
        Me.tbEventStart = New System.Windows.Forms.TextBox()
        Me.lblComparedTSPosition = New System.Windows.Forms.Label()
        Me.lblEventStart = New System.Windows.Forms.Label()
        Me.tbEventEnd = New System.Windows.Forms.TextBox()
        Me.nudComparedTSPosition = New System.Windows.Forms.NumericUpDown()
        Me.lblEventEnd = New System.Windows.Forms.Label()
        Me.cbComparedTSEnumType = New System.Windows.Forms.ComboBox()
        Me.lstItems = New System.Windows.Forms.ListBox()
        Me.btnGraph = New System.Windows.Forms.Button()
        Me.ctxMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxMenuItemNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuItemDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.ToolExtremPRF.SuspendLayout()
        Me.ToolCompareXML.SuspendLayout()
        Me.gbFiles.SuspendLayout()
        Me.gbItems.SuspendLayout()
        Me.gbItem.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.ToolBasicTS.SuspendLayout()
        CType(Me.nudComparedTSPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctxMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnOK, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(336, 385)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50!))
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
        'ToolExtremPRF
        '
        Me.ToolExtremPRF.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ToolExtremPRF.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolExtremPRF.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolExtremPRF.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolOpenExtremPRF})
        Me.ToolExtremPRF.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolExtremPRF.Location = New System.Drawing.Point(416, 29)
        Me.ToolExtremPRF.Name = "ToolExtremPRF"
        Me.ToolExtremPRF.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ToolExtremPRF.Size = New System.Drawing.Size(26, 25)
        Me.ToolExtremPRF.TabIndex = 13
        Me.ToolExtremPRF.Text = "ToolStrip1"
        '
        'toolOpenExtremPRF
        '
        Me.toolOpenExtremPRF.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolOpenExtremPRF.Image = CType(resources.GetObject("toolOpenExtremPRF.Image"), System.Drawing.Image)
        Me.toolOpenExtremPRF.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOpenExtremPRF.Name = "toolOpenExtremPRF"
        Me.toolOpenExtremPRF.Size = New System.Drawing.Size(23, 22)
        Me.toolOpenExtremPRF.Text = "Výsledkový soubor simulace"
        '
        'txtExtremPRF
        '
        Me.txtExtremPRF.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtExtremPRF.Location = New System.Drawing.Point(9, 32)
        Me.txtExtremPRF.Name = "txtExtremPRF"
        Me.txtExtremPRF.Size = New System.Drawing.Size(403, 20)
        Me.txtExtremPRF.TabIndex = 12
        '
        'lblExtremPRF
        '
        Me.lblExtremPRF.AutoSize = True
        Me.lblExtremPRF.Location = New System.Drawing.Point(6, 16)
        Me.lblExtremPRF.Name = "lblExtremPRF"
        Me.lblExtremPRF.Size = New System.Drawing.Size(239, 13)
        Me.lblExtremPRF.TabIndex = 11
        Me.lblExtremPRF.Text = "Výsledkový soubor simulace (porovnávané řady):"
        '
        'ToolCompareXML
        '
        Me.ToolCompareXML.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ToolCompareXML.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolCompareXML.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolCompareXML.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolOpenCompareXML, Me.toolSaveCompareXML})
        Me.ToolCompareXML.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolCompareXML.Location = New System.Drawing.Point(415, 30)
        Me.ToolCompareXML.Name = "ToolCompareXML"
        Me.ToolCompareXML.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ToolCompareXML.Size = New System.Drawing.Size(49, 25)
        Me.ToolCompareXML.TabIndex = 16
        Me.ToolCompareXML.Text = "ToolStrip1"
        '
        'toolOpenCompareXML
        '
        Me.toolOpenCompareXML.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolOpenCompareXML.Image = CType(resources.GetObject("toolOpenCompareXML.Image"), System.Drawing.Image)
        Me.toolOpenCompareXML.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOpenCompareXML.Name = "toolOpenCompareXML"
        Me.toolOpenCompareXML.Size = New System.Drawing.Size(23, 22)
        Me.toolOpenCompareXML.Text = "Soubor definice porovnání časových řad"
        '
        'toolSaveCompareXML
        '
        Me.toolSaveCompareXML.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolSaveCompareXML.Image = CType(resources.GetObject("toolSaveCompareXML.Image"), System.Drawing.Image)
        Me.toolSaveCompareXML.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSaveCompareXML.Name = "toolSaveCompareXML"
        Me.toolSaveCompareXML.Size = New System.Drawing.Size(23, 22)
        Me.toolSaveCompareXML.Text = "Soubor definice porovnání časových řad"
        '
        'txtCompareXML
        '
        Me.txtCompareXML.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCompareXML.Location = New System.Drawing.Point(9, 32)
        Me.txtCompareXML.Name = "txtCompareXML"
        Me.txtCompareXML.Size = New System.Drawing.Size(403, 20)
        Me.txtCompareXML.TabIndex = 15
        '
        'lblCompareXML
        '
        Me.lblCompareXML.AutoSize = True
        Me.lblCompareXML.Location = New System.Drawing.Point(6, 16)
        Me.lblCompareXML.Name = "lblCompareXML"
        Me.lblCompareXML.Size = New System.Drawing.Size(170, 13)
        Me.lblCompareXML.TabIndex = 14
        Me.lblCompareXML.Text = "Definice porovnání (měřené řady):"
        '
        'gbFiles
        '
        Me.gbFiles.Controls.Add(Me.lblExtremPRF)
        Me.gbFiles.Controls.Add(Me.txtExtremPRF)
        Me.gbFiles.Controls.Add(Me.ToolExtremPRF)
        Me.gbFiles.Location = New System.Drawing.Point(12, 315)
        Me.gbFiles.Name = "gbFiles"
        Me.gbFiles.Size = New System.Drawing.Size(470, 62)
        Me.gbFiles.TabIndex = 27
        Me.gbFiles.TabStop = False
        '
        'gbItems
        '
        Me.gbItems.Controls.Add(Me.lblEngine)
        Me.gbItems.Controls.Add(Me.cbEngine)
        Me.gbItems.Controls.Add(Me.gbItem)
        Me.gbItems.Controls.Add(Me.ToolCompareXML)
        Me.gbItems.Controls.Add(Me.txtCompareXML)
        Me.gbItems.Controls.Add(Me.lblCompareXML)
        Me.gbItems.Controls.Add(Me.lstItems)
        Me.gbItems.Location = New System.Drawing.Point(12, 12)
        Me.gbItems.Name = "gbItems"
        Me.gbItems.Size = New System.Drawing.Size(470, 297)
        Me.gbItems.TabIndex = 28
        Me.gbItems.TabStop = False
        '
        'lblEngine
        '
        Me.lblEngine.AutoSize = True
        Me.lblEngine.Location = New System.Drawing.Point(167, 61)
        Me.lblEngine.Name = "lblEngine"
        Me.lblEngine.Size = New System.Drawing.Size(65, 13)
        Me.lblEngine.TabIndex = 14
        Me.lblEngine.Text = "Typ modelu:"
        '
        'cbEngine
        '
        Me.cbEngine.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEngine.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbEngine.FormattingEnabled = True
        Me.cbEngine.Location = New System.Drawing.Point(262, 58)
        Me.cbEngine.Name = "cbEngine"
        Me.cbEngine.Size = New System.Drawing.Size(150, 21)
        Me.cbEngine.TabIndex = 41
        '
        'gbItem
        '
        Me.gbItem.Controls.Add(Me.ToolStrip1)
        Me.gbItem.Controls.Add(Me.lblBasicTSFileName)
        Me.gbItem.Controls.Add(Me.ToolBasicTS)
        Me.gbItem.Controls.Add(Me.tbComparedTSName)
        Me.gbItem.Controls.Add(Me.tbBasicTSFileName)
        Me.gbItem.Controls.Add(Me.lblComparedTSName)
        Me.gbItem.Controls.Add(Me.lblComparedTSEnumType)
        Me.gbItem.Controls.Add(Me.tbEventStart)
        Me.gbItem.Controls.Add(Me.lblComparedTSPosition)
        Me.gbItem.Controls.Add(Me.lblEventStart)
        Me.gbItem.Controls.Add(Me.tbEventEnd)
        Me.gbItem.Controls.Add(Me.nudComparedTSPosition)
        Me.gbItem.Controls.Add(Me.lblEventEnd)
        Me.gbItem.Controls.Add(Me.cbComparedTSEnumType)
        Me.gbItem.Location = New System.Drawing.Point(159, 85)
        Me.gbItem.Name = "gbItem"
        Me.gbItem.Size = New System.Drawing.Size(303, 204)
        Me.gbItem.TabIndex = 46
        Me.gbItem.TabStop = False
        Me.gbItem.Text = "XXX"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolSaveItemChanges})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(272, 174)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ToolStrip1.Size = New System.Drawing.Size(26, 25)
        Me.ToolStrip1.TabIndex = 46
        Me.ToolStrip1.Text = "ToolItem"
        '
        'toolSaveItemChanges
        '
        Me.toolSaveItemChanges.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolSaveItemChanges.Image = CType(resources.GetObject("toolSaveItemChanges.Image"), System.Drawing.Image)
        Me.toolSaveItemChanges.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSaveItemChanges.Name = "toolSaveItemChanges"
        Me.toolSaveItemChanges.Size = New System.Drawing.Size(23, 22)
        Me.toolSaveItemChanges.Text = "Uložit změny v položce"
        '
        'lblBasicTSFileName
        '
        Me.lblBasicTSFileName.AutoSize = True
        Me.lblBasicTSFileName.Location = New System.Drawing.Point(6, 19)
        Me.lblBasicTSFileName.Name = "lblBasicTSFileName"
        Me.lblBasicTSFileName.Size = New System.Drawing.Size(110, 13)
        Me.lblBasicTSFileName.TabIndex = 43
        Me.lblBasicTSFileName.Text = "Měřená časová řada:"
        '
        'ToolBasicTS
        '
        Me.ToolBasicTS.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ToolBasicTS.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolBasicTS.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolBasicTS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolOpenBasicTS})
        Me.ToolBasicTS.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolBasicTS.Location = New System.Drawing.Point(260, 40)
        Me.ToolBasicTS.Name = "ToolBasicTS"
        Me.ToolBasicTS.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ToolBasicTS.Size = New System.Drawing.Size(26, 25)
        Me.ToolBasicTS.TabIndex = 45
        Me.ToolBasicTS.Text = "ToolStrip1"
        '
        'toolOpenBasicTS
        '
        Me.toolOpenBasicTS.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolOpenBasicTS.Image = CType(resources.GetObject("toolOpenBasicTS.Image"), System.Drawing.Image)
        Me.toolOpenBasicTS.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOpenBasicTS.Name = "toolOpenBasicTS"
        Me.toolOpenBasicTS.Size = New System.Drawing.Size(23, 22)
        Me.toolOpenBasicTS.Text = "Soubor naměřené časové řady"
        '
        'tbComparedTSName
        '
        Me.tbComparedTSName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbComparedTSName.Location = New System.Drawing.Point(139, 96)
        Me.tbComparedTSName.Name = "tbComparedTSName"
        Me.tbComparedTSName.Size = New System.Drawing.Size(117, 20)
        Me.tbComparedTSName.TabIndex = 33
        '
        'tbBasicTSFileName
        '
        Me.tbBasicTSFileName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbBasicTSFileName.Location = New System.Drawing.Point(9, 43)
        Me.tbBasicTSFileName.Name = "tbBasicTSFileName"
        Me.tbBasicTSFileName.Size = New System.Drawing.Size(248, 20)
        Me.tbBasicTSFileName.TabIndex = 44
        '
        'lblComparedTSName
        '
        Me.lblComparedTSName.AutoSize = True
        Me.lblComparedTSName.Location = New System.Drawing.Point(5, 98)
        Me.lblComparedTSName.Name = "lblComparedTSName"
        Me.lblComparedTSName.Size = New System.Drawing.Size(79, 13)
        Me.lblComparedTSName.TabIndex = 32
        Me.lblComparedTSName.Text = "Název objektu:"
        '
        'lblComparedTSEnumType
        '
        Me.lblComparedTSEnumType.AutoSize = True
        Me.lblComparedTSEnumType.Location = New System.Drawing.Point(5, 72)
        Me.lblComparedTSEnumType.Name = "lblComparedTSEnumType"
        Me.lblComparedTSEnumType.Size = New System.Drawing.Size(52, 13)
        Me.lblComparedTSEnumType.TabIndex = 34
        Me.lblComparedTSEnumType.Text = "Typ řady:"
        '
        'tbEventStart
        '
        Me.tbEventStart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbEventStart.Location = New System.Drawing.Point(140, 148)
        Me.tbEventStart.Name = "tbEventStart"
        Me.tbEventStart.Size = New System.Drawing.Size(117, 20)
        Me.tbEventStart.TabIndex = 37
        '
        'lblComparedTSPosition
        '
        Me.lblComparedTSPosition.AutoSize = True
        Me.lblComparedTSPosition.Location = New System.Drawing.Point(6, 124)
        Me.lblComparedTSPosition.Name = "lblComparedTSPosition"
        Me.lblComparedTSPosition.Size = New System.Drawing.Size(107, 13)
        Me.lblComparedTSPosition.TabIndex = 42
        Me.lblComparedTSPosition.Text = "Pozice řady (v gridu):"
        '
        'lblEventStart
        '
        Me.lblEventStart.AutoSize = True
        Me.lblEventStart.Location = New System.Drawing.Point(6, 150)
        Me.lblEventStart.Name = "lblEventStart"
        Me.lblEventStart.Size = New System.Drawing.Size(86, 13)
        Me.lblEventStart.TabIndex = 36
        Me.lblEventStart.Text = "Začátek události"
        '
        'tbEventEnd
        '
        Me.tbEventEnd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbEventEnd.Location = New System.Drawing.Point(140, 174)
        Me.tbEventEnd.Name = "tbEventEnd"
        Me.tbEventEnd.Size = New System.Drawing.Size(117, 20)
        Me.tbEventEnd.TabIndex = 39
        '
        'nudComparedTSPosition
        '
        Me.nudComparedTSPosition.Location = New System.Drawing.Point(140, 122)
        Me.nudComparedTSPosition.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudComparedTSPosition.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudComparedTSPosition.Name = "nudComparedTSPosition"
        Me.nudComparedTSPosition.Size = New System.Drawing.Size(116, 20)
        Me.nudComparedTSPosition.TabIndex = 41
        Me.nudComparedTSPosition.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblEventEnd
        '
        Me.lblEventEnd.AutoSize = True
        Me.lblEventEnd.Location = New System.Drawing.Point(6, 176)
        Me.lblEventEnd.Name = "lblEventEnd"
        Me.lblEventEnd.Size = New System.Drawing.Size(80, 13)
        Me.lblEventEnd.TabIndex = 38
        Me.lblEventEnd.Text = "Konec události:"
        '
        'cbComparedTSEnumType
        '
        Me.cbComparedTSEnumType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbComparedTSEnumType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbComparedTSEnumType.FormattingEnabled = True
        Me.cbComparedTSEnumType.Location = New System.Drawing.Point(103, 69)
        Me.cbComparedTSEnumType.Name = "cbComparedTSEnumType"
        Me.cbComparedTSEnumType.Size = New System.Drawing.Size(153, 21)
        Me.cbComparedTSEnumType.TabIndex = 40
        '
        'lstItems
        '
        Me.lstItems.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstItems.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstItems.FormattingEnabled = True
        Me.lstItems.ItemHeight = 20
        Me.lstItems.Location = New System.Drawing.Point(8, 66)
        Me.lstItems.Name = "lstItems"
        Me.lstItems.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstItems.Size = New System.Drawing.Size(147, 222)
        Me.lstItems.TabIndex = 29
        '
        'btnGraph
        '
        Me.btnGraph.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnGraph.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGraph.Location = New System.Drawing.Point(129, 388)
        Me.btnGraph.Name = "btnGraph"
        Me.btnGraph.Size = New System.Drawing.Size(158, 23)
        Me.btnGraph.TabIndex = 29
        Me.btnGraph.Text = "Zobrazit vybraná data"
        '
        'ctxMenuStrip
        '
        Me.ctxMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxMenuItemNew, Me.ctxMenuItemDelete})
        Me.ctxMenuStrip.Name = "ctxMenuStrip"
        Me.ctxMenuStrip.Size = New System.Drawing.Size(211, 48)
        '
        'ctxMenuItemNew
        '
        Me.ctxMenuItemNew.Name = "ctxMenuItemNew"
        Me.ctxMenuItemNew.Size = New System.Drawing.Size(210, 22)
        Me.ctxMenuItemNew.Text = "Nová položka"
        '
        'ctxMenuItemDelete
        '
        Me.ctxMenuItemDelete.Name = "ctxMenuItemDelete"
        Me.ctxMenuItemDelete.Size = New System.Drawing.Size(210, 22)
        Me.ctxMenuItemDelete.Text = "Smazat vybranou položku"
        '
        'unEdBOBOTSCompare
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(494, 426)
        Me.Controls.Add(Me.btnGraph)
        Me.Controls.Add(Me.gbItems)
        Me.Controls.Add(Me.gbFiles)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdBOBOTSCompare"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Porovnání časových řad (monitoring x simulace)"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ToolExtremPRF.ResumeLayout(False)
        Me.ToolExtremPRF.PerformLayout()
        Me.ToolCompareXML.ResumeLayout(False)
        Me.ToolCompareXML.PerformLayout()
        Me.gbFiles.ResumeLayout(False)
        Me.gbFiles.PerformLayout()
        Me.gbItems.ResumeLayout(False)
        Me.gbItems.PerformLayout()
        Me.gbItem.ResumeLayout(False)
        Me.gbItem.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ToolBasicTS.ResumeLayout(False)
        Me.ToolBasicTS.PerformLayout()
        CType(Me.nudComparedTSPosition, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctxMenuStrip.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ToolExtremPRF As System.Windows.Forms.ToolStrip
    Friend WithEvents toolOpenExtremPRF As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtExtremPRF As System.Windows.Forms.TextBox
    Friend WithEvents lblExtremPRF As System.Windows.Forms.Label
    Friend WithEvents ToolCompareXML As System.Windows.Forms.ToolStrip
    Friend WithEvents toolOpenCompareXML As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtCompareXML As System.Windows.Forms.TextBox
    Friend WithEvents lblCompareXML As System.Windows.Forms.Label
    Friend WithEvents gbFiles As System.Windows.Forms.GroupBox
    Friend WithEvents gbItems As System.Windows.Forms.GroupBox
    Friend WithEvents lstItems As System.Windows.Forms.ListBox
    Friend WithEvents lblEventEnd As System.Windows.Forms.Label
    Friend WithEvents tbEventEnd As System.Windows.Forms.TextBox
    Friend WithEvents lblEventStart As System.Windows.Forms.Label
    Friend WithEvents tbEventStart As System.Windows.Forms.TextBox
    Friend WithEvents lblComparedTSEnumType As System.Windows.Forms.Label
    Friend WithEvents lblComparedTSName As System.Windows.Forms.Label
    Friend WithEvents tbComparedTSName As System.Windows.Forms.TextBox
    Friend WithEvents lblComparedTSPosition As System.Windows.Forms.Label
    Friend WithEvents nudComparedTSPosition As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbComparedTSEnumType As System.Windows.Forms.ComboBox
    Friend WithEvents ToolBasicTS As System.Windows.Forms.ToolStrip
    Friend WithEvents toolOpenBasicTS As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbBasicTSFileName As System.Windows.Forms.TextBox
    Friend WithEvents lblBasicTSFileName As System.Windows.Forms.Label
    Friend WithEvents toolSaveCompareXML As System.Windows.Forms.ToolStripButton
    Friend WithEvents gbItem As System.Windows.Forms.GroupBox
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents toolSaveItemChanges As System.Windows.Forms.ToolStripButton
    Friend WithEvents cbEngine As System.Windows.Forms.ComboBox
    Friend WithEvents lblEngine As System.Windows.Forms.Label
    Friend WithEvents btnGraph As System.Windows.Forms.Button
    Friend WithEvents ctxMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxMenuItemNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuItemDelete As System.Windows.Forms.ToolStripMenuItem
End Class
