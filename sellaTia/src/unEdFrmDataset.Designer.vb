<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmDataset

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
        Me.components = New System.ComponentModel.Container()
        Me.tvData = New System.Windows.Forms.TreeView()
        Me.ctxMenuData = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxMenuOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuStructure = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctxMenuNewTable = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuNewDataset = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuRename = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuCopyTable = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuSplitTable = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctxMenuDataRelation = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuSubTypes = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuLabelDef = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuTextTableLabel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuData.SuspendLayout()
        Me.SuspendLayout()
        '
        'tvData
        '
        Me.tvData.ContextMenuStrip = Me.ctxMenuData
        Me.tvData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvData.HideSelection = False
        Me.tvData.Location = New System.Drawing.Point(0, 0)
        Me.tvData.Name = "tvData"
        Me.tvData.ShowNodeToolTips = True
        Me.tvData.Size = New System.Drawing.Size(250, 400)
        Me.tvData.TabIndex = 0
        '
        'ctxMenuData
        '
        Me.ctxMenuData.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxMenuOpen, Me.ctxMenuStructure, Me.ctxMenuProperties, Me.ctxMenuSeparator1, Me.ctxMenuNewTable, Me.ctxMenuNewDataset, Me.ctxMenuRename, Me.ctxMenuCopyTable, Me.ctxMenuSplitTable, Me.ctxMenuSeparator2, Me.ctxMenuDataRelation, Me.ctxMenuSubTypes, Me.ctxMenuLabelDef, Me.ctxMenuTextTableLabel})
        Me.ctxMenuData.Name = "ctxMenuData"
        Me.ctxMenuData.Size = New System.Drawing.Size(205, 280)
        '
        'ctxMenuOpen
        '
        Me.ctxMenuOpen.Name = "ctxMenuOpen"
        Me.ctxMenuOpen.Size = New System.Drawing.Size(204, 22)
        Me.ctxMenuOpen.Text = "Otevřít"
        '
        'ctxMenuStructure
        '
        Me.ctxMenuStructure.Name = "ctxMenuStructure"
        Me.ctxMenuStructure.Size = New System.Drawing.Size(204, 22)
        Me.ctxMenuStructure.Text = "Struktura tabulky"
        '
        'ctxMenuProperties
        '
        Me.ctxMenuProperties.Name = "ctxMenuProperties"
        Me.ctxMenuProperties.Size = New System.Drawing.Size(204, 22)
        Me.ctxMenuProperties.Text = "Vlastnosti"
        '
        'ctxMenuSeparator1
        '
        Me.ctxMenuSeparator1.Name = "ctxMenuSeparator1"
        Me.ctxMenuSeparator1.Size = New System.Drawing.Size(201, 6)
        '
        'ctxMenuNewTable
        '
        Me.ctxMenuNewTable.Name = "ctxMenuNewTable"
        Me.ctxMenuNewTable.Size = New System.Drawing.Size(204, 22)
        Me.ctxMenuNewTable.Text = "Nová tabulka"
        '
        'ctxMenuNewDataset
        '
        Me.ctxMenuNewDataset.Name = "ctxMenuNewDataset"
        Me.ctxMenuNewDataset.Size = New System.Drawing.Size(204, 22)
        Me.ctxMenuNewDataset.Text = "Nový dataset"
        '
        'ctxMenuRename
        '
        Me.ctxMenuRename.Name = "ctxMenuRename"
        Me.ctxMenuRename.Size = New System.Drawing.Size(204, 22)
        Me.ctxMenuRename.Text = "Přejmenovat"
        '
        'ctxMenuCopyTable
        '
        Me.ctxMenuCopyTable.Name = "ctxMenuCopyTable"
        Me.ctxMenuCopyTable.Size = New System.Drawing.Size(204, 22)
        Me.ctxMenuCopyTable.Text = "Kopírovat tabulku"
        '
        'ctxMenuSplitTable
        '
        Me.ctxMenuSplitTable.Name = "ctxMenuSplitTable"
        Me.ctxMenuSplitTable.Size = New System.Drawing.Size(204, 22)
        Me.ctxMenuSplitTable.Text = "Rozdělit tabulku"
        '
        'ctxMenuSeparator2
        '
        Me.ctxMenuSeparator2.Name = "ctxMenuSeparator2"
        Me.ctxMenuSeparator2.Size = New System.Drawing.Size(201, 6)
        '
        'ctxMenuDataRelation
        '
        Me.ctxMenuDataRelation.Name = "ctxMenuDataRelation"
        Me.ctxMenuDataRelation.Size = New System.Drawing.Size(204, 22)
        Me.ctxMenuDataRelation.Text = "Relace dat"
        '
        'ctxMenuSubTypes
        '
        Me.ctxMenuSubTypes.Name = "ctxMenuSubTypes"
        Me.ctxMenuSubTypes.Size = New System.Drawing.Size(204, 22)
        Me.ctxMenuSubTypes.Text = "Podtypy"
        '
        'ctxMenuLabelDef
        '
        Me.ctxMenuLabelDef.Name = "ctxMenuLabelDef"
        Me.ctxMenuLabelDef.Size = New System.Drawing.Size(204, 22)
        Me.ctxMenuLabelDef.Text = "Popisky"
        '
        'ctxMenuTextTableLabel
        '
        Me.ctxMenuTextTableLabel.Name = "ctxMenuTextTableLabel"
        Me.ctxMenuTextTableLabel.Size = New System.Drawing.Size(204, 22)
        Me.ctxMenuTextTableLabel.Text = "Popisky textové tabulky"
        '
        'unEdFrmDataset
        '
        Me.ClientSize = New System.Drawing.Size(250, 400)
        Me.Controls.Add(Me.tvData)
        Me.Name = "unEdFrmDataset"
        Me.Text = "Data"
        Me.ctxMenuData.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tvData As System.Windows.Forms.TreeView
    Friend WithEvents ctxMenuData As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxMenuOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuStructure As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ctxMenuNewTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuNewDataset As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuCopyTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuSplitTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ctxMenuDataRelation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuSubTypes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuLabelDef As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuTextTableLabel As System.Windows.Forms.ToolStripMenuItem
End Class
