<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sellaTiaObvebexObjektCS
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(sellaTiaObvebexObjektCS))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.btnApply = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.cbSystem = New System.Windows.Forms.ComboBox
        Me.lblSystem = New System.Windows.Forms.Label
        Me.btnSewer = New System.Windows.Forms.Button
        Me.btn_dHQ = New System.Windows.Forms.Button
        Me.btnToNode = New System.Windows.Forms.Button
        Me.btnFromNode = New System.Windows.Forms.Button
        Me.txtNote = New System.Windows.Forms.TextBox
        Me.lblNote = New System.Windows.Forms.Label
        Me.txtSewer = New System.Windows.Forms.TextBox
        Me.lblSewer = New System.Windows.Forms.Label
        Me.txt_dHQ = New System.Windows.Forms.TextBox
        Me.lbl_dHQ = New System.Windows.Forms.Label
        Me.cbCalcType = New System.Windows.Forms.ComboBox
        Me.lblCalcType = New System.Windows.Forms.Label
        Me.cbSubType = New System.Windows.Forms.ComboBox
        Me.lblSubType = New System.Windows.Forms.Label
        Me.txtSellaTiaID = New System.Windows.Forms.TextBox
        Me.lblName = New System.Windows.Forms.Label
        Me.txtQconst = New System.Windows.Forms.TextBox
        Me.lblQconst = New System.Windows.Forms.Label
        Me.txtStopLevel = New System.Windows.Forms.TextBox
        Me.lblStopLevel = New System.Windows.Forms.Label
        Me.txtStartLevel = New System.Windows.Forms.TextBox
        Me.lblStartLevel = New System.Windows.Forms.Label
        Me.txtToNode = New System.Windows.Forms.TextBox
        Me.lblToNode = New System.Windows.Forms.Label
        Me.txtFromNode = New System.Windows.Forms.TextBox
        Me.lblFromNode = New System.Windows.Forms.Label
        Me.DataGrid = New System.Windows.Forms.DataGridView
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.tool_dHQ = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.toolFce = New System.Windows.Forms.ToolStripSplitButton
        Me.toolDataIn = New System.Windows.Forms.ToolStripMenuItem
        Me.toolDataOut = New System.Windows.Forms.ToolStripMenuItem
        Me.toolRename = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.toolQuery = New System.Windows.Forms.ToolStripButton
        Me.toolSelect = New System.Windows.Forms.ToolStripButton
        Me.scMain = New System.Windows.Forms.SplitContainer
        Me.lblState = New System.Windows.Forms.Label
        Me.cbState = New System.Windows.Forms.ComboBox
        Me.txtStartDepth = New System.Windows.Forms.TextBox
        Me.txtStopDepth = New System.Windows.Forms.TextBox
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(329, 326)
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
        'cbSystem
        '
        Me.cbSystem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSystem.FormattingEnabled = True
        Me.cbSystem.Location = New System.Drawing.Point(89, 108)
        Me.cbSystem.Name = "cbSystem"
        Me.cbSystem.Size = New System.Drawing.Size(100, 21)
        Me.cbSystem.TabIndex = 19
        '
        'lblSystem
        '
        Me.lblSystem.AutoSize = True
        Me.lblSystem.Location = New System.Drawing.Point(2, 111)
        Me.lblSystem.Name = "lblSystem"
        Me.lblSystem.Size = New System.Drawing.Size(44, 13)
        Me.lblSystem.TabIndex = 18
        Me.lblSystem.Text = "Systém:"
        '
        'btnSewer
        '
        Me.btnSewer.FlatAppearance.BorderSize = 0
        Me.btnSewer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSewer.Image = CType(resources.GetObject("btnSewer.Image"), System.Drawing.Image)
        Me.btnSewer.Location = New System.Drawing.Point(435, 107)
        Me.btnSewer.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSewer.Name = "btnSewer"
        Me.btnSewer.Size = New System.Drawing.Size(20, 20)
        Me.btnSewer.TabIndex = 22
        Me.btnSewer.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.btnSewer.UseVisualStyleBackColor = True
        '
        'btn_dHQ
        '
        Me.btn_dHQ.FlatAppearance.BorderSize = 0
        Me.btn_dHQ.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn_dHQ.Image = CType(resources.GetObject("btn_dHQ.Image"), System.Drawing.Image)
        Me.btn_dHQ.Location = New System.Drawing.Point(435, 133)
        Me.btn_dHQ.Margin = New System.Windows.Forms.Padding(0)
        Me.btn_dHQ.Name = "btn_dHQ"
        Me.btn_dHQ.Size = New System.Drawing.Size(20, 20)
        Me.btn_dHQ.TabIndex = 25
        Me.btn_dHQ.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.btn_dHQ.UseVisualStyleBackColor = True
        '
        'btnToNode
        '
        Me.btnToNode.FlatAppearance.BorderSize = 0
        Me.btnToNode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnToNode.Image = CType(resources.GetObject("btnToNode.Image"), System.Drawing.Image)
        Me.btnToNode.Location = New System.Drawing.Point(189, 28)
        Me.btnToNode.Margin = New System.Windows.Forms.Padding(0)
        Me.btnToNode.Name = "btnToNode"
        Me.btnToNode.Size = New System.Drawing.Size(20, 20)
        Me.btnToNode.TabIndex = 6
        Me.btnToNode.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.btnToNode.UseVisualStyleBackColor = True
        '
        'btnFromNode
        '
        Me.btnFromNode.FlatAppearance.BorderSize = 0
        Me.btnFromNode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFromNode.Image = CType(resources.GetObject("btnFromNode.Image"), System.Drawing.Image)
        Me.btnFromNode.Location = New System.Drawing.Point(189, 3)
        Me.btnFromNode.Margin = New System.Windows.Forms.Padding(0)
        Me.btnFromNode.Name = "btnFromNode"
        Me.btnFromNode.Size = New System.Drawing.Size(20, 20)
        Me.btnFromNode.TabIndex = 2
        Me.btnFromNode.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnFromNode.UseVisualStyleBackColor = True
        '
        'txtNote
        '
        Me.txtNote.Location = New System.Drawing.Point(89, 160)
        Me.txtNote.Name = "txtNote"
        Me.txtNote.Size = New System.Drawing.Size(367, 20)
        Me.txtNote.TabIndex = 27
        '
        'lblNote
        '
        Me.lblNote.AutoSize = True
        Me.lblNote.Location = New System.Drawing.Point(2, 163)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(60, 13)
        Me.lblNote.TabIndex = 26
        Me.lblNote.Text = "Poznámka:"
        '
        'txtSewer
        '
        Me.txtSewer.Location = New System.Drawing.Point(312, 108)
        Me.txtSewer.Name = "txtSewer"
        Me.txtSewer.Size = New System.Drawing.Size(100, 20)
        Me.txtSewer.TabIndex = 21
        '
        'lblSewer
        '
        Me.lblSewer.AutoSize = True
        Me.lblSewer.Location = New System.Drawing.Point(221, 112)
        Me.lblSewer.Name = "lblSewer"
        Me.lblSewer.Size = New System.Drawing.Size(38, 13)
        Me.lblSewer.TabIndex = 20
        Me.lblSewer.Text = "Stoka:"
        '
        'txt_dHQ
        '
        Me.txt_dHQ.Location = New System.Drawing.Point(312, 134)
        Me.txt_dHQ.Name = "txt_dHQ"
        Me.txt_dHQ.Size = New System.Drawing.Size(100, 20)
        Me.txt_dHQ.TabIndex = 24
        '
        'lbl_dHQ
        '
        Me.lbl_dHQ.AutoSize = True
        Me.lbl_dHQ.Location = New System.Drawing.Point(221, 137)
        Me.lbl_dHQ.Name = "lbl_dHQ"
        Me.lbl_dHQ.Size = New System.Drawing.Size(71, 13)
        Me.lbl_dHQ.TabIndex = 23
        Me.lbl_dHQ.Text = "(d)HQ křivka:"
        '
        'cbCalcType
        '
        Me.cbCalcType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCalcType.FormattingEnabled = True
        Me.cbCalcType.Location = New System.Drawing.Point(312, 81)
        Me.cbCalcType.Name = "cbCalcType"
        Me.cbCalcType.Size = New System.Drawing.Size(100, 21)
        Me.cbCalcType.TabIndex = 17
        '
        'lblCalcType
        '
        Me.lblCalcType.AutoSize = True
        Me.lblCalcType.Location = New System.Drawing.Point(221, 84)
        Me.lblCalcType.Name = "lblCalcType"
        Me.lblCalcType.Size = New System.Drawing.Size(69, 13)
        Me.lblCalcType.TabIndex = 16
        Me.lblCalcType.Text = "Typ výpočtu:"
        '
        'cbSubType
        '
        Me.cbSubType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSubType.FormattingEnabled = True
        Me.cbSubType.Location = New System.Drawing.Point(89, 81)
        Me.cbSubType.Name = "cbSubType"
        Me.cbSubType.Size = New System.Drawing.Size(100, 21)
        Me.cbSubType.TabIndex = 15
        '
        'lblSubType
        '
        Me.lblSubType.AutoSize = True
        Me.lblSubType.Location = New System.Drawing.Point(2, 84)
        Me.lblSubType.Name = "lblSubType"
        Me.lblSubType.Size = New System.Drawing.Size(28, 13)
        Me.lblSubType.TabIndex = 14
        Me.lblSubType.Text = "Typ:"
        '
        'txtSellaTiaID
        '
        Me.txtSellaTiaID.Location = New System.Drawing.Point(89, 55)
        Me.txtSellaTiaID.Name = "txtSellaTiaID"
        Me.txtSellaTiaID.Size = New System.Drawing.Size(100, 20)
        Me.txtSellaTiaID.TabIndex = 11
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(2, 58)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(41, 13)
        Me.lblName.TabIndex = 10
        Me.lblName.Text = "Název:"
        '
        'txtQconst
        '
        Me.txtQconst.Location = New System.Drawing.Point(355, 56)
        Me.txtQconst.Name = "txtQconst"
        Me.txtQconst.Size = New System.Drawing.Size(57, 20)
        Me.txtQconst.TabIndex = 13
        '
        'lblQconst
        '
        Me.lblQconst.AutoSize = True
        Me.lblQconst.Location = New System.Drawing.Point(221, 58)
        Me.lblQconst.Name = "lblQconst"
        Me.lblQconst.Size = New System.Drawing.Size(128, 13)
        Me.lblQconst.TabIndex = 12
        Me.lblQconst.Text = "Konstantní průtok [m3/s]:"
        '
        'txtStopLevel
        '
        Me.txtStopLevel.Location = New System.Drawing.Point(355, 30)
        Me.txtStopLevel.Name = "txtStopLevel"
        Me.txtStopLevel.Size = New System.Drawing.Size(57, 20)
        Me.txtStopLevel.TabIndex = 9
        '
        'lblStopLevel
        '
        Me.lblStopLevel.AutoSize = True
        Me.lblStopLevel.Location = New System.Drawing.Point(221, 32)
        Me.lblStopLevel.Name = "lblStopLevel"
        Me.lblStopLevel.Size = New System.Drawing.Size(131, 13)
        Me.lblStopLevel.TabIndex = 8
        Me.lblStopLevel.Text = "Vypínací hladina [m n.m.]:"
        '
        'txtStartLevel
        '
        Me.txtStartLevel.Location = New System.Drawing.Point(355, 4)
        Me.txtStartLevel.Name = "txtStartLevel"
        Me.txtStartLevel.Size = New System.Drawing.Size(57, 20)
        Me.txtStartLevel.TabIndex = 4
        '
        'lblStartLevel
        '
        Me.lblStartLevel.AutoSize = True
        Me.lblStartLevel.Location = New System.Drawing.Point(221, 8)
        Me.lblStartLevel.Name = "lblStartLevel"
        Me.lblStartLevel.Size = New System.Drawing.Size(132, 13)
        Me.lblStartLevel.TabIndex = 3
        Me.lblStartLevel.Text = "Zapínací hladina [m n.m.]:"
        '
        'txtToNode
        '
        Me.txtToNode.Enabled = False
        Me.txtToNode.Location = New System.Drawing.Point(89, 29)
        Me.txtToNode.Name = "txtToNode"
        Me.txtToNode.Size = New System.Drawing.Size(100, 20)
        Me.txtToNode.TabIndex = 7
        '
        'lblToNode
        '
        Me.lblToNode.AutoSize = True
        Me.lblToNode.Location = New System.Drawing.Point(2, 32)
        Me.lblToNode.Name = "lblToNode"
        Me.lblToNode.Size = New System.Drawing.Size(71, 13)
        Me.lblToNode.TabIndex = 5
        Me.lblToNode.Text = "Dolní šachta:"
        '
        'txtFromNode
        '
        Me.txtFromNode.Enabled = False
        Me.txtFromNode.Location = New System.Drawing.Point(89, 3)
        Me.txtFromNode.Name = "txtFromNode"
        Me.txtFromNode.Size = New System.Drawing.Size(100, 20)
        Me.txtFromNode.TabIndex = 1
        '
        'lblFromNode
        '
        Me.lblFromNode.AutoSize = True
        Me.lblFromNode.Location = New System.Drawing.Point(2, 6)
        Me.lblFromNode.Name = "lblFromNode"
        Me.lblFromNode.Size = New System.Drawing.Size(72, 13)
        Me.lblFromNode.TabIndex = 0
        Me.lblFromNode.Text = "Horní šachta:"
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
        Me.DataGrid.Size = New System.Drawing.Size(465, 114)
        Me.DataGrid.TabIndex = 28
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tool_dHQ, Me.ToolStripSeparator2, Me.toolFce, Me.ToolStripSeparator1, Me.toolQuery, Me.toolSelect})
        Me.ToolStrip1.Location = New System.Drawing.Point(12, 330)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(291, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tool_dHQ
        '
        Me.tool_dHQ.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tool_dHQ.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tool_dHQ.Name = "tool_dHQ"
        Me.tool_dHQ.Size = New System.Drawing.Size(75, 22)
        Me.tool_dHQ.Text = "dH-Q křivka"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'toolFce
        '
        Me.toolFce.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.toolFce.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolDataIn, Me.toolDataOut, Me.toolRename})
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
        Me.toolQuery.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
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
        Me.scMain.Panel1.Controls.Add(Me.txtStartDepth)
        Me.scMain.Panel1.Controls.Add(Me.txtStopDepth)
        Me.scMain.Panel1.Controls.Add(Me.cbSystem)
        Me.scMain.Panel1.Controls.Add(Me.lblFromNode)
        Me.scMain.Panel1.Controls.Add(Me.lblSystem)
        Me.scMain.Panel1.Controls.Add(Me.txtFromNode)
        Me.scMain.Panel1.Controls.Add(Me.btnSewer)
        Me.scMain.Panel1.Controls.Add(Me.lblToNode)
        Me.scMain.Panel1.Controls.Add(Me.btn_dHQ)
        Me.scMain.Panel1.Controls.Add(Me.txtToNode)
        Me.scMain.Panel1.Controls.Add(Me.btnToNode)
        Me.scMain.Panel1.Controls.Add(Me.lblStartLevel)
        Me.scMain.Panel1.Controls.Add(Me.btnFromNode)
        Me.scMain.Panel1.Controls.Add(Me.txtStartLevel)
        Me.scMain.Panel1.Controls.Add(Me.txtNote)
        Me.scMain.Panel1.Controls.Add(Me.lblStopLevel)
        Me.scMain.Panel1.Controls.Add(Me.lblNote)
        Me.scMain.Panel1.Controls.Add(Me.txtStopLevel)
        Me.scMain.Panel1.Controls.Add(Me.txtSewer)
        Me.scMain.Panel1.Controls.Add(Me.lblQconst)
        Me.scMain.Panel1.Controls.Add(Me.lblSewer)
        Me.scMain.Panel1.Controls.Add(Me.txtQconst)
        Me.scMain.Panel1.Controls.Add(Me.txt_dHQ)
        Me.scMain.Panel1.Controls.Add(Me.lblName)
        Me.scMain.Panel1.Controls.Add(Me.lbl_dHQ)
        Me.scMain.Panel1.Controls.Add(Me.txtSellaTiaID)
        Me.scMain.Panel1.Controls.Add(Me.cbCalcType)
        Me.scMain.Panel1.Controls.Add(Me.lblSubType)
        Me.scMain.Panel1.Controls.Add(Me.lblCalcType)
        Me.scMain.Panel1.Controls.Add(Me.cbSubType)
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.DataGrid)
        Me.scMain.Size = New System.Drawing.Size(465, 307)
        Me.scMain.SplitterDistance = 189
        Me.scMain.TabIndex = 3
        '
        'lblState
        '
        Me.lblState.AutoSize = True
        Me.lblState.Location = New System.Drawing.Point(2, 138)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(32, 13)
        Me.lblState.TabIndex = 45
        Me.lblState.Text = "Stav:"
        '
        'cbState
        '
        Me.cbState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbState.FormattingEnabled = True
        Me.cbState.Location = New System.Drawing.Point(89, 134)
        Me.cbState.Name = "cbState"
        Me.cbState.Size = New System.Drawing.Size(100, 21)
        Me.cbState.TabIndex = 46
        '
        'txtStartDepth
        '
        Me.txtStartDepth.Enabled = False
        Me.txtStartDepth.Location = New System.Drawing.Point(418, 5)
        Me.txtStartDepth.Name = "txtStartDepth"
        Me.txtStartDepth.Size = New System.Drawing.Size(44, 20)
        Me.txtStartDepth.TabIndex = 28
        '
        'txtStopDepth
        '
        Me.txtStopDepth.Enabled = False
        Me.txtStopDepth.Location = New System.Drawing.Point(418, 31)
        Me.txtStopDepth.Name = "txtStopDepth"
        Me.txtStopDepth.Size = New System.Drawing.Size(44, 20)
        Me.txtStopDepth.TabIndex = 29
        '
        'sellaTiaObvebexObjektCS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(487, 367)
        Me.Controls.Add(Me.scMain)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "sellaTiaObvebexObjektCS"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Editor čerpání (čerpadla)"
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
    Friend WithEvents btnSewer As System.Windows.Forms.Button
    Friend WithEvents btn_dHQ As System.Windows.Forms.Button
    Friend WithEvents btnToNode As System.Windows.Forms.Button
    Friend WithEvents btnFromNode As System.Windows.Forms.Button
    Friend WithEvents txtNote As System.Windows.Forms.TextBox
    Friend WithEvents lblNote As System.Windows.Forms.Label
    Friend WithEvents txtSewer As System.Windows.Forms.TextBox
    Friend WithEvents lblSewer As System.Windows.Forms.Label
    Friend WithEvents txt_dHQ As System.Windows.Forms.TextBox
    Friend WithEvents lbl_dHQ As System.Windows.Forms.Label
    Friend WithEvents cbCalcType As System.Windows.Forms.ComboBox
    Friend WithEvents lblCalcType As System.Windows.Forms.Label
    Friend WithEvents cbSubType As System.Windows.Forms.ComboBox
    Friend WithEvents lblSubType As System.Windows.Forms.Label
    Friend WithEvents txtSellaTiaID As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtQconst As System.Windows.Forms.TextBox
    Friend WithEvents lblQconst As System.Windows.Forms.Label
    Friend WithEvents txtStopLevel As System.Windows.Forms.TextBox
    Friend WithEvents lblStopLevel As System.Windows.Forms.Label
    Friend WithEvents txtStartLevel As System.Windows.Forms.TextBox
    Friend WithEvents lblStartLevel As System.Windows.Forms.Label
    Friend WithEvents txtToNode As System.Windows.Forms.TextBox
    Friend WithEvents lblToNode As System.Windows.Forms.Label
    Friend WithEvents txtFromNode As System.Windows.Forms.TextBox
    Friend WithEvents lblFromNode As System.Windows.Forms.Label
    Friend WithEvents DataGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolQuery As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSelect As System.Windows.Forms.ToolStripButton
    Friend WithEvents tool_dHQ As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cbSystem As System.Windows.Forms.ComboBox
    Friend WithEvents lblSystem As System.Windows.Forms.Label
    Friend WithEvents toolFce As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents toolDataIn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolDataOut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents scMain As System.Windows.Forms.SplitContainer
    Friend WithEvents txtStartDepth As System.Windows.Forms.TextBox
    Friend WithEvents txtStopDepth As System.Windows.Forms.TextBox
    Friend WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents cbState As System.Windows.Forms.ComboBox
End Class
