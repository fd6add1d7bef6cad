<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sellaTiaObvebexSewer
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(sellaTiaObvebexSewer))
		Me.tlpDialogue = New System.Windows.Forms.TableLayoutPanel()
		Me.btnSave = New System.Windows.Forms.Button()
		Me.btnCancel = New System.Windows.Forms.Button()
		Me.txtDescription = New System.Windows.Forms.TextBox()
		Me.lblDescription = New System.Windows.Forms.Label()
		Me.txtName = New System.Windows.Forms.TextBox()
		Me.lblName = New System.Windows.Forms.Label()
		Me.lstList = New System.Windows.Forms.ListBox()
		Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
		Me.toolNew = New System.Windows.Forms.ToolStripButton()
		Me.toolDelete = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
		Me.toolSelect = New System.Windows.Forms.ToolStripButton()
		Me.toolLongProf = New System.Windows.Forms.ToolStripButton()
		Me.toolWinplan = New System.Windows.Forms.ToolStripButton()
		Me.toolTable = New System.Windows.Forms.ToolStripButton()
		Me.toolMap = New System.Windows.Forms.ToolStripButton()
		Me.toolDXF = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
		Me.toolQuery = New System.Windows.Forms.ToolStripButton()
		Me.toolRunQuery = New System.Windows.Forms.ToolStripButton()
		Me.scMain = New System.Windows.Forms.SplitContainer()
		Me.tlpDialogue.SuspendLayout()
		Me.ToolStrip1.SuspendLayout()
		CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.scMain.Panel1.SuspendLayout()
		Me.scMain.Panel2.SuspendLayout()
		Me.scMain.SuspendLayout()
		Me.SuspendLayout()
		'
		'tlpDialogue
		'
		Me.tlpDialogue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.tlpDialogue.ColumnCount = 2
		Me.tlpDialogue.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.tlpDialogue.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.tlpDialogue.Controls.Add(Me.btnSave, 0, 0)
		Me.tlpDialogue.Controls.Add(Me.btnCancel, 1, 0)
		Me.tlpDialogue.Location = New System.Drawing.Point(316, 415)
		Me.tlpDialogue.Name = "tlpDialogue"
		Me.tlpDialogue.RowCount = 1
		Me.tlpDialogue.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.tlpDialogue.Size = New System.Drawing.Size(146, 29)
		Me.tlpDialogue.TabIndex = 6
		'
		'btnSave
		'
		Me.btnSave.Anchor = System.Windows.Forms.AnchorStyles.None
		Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnSave.Location = New System.Drawing.Point(3, 3)
		Me.btnSave.Name = "btnSave"
		Me.btnSave.Size = New System.Drawing.Size(67, 23)
		Me.btnSave.TabIndex = 0
		Me.btnSave.Text = "Uložit"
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
		'txtDescription
		'
		Me.txtDescription.Location = New System.Drawing.Point(59, 29)
		Me.txtDescription.Name = "txtDescription"
		Me.txtDescription.Size = New System.Drawing.Size(389, 20)
		Me.txtDescription.TabIndex = 3
		'
		'lblDescription
		'
		Me.lblDescription.AutoSize = True
		Me.lblDescription.Location = New System.Drawing.Point(1, 32)
		Me.lblDescription.Name = "lblDescription"
		Me.lblDescription.Size = New System.Drawing.Size(36, 13)
		Me.lblDescription.TabIndex = 2
		Me.lblDescription.Text = "Popis:"
		'
		'txtName
		'
		Me.txtName.Location = New System.Drawing.Point(59, 3)
		Me.txtName.Name = "txtName"
		Me.txtName.Size = New System.Drawing.Size(389, 20)
		Me.txtName.TabIndex = 1
		'
		'lblName
		'
		Me.lblName.AutoSize = True
		Me.lblName.Location = New System.Drawing.Point(1, 6)
		Me.lblName.Name = "lblName"
		Me.lblName.Size = New System.Drawing.Size(41, 13)
		Me.lblName.TabIndex = 0
		Me.lblName.Text = "Název:"
		'
		'lstList
		'
		Me.lstList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.lstList.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lstList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
		Me.lstList.FormattingEnabled = True
		Me.lstList.ItemHeight = 20
		Me.lstList.Location = New System.Drawing.Point(0, 0)
		Me.lstList.Name = "lstList"
		Me.lstList.Size = New System.Drawing.Size(451, 318)
		Me.lstList.TabIndex = 4
		'
		'ToolStrip1
		'
		Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolNew, Me.toolDelete, Me.ToolStripSeparator1, Me.toolSelect, Me.toolLongProf, Me.toolWinplan, Me.toolTable, Me.toolMap, Me.toolDXF, Me.ToolStripSeparator3, Me.toolQuery, Me.toolRunQuery})
		Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
		Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
		Me.ToolStrip1.Name = "ToolStrip1"
		Me.ToolStrip1.Size = New System.Drawing.Size(474, 25)
		Me.ToolStrip1.TabIndex = 5
		Me.ToolStrip1.Text = "ToolStrip1"
		'
		'toolNew
		'
		Me.toolNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.toolNew.Image = CType(resources.GetObject("toolNew.Image"), System.Drawing.Image)
		Me.toolNew.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.toolNew.Name = "toolNew"
		Me.toolNew.Size = New System.Drawing.Size(23, 22)
		Me.toolNew.Text = "Nová stoka"
		'
		'toolDelete
		'
		Me.toolDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.toolDelete.Image = CType(resources.GetObject("toolDelete.Image"), System.Drawing.Image)
		Me.toolDelete.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.toolDelete.Name = "toolDelete"
		Me.toolDelete.Size = New System.Drawing.Size(23, 22)
		Me.toolDelete.Text = "Smazat stoku"
		'
		'ToolStripSeparator1
		'
		Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
		Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
		'
		'toolSelect
		'
		Me.toolSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.toolSelect.Image = CType(resources.GetObject("toolSelect.Image"), System.Drawing.Image)
		Me.toolSelect.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.toolSelect.Name = "toolSelect"
		Me.toolSelect.Size = New System.Drawing.Size(23, 22)
		Me.toolSelect.Text = "Vybrat/označit stoku"
		'
		'toolLongProf
		'
		Me.toolLongProf.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.toolLongProf.Image = CType(resources.GetObject("toolLongProf.Image"), System.Drawing.Image)
		Me.toolLongProf.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.toolLongProf.Name = "toolLongProf"
		Me.toolLongProf.Size = New System.Drawing.Size(23, 22)
		Me.toolLongProf.Text = "Zobrazit podélný profil"
		'
		'toolWinplan
		'
		Me.toolWinplan.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.toolWinplan.Image = CType(resources.GetObject("toolWinplan.Image"), System.Drawing.Image)
		Me.toolWinplan.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.toolWinplan.Name = "toolWinplan"
		Me.toolWinplan.Size = New System.Drawing.Size(23, 22)
		Me.toolWinplan.Text = "Do PPKan (WINPLAN)"
		'
		'toolTable
		'
		Me.toolTable.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.toolTable.Image = CType(resources.GetObject("toolTable.Image"), System.Drawing.Image)
		Me.toolTable.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.toolTable.Name = "toolTable"
		Me.toolTable.Size = New System.Drawing.Size(23, 22)
		Me.toolTable.Text = "Zobrazit tabulku charakteristik"
		'
		'toolMap
		'
		Me.toolMap.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.toolMap.Image = CType(resources.GetObject("toolMap.Image"), System.Drawing.Image)
		Me.toolMap.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.toolMap.Name = "toolMap"
		Me.toolMap.Size = New System.Drawing.Size(23, 22)
		Me.toolMap.Text = "Převést stoky do samostatné tabulky"
		'
		'toolDXF
		'
		Me.toolDXF.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.toolDXF.Image = CType(resources.GetObject("toolDXF.Image"), System.Drawing.Image)
		Me.toolDXF.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.toolDXF.Name = "toolDXF"
		Me.toolDXF.Size = New System.Drawing.Size(23, 22)
		Me.toolDXF.Text = "Do DXF"
		'
		'ToolStripSeparator3
		'
		Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
		Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
		'
		'toolQuery
		'
		Me.toolQuery.Image = CType(resources.GetObject("toolQuery.Image"), System.Drawing.Image)
		Me.toolQuery.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.toolQuery.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.toolQuery.Name = "toolQuery"
		Me.toolQuery.Size = New System.Drawing.Size(49, 22)
		Me.toolQuery.Text = "QBE"
		Me.toolQuery.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.toolQuery.ToolTipText = "Nastavit dialog pro dotaz"
		'
		'toolRunQuery
		'
		Me.toolRunQuery.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.toolRunQuery.Image = CType(resources.GetObject("toolRunQuery.Image"), System.Drawing.Image)
		Me.toolRunQuery.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.toolRunQuery.Name = "toolRunQuery"
		Me.toolRunQuery.Size = New System.Drawing.Size(82, 22)
		Me.toolRunQuery.Text = "Provést dotaz"
		'
		'scMain
		'
		Me.scMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
		Me.scMain.Location = New System.Drawing.Point(12, 28)
		Me.scMain.Name = "scMain"
		Me.scMain.Orientation = System.Windows.Forms.Orientation.Horizontal
		'
		'scMain.Panel1
		'
		Me.scMain.Panel1.Controls.Add(Me.txtName)
		Me.scMain.Panel1.Controls.Add(Me.lblName)
		Me.scMain.Panel1.Controls.Add(Me.txtDescription)
		Me.scMain.Panel1.Controls.Add(Me.lblDescription)
		'
		'scMain.Panel2
		'
		Me.scMain.Panel2.Controls.Add(Me.lstList)
		Me.scMain.Size = New System.Drawing.Size(451, 378)
		Me.scMain.SplitterDistance = 56
		Me.scMain.TabIndex = 9
		'
		'sellaTiaObvebexSewer
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(474, 456)
		Me.Controls.Add(Me.scMain)
		Me.Controls.Add(Me.tlpDialogue)
		Me.Controls.Add(Me.ToolStrip1)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "sellaTiaObvebexSewer"
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Editace stok"
		Me.tlpDialogue.ResumeLayout(False)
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
	Friend WithEvents tlpDialogue As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents btnSave As System.Windows.Forms.Button
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents txtDescription As System.Windows.Forms.TextBox
	Friend WithEvents lblDescription As System.Windows.Forms.Label
	Friend WithEvents txtName As System.Windows.Forms.TextBox
	Friend WithEvents lblName As System.Windows.Forms.Label
	Friend WithEvents lstList As System.Windows.Forms.ListBox
	Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
	Friend WithEvents toolNew As System.Windows.Forms.ToolStripButton
	Friend WithEvents toolDelete As System.Windows.Forms.ToolStripButton
	Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents toolSelect As System.Windows.Forms.ToolStripButton
	Friend WithEvents toolLongProf As System.Windows.Forms.ToolStripButton
	Friend WithEvents toolTable As System.Windows.Forms.ToolStripButton
	Friend WithEvents toolWinplan As System.Windows.Forms.ToolStripButton
	Friend WithEvents toolMap As System.Windows.Forms.ToolStripButton
	Friend WithEvents toolQuery As System.Windows.Forms.ToolStripButton
	Friend WithEvents toolRunQuery As System.Windows.Forms.ToolStripButton
	Friend WithEvents scMain As System.Windows.Forms.SplitContainer
    Friend WithEvents toolDXF As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
#End Region
End Class
