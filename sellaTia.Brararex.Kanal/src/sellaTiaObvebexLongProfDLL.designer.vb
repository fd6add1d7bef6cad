<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sellaTiaObvebexLongProfDLL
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(sellaTiaObvebexLongProfDLL))
        Me.picPic = New System.Windows.Forms.PictureBox()
        Me.tStrip = New System.Windows.Forms.ToolStrip()
        Me.toolFunctions = New System.Windows.Forms.ToolStripDropDownButton()
        Me.toolStationing = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolTerrainBreaks = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolSelection = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolDXF = New System.Windows.Forms.ToolStripButton()
        Me.toolToTable = New System.Windows.Forms.ToolStripButton()
        Me.toolToMemory = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolDataCheck = New System.Windows.Forms.ToolStripDropDownButton()
        Me.toolDataCheckSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolDataCheckRun = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolDataCheckClear = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolTools = New System.Windows.Forms.ToolStripButton()
        Me.toolSettings = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolFormat = New System.Windows.Forms.ToolStripComboBox()
        Me.sStrip = New System.Windows.Forms.StatusStrip()
        Me.status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.paper_position = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stationing = New System.Windows.Forms.ToolStripStatusLabel()
        Me.elevation = New System.Windows.Forms.ToolStripStatusLabel()
        CType(Me.picPic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tStrip.SuspendLayout()
        Me.sStrip.SuspendLayout()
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
        Me.tStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolFunctions, Me.toolSelection, Me.ToolStripSeparator1, Me.toolDXF, Me.toolToTable, Me.toolToMemory, Me.ToolStripSeparator2, Me.toolDataCheck, Me.ToolStripSeparator3, Me.toolTools, Me.toolSettings, Me.ToolStripSeparator4, Me.toolFormat})
        Me.tStrip.Location = New System.Drawing.Point(0, 0)
        Me.tStrip.Name = "tStrip"
        Me.tStrip.Size = New System.Drawing.Size(704, 25)
        Me.tStrip.TabIndex = 0
        Me.tStrip.Text = "ToolStrip1"
        '
        'toolFunctions
        '
        Me.toolFunctions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.toolFunctions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolStationing, Me.toolTerrainBreaks})
        Me.toolFunctions.Image = CType(resources.GetObject("toolFunctions.Image"), System.Drawing.Image)
        Me.toolFunctions.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolFunctions.Name = "toolFunctions"
        Me.toolFunctions.Size = New System.Drawing.Size(58, 22)
        Me.toolFunctions.Text = "Funkce"
        '
        'toolStationing
        '
        Me.toolStationing.Name = "toolStationing"
        Me.toolStationing.Size = New System.Drawing.Size(177, 22)
        Me.toolStationing.Text = "Staničení"
        '
        'toolTerrainBreaks
        '
        Me.toolTerrainBreaks.Name = "toolTerrainBreaks"
        Me.toolTerrainBreaks.Size = New System.Drawing.Size(177, 22)
        Me.toolTerrainBreaks.Text = "Lomy terénu z DMT"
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
        'toolDXF
        '
        Me.toolDXF.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolDXF.Image = CType(resources.GetObject("toolDXF.Image"), System.Drawing.Image)
        Me.toolDXF.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolDXF.Name = "toolDXF"
        Me.toolDXF.Size = New System.Drawing.Size(23, 22)
        Me.toolDXF.Text = "DXF"
        Me.toolDXF.ToolTipText = "Do DXF"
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
        'toolDataCheck
        '
        Me.toolDataCheck.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.toolDataCheck.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolDataCheckSettings, Me.ToolStripSeparator5, Me.toolDataCheckRun, Me.toolDataCheckClear})
        Me.toolDataCheck.Image = CType(resources.GetObject("toolDataCheck.Image"), System.Drawing.Image)
        Me.toolDataCheck.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolDataCheck.Name = "toolDataCheck"
        Me.toolDataCheck.Size = New System.Drawing.Size(78, 22)
        Me.toolDataCheck.Text = "Data check"
        '
        'toolDataCheckSettings
        '
        Me.toolDataCheckSettings.Name = "toolDataCheckSettings"
        Me.toolDataCheckSettings.Size = New System.Drawing.Size(116, 22)
        Me.toolDataCheckSettings.Text = "Settings"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(113, 6)
        '
        'toolDataCheckRun
        '
        Me.toolDataCheckRun.Name = "toolDataCheckRun"
        Me.toolDataCheckRun.Size = New System.Drawing.Size(116, 22)
        Me.toolDataCheckRun.Text = "Run"
        '
        'toolDataCheckClear
        '
        Me.toolDataCheckClear.Name = "toolDataCheckClear"
        Me.toolDataCheckClear.Size = New System.Drawing.Size(116, 22)
        Me.toolDataCheckClear.Text = "Clear"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'toolTools
        '
        Me.toolTools.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolTools.Image = CType(resources.GetObject("toolTools.Image"), System.Drawing.Image)
        Me.toolTools.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolTools.Name = "toolTools"
        Me.toolTools.Size = New System.Drawing.Size(23, 22)
        Me.toolTools.Text = "Nástroje"
        Me.toolTools.ToolTipText = "Dialog nástrojů"
        '
        'toolSettings
        '
        Me.toolSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolSettings.Image = CType(resources.GetObject("toolSettings.Image"), System.Drawing.Image)
        Me.toolSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSettings.Name = "toolSettings"
        Me.toolSettings.Size = New System.Drawing.Size(23, 22)
        Me.toolSettings.Text = "Nastavení"
        Me.toolSettings.ToolTipText = "Dialog nastavení"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'toolFormat
        '
        Me.toolFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.toolFormat.Name = "toolFormat"
        Me.toolFormat.Size = New System.Drawing.Size(300, 25)
        '
        'sStrip
        '
        Me.sStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.status, Me.paper_position, Me.stationing, Me.elevation})
        Me.sStrip.Location = New System.Drawing.Point(0, 385)
        Me.sStrip.Name = "sStrip"
        Me.sStrip.Size = New System.Drawing.Size(704, 24)
        Me.sStrip.TabIndex = 2
        Me.sStrip.Text = "StatusStrip1"
        '
        'status
        '
        Me.status.AutoSize = False
        Me.status.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.status.Name = "status"
        Me.status.Size = New System.Drawing.Size(100, 19)
        Me.status.Text = "???"
        Me.status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'paper_position
        '
        Me.paper_position.AutoSize = False
        Me.paper_position.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.paper_position.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.paper_position.Name = "paper_position"
        Me.paper_position.Size = New System.Drawing.Size(150, 19)
        Me.paper_position.Text = "paper position: 888;999"
        Me.paper_position.ToolTipText = "Paper position"
        '
        'stationing
        '
        Me.stationing.AutoSize = False
        Me.stationing.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.stationing.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.stationing.Name = "stationing"
        Me.stationing.Size = New System.Drawing.Size(120, 19)
        Me.stationing.Text = "stationing: 3886.5"
        Me.stationing.ToolTipText = "Stationing"
        '
        'elevation
        '
        Me.elevation.AutoSize = False
        Me.elevation.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.elevation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.elevation.Name = "elevation"
        Me.elevation.Size = New System.Drawing.Size(120, 19)
        Me.elevation.Text = "elevation: 388.66"
        Me.elevation.ToolTipText = "Elevation"
        '
        'sellaTiaObvebexLongProfDLL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(704, 409)
        Me.Controls.Add(Me.sStrip)
        Me.Controls.Add(Me.picPic)
        Me.Controls.Add(Me.tStrip)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "sellaTiaObvebexLongProfDLL"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Podélný profil"
        CType(Me.picPic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tStrip.ResumeLayout(False)
        Me.tStrip.PerformLayout()
        Me.sStrip.ResumeLayout(False)
        Me.sStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents picPic As Windows.Forms.PictureBox
    Friend WithEvents tStrip As Windows.Forms.ToolStrip
    Friend WithEvents toolDXF As Windows.Forms.ToolStripButton
    Friend WithEvents toolToMemory As Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As Windows.Forms.ToolStripSeparator
    Friend WithEvents sStrip As Windows.Forms.StatusStrip
    Friend WithEvents status As Windows.Forms.ToolStripStatusLabel
    Friend WithEvents stationing As Windows.Forms.ToolStripStatusLabel
    Friend WithEvents elevation As Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripSeparator2 As Windows.Forms.ToolStripSeparator
    Friend WithEvents toolSelection As Windows.Forms.ToolStripButton
    Friend WithEvents toolToTable As Windows.Forms.ToolStripButton
    Friend WithEvents toolTools As Windows.Forms.ToolStripButton
    Friend WithEvents toolSettings As Windows.Forms.ToolStripButton
    Friend WithEvents paper_position As Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripSeparator3 As Windows.Forms.ToolStripSeparator
    Friend WithEvents toolFormat As Windows.Forms.ToolStripComboBox
    Friend WithEvents toolDataCheck As Windows.Forms.ToolStripDropDownButton
    Friend WithEvents toolDataCheckRun As Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolDataCheckClear As Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As Windows.Forms.ToolStripSeparator
    Friend WithEvents toolDataCheckSettings As Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As Windows.Forms.ToolStripSeparator
    Friend WithEvents toolFunctions As Windows.Forms.ToolStripDropDownButton
    Friend WithEvents toolStationing As Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolTerrainBreaks As Windows.Forms.ToolStripMenuItem
End Class
