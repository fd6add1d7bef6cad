<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sellaTiaObvebexUzel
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(sellaTiaObvebexUzel))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.btnApply = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.txtNote = New System.Windows.Forms.TextBox
        Me.lblNote = New System.Windows.Forms.Label
        Me.cbSystem = New System.Windows.Forms.ComboBox
        Me.lblSystem = New System.Windows.Forms.Label
        Me.cbSubType = New System.Windows.Forms.ComboBox
        Me.lblSubType = New System.Windows.Forms.Label
        Me.txtSellaTiaID = New System.Windows.Forms.TextBox
        Me.lblName = New System.Windows.Forms.Label
        Me.txtCDepth = New System.Windows.Forms.TextBox
        Me.txtTerrain = New System.Windows.Forms.TextBox
        Me.lblTerrain = New System.Windows.Forms.Label
        Me.txtInvert = New System.Windows.Forms.TextBox
        Me.lblInvert = New System.Windows.Forms.Label
        Me.txtYCoor = New System.Windows.Forms.TextBox
        Me.lblYCoor = New System.Windows.Forms.Label
        Me.txtXCoor = New System.Windows.Forms.TextBox
        Me.lblXCoor = New System.Windows.Forms.Label
        Me.DataGrid = New System.Windows.Forms.DataGridView
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.toolGeometry = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.toolFce = New System.Windows.Forms.ToolStripSplitButton
        Me.toolDataIn = New System.Windows.Forms.ToolStripMenuItem
        Me.toolDataOut = New System.Windows.Forms.ToolStripMenuItem
        Me.toolRename = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.toolQuery = New System.Windows.Forms.ToolStripButton
        Me.toolSelect = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.scMain = New System.Windows.Forms.SplitContainer
        Me.lblState = New System.Windows.Forms.Label
        Me.cbState = New System.Windows.Forms.ComboBox
        Me.toolFillVertexesByInvert = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scMain.Panel1.SuspendLayout()
        Me.scMain.Panel2.SuspendLayout()
        Me.scMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnApply, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(339, 268)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 2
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
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(76, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(67, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Zavřít"
        '
        'txtNote
        '
        Me.txtNote.Location = New System.Drawing.Point(90, 107)
        Me.txtNote.Name = "txtNote"
        Me.txtNote.Size = New System.Drawing.Size(375, 20)
        Me.txtNote.TabIndex = 18
        '
        'lblNote
        '
        Me.lblNote.AutoSize = True
        Me.lblNote.Location = New System.Drawing.Point(3, 110)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(60, 13)
        Me.lblNote.TabIndex = 17
        Me.lblNote.Text = "Poznámka:"
        '
        'cbSystem
        '
        Me.cbSystem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSystem.FormattingEnabled = True
        Me.cbSystem.Location = New System.Drawing.Point(90, 55)
        Me.cbSystem.Name = "cbSystem"
        Me.cbSystem.Size = New System.Drawing.Size(100, 21)
        Me.cbSystem.TabIndex = 9
        '
        'lblSystem
        '
        Me.lblSystem.AutoSize = True
        Me.lblSystem.Location = New System.Drawing.Point(3, 58)
        Me.lblSystem.Name = "lblSystem"
        Me.lblSystem.Size = New System.Drawing.Size(44, 13)
        Me.lblSystem.TabIndex = 8
        Me.lblSystem.Text = "Systém:"
        '
        'cbSubType
        '
        Me.cbSubType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSubType.FormattingEnabled = True
        Me.cbSubType.Location = New System.Drawing.Point(90, 28)
        Me.cbSubType.Name = "cbSubType"
        Me.cbSubType.Size = New System.Drawing.Size(100, 21)
        Me.cbSubType.TabIndex = 5
        '
        'lblSubType
        '
        Me.lblSubType.AutoSize = True
        Me.lblSubType.Location = New System.Drawing.Point(3, 31)
        Me.lblSubType.Name = "lblSubType"
        Me.lblSubType.Size = New System.Drawing.Size(28, 13)
        Me.lblSubType.TabIndex = 4
        Me.lblSubType.Text = "Typ:"
        '
        'txtSellaTiaID
        '
        Me.txtSellaTiaID.Location = New System.Drawing.Point(90, 3)
        Me.txtSellaTiaID.Name = "txtSellaTiaID"
        Me.txtSellaTiaID.Size = New System.Drawing.Size(100, 20)
        Me.txtSellaTiaID.TabIndex = 1
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(3, 6)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(41, 13)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Název:"
        '
        'txtCDepth
        '
        Me.txtCDepth.Enabled = False
        Me.txtCDepth.Location = New System.Drawing.Point(416, 68)
        Me.txtCDepth.Name = "txtCDepth"
        Me.txtCDepth.Size = New System.Drawing.Size(49, 20)
        Me.txtCDepth.TabIndex = 12
        '
        'txtTerrain
        '
        Me.txtTerrain.Location = New System.Drawing.Point(345, 81)
        Me.txtTerrain.Name = "txtTerrain"
        Me.txtTerrain.Size = New System.Drawing.Size(65, 20)
        Me.txtTerrain.TabIndex = 14
        '
        'lblTerrain
        '
        Me.lblTerrain.AutoSize = True
        Me.lblTerrain.Location = New System.Drawing.Point(248, 84)
        Me.lblTerrain.Name = "lblTerrain"
        Me.lblTerrain.Size = New System.Drawing.Size(78, 13)
        Me.lblTerrain.TabIndex = 13
        Me.lblTerrain.Text = "Terén [m n.m.]:"
        '
        'txtInvert
        '
        Me.txtInvert.Location = New System.Drawing.Point(345, 55)
        Me.txtInvert.Name = "txtInvert"
        Me.txtInvert.Size = New System.Drawing.Size(65, 20)
        Me.txtInvert.TabIndex = 11
        '
        'lblInvert
        '
        Me.lblInvert.AutoSize = True
        Me.lblInvert.Location = New System.Drawing.Point(254, 58)
        Me.lblInvert.Name = "lblInvert"
        Me.lblInvert.Size = New System.Drawing.Size(70, 13)
        Me.lblInvert.TabIndex = 10
        Me.lblInvert.Text = "Dno [m n.m.]:"
        '
        'txtYCoor
        '
        Me.txtYCoor.Location = New System.Drawing.Point(345, 29)
        Me.txtYCoor.Name = "txtYCoor"
        Me.txtYCoor.Size = New System.Drawing.Size(120, 20)
        Me.txtYCoor.TabIndex = 7
        '
        'lblYCoor
        '
        Me.lblYCoor.AutoSize = True
        Me.lblYCoor.Location = New System.Drawing.Point(218, 31)
        Me.lblYCoor.Name = "lblYCoor"
        Me.lblYCoor.Size = New System.Drawing.Size(111, 13)
        Me.lblYCoor.TabIndex = 6
        Me.lblYCoor.Text = "Y-ová souřadnice [m]:"
        '
        'txtXCoor
        '
        Me.txtXCoor.Location = New System.Drawing.Point(345, 3)
        Me.txtXCoor.Name = "txtXCoor"
        Me.txtXCoor.Size = New System.Drawing.Size(120, 20)
        Me.txtXCoor.TabIndex = 3
        '
        'lblXCoor
        '
        Me.lblXCoor.AutoSize = True
        Me.lblXCoor.Location = New System.Drawing.Point(218, 5)
        Me.lblXCoor.Name = "lblXCoor"
        Me.lblXCoor.Size = New System.Drawing.Size(111, 13)
        Me.lblXCoor.TabIndex = 2
        Me.lblXCoor.Text = "X-ová souřadnice [m]:"
        '
        'DataGrid
        '
        Me.DataGrid.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.DataGrid.AllowUserToAddRows = False
        Me.DataGrid.AllowUserToDeleteRows = False
        Me.DataGrid.AllowUserToResizeRows = False
        Me.DataGrid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.DataGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.DataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGrid.Location = New System.Drawing.Point(0, 0)
        Me.DataGrid.Name = "DataGrid"
        Me.DataGrid.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.DataGrid.RowHeadersWidth = 20
        Me.DataGrid.RowTemplate.Height = 18
        Me.DataGrid.Size = New System.Drawing.Size(472, 105)
        Me.DataGrid.TabIndex = 19
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolGeometry, Me.ToolStripSeparator2, Me.toolFce, Me.ToolStripSeparator1, Me.toolQuery, Me.toolSelect, Me.ToolStripSeparator3})
        Me.ToolStrip1.Location = New System.Drawing.Point(9, 268)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(319, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'toolGeometry
        '
        Me.toolGeometry.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.toolGeometry.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolGeometry.Name = "toolGeometry"
        Me.toolGeometry.Size = New System.Drawing.Size(66, 22)
        Me.toolGeometry.Text = "Geometrie"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'toolFce
        '
        Me.toolFce.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.toolFce.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolDataIn, Me.toolDataOut, Me.ToolStripSeparator4, Me.toolRename, Me.ToolStripSeparator5, Me.toolFillVertexesByInvert})
        Me.toolFce.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolFce.Name = "toolFce"
        Me.toolFce.Size = New System.Drawing.Size(61, 22)
        Me.toolFce.Text = "Funkce"
        '
        'toolDataIn
        '
        Me.toolDataIn.Image = CType(resources.GetObject("toolDataIn.Image"), System.Drawing.Image)
        Me.toolDataIn.Name = "toolDataIn"
        Me.toolDataIn.Size = New System.Drawing.Size(213, 22)
        Me.toolDataIn.Text = "Vybraná data do dialogu"
        Me.toolDataIn.ToolTipText = "Vybraná data do dialogu"
        '
        'toolDataOut
        '
        Me.toolDataOut.Image = CType(resources.GetObject("toolDataOut.Image"), System.Drawing.Image)
        Me.toolDataOut.Name = "toolDataOut"
        Me.toolDataOut.Size = New System.Drawing.Size(213, 22)
        Me.toolDataOut.Text = "Nastavit data jako vybraná"
        Me.toolDataOut.ToolTipText = "Nastavit data jako vybraná"
        '
        'toolRename
        '
        Me.toolRename.Name = "toolRename"
        Me.toolRename.Size = New System.Drawing.Size(213, 22)
        Me.toolRename.Text = "Přejmenovat vše"
        Me.toolRename.ToolTipText = "Přejmenovat vše"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'toolQuery
        '
        Me.toolQuery.Image = CType(resources.GetObject("toolQuery.Image"), System.Drawing.Image)
        Me.toolQuery.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolQuery.Name = "toolQuery"
        Me.toolQuery.Size = New System.Drawing.Size(49, 22)
        Me.toolQuery.Text = "QBE"
        Me.toolQuery.ToolTipText = "Nastavit dialog pro dotaz"
        '
        'toolSelect
        '
        Me.toolSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.toolSelect.Image = CType(resources.GetObject("toolSelect.Image"), System.Drawing.Image)
        Me.toolSelect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSelect.Name = "toolSelect"
        Me.toolSelect.Size = New System.Drawing.Size(82, 22)
        Me.toolSelect.Text = "Provést dotaz"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'scMain
        '
        Me.scMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.scMain.Location = New System.Drawing.Point(12, 12)
        Me.scMain.Name = "scMain"
        Me.scMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.Controls.Add(Me.lblState)
        Me.scMain.Panel1.Controls.Add(Me.cbState)
        Me.scMain.Panel1.Controls.Add(Me.txtNote)
        Me.scMain.Panel1.Controls.Add(Me.lblName)
        Me.scMain.Panel1.Controls.Add(Me.txtCDepth)
        Me.scMain.Panel1.Controls.Add(Me.lblNote)
        Me.scMain.Panel1.Controls.Add(Me.txtTerrain)
        Me.scMain.Panel1.Controls.Add(Me.lblXCoor)
        Me.scMain.Panel1.Controls.Add(Me.lblTerrain)
        Me.scMain.Panel1.Controls.Add(Me.txtXCoor)
        Me.scMain.Panel1.Controls.Add(Me.txtSellaTiaID)
        Me.scMain.Panel1.Controls.Add(Me.cbSystem)
        Me.scMain.Panel1.Controls.Add(Me.txtInvert)
        Me.scMain.Panel1.Controls.Add(Me.lblYCoor)
        Me.scMain.Panel1.Controls.Add(Me.lblSubType)
        Me.scMain.Panel1.Controls.Add(Me.lblSystem)
        Me.scMain.Panel1.Controls.Add(Me.lblInvert)
        Me.scMain.Panel1.Controls.Add(Me.txtYCoor)
        Me.scMain.Panel1.Controls.Add(Me.cbSubType)
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.DataGrid)
        Me.scMain.Size = New System.Drawing.Size(472, 245)
        Me.scMain.SplitterDistance = 136
        Me.scMain.TabIndex = 4
        '
        'lblState
        '
        Me.lblState.AutoSize = True
        Me.lblState.Location = New System.Drawing.Point(3, 84)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(32, 13)
        Me.lblState.TabIndex = 43
        Me.lblState.Text = "Stav:"
        '
        'cbState
        '
        Me.cbState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbState.FormattingEnabled = True
        Me.cbState.Location = New System.Drawing.Point(90, 81)
        Me.cbState.Name = "cbState"
        Me.cbState.Size = New System.Drawing.Size(100, 21)
        Me.cbState.TabIndex = 44
        '
        'toolFillVertexesByInvert
        '
        Me.toolFillVertexesByInvert.Name = "toolFillVertexesByInvert"
        Me.toolFillVertexesByInvert.Size = New System.Drawing.Size(213, 22)
        Me.toolFillVertexesByInvert.Text = "Doplnit výšku vrcholu"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(210, 6)
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(210, 6)
        '
        'sellaTiaObvebexUzel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(493, 302)
        Me.Controls.Add(Me.scMain)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "sellaTiaObvebexUzel"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Editor uzlu"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.scMain.Panel1.ResumeLayout(False)
        Me.scMain.Panel1.PerformLayout()
        Me.scMain.Panel2.ResumeLayout(False)
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents DataGrid As System.Windows.Forms.DataGridView
    Friend WithEvents txtYCoor As System.Windows.Forms.TextBox
    Friend WithEvents lblYCoor As System.Windows.Forms.Label
    Friend WithEvents txtXCoor As System.Windows.Forms.TextBox
    Friend WithEvents lblXCoor As System.Windows.Forms.Label
    Friend WithEvents txtCDepth As System.Windows.Forms.TextBox
    Friend WithEvents txtTerrain As System.Windows.Forms.TextBox
    Friend WithEvents lblTerrain As System.Windows.Forms.Label
    Friend WithEvents txtInvert As System.Windows.Forms.TextBox
    Friend WithEvents lblInvert As System.Windows.Forms.Label
    Friend WithEvents txtSellaTiaID As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lblSubType As System.Windows.Forms.Label
    Friend WithEvents cbSubType As System.Windows.Forms.ComboBox
    Friend WithEvents cbSystem As System.Windows.Forms.ComboBox
    Friend WithEvents lblSystem As System.Windows.Forms.Label
    Friend WithEvents txtNote As System.Windows.Forms.TextBox
    Friend WithEvents lblNote As System.Windows.Forms.Label
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents toolQuery As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSelect As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolGeometry As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolFce As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents toolRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolDataIn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolDataOut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents scMain As System.Windows.Forms.SplitContainer
    Friend WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents cbState As System.Windows.Forms.ComboBox
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolFillVertexesByInvert As System.Windows.Forms.ToolStripMenuItem
End Class
