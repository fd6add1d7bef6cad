<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmTopologyOverlay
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.cmdApply = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.grbSource = New System.Windows.Forms.GroupBox
        Me.cmbSourceTable = New System.Windows.Forms.ComboBox
        Me.chkSelectedOnly = New System.Windows.Forms.CheckBox
        Me.grbTarget = New System.Windows.Forms.GroupBox
        Me.cmbExistingTable = New System.Windows.Forms.ComboBox
        Me.rabNew = New System.Windows.Forms.RadioButton
        Me.rabExisting = New System.Windows.Forms.RadioButton
        Me.txtNewTable = New System.Windows.Forms.TextBox
        Me.grbAnalysis = New System.Windows.Forms.GroupBox
        Me.lstList = New System.Windows.Forms.ListBox
        Me.grbHelpTable = New System.Windows.Forms.GroupBox
        Me.cmbHelpTable = New System.Windows.Forms.ComboBox
        Me.TableLayoutPanel1.SuspendLayout()
        Me.grbSource.SuspendLayout()
        Me.grbTarget.SuspendLayout()
        Me.grbAnalysis.SuspendLayout()
        Me.grbHelpTable.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(356, 242)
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
        'grbSource
        '
        Me.grbSource.Controls.Add(Me.cmbSourceTable)
        Me.grbSource.Controls.Add(Me.chkSelectedOnly)
        Me.grbSource.Location = New System.Drawing.Point(209, 12)
        Me.grbSource.Name = "grbSource"
        Me.grbSource.Size = New System.Drawing.Size(293, 68)
        Me.grbSource.TabIndex = 9
        Me.grbSource.TabStop = False
        Me.grbSource.Text = "Vstupní tabulka:"
        '
        'cmbSourceTable
        '
        Me.cmbSourceTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSourceTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbSourceTable.FormattingEnabled = True
        Me.cmbSourceTable.Location = New System.Drawing.Point(12, 17)
        Me.cmbSourceTable.Name = "cmbSourceTable"
        Me.cmbSourceTable.Size = New System.Drawing.Size(271, 21)
        Me.cmbSourceTable.TabIndex = 4
        '
        'chkSelectedOnly
        '
        Me.chkSelectedOnly.AutoSize = True
        Me.chkSelectedOnly.Checked = True
        Me.chkSelectedOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSelectedOnly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkSelectedOnly.Location = New System.Drawing.Point(12, 44)
        Me.chkSelectedOnly.Name = "chkSelectedOnly"
        Me.chkSelectedOnly.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelectedOnly.Size = New System.Drawing.Size(187, 17)
        Me.chkSelectedOnly.TabIndex = 9
        Me.chkSelectedOnly.Text = "Provést pouze pro vybrané objekty"
        Me.chkSelectedOnly.UseVisualStyleBackColor = True
        '
        'grbTarget
        '
        Me.grbTarget.Controls.Add(Me.cmbExistingTable)
        Me.grbTarget.Controls.Add(Me.rabNew)
        Me.grbTarget.Controls.Add(Me.rabExisting)
        Me.grbTarget.Controls.Add(Me.txtNewTable)
        Me.grbTarget.Location = New System.Drawing.Point(209, 166)
        Me.grbTarget.Name = "grbTarget"
        Me.grbTarget.Size = New System.Drawing.Size(293, 70)
        Me.grbTarget.TabIndex = 10
        Me.grbTarget.TabStop = False
        Me.grbTarget.Text = "Uložit data v tabulce:"
        '
        'cmbExistingTable
        '
        Me.cmbExistingTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbExistingTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbExistingTable.FormattingEnabled = True
        Me.cmbExistingTable.Location = New System.Drawing.Point(103, 16)
        Me.cmbExistingTable.Name = "cmbExistingTable"
        Me.cmbExistingTable.Size = New System.Drawing.Size(180, 21)
        Me.cmbExistingTable.TabIndex = 7
        '
        'rabNew
        '
        Me.rabNew.AutoSize = True
        Me.rabNew.Location = New System.Drawing.Point(12, 45)
        Me.rabNew.Name = "rabNew"
        Me.rabNew.Size = New System.Drawing.Size(54, 17)
        Me.rabNew.TabIndex = 5
        Me.rabNew.TabStop = True
        Me.rabNew.Text = "Nová:"
        Me.rabNew.UseVisualStyleBackColor = True
        '
        'rabExisting
        '
        Me.rabExisting.AutoSize = True
        Me.rabExisting.Location = New System.Drawing.Point(12, 19)
        Me.rabExisting.Name = "rabExisting"
        Me.rabExisting.Size = New System.Drawing.Size(77, 17)
        Me.rabExisting.TabIndex = 4
        Me.rabExisting.TabStop = True
        Me.rabExisting.Text = "Existujíxcí:"
        Me.rabExisting.UseVisualStyleBackColor = True
        '
        'txtNewTable
        '
        Me.txtNewTable.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNewTable.Location = New System.Drawing.Point(103, 42)
        Me.txtNewTable.Name = "txtNewTable"
        Me.txtNewTable.Size = New System.Drawing.Size(180, 20)
        Me.txtNewTable.TabIndex = 0
        '
        'grbAnalysis
        '
        Me.grbAnalysis.Controls.Add(Me.lstList)
        Me.grbAnalysis.Location = New System.Drawing.Point(12, 12)
        Me.grbAnalysis.Name = "grbAnalysis"
        Me.grbAnalysis.Size = New System.Drawing.Size(191, 224)
        Me.grbAnalysis.TabIndex = 15
        Me.grbAnalysis.TabStop = False
        Me.grbAnalysis.Text = "Typ analýzy"
        '
        'lstList
        '
        Me.lstList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstList.FormattingEnabled = True
        Me.lstList.ItemHeight = 32
        Me.lstList.Location = New System.Drawing.Point(11, 19)
        Me.lstList.Name = "lstList"
        Me.lstList.Size = New System.Drawing.Size(169, 194)
        Me.lstList.TabIndex = 6
        '
        'grbHelpTable
        '
        Me.grbHelpTable.Controls.Add(Me.cmbHelpTable)
        Me.grbHelpTable.Location = New System.Drawing.Point(209, 86)
        Me.grbHelpTable.Name = "grbHelpTable"
        Me.grbHelpTable.Size = New System.Drawing.Size(293, 74)
        Me.grbHelpTable.TabIndex = 16
        Me.grbHelpTable.TabStop = False
        Me.grbHelpTable.Text = "Table"
        '
        'cmbHelpTable
        '
        Me.cmbHelpTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbHelpTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbHelpTable.FormattingEnabled = True
        Me.cmbHelpTable.Location = New System.Drawing.Point(11, 17)
        Me.cmbHelpTable.Name = "cmbHelpTable"
        Me.cmbHelpTable.Size = New System.Drawing.Size(271, 21)
        Me.cmbHelpTable.TabIndex = 5
        '
        'unEdFrmTopologyOverlay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(513, 283)
        Me.Controls.Add(Me.grbHelpTable)
        Me.Controls.Add(Me.grbAnalysis)
        Me.Controls.Add(Me.grbSource)
        Me.Controls.Add(Me.grbTarget)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmTopologyOverlay"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Topologické překrytí"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.grbSource.ResumeLayout(False)
        Me.grbSource.PerformLayout()
        Me.grbTarget.ResumeLayout(False)
        Me.grbTarget.PerformLayout()
        Me.grbAnalysis.ResumeLayout(False)
        Me.grbHelpTable.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents grbSource As System.Windows.Forms.GroupBox
    Friend WithEvents cmbSourceTable As System.Windows.Forms.ComboBox
    Friend WithEvents grbTarget As System.Windows.Forms.GroupBox
    Friend WithEvents rabNew As System.Windows.Forms.RadioButton
    Friend WithEvents rabExisting As System.Windows.Forms.RadioButton
    Friend WithEvents txtNewTable As System.Windows.Forms.TextBox
    Friend WithEvents chkSelectedOnly As System.Windows.Forms.CheckBox
    Friend WithEvents cmbExistingTable As System.Windows.Forms.ComboBox
    Friend WithEvents grbAnalysis As System.Windows.Forms.GroupBox
    Friend WithEvents lstList As System.Windows.Forms.ListBox
    Friend WithEvents grbHelpTable As System.Windows.Forms.GroupBox
    Friend WithEvents cmbHelpTable As System.Windows.Forms.ComboBox
End Class
