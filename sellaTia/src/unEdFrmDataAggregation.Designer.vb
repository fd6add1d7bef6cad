<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmDataAggregation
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
        Me.gbTarget = New System.Windows.Forms.GroupBox
        Me.lblTargetColumn = New System.Windows.Forms.Label
        Me.cbTargetColumn = New System.Windows.Forms.ComboBox
        Me.lblTargetTable = New System.Windows.Forms.Label
        Me.cbTargetTable = New System.Windows.Forms.ComboBox
        Me.chkTargetSelectedOnly = New System.Windows.Forms.CheckBox
        Me.gbSource = New System.Windows.Forms.GroupBox
        Me.chkSourceSelectedOnly = New System.Windows.Forms.CheckBox
        Me.lblSourceSolumn = New System.Windows.Forms.Label
        Me.cbSourceColumn = New System.Windows.Forms.ComboBox
        Me.lblSourceTable = New System.Windows.Forms.Label
        Me.cbSourceTable = New System.Windows.Forms.ComboBox
        Me.lblFunction = New System.Windows.Forms.Label
        Me.gbAggregation = New System.Windows.Forms.GroupBox
        Me.lblWeightedColumn = New System.Windows.Forms.Label
        Me.txtValue = New System.Windows.Forms.TextBox
        Me.cbWeightedColumn = New System.Windows.Forms.ComboBox
        Me.lblValue = New System.Windows.Forms.Label
        Me.cbFunction = New System.Windows.Forms.ComboBox
        Me.gbTask = New System.Windows.Forms.GroupBox
        Me.rbGeometryAssignment = New System.Windows.Forms.RadioButton
        Me.rbAssignmentByInPolygon = New System.Windows.Forms.RadioButton
        Me.rbAggregation = New System.Windows.Forms.RadioButton
        Me.rbAssignmentByMinimalDistance = New System.Windows.Forms.RadioButton
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gbTarget.SuspendLayout()
        Me.gbSource.SuspendLayout()
        Me.gbAggregation.SuspendLayout()
        Me.gbTask.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(269, 458)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 1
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
        'gbTarget
        '
        Me.gbTarget.Controls.Add(Me.lblTargetColumn)
        Me.gbTarget.Controls.Add(Me.cbTargetColumn)
        Me.gbTarget.Controls.Add(Me.lblTargetTable)
        Me.gbTarget.Controls.Add(Me.cbTargetTable)
        Me.gbTarget.Controls.Add(Me.chkTargetSelectedOnly)
        Me.gbTarget.Location = New System.Drawing.Point(13, 131)
        Me.gbTarget.Name = "gbTarget"
        Me.gbTarget.Size = New System.Drawing.Size(402, 102)
        Me.gbTarget.TabIndex = 17
        Me.gbTarget.TabStop = False
        Me.gbTarget.Text = "Cíl:"
        '
        'lblTargetColumn
        '
        Me.lblTargetColumn.AutoSize = True
        Me.lblTargetColumn.Location = New System.Drawing.Point(6, 49)
        Me.lblTargetColumn.Name = "lblTargetColumn"
        Me.lblTargetColumn.Size = New System.Drawing.Size(49, 13)
        Me.lblTargetColumn.TabIndex = 12
        Me.lblTargetColumn.Text = "Sloupec:"
        '
        'cbTargetColumn
        '
        Me.cbTargetColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTargetColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbTargetColumn.FormattingEnabled = True
        Me.cbTargetColumn.Location = New System.Drawing.Point(110, 46)
        Me.cbTargetColumn.Name = "cbTargetColumn"
        Me.cbTargetColumn.Size = New System.Drawing.Size(281, 21)
        Me.cbTargetColumn.TabIndex = 11
        '
        'lblTargetTable
        '
        Me.lblTargetTable.AutoSize = True
        Me.lblTargetTable.Location = New System.Drawing.Point(6, 22)
        Me.lblTargetTable.Name = "lblTargetTable"
        Me.lblTargetTable.Size = New System.Drawing.Size(49, 13)
        Me.lblTargetTable.TabIndex = 10
        Me.lblTargetTable.Text = "Tabulka:"
        '
        'cbTargetTable
        '
        Me.cbTargetTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTargetTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbTargetTable.FormattingEnabled = True
        Me.cbTargetTable.Location = New System.Drawing.Point(110, 19)
        Me.cbTargetTable.Name = "cbTargetTable"
        Me.cbTargetTable.Size = New System.Drawing.Size(281, 21)
        Me.cbTargetTable.TabIndex = 4
        '
        'chkTargetSelectedOnly
        '
        Me.chkTargetSelectedOnly.AutoSize = True
        Me.chkTargetSelectedOnly.Checked = True
        Me.chkTargetSelectedOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTargetSelectedOnly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkTargetSelectedOnly.Location = New System.Drawing.Point(110, 73)
        Me.chkTargetSelectedOnly.Name = "chkTargetSelectedOnly"
        Me.chkTargetSelectedOnly.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkTargetSelectedOnly.Size = New System.Drawing.Size(187, 17)
        Me.chkTargetSelectedOnly.TabIndex = 9
        Me.chkTargetSelectedOnly.Text = "Provést pouze pro vybrané objekty"
        Me.chkTargetSelectedOnly.UseVisualStyleBackColor = True
        '
        'gbSource
        '
        Me.gbSource.Controls.Add(Me.chkSourceSelectedOnly)
        Me.gbSource.Controls.Add(Me.lblSourceSolumn)
        Me.gbSource.Controls.Add(Me.cbSourceColumn)
        Me.gbSource.Controls.Add(Me.lblSourceTable)
        Me.gbSource.Controls.Add(Me.cbSourceTable)
        Me.gbSource.Location = New System.Drawing.Point(13, 239)
        Me.gbSource.Name = "gbSource"
        Me.gbSource.Size = New System.Drawing.Size(402, 102)
        Me.gbSource.TabIndex = 18
        Me.gbSource.TabStop = False
        Me.gbSource.Text = "Zdroj:"
        '
        'chkSourceSelectedOnly
        '
        Me.chkSourceSelectedOnly.AutoSize = True
        Me.chkSourceSelectedOnly.Checked = True
        Me.chkSourceSelectedOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSourceSelectedOnly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkSourceSelectedOnly.Location = New System.Drawing.Point(110, 73)
        Me.chkSourceSelectedOnly.Name = "chkSourceSelectedOnly"
        Me.chkSourceSelectedOnly.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSourceSelectedOnly.Size = New System.Drawing.Size(186, 17)
        Me.chkSourceSelectedOnly.TabIndex = 13
        Me.chkSourceSelectedOnly.Text = "Provést pouze s vybranými objekty"
        Me.chkSourceSelectedOnly.UseVisualStyleBackColor = True
        '
        'lblSourceSolumn
        '
        Me.lblSourceSolumn.AutoSize = True
        Me.lblSourceSolumn.Location = New System.Drawing.Point(6, 49)
        Me.lblSourceSolumn.Name = "lblSourceSolumn"
        Me.lblSourceSolumn.Size = New System.Drawing.Size(49, 13)
        Me.lblSourceSolumn.TabIndex = 12
        Me.lblSourceSolumn.Text = "Sloupec:"
        '
        'cbSourceColumn
        '
        Me.cbSourceColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSourceColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbSourceColumn.FormattingEnabled = True
        Me.cbSourceColumn.Location = New System.Drawing.Point(110, 46)
        Me.cbSourceColumn.Name = "cbSourceColumn"
        Me.cbSourceColumn.Size = New System.Drawing.Size(281, 21)
        Me.cbSourceColumn.TabIndex = 11
        '
        'lblSourceTable
        '
        Me.lblSourceTable.AutoSize = True
        Me.lblSourceTable.Location = New System.Drawing.Point(6, 22)
        Me.lblSourceTable.Name = "lblSourceTable"
        Me.lblSourceTable.Size = New System.Drawing.Size(49, 13)
        Me.lblSourceTable.TabIndex = 10
        Me.lblSourceTable.Text = "Tabulka:"
        '
        'cbSourceTable
        '
        Me.cbSourceTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSourceTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbSourceTable.FormattingEnabled = True
        Me.cbSourceTable.Location = New System.Drawing.Point(110, 19)
        Me.cbSourceTable.Name = "cbSourceTable"
        Me.cbSourceTable.Size = New System.Drawing.Size(281, 21)
        Me.cbSourceTable.TabIndex = 4
        '
        'lblFunction
        '
        Me.lblFunction.AutoSize = True
        Me.lblFunction.Location = New System.Drawing.Point(6, 22)
        Me.lblFunction.Name = "lblFunction"
        Me.lblFunction.Size = New System.Drawing.Size(46, 13)
        Me.lblFunction.TabIndex = 10
        Me.lblFunction.Text = "Funkce:"
        '
        'gbAggregation
        '
        Me.gbAggregation.Controls.Add(Me.lblWeightedColumn)
        Me.gbAggregation.Controls.Add(Me.txtValue)
        Me.gbAggregation.Controls.Add(Me.cbWeightedColumn)
        Me.gbAggregation.Controls.Add(Me.lblValue)
        Me.gbAggregation.Controls.Add(Me.lblFunction)
        Me.gbAggregation.Controls.Add(Me.cbFunction)
        Me.gbAggregation.Location = New System.Drawing.Point(13, 347)
        Me.gbAggregation.Name = "gbAggregation"
        Me.gbAggregation.Size = New System.Drawing.Size(402, 103)
        Me.gbAggregation.TabIndex = 19
        Me.gbAggregation.TabStop = False
        Me.gbAggregation.Text = "Definice agregace:"
        '
        'lblWeightedColumn
        '
        Me.lblWeightedColumn.AutoSize = True
        Me.lblWeightedColumn.Location = New System.Drawing.Point(6, 49)
        Me.lblWeightedColumn.Name = "lblWeightedColumn"
        Me.lblWeightedColumn.Size = New System.Drawing.Size(93, 13)
        Me.lblWeightedColumn.TabIndex = 14
        Me.lblWeightedColumn.Text = "Sloupec váhy dat:"
        '
        'txtValue
        '
        Me.txtValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtValue.Location = New System.Drawing.Point(110, 73)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(93, 20)
        Me.txtValue.TabIndex = 13
        '
        'cbWeightedColumn
        '
        Me.cbWeightedColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWeightedColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbWeightedColumn.FormattingEnabled = True
        Me.cbWeightedColumn.Location = New System.Drawing.Point(110, 46)
        Me.cbWeightedColumn.Name = "cbWeightedColumn"
        Me.cbWeightedColumn.Size = New System.Drawing.Size(281, 21)
        Me.cbWeightedColumn.TabIndex = 13
        '
        'lblValue
        '
        Me.lblValue.AutoSize = True
        Me.lblValue.Location = New System.Drawing.Point(6, 76)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(51, 13)
        Me.lblValue.TabIndex = 12
        Me.lblValue.Text = "Hodnota:"
        '
        'cbFunction
        '
        Me.cbFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFunction.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbFunction.FormattingEnabled = True
        Me.cbFunction.Location = New System.Drawing.Point(110, 19)
        Me.cbFunction.Name = "cbFunction"
        Me.cbFunction.Size = New System.Drawing.Size(281, 21)
        Me.cbFunction.TabIndex = 4
        '
        'gbTask
        '
        Me.gbTask.Controls.Add(Me.rbGeometryAssignment)
        Me.gbTask.Controls.Add(Me.rbAssignmentByInPolygon)
        Me.gbTask.Controls.Add(Me.rbAggregation)
        Me.gbTask.Controls.Add(Me.rbAssignmentByMinimalDistance)
        Me.gbTask.Location = New System.Drawing.Point(13, 12)
        Me.gbTask.Name = "gbTask"
        Me.gbTask.Size = New System.Drawing.Size(399, 113)
        Me.gbTask.TabIndex = 20
        Me.gbTask.TabStop = False
        Me.gbTask.Text = "Typ úlohy"
        '
        'rbGeometryAssignment
        '
        Me.rbGeometryAssignment.AutoSize = True
        Me.rbGeometryAssignment.Location = New System.Drawing.Point(9, 88)
        Me.rbGeometryAssignment.Name = "rbGeometryAssignment"
        Me.rbGeometryAssignment.Size = New System.Drawing.Size(118, 17)
        Me.rbGeometryAssignment.TabIndex = 3
        Me.rbGeometryAssignment.TabStop = True
        Me.rbGeometryAssignment.Text = "Přiřazení geometrie"
        Me.rbGeometryAssignment.UseVisualStyleBackColor = True
        '
        'rbAssignmentByInPolygon
        '
        Me.rbAssignmentByInPolygon.AutoSize = True
        Me.rbAssignmentByInPolygon.Location = New System.Drawing.Point(9, 42)
        Me.rbAssignmentByInPolygon.Name = "rbAssignmentByInPolygon"
        Me.rbAssignmentByInPolygon.Size = New System.Drawing.Size(237, 17)
        Me.rbAssignmentByInPolygon.TabIndex = 2
        Me.rbAssignmentByInPolygon.TabStop = True
        Me.rbAssignmentByInPolygon.Text = "Přiřazení hodnoty dle polohy uvnitř polygonu"
        Me.rbAssignmentByInPolygon.UseVisualStyleBackColor = True
        '
        'rbAggregation
        '
        Me.rbAggregation.AutoSize = True
        Me.rbAggregation.Location = New System.Drawing.Point(9, 65)
        Me.rbAggregation.Name = "rbAggregation"
        Me.rbAggregation.Size = New System.Drawing.Size(183, 17)
        Me.rbAggregation.TabIndex = 1
        Me.rbAggregation.TabStop = True
        Me.rbAggregation.Text = "Agregace hodnot uvnitř polygonu"
        Me.rbAggregation.UseVisualStyleBackColor = True
        '
        'rbAssignmentByMinimalDistance
        '
        Me.rbAssignmentByMinimalDistance.AutoSize = True
        Me.rbAssignmentByMinimalDistance.Location = New System.Drawing.Point(9, 19)
        Me.rbAssignmentByMinimalDistance.Name = "rbAssignmentByMinimalDistance"
        Me.rbAssignmentByMinimalDistance.Size = New System.Drawing.Size(349, 17)
        Me.rbAssignmentByMinimalDistance.TabIndex = 0
        Me.rbAssignmentByMinimalDistance.TabStop = True
        Me.rbAssignmentByMinimalDistance.Text = "Přiřazení hodnoty dle minimální vzdálenosti k bodu nebo středu čáry"
        Me.rbAssignmentByMinimalDistance.UseVisualStyleBackColor = True
        '
        'unEdFrmDataAggregation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(427, 499)
        Me.Controls.Add(Me.gbTask)
        Me.Controls.Add(Me.gbAggregation)
        Me.Controls.Add(Me.gbSource)
        Me.Controls.Add(Me.gbTarget)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmDataAggregation"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Přiřazení nebo agregace atributových dat"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.gbTarget.ResumeLayout(False)
        Me.gbTarget.PerformLayout()
        Me.gbSource.ResumeLayout(False)
        Me.gbSource.PerformLayout()
        Me.gbAggregation.ResumeLayout(False)
        Me.gbAggregation.PerformLayout()
        Me.gbTask.ResumeLayout(False)
        Me.gbTask.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents gbTarget As System.Windows.Forms.GroupBox
    Friend WithEvents cbTargetTable As System.Windows.Forms.ComboBox
    Friend WithEvents chkTargetSelectedOnly As System.Windows.Forms.CheckBox
    Friend WithEvents lblTargetTable As System.Windows.Forms.Label
    Friend WithEvents lblTargetColumn As System.Windows.Forms.Label
    Friend WithEvents cbTargetColumn As System.Windows.Forms.ComboBox
    Friend WithEvents gbSource As System.Windows.Forms.GroupBox
    Friend WithEvents lblSourceSolumn As System.Windows.Forms.Label
    Friend WithEvents cbSourceColumn As System.Windows.Forms.ComboBox
    Friend WithEvents lblSourceTable As System.Windows.Forms.Label
    Friend WithEvents cbSourceTable As System.Windows.Forms.ComboBox
    Friend WithEvents lblFunction As System.Windows.Forms.Label
    Friend WithEvents gbAggregation As System.Windows.Forms.GroupBox
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents cbFunction As System.Windows.Forms.ComboBox
    Friend WithEvents lblWeightedColumn As System.Windows.Forms.Label
    Friend WithEvents cbWeightedColumn As System.Windows.Forms.ComboBox
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents gbTask As System.Windows.Forms.GroupBox
    Friend WithEvents rbAssignmentByMinimalDistance As System.Windows.Forms.RadioButton
    Friend WithEvents chkSourceSelectedOnly As System.Windows.Forms.CheckBox
    Friend WithEvents rbAggregation As System.Windows.Forms.RadioButton
    Friend WithEvents rbAssignmentByInPolygon As System.Windows.Forms.RadioButton
    Friend WithEvents rbGeometryAssignment As System.Windows.Forms.RadioButton
End Class
