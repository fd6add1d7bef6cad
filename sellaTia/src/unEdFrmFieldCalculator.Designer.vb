<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmFieldCalculator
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
        Me.lblDestTable = New System.Windows.Forms.Label()
        Me.cmbDestTable = New System.Windows.Forms.ComboBox()
        Me.lblDestColumn = New System.Windows.Forms.Label()
        Me.cmbDestColumn = New System.Windows.Forms.ComboBox()
        Me.grbExpression = New System.Windows.Forms.GroupBox()
        Me.lstColumn = New System.Windows.Forms.ListBox()
        Me.lstFunction = New System.Windows.Forms.ListBox()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.chkSelectedOnly = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.grbExpression.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(254, 339)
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
        'lblDestTable
        '
        Me.lblDestTable.AutoSize = True
        Me.lblDestTable.Location = New System.Drawing.Point(12, 9)
        Me.lblDestTable.Name = "lblDestTable"
        Me.lblDestTable.Size = New System.Drawing.Size(49, 13)
        Me.lblDestTable.TabIndex = 1
        Me.lblDestTable.Text = "Tabulka:"
        '
        'cmbDestTable
        '
        Me.cmbDestTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDestTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbDestTable.FormattingEnabled = True
        Me.cmbDestTable.Location = New System.Drawing.Point(110, 6)
        Me.cmbDestTable.Name = "cmbDestTable"
        Me.cmbDestTable.Size = New System.Drawing.Size(290, 21)
        Me.cmbDestTable.TabIndex = 2
        '
        'lblDestColumn
        '
        Me.lblDestColumn.AutoSize = True
        Me.lblDestColumn.Location = New System.Drawing.Point(12, 36)
        Me.lblDestColumn.Name = "lblDestColumn"
        Me.lblDestColumn.Size = New System.Drawing.Size(49, 13)
        Me.lblDestColumn.TabIndex = 3
        Me.lblDestColumn.Text = "Sloupec:"
        '
        'cmbDestColumn
        '
        Me.cmbDestColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDestColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbDestColumn.FormattingEnabled = True
        Me.cmbDestColumn.Location = New System.Drawing.Point(110, 33)
        Me.cmbDestColumn.Name = "cmbDestColumn"
        Me.cmbDestColumn.Size = New System.Drawing.Size(290, 21)
        Me.cmbDestColumn.TabIndex = 4
        '
        'grbExpression
        '
        Me.grbExpression.Controls.Add(Me.lstColumn)
        Me.grbExpression.Controls.Add(Me.lstFunction)
        Me.grbExpression.Controls.Add(Me.txtValue)
        Me.grbExpression.Location = New System.Drawing.Point(12, 60)
        Me.grbExpression.Name = "grbExpression"
        Me.grbExpression.Size = New System.Drawing.Size(388, 250)
        Me.grbExpression.TabIndex = 5
        Me.grbExpression.TabStop = False
        Me.grbExpression.Text = "Výraz"
        '
        'lstColumn
        '
        Me.lstColumn.FormattingEnabled = True
        Me.lstColumn.Location = New System.Drawing.Point(9, 19)
        Me.lstColumn.Name = "lstColumn"
        Me.lstColumn.Size = New System.Drawing.Size(180, 108)
        Me.lstColumn.TabIndex = 0
        '
        'lstFunction
        '
        Me.lstFunction.FormattingEnabled = True
        Me.lstFunction.Location = New System.Drawing.Point(199, 19)
        Me.lstFunction.Name = "lstFunction"
        Me.lstFunction.Size = New System.Drawing.Size(180, 108)
        Me.lstFunction.TabIndex = 1
        '
        'txtValue
        '
        Me.txtValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtValue.Location = New System.Drawing.Point(9, 135)
        Me.txtValue.Multiline = True
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(370, 105)
        Me.txtValue.TabIndex = 2
        '
        'chkSelectedOnly
        '
        Me.chkSelectedOnly.AutoSize = True
        Me.chkSelectedOnly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkSelectedOnly.Location = New System.Drawing.Point(12, 318)
        Me.chkSelectedOnly.Name = "chkSelectedOnly"
        Me.chkSelectedOnly.Size = New System.Drawing.Size(171, 17)
        Me.chkSelectedOnly.TabIndex = 6
        Me.chkSelectedOnly.Text = "Vyplnit pouze vybrané záznamy"
        Me.chkSelectedOnly.UseVisualStyleBackColor = True
        '
        'unEdFrmFieldCalculator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(412, 380)
        Me.Controls.Add(Me.chkSelectedOnly)
        Me.Controls.Add(Me.grbExpression)
        Me.Controls.Add(Me.cmbDestColumn)
        Me.Controls.Add(Me.lblDestColumn)
        Me.Controls.Add(Me.cmbDestTable)
        Me.Controls.Add(Me.lblDestTable)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmFieldCalculator"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Kalkulátor hodnoty pole"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.grbExpression.ResumeLayout(False)
        Me.grbExpression.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblDestTable As System.Windows.Forms.Label
    Friend WithEvents cmbDestTable As System.Windows.Forms.ComboBox
    Friend WithEvents lblDestColumn As System.Windows.Forms.Label
    Friend WithEvents cmbDestColumn As System.Windows.Forms.ComboBox
    Friend WithEvents grbExpression As System.Windows.Forms.GroupBox
    Friend WithEvents lstColumn As System.Windows.Forms.ListBox
    Friend WithEvents lstFunction As System.Windows.Forms.ListBox
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents chkSelectedOnly As System.Windows.Forms.CheckBox
End Class
