<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sellaTiaObvebexLongProf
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(sellaTiaObvebexLongProf))
        Me.picPic = New System.Windows.Forms.PictureBox()
        Me.tStrip = New System.Windows.Forms.ToolStrip()
        Me.toolStationing = New System.Windows.Forms.ToolStripButton()
        Me.toolSelection = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolSewer = New System.Windows.Forms.ToolStripButton()
        Me.toolToTable = New System.Windows.Forms.ToolStripButton()
        Me.toolToMemory = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolLineUp = New System.Windows.Forms.ToolStripButton()
        Me.toolUniformSlope = New System.Windows.Forms.ToolStripButton()
        Me.toolAlignUp = New System.Windows.Forms.ToolStripButton()
        Me.toolAlignDown = New System.Windows.Forms.ToolStripButton()
        Me.toolMoveUp = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolLabelLongLatScale = New System.Windows.Forms.ToolStripLabel()
        Me.toolLongLatScale = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolLabelGrid = New System.Windows.Forms.ToolStripLabel()
        Me.toolComboBoxGrid = New System.Windows.Forms.ToolStripComboBox()
        Me.sStrip = New System.Windows.Forms.StatusStrip()
        Me.status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stationing = New System.Windows.Forms.ToolStripStatusLabel()
        Me.elevation = New System.Windows.Forms.ToolStripStatusLabel()
        Me.panCon = New System.Windows.Forms.Panel()
        Me.chbEnd = New System.Windows.Forms.CheckBox()
        Me.chbStart = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblSlope = New System.Windows.Forms.Label()
        Me.txtSlope = New System.Windows.Forms.TextBox()
        Me.lblFunction = New System.Windows.Forms.Label()
        Me.lblEnd = New System.Windows.Forms.Label()
        Me.cbEnd = New System.Windows.Forms.ComboBox()
        Me.lblStart = New System.Windows.Forms.Label()
        Me.cbStart = New System.Windows.Forms.ComboBox()
        CType(Me.picPic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tStrip.SuspendLayout()
        Me.sStrip.SuspendLayout()
        Me.panCon.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'picPic
        '
        Me.picPic.Location = New System.Drawing.Point(29, 51)
        Me.picPic.Name = "picPic"
        Me.picPic.Size = New System.Drawing.Size(543, 301)
        Me.picPic.TabIndex = 5
        Me.picPic.TabStop = False
        '
        'tStrip
        '
        Me.tStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolStationing, Me.toolSelection, Me.ToolStripSeparator1, Me.toolSewer, Me.toolToTable, Me.toolToMemory, Me.ToolStripSeparator2, Me.toolLineUp, Me.toolUniformSlope, Me.toolAlignUp, Me.toolAlignDown, Me.toolMoveUp, Me.ToolStripSeparator3, Me.toolLabelLongLatScale, Me.toolLongLatScale, Me.ToolStripSeparator4, Me.toolLabelGrid, Me.toolComboBoxGrid})
        Me.tStrip.Location = New System.Drawing.Point(0, 0)
        Me.tStrip.Name = "tStrip"
        Me.tStrip.Size = New System.Drawing.Size(654, 25)
        Me.tStrip.TabIndex = 0
        Me.tStrip.Text = "ToolStrip1"
        '
        'toolStationing
        '
        Me.toolStationing.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.toolStationing.Image = CType(resources.GetObject("toolStationing.Image"), System.Drawing.Image)
        Me.toolStationing.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStationing.Name = "toolStationing"
        Me.toolStationing.Size = New System.Drawing.Size(59, 22)
        Me.toolStationing.Text = "Staničení"
        Me.toolStationing.ToolTipText = "Zapsat staničení"
        '
        'toolSelection
        '
        Me.toolSelection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolSelection.Image = CType(resources.GetObject("toolSelection.Image"), System.Drawing.Image)
        Me.toolSelection.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSelection.Name = "toolSelection"
        Me.toolSelection.Size = New System.Drawing.Size(23, 22)
        Me.toolSelection.ToolTipText = "Vybrat data v podélném profilu"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'toolSewer
        '
        Me.toolSewer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolSewer.Image = CType(resources.GetObject("toolSewer.Image"), System.Drawing.Image)
        Me.toolSewer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSewer.Name = "toolSewer"
        Me.toolSewer.Size = New System.Drawing.Size(23, 22)
        Me.toolSewer.Text = "WINPLAN"
        Me.toolSewer.ToolTipText = "Do PPKan (WINPLAN)"
        '
        'toolToTable
        '
        Me.toolToTable.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolToTable.Image = CType(resources.GetObject("toolToTable.Image"), System.Drawing.Image)
        Me.toolToTable.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolToTable.Name = "toolToTable"
        Me.toolToTable.Size = New System.Drawing.Size(23, 22)
        Me.toolToTable.Text = "Tabulka"
        Me.toolToTable.ToolTipText = "Do tabulky (staničení, hladina vody)"
        '
        'toolToMemory
        '
        Me.toolToMemory.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolToMemory.Image = CType(resources.GetObject("toolToMemory.Image"), System.Drawing.Image)
        Me.toolToMemory.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolToMemory.Name = "toolToMemory"
        Me.toolToMemory.Size = New System.Drawing.Size(23, 22)
        Me.toolToMemory.Text = "Schránka"
        Me.toolToMemory.ToolTipText = "Do schránky"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'toolLineUp
        '
        Me.toolLineUp.CheckOnClick = True
        Me.toolLineUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolLineUp.DoubleClickEnabled = True
        Me.toolLineUp.Image = CType(resources.GetObject("toolLineUp.Image"), System.Drawing.Image)
        Me.toolLineUp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolLineUp.Name = "toolLineUp"
        Me.toolLineUp.Size = New System.Drawing.Size(23, 22)
        Me.toolLineUp.Text = "Vyrovnat sklon"
        '
        'toolUniformSlope
        '
        Me.toolUniformSlope.CheckOnClick = True
        Me.toolUniformSlope.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolUniformSlope.DoubleClickEnabled = True
        Me.toolUniformSlope.Image = CType(resources.GetObject("toolUniformSlope.Image"), System.Drawing.Image)
        Me.toolUniformSlope.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolUniformSlope.Name = "toolUniformSlope"
        Me.toolUniformSlope.Size = New System.Drawing.Size(23, 22)
        Me.toolUniformSlope.Text = "Jednotný sklon"
        '
        'toolAlignUp
        '
        Me.toolAlignUp.CheckOnClick = True
        Me.toolAlignUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolAlignUp.DoubleClickEnabled = True
        Me.toolAlignUp.Image = CType(resources.GetObject("toolAlignUp.Image"), System.Drawing.Image)
        Me.toolAlignUp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolAlignUp.Name = "toolAlignUp"
        Me.toolAlignUp.Size = New System.Drawing.Size(23, 22)
        Me.toolAlignUp.Text = "Vyrovnat sklon vzhůru"
        '
        'toolAlignDown
        '
        Me.toolAlignDown.CheckOnClick = True
        Me.toolAlignDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolAlignDown.Image = CType(resources.GetObject("toolAlignDown.Image"), System.Drawing.Image)
        Me.toolAlignDown.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolAlignDown.Name = "toolAlignDown"
        Me.toolAlignDown.Size = New System.Drawing.Size(23, 22)
        Me.toolAlignDown.Text = "Vyrovnat sklon dolů"
        '
        'toolMoveUp
        '
        Me.toolMoveUp.CheckOnClick = True
        Me.toolMoveUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolMoveUp.Image = CType(resources.GetObject("toolMoveUp.Image"), System.Drawing.Image)
        Me.toolMoveUp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolMoveUp.Name = "toolMoveUp"
        Me.toolMoveUp.Size = New System.Drawing.Size(23, 22)
        Me.toolMoveUp.Text = "Vertikální posun"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'toolLabelLongLatScale
        '
        Me.toolLabelLongLatScale.Name = "toolLabelLongLatScale"
        Me.toolLabelLongLatScale.Size = New System.Drawing.Size(51, 22)
        Me.toolLabelLongLatScale.Text = "Měřítko:"
        Me.toolLabelLongLatScale.ToolTipText = "Poměr měřítek zobrazení (např. 1:1000 / 1:100 = 10)"
        '
        'toolLongLatScale
        '
        Me.toolLongLatScale.Name = "toolLongLatScale"
        Me.toolLongLatScale.Size = New System.Drawing.Size(40, 25)
        Me.toolLongLatScale.Text = "20"
        Me.toolLongLatScale.TextBoxTextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'toolLabelGrid
        '
        Me.toolLabelGrid.Name = "toolLabelGrid"
        Me.toolLabelGrid.Size = New System.Drawing.Size(45, 22)
        Me.toolLabelGrid.Text = "Mřížka:"
        '
        'toolComboBoxGrid
        '
        Me.toolComboBoxGrid.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.toolComboBoxGrid.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.toolComboBoxGrid.Name = "toolComboBoxGrid"
        Me.toolComboBoxGrid.Size = New System.Drawing.Size(121, 25)
        '
        'sStrip
        '
        Me.sStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.status, Me.stationing, Me.elevation})
        Me.sStrip.Location = New System.Drawing.Point(0, 387)
        Me.sStrip.Name = "sStrip"
        Me.sStrip.Size = New System.Drawing.Size(654, 22)
        Me.sStrip.TabIndex = 2
        Me.sStrip.Text = "StatusStrip1"
        '
        'status
        '
        Me.status.AutoSize = False
        Me.status.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.status.Name = "status"
        Me.status.Size = New System.Drawing.Size(100, 17)
        Me.status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'stationing
        '
        Me.stationing.AutoSize = False
        Me.stationing.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.stationing.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.stationing.Name = "stationing"
        Me.stationing.Size = New System.Drawing.Size(80, 17)
        '
        'elevation
        '
        Me.elevation.AutoSize = False
        Me.elevation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.elevation.Name = "elevation"
        Me.elevation.Size = New System.Drawing.Size(100, 17)
        '
        'panCon
        '
        Me.panCon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panCon.Controls.Add(Me.chbEnd)
        Me.panCon.Controls.Add(Me.chbStart)
        Me.panCon.Controls.Add(Me.TableLayoutPanel1)
        Me.panCon.Controls.Add(Me.lblSlope)
        Me.panCon.Controls.Add(Me.txtSlope)
        Me.panCon.Controls.Add(Me.lblFunction)
        Me.panCon.Controls.Add(Me.lblEnd)
        Me.panCon.Controls.Add(Me.cbEnd)
        Me.panCon.Controls.Add(Me.lblStart)
        Me.panCon.Controls.Add(Me.cbStart)
        Me.panCon.Location = New System.Drawing.Point(182, 28)
        Me.panCon.Name = "panCon"
        Me.panCon.Size = New System.Drawing.Size(254, 139)
        Me.panCon.TabIndex = 1
        '
        'chbEnd
        '
        Me.chbEnd.AutoSize = True
        Me.chbEnd.Location = New System.Drawing.Point(231, 53)
        Me.chbEnd.Name = "chbEnd"
        Me.chbEnd.Size = New System.Drawing.Size(15, 14)
        Me.chbEnd.TabIndex = 9
        Me.chbEnd.UseVisualStyleBackColor = True
        '
        'chbStart
        '
        Me.chbStart.AutoSize = True
        Me.chbStart.Location = New System.Drawing.Point(231, 27)
        Me.chbStart.Name = "chbStart"
        Me.chbStart.Size = New System.Drawing.Size(15, 14)
        Me.chbStart.TabIndex = 8
        Me.chbStart.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnApply, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(97, 101)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 7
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
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(76, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(67, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Zavřít"
        '
        'lblSlope
        '
        Me.lblSlope.AutoSize = True
        Me.lblSlope.Location = New System.Drawing.Point(3, 80)
        Me.lblSlope.Name = "lblSlope"
        Me.lblSlope.Size = New System.Drawing.Size(37, 13)
        Me.lblSlope.TabIndex = 5
        Me.lblSlope.Text = "Sklon:"
        '
        'txtSlope
        '
        Me.txtSlope.Location = New System.Drawing.Point(159, 77)
        Me.txtSlope.Name = "txtSlope"
        Me.txtSlope.Size = New System.Drawing.Size(70, 20)
        Me.txtSlope.TabIndex = 6
        '
        'lblFunction
        '
        Me.lblFunction.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblFunction.Location = New System.Drawing.Point(4, 0)
        Me.lblFunction.Name = "lblFunction"
        Me.lblFunction.Size = New System.Drawing.Size(231, 20)
        Me.lblFunction.TabIndex = 0
        Me.lblFunction.Text = "Vyrovnání"
        Me.lblFunction.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblEnd
        '
        Me.lblEnd.AutoSize = True
        Me.lblEnd.Location = New System.Drawing.Point(3, 53)
        Me.lblEnd.Name = "lblEnd"
        Me.lblEnd.Size = New System.Drawing.Size(71, 13)
        Me.lblEnd.TabIndex = 3
        Me.lblEnd.Text = "Do staničení:"
        '
        'cbEnd
        '
        Me.cbEnd.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEnd.FormattingEnabled = True
        Me.cbEnd.Location = New System.Drawing.Point(84, 50)
        Me.cbEnd.Name = "cbEnd"
        Me.cbEnd.Size = New System.Drawing.Size(143, 21)
        Me.cbEnd.TabIndex = 4
        '
        'lblStart
        '
        Me.lblStart.AutoSize = True
        Me.lblStart.Location = New System.Drawing.Point(3, 26)
        Me.lblStart.Name = "lblStart"
        Me.lblStart.Size = New System.Drawing.Size(70, 13)
        Me.lblStart.TabIndex = 1
        Me.lblStart.Text = "Ze staničení:"
        '
        'cbStart
        '
        Me.cbStart.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbStart.FormattingEnabled = True
        Me.cbStart.Location = New System.Drawing.Point(84, 23)
        Me.cbStart.Name = "cbStart"
        Me.cbStart.Size = New System.Drawing.Size(143, 21)
        Me.cbStart.TabIndex = 2
        '
        'sellaTiaObvebexLongProf
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(654, 409)
        Me.Controls.Add(Me.panCon)
        Me.Controls.Add(Me.sStrip)
        Me.Controls.Add(Me.picPic)
        Me.Controls.Add(Me.tStrip)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "sellaTiaObvebexLongProf"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Podélný profil"
        CType(Me.picPic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tStrip.ResumeLayout(False)
        Me.tStrip.PerformLayout()
        Me.sStrip.ResumeLayout(False)
        Me.sStrip.PerformLayout()
        Me.panCon.ResumeLayout(False)
        Me.panCon.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picPic As System.Windows.Forms.PictureBox
    Friend WithEvents tStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents toolSewer As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolToMemory As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolLineUp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolUniformSlope As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolAlignUp As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolAlignDown As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolMoveUp As System.Windows.Forms.ToolStripButton
    Friend WithEvents sStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents status As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents stationing As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents elevation As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents panCon As System.Windows.Forms.Panel
    Friend WithEvents lblEnd As System.Windows.Forms.Label
    Friend WithEvents cbEnd As System.Windows.Forms.ComboBox
    Friend WithEvents lblStart As System.Windows.Forms.Label
    Friend WithEvents cbStart As System.Windows.Forms.ComboBox
    Friend WithEvents lblSlope As System.Windows.Forms.Label
    Friend WithEvents txtSlope As System.Windows.Forms.TextBox
    Friend WithEvents lblFunction As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolLabelLongLatScale As System.Windows.Forms.ToolStripLabel
    Friend WithEvents toolLongLatScale As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents chbEnd As System.Windows.Forms.CheckBox
    Friend WithEvents chbStart As System.Windows.Forms.CheckBox
    Friend WithEvents toolSelection As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolLabelGrid As System.Windows.Forms.ToolStripLabel
    Friend WithEvents toolComboBoxGrid As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents toolStationing As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolToTable As System.Windows.Forms.ToolStripButton
End Class
