<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmLayout
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(unEdFrmLayout))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.toolLayoutEscape = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolLayoutZoomAll = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolLayoutInsertMap = New System.Windows.Forms.ToolStripButton()
        Me.toolLayoutInsertLegend = New System.Windows.Forms.ToolStripButton()
        Me.toolLayoutInsertSubTypeLegend = New System.Windows.Forms.ToolStripButton()
        Me.toolLayoutInsertGrid = New System.Windows.Forms.ToolStripButton()
        Me.toolLayoutInsertDoc = New System.Windows.Forms.ToolStripButton()
        Me.toolLayoutInsertImage = New System.Windows.Forms.ToolStripButton()
        Me.toolLayoutInsertText = New System.Windows.Forms.ToolStripButton()
        Me.scSplit = New System.Windows.Forms.SplitContainer()
        Me.picPic = New System.Windows.Forms.PictureBox()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.lstList = New System.Windows.Forms.ListBox()
        Me.propGrid = New System.Windows.Forms.PropertyGrid()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.scSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scSplit.Panel1.SuspendLayout()
        Me.scSplit.Panel2.SuspendLayout()
        Me.scSplit.SuspendLayout()
        CType(Me.picPic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolLayoutEscape, Me.ToolStripSeparator1, Me.toolLayoutZoomAll, Me.ToolStripSeparator3, Me.toolLayoutInsertMap, Me.toolLayoutInsertLegend, Me.toolLayoutInsertSubTypeLegend, Me.toolLayoutInsertGrid, Me.toolLayoutInsertDoc, Me.toolLayoutInsertImage, Me.toolLayoutInsertText})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(816, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'toolLayoutEscape
        '
        Me.toolLayoutEscape.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolLayoutEscape.Image = CType(resources.GetObject("toolLayoutEscape.Image"), System.Drawing.Image)
        Me.toolLayoutEscape.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolLayoutEscape.Name = "toolLayoutEscape"
        Me.toolLayoutEscape.Size = New System.Drawing.Size(23, 22)
        Me.toolLayoutEscape.Text = "ToolStripButton1"
        Me.toolLayoutEscape.ToolTipText = "Ukazatel myši"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'toolLayoutZoomAll
        '
        Me.toolLayoutZoomAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolLayoutZoomAll.Image = CType(resources.GetObject("toolLayoutZoomAll.Image"), System.Drawing.Image)
        Me.toolLayoutZoomAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolLayoutZoomAll.Name = "toolLayoutZoomAll"
        Me.toolLayoutZoomAll.Size = New System.Drawing.Size(23, 22)
        Me.toolLayoutZoomAll.Text = "Zobrazit vše"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'toolLayoutInsertMap
        '
        Me.toolLayoutInsertMap.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolLayoutInsertMap.Image = CType(resources.GetObject("toolLayoutInsertMap.Image"), System.Drawing.Image)
        Me.toolLayoutInsertMap.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolLayoutInsertMap.Name = "toolLayoutInsertMap"
        Me.toolLayoutInsertMap.Size = New System.Drawing.Size(23, 22)
        Me.toolLayoutInsertMap.Text = "Vložit Mapu"
        '
        'toolLayoutInsertLegend
        '
        Me.toolLayoutInsertLegend.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolLayoutInsertLegend.Image = CType(resources.GetObject("toolLayoutInsertLegend.Image"), System.Drawing.Image)
        Me.toolLayoutInsertLegend.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolLayoutInsertLegend.Name = "toolLayoutInsertLegend"
        Me.toolLayoutInsertLegend.Size = New System.Drawing.Size(23, 22)
        Me.toolLayoutInsertLegend.Text = "Vložit Legendu Tématické Mapy"
        '
        'toolLayoutInsertSubTypeLegend
        '
        Me.toolLayoutInsertSubTypeLegend.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolLayoutInsertSubTypeLegend.Image = CType(resources.GetObject("toolLayoutInsertSubTypeLegend.Image"), System.Drawing.Image)
        Me.toolLayoutInsertSubTypeLegend.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolLayoutInsertSubTypeLegend.Name = "toolLayoutInsertSubTypeLegend"
        Me.toolLayoutInsertSubTypeLegend.Size = New System.Drawing.Size(23, 22)
        Me.toolLayoutInsertSubTypeLegend.Text = "Vložit Legendu Typu Feature"
        '
        'toolLayoutInsertGrid
        '
        Me.toolLayoutInsertGrid.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolLayoutInsertGrid.Image = CType(resources.GetObject("toolLayoutInsertGrid.Image"), System.Drawing.Image)
        Me.toolLayoutInsertGrid.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolLayoutInsertGrid.Name = "toolLayoutInsertGrid"
        Me.toolLayoutInsertGrid.Size = New System.Drawing.Size(23, 22)
        Me.toolLayoutInsertGrid.Text = "Vložit Klad listů"
        '
        'toolLayoutInsertDoc
        '
        Me.toolLayoutInsertDoc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolLayoutInsertDoc.Image = CType(resources.GetObject("toolLayoutInsertDoc.Image"), System.Drawing.Image)
        Me.toolLayoutInsertDoc.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolLayoutInsertDoc.Name = "toolLayoutInsertDoc"
        Me.toolLayoutInsertDoc.Size = New System.Drawing.Size(23, 22)
        Me.toolLayoutInsertDoc.Text = "Vložit Dokument"
        '
        'toolLayoutInsertImage
        '
        Me.toolLayoutInsertImage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolLayoutInsertImage.Image = CType(resources.GetObject("toolLayoutInsertImage.Image"), System.Drawing.Image)
        Me.toolLayoutInsertImage.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolLayoutInsertImage.Name = "toolLayoutInsertImage"
        Me.toolLayoutInsertImage.Size = New System.Drawing.Size(23, 22)
        Me.toolLayoutInsertImage.Text = "Vložit Obrázek"
        '
        'toolLayoutInsertText
        '
        Me.toolLayoutInsertText.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolLayoutInsertText.Image = CType(resources.GetObject("toolLayoutInsertText.Image"), System.Drawing.Image)
        Me.toolLayoutInsertText.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolLayoutInsertText.Name = "toolLayoutInsertText"
        Me.toolLayoutInsertText.Size = New System.Drawing.Size(23, 22)
        Me.toolLayoutInsertText.Text = "Vložit Text"
        '
        'scSplit
        '
        Me.scSplit.Location = New System.Drawing.Point(12, 28)
        Me.scSplit.Name = "scSplit"
        '
        'scSplit.Panel1
        '
        Me.scSplit.Panel1.Controls.Add(Me.picPic)
        '
        'scSplit.Panel2
        '
        Me.scSplit.Panel2.Controls.Add(Me.SplitContainer2)
        Me.scSplit.Size = New System.Drawing.Size(760, 440)
        Me.scSplit.SplitterDistance = 575
        Me.scSplit.TabIndex = 1
        '
        'picPic
        '
        Me.picPic.BackColor = System.Drawing.SystemColors.Window
        Me.picPic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picPic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picPic.Location = New System.Drawing.Point(0, 0)
        Me.picPic.Name = "picPic"
        Me.picPic.Size = New System.Drawing.Size(575, 440)
        Me.picPic.TabIndex = 1
        Me.picPic.TabStop = False
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.lstList)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.propGrid)
        Me.SplitContainer2.Size = New System.Drawing.Size(181, 440)
        Me.SplitContainer2.SplitterDistance = 195
        Me.SplitContainer2.TabIndex = 0
        '
        'lstList
        '
        Me.lstList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstList.FormattingEnabled = True
        Me.lstList.ItemHeight = 25
        Me.lstList.Location = New System.Drawing.Point(0, 0)
        Me.lstList.Name = "lstList"
        Me.lstList.Size = New System.Drawing.Size(181, 195)
        Me.lstList.TabIndex = 0
        '
        'propGrid
        '
        Me.propGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.propGrid.Location = New System.Drawing.Point(0, 0)
        Me.propGrid.Name = "propGrid"
        Me.propGrid.Size = New System.Drawing.Size(181, 241)
        Me.propGrid.TabIndex = 0
        '
        'unEdFrmLayout
        '
        Me.ClientSize = New System.Drawing.Size(816, 547)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.scSplit)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "unEdFrmLayout"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.scSplit.Panel1.ResumeLayout(False)
        Me.scSplit.Panel2.ResumeLayout(False)
        CType(Me.scSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scSplit.ResumeLayout(False)
        CType(Me.picPic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents toolLayoutEscape As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolLayoutInsertMap As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolLayoutInsertLegend As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolLayoutInsertGrid As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolLayoutInsertImage As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolLayoutInsertText As System.Windows.Forms.ToolStripButton
    Friend WithEvents scSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents picPic As System.Windows.Forms.PictureBox
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents lstList As System.Windows.Forms.ListBox
    Friend WithEvents propGrid As System.Windows.Forms.PropertyGrid
    Friend WithEvents toolLayoutZoomAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolLayoutInsertDoc As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolLayoutInsertSubTypeLegend As System.Windows.Forms.ToolStripButton
End Class
