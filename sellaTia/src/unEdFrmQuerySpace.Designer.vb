<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmQuerySpace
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.chkShowSelected = New System.Windows.Forms.CheckBox()
        Me.lblTargetTable = New System.Windows.Forms.Label()
        Me.lstTargetTable = New System.Windows.Forms.CheckedListBox()
        Me.cmbMethod = New System.Windows.Forms.ComboBox()
        Me.lblMethod = New System.Windows.Forms.Label()
        Me.cmbSourceTable = New System.Windows.Forms.ComboBox()
        Me.lblSourceTable = New System.Windows.Forms.Label()
        Me.chkSelectedOnly = New System.Windows.Forms.CheckBox()
        Me.cmbSpatialSelectionMethod = New System.Windows.Forms.ComboBox()
        Me.lblSpatialSelectionMethod = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdApply, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(211, 373)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdApply.Location = New System.Drawing.Point(3, 3)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(67, 23)
        Me.cmdApply.TabIndex = 0
        Me.cmdApply.Text = "Použít"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Location = New System.Drawing.Point(76, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(67, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Zavřít"
        '
        'chkShowSelected
        '
        Me.chkShowSelected.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkShowSelected.AutoSize = True
        Me.chkShowSelected.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkShowSelected.Location = New System.Drawing.Point(12, 379)
        Me.chkShowSelected.Name = "chkShowSelected"
        Me.chkShowSelected.Size = New System.Drawing.Size(126, 17)
        Me.chkShowSelected.TabIndex = 10
        Me.chkShowSelected.Text = "Zobrazit vybraná data"
        Me.chkShowSelected.UseVisualStyleBackColor = True
        '
        'lblTargetTable
        '
        Me.lblTargetTable.AutoSize = True
        Me.lblTargetTable.Location = New System.Drawing.Point(9, 53)
        Me.lblTargetTable.Name = "lblTargetTable"
        Me.lblTargetTable.Size = New System.Drawing.Size(78, 13)
        Me.lblTargetTable.TabIndex = 7
        Me.lblTargetTable.Text = "Cílové tabulky:"
        '
        'lstTargetTable
        '
        Me.lstTargetTable.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstTargetTable.FormattingEnabled = True
        Me.lstTargetTable.Location = New System.Drawing.Point(9, 69)
        Me.lstTargetTable.Name = "lstTargetTable"
        Me.lstTargetTable.Size = New System.Drawing.Size(350, 182)
        Me.lstTargetTable.TabIndex = 11
        '
        'cmbMethod
        '
        Me.cmbMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMethod.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbMethod.FormattingEnabled = True
        Me.cmbMethod.Location = New System.Drawing.Point(9, 25)
        Me.cmbMethod.Name = "cmbMethod"
        Me.cmbMethod.Size = New System.Drawing.Size(350, 21)
        Me.cmbMethod.TabIndex = 13
        '
        'lblMethod
        '
        Me.lblMethod.AutoSize = True
        Me.lblMethod.Location = New System.Drawing.Point(9, 9)
        Me.lblMethod.Name = "lblMethod"
        Me.lblMethod.Size = New System.Drawing.Size(46, 13)
        Me.lblMethod.TabIndex = 12
        Me.lblMethod.Text = "Metoda:"
        '
        'cmbSourceTable
        '
        Me.cmbSourceTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSourceTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbSourceTable.FormattingEnabled = True
        Me.cmbSourceTable.Location = New System.Drawing.Point(9, 274)
        Me.cmbSourceTable.Name = "cmbSourceTable"
        Me.cmbSourceTable.Size = New System.Drawing.Size(350, 21)
        Me.cmbSourceTable.TabIndex = 15
        '
        'lblSourceTable
        '
        Me.lblSourceTable.AutoSize = True
        Me.lblSourceTable.Location = New System.Drawing.Point(9, 258)
        Me.lblSourceTable.Name = "lblSourceTable"
        Me.lblSourceTable.Size = New System.Drawing.Size(90, 13)
        Me.lblSourceTable.TabIndex = 14
        Me.lblSourceTable.Text = "Zdrojová tabulka:"
        '
        'chkSelectedOnly
        '
        Me.chkSelectedOnly.AutoSize = True
        Me.chkSelectedOnly.Checked = True
        Me.chkSelectedOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSelectedOnly.Location = New System.Drawing.Point(9, 300)
        Me.chkSelectedOnly.Name = "chkSelectedOnly"
        Me.chkSelectedOnly.Size = New System.Drawing.Size(236, 17)
        Me.chkSelectedOnly.TabIndex = 16
        Me.chkSelectedOnly.Text = "Pouze vybrané objekty (ve zdrojové tabulce)"
        Me.chkSelectedOnly.UseVisualStyleBackColor = True
        '
        'cmbSpatialSelectionMethod
        '
        Me.cmbSpatialSelectionMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSpatialSelectionMethod.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbSpatialSelectionMethod.FormattingEnabled = True
        Me.cmbSpatialSelectionMethod.Location = New System.Drawing.Point(9, 341)
        Me.cmbSpatialSelectionMethod.Name = "cmbSpatialSelectionMethod"
        Me.cmbSpatialSelectionMethod.Size = New System.Drawing.Size(350, 21)
        Me.cmbSpatialSelectionMethod.TabIndex = 18
        '
        'lblSpatialSelectionMethod
        '
        Me.lblSpatialSelectionMethod.AutoSize = True
        Me.lblSpatialSelectionMethod.Location = New System.Drawing.Point(9, 325)
        Me.lblSpatialSelectionMethod.Name = "lblSpatialSelectionMethod"
        Me.lblSpatialSelectionMethod.Size = New System.Drawing.Size(221, 13)
        Me.lblSpatialSelectionMethod.TabIndex = 17
        Me.lblSpatialSelectionMethod.Text = "Topologický vztah cílových tabulek ke zdroji:"
        '
        'unEdFrmQuerySpace
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(369, 414)
        Me.Controls.Add(Me.cmbSpatialSelectionMethod)
        Me.Controls.Add(Me.lblSpatialSelectionMethod)
        Me.Controls.Add(Me.chkSelectedOnly)
        Me.Controls.Add(Me.cmbSourceTable)
        Me.Controls.Add(Me.lblSourceTable)
        Me.Controls.Add(Me.cmbMethod)
        Me.Controls.Add(Me.lblMethod)
        Me.Controls.Add(Me.lstTargetTable)
        Me.Controls.Add(Me.chkShowSelected)
        Me.Controls.Add(Me.lblTargetTable)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmQuerySpace"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Výběr dat pomocí pozice v prostoru"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents chkShowSelected As System.Windows.Forms.CheckBox
    Friend WithEvents lblTargetTable As System.Windows.Forms.Label
    Friend WithEvents lstTargetTable As System.Windows.Forms.CheckedListBox
    Friend WithEvents cmbMethod As System.Windows.Forms.ComboBox
    Friend WithEvents lblMethod As System.Windows.Forms.Label
    Friend WithEvents cmbSourceTable As System.Windows.Forms.ComboBox
    Friend WithEvents lblSourceTable As System.Windows.Forms.Label
    Friend WithEvents chkSelectedOnly As System.Windows.Forms.CheckBox
    Friend WithEvents cmbSpatialSelectionMethod As System.Windows.Forms.ComboBox
    Friend WithEvents lblSpatialSelectionMethod As System.Windows.Forms.Label
End Class
