<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmTableEdit
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuTable = New System.Windows.Forms.ToolStripMenuItem()
        Me.miTableSelectedOnly = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.miTableInsertNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.miTableDeleteSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.miTableDeleteAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStructureColumn = New System.Windows.Forms.ToolStripMenuItem()
        Me.miStructureNewColumn = New System.Windows.Forms.ToolStripMenuItem()
        Me.miStructureNewColumnXML = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.miStructureSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTransfer = New System.Windows.Forms.ToolStripMenuItem()
        Me.DataGrid = New System.Windows.Forms.DataGridView()
        Me.ctxColumnMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxColumnMenuFieldCalculator = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxColumnMenuQueryAttribute = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctxColumnMenuSelect = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxColumnMenuAggregation = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxRowMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxRowMenuSelect = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxRowMenuProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxStructureColumnMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxStructureChangeSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctxStructureMoveUp = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxStructureMoveDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctxStructureDeleteColumn = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctxColumnMenu.SuspendLayout()
        Me.ctxRowMenu.SuspendLayout()
        Me.ctxStructureColumnMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTable, Me.mnuStructureColumn, Me.mnuTransfer})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(677, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnuTable
        '
        Me.mnuTable.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miTableSelectedOnly, Me.ToolStripSeparator1, Me.miTableInsertNew, Me.ToolStripSeparator3, Me.miTableDeleteSelected, Me.miTableDeleteAll})
        Me.mnuTable.Name = "mnuTable"
        Me.mnuTable.Size = New System.Drawing.Size(105, 20)
        Me.mnuTable.Text = "Nástroje tabulky"
        '
        'miTableSelectedOnly
        '
        Me.miTableSelectedOnly.CheckOnClick = True
        Me.miTableSelectedOnly.Name = "miTableSelectedOnly"
        Me.miTableSelectedOnly.Size = New System.Drawing.Size(217, 22)
        Me.miTableSelectedOnly.Text = "Zobrazit jen vybrané"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(214, 6)
        '
        'miTableInsertNew
        '
        Me.miTableInsertNew.Name = "miTableInsertNew"
        Me.miTableInsertNew.Size = New System.Drawing.Size(217, 22)
        Me.miTableInsertNew.Text = "Vložit nový záznam"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(214, 6)
        '
        'miTableDeleteSelected
        '
        Me.miTableDeleteSelected.Name = "miTableDeleteSelected"
        Me.miTableDeleteSelected.Size = New System.Drawing.Size(217, 22)
        Me.miTableDeleteSelected.Text = "Smazat označené záznamy"
        '
        'miTableDeleteAll
        '
        Me.miTableDeleteAll.Name = "miTableDeleteAll"
        Me.miTableDeleteAll.Size = New System.Drawing.Size(217, 22)
        Me.miTableDeleteAll.Text = "Smazat zobrazené záznamy"
        '
        'mnuStructureColumn
        '
        Me.mnuStructureColumn.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miStructureNewColumn, Me.miStructureNewColumnXML, Me.ToolStripSeparator4, Me.miStructureSave})
        Me.mnuStructureColumn.Name = "mnuStructureColumn"
        Me.mnuStructureColumn.Size = New System.Drawing.Size(107, 20)
        Me.mnuStructureColumn.Text = "Nástroje sloupce"
        '
        'miStructureNewColumn
        '
        Me.miStructureNewColumn.Name = "miStructureNewColumn"
        Me.miStructureNewColumn.Size = New System.Drawing.Size(261, 22)
        Me.miStructureNewColumn.Text = "Přidat nový"
        '
        'miStructureNewColumnXML
        '
        Me.miStructureNewColumnXML.Name = "miStructureNewColumnXML"
        Me.miStructureNewColumnXML.Size = New System.Drawing.Size(261, 22)
        Me.miStructureNewColumnXML.Text = "Přidat ze souboru definice struktury"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(258, 6)
        '
        'miStructureSave
        '
        Me.miStructureSave.Name = "miStructureSave"
        Me.miStructureSave.Size = New System.Drawing.Size(261, 22)
        Me.miStructureSave.Text = "Uložit soubor definice struktury"
        '
        'mnuTransfer
        '
        Me.mnuTransfer.Name = "mnuTransfer"
        Me.mnuTransfer.Size = New System.Drawing.Size(91, 20)
        Me.mnuTransfer.Text = "Předat data ..."
        '
        'DataGrid
        '
        Me.DataGrid.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.DataGrid.AllowUserToAddRows = False
        Me.DataGrid.AllowUserToDeleteRows = False
        Me.DataGrid.AllowUserToResizeRows = False
        Me.DataGrid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.DataGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGrid.Location = New System.Drawing.Point(0, 24)
        Me.DataGrid.Name = "DataGrid"
        Me.DataGrid.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.DataGrid.RowHeadersWidth = 20
        Me.DataGrid.RowTemplate.Height = 18
        Me.DataGrid.Size = New System.Drawing.Size(677, 430)
        Me.DataGrid.TabIndex = 1
        Me.DataGrid.Tag = "DONOTTRANSLATE"
        '
        'ctxColumnMenu
        '
        Me.ctxColumnMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxColumnMenuFieldCalculator, Me.ctxColumnMenuQueryAttribute, Me.ToolStripSeparator6, Me.ctxColumnMenuSelect, Me.ctxColumnMenuAggregation})
        Me.ctxColumnMenu.Name = "ctxColumnMenu"
        Me.ctxColumnMenu.Size = New System.Drawing.Size(256, 98)
        '
        'ctxColumnMenuFieldCalculator
        '
        Me.ctxColumnMenuFieldCalculator.Name = "ctxColumnMenuFieldCalculator"
        Me.ctxColumnMenuFieldCalculator.Size = New System.Drawing.Size(255, 22)
        Me.ctxColumnMenuFieldCalculator.Text = "Vyplnit data ve sloupci"
        '
        'ctxColumnMenuQueryAttribute
        '
        Me.ctxColumnMenuQueryAttribute.Name = "ctxColumnMenuQueryAttribute"
        Me.ctxColumnMenuQueryAttribute.Size = New System.Drawing.Size(255, 22)
        Me.ctxColumnMenuQueryAttribute.Text = "Vybrat data pomocí atributu"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(252, 6)
        '
        'ctxColumnMenuSelect
        '
        Me.ctxColumnMenuSelect.Name = "ctxColumnMenuSelect"
        Me.ctxColumnMenuSelect.Size = New System.Drawing.Size(255, 22)
        Me.ctxColumnMenuSelect.Text = "Vyber všechna data ve sloupci"
        '
        'ctxColumnMenuAggregation
        '
        Me.ctxColumnMenuAggregation.Name = "ctxColumnMenuAggregation"
        Me.ctxColumnMenuAggregation.Size = New System.Drawing.Size(255, 22)
        Me.ctxColumnMenuAggregation.Text = "Statistika vybraných dat ve sloupci"
        '
        'ctxRowMenu
        '
        Me.ctxRowMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxRowMenuSelect, Me.ctxRowMenuProperties})
        Me.ctxRowMenu.Name = "ctxColumnMenu"
        Me.ctxRowMenu.Size = New System.Drawing.Size(231, 48)
        '
        'ctxRowMenuSelect
        '
        Me.ctxRowMenuSelect.Name = "ctxRowMenuSelect"
        Me.ctxRowMenuSelect.Size = New System.Drawing.Size(230, 22)
        Me.ctxRowMenuSelect.Text = "Označit element jako vybraný"
        '
        'ctxRowMenuProperties
        '
        Me.ctxRowMenuProperties.Name = "ctxRowMenuProperties"
        Me.ctxRowMenuProperties.Size = New System.Drawing.Size(230, 22)
        Me.ctxRowMenuProperties.Text = "Zobrazit vlastnosti elementu"
        '
        'ctxStructureColumnMenu
        '
        Me.ctxStructureColumnMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxStructureChangeSelected, Me.ToolStripSeparator2, Me.ctxStructureMoveUp, Me.ctxStructureMoveDown, Me.ToolStripSeparator5, Me.ctxStructureDeleteColumn})
        Me.ctxStructureColumnMenu.Name = "ctxStructureColumnMenu"
        Me.ctxStructureColumnMenu.Size = New System.Drawing.Size(159, 104)
        '
        'ctxStructureChangeSelected
        '
        Me.ctxStructureChangeSelected.Name = "ctxStructureChangeSelected"
        Me.ctxStructureChangeSelected.Size = New System.Drawing.Size(158, 22)
        Me.ctxStructureChangeSelected.Text = "Změnit vybraný"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(155, 6)
        '
        'ctxStructureMoveUp
        '
        Me.ctxStructureMoveUp.Name = "ctxStructureMoveUp"
        Me.ctxStructureMoveUp.Size = New System.Drawing.Size(158, 22)
        Me.ctxStructureMoveUp.Text = "Vybraný nahorů"
        '
        'ctxStructureMoveDown
        '
        Me.ctxStructureMoveDown.Name = "ctxStructureMoveDown"
        Me.ctxStructureMoveDown.Size = New System.Drawing.Size(158, 22)
        Me.ctxStructureMoveDown.Text = "Vybraný dolů"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(155, 6)
        '
        'ctxStructureDeleteColumn
        '
        Me.ctxStructureDeleteColumn.Name = "ctxStructureDeleteColumn"
        Me.ctxStructureDeleteColumn.Size = New System.Drawing.Size(158, 22)
        Me.ctxStructureDeleteColumn.Text = "Smazat vybraný"
        '
        'unEdFrmTableEdit
        '
        Me.ClientSize = New System.Drawing.Size(677, 454)
        Me.Controls.Add(Me.DataGrid)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "unEdFrmTableEdit"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctxColumnMenu.ResumeLayout(False)
        Me.ctxRowMenu.ResumeLayout(False)
        Me.ctxStructureColumnMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miTableSelectedOnly As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents miTableInsertNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents miTableDeleteSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miTableDeleteAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStructureColumn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miStructureNewColumn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTransfer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DataGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ctxColumnMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxColumnMenuSelect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxColumnMenuAggregation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxColumnMenuFieldCalculator As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents miStructureSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxRowMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxRowMenuSelect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxRowMenuProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miStructureNewColumnXML As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxColumnMenuQueryAttribute As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxStructureColumnMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxStructureDeleteColumn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxStructureMoveUp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxStructureMoveDown As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxStructureChangeSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
End Class
