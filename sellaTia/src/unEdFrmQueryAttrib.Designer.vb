<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmQueryAttrib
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(unEdFrmQueryAttrib))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.grbAttributes = New System.Windows.Forms.GroupBox()
        Me.lblValue = New System.Windows.Forms.Label()
        Me.lblColumn = New System.Windows.Forms.Label()
        Me.btnValues = New System.Windows.Forms.Button()
        Me.lstColumn = New System.Windows.Forms.ListBox()
        Me.lstValue = New System.Windows.Forms.ListBox()
        Me.lblFunction = New System.Windows.Forms.Label()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.cmbTable = New System.Windows.Forms.ComboBox()
        Me.lblTable = New System.Windows.Forms.Label()
        Me.chkShowSelected = New System.Windows.Forms.CheckBox()
        Me.lblMethod = New System.Windows.Forms.Label()
        Me.cmbMethod = New System.Windows.Forms.ComboBox()
        Me.lblOperators = New System.Windows.Forms.Label()
        Me.lstOperator = New System.Windows.Forms.ListBox()
        Me.lstFunction = New System.Windows.Forms.ListBox()
        Me.tcSelectType = New System.Windows.Forms.TabControl()
        Me.tpSQL = New System.Windows.Forms.TabPage()
        Me.tpFunction = New System.Windows.Forms.TabPage()
        Me.rbFunctionDuplicityByTopology = New System.Windows.Forms.RadioButton()
        Me.rbFunctionDuplicityByAttribute = New System.Windows.Forms.RadioButton()
        Me.cbSystemTablesOnly = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.grbAttributes.SuspendLayout()
        Me.tcSelectType.SuspendLayout()
        Me.tpSQL.SuspendLayout()
        Me.tpFunction.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(351, 531)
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
        'grbAttributes
        '
        Me.grbAttributes.Controls.Add(Me.lblValue)
        Me.grbAttributes.Controls.Add(Me.lblColumn)
        Me.grbAttributes.Controls.Add(Me.btnValues)
        Me.grbAttributes.Controls.Add(Me.lstColumn)
        Me.grbAttributes.Controls.Add(Me.lstValue)
        Me.grbAttributes.Location = New System.Drawing.Point(12, 60)
        Me.grbAttributes.Name = "grbAttributes"
        Me.grbAttributes.Size = New System.Drawing.Size(488, 164)
        Me.grbAttributes.TabIndex = 5
        Me.grbAttributes.TabStop = False
        '
        'lblValue
        '
        Me.lblValue.AutoSize = True
        Me.lblValue.Location = New System.Drawing.Point(262, 16)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(50, 13)
        Me.lblValue.TabIndex = 24
        Me.lblValue.Text = "Hodnoty:"
        '
        'lblColumn
        '
        Me.lblColumn.AutoSize = True
        Me.lblColumn.Location = New System.Drawing.Point(9, 16)
        Me.lblColumn.Name = "lblColumn"
        Me.lblColumn.Size = New System.Drawing.Size(49, 13)
        Me.lblColumn.TabIndex = 2
        Me.lblColumn.Text = "Sloupec:"
        '
        'btnValues
        '
        Me.btnValues.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnValues.Font = New System.Drawing.Font("Symbol", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.btnValues.Image = CType(resources.GetObject("btnValues.Image"), System.Drawing.Image)
        Me.btnValues.Location = New System.Drawing.Point(231, 82)
        Me.btnValues.Name = "btnValues"
        Me.btnValues.Size = New System.Drawing.Size(28, 26)
        Me.btnValues.TabIndex = 3
        Me.btnValues.UseVisualStyleBackColor = True
        '
        'lstColumn
        '
        Me.lstColumn.FormattingEnabled = True
        Me.lstColumn.Location = New System.Drawing.Point(12, 32)
        Me.lstColumn.Name = "lstColumn"
        Me.lstColumn.Size = New System.Drawing.Size(213, 121)
        Me.lstColumn.TabIndex = 2
        '
        'lstValue
        '
        Me.lstValue.FormattingEnabled = True
        Me.lstValue.Location = New System.Drawing.Point(265, 32)
        Me.lstValue.Name = "lstValue"
        Me.lstValue.Size = New System.Drawing.Size(213, 121)
        Me.lstValue.TabIndex = 4
        '
        'lblFunction
        '
        Me.lblFunction.AutoSize = True
        Me.lblFunction.Location = New System.Drawing.Point(261, 3)
        Me.lblFunction.Name = "lblFunction"
        Me.lblFunction.Size = New System.Drawing.Size(46, 13)
        Me.lblFunction.TabIndex = 5
        Me.lblFunction.Text = "Funkce:"
        '
        'txtValue
        '
        Me.txtValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtValue.Location = New System.Drawing.Point(6, 146)
        Me.txtValue.Multiline = True
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(468, 107)
        Me.txtValue.TabIndex = 7
        '
        'cmbTable
        '
        Me.cmbTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbTable.FormattingEnabled = True
        Me.cmbTable.Location = New System.Drawing.Point(144, 33)
        Me.cmbTable.Name = "cmbTable"
        Me.cmbTable.Size = New System.Drawing.Size(346, 21)
        Me.cmbTable.TabIndex = 1
        '
        'lblTable
        '
        Me.lblTable.AutoSize = True
        Me.lblTable.Location = New System.Drawing.Point(12, 36)
        Me.lblTable.Name = "lblTable"
        Me.lblTable.Size = New System.Drawing.Size(49, 13)
        Me.lblTable.TabIndex = 1
        Me.lblTable.Text = "Tabulka:"
        '
        'chkShowSelected
        '
        Me.chkShowSelected.AutoSize = True
        Me.chkShowSelected.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkShowSelected.Location = New System.Drawing.Point(12, 522)
        Me.chkShowSelected.Name = "chkShowSelected"
        Me.chkShowSelected.Size = New System.Drawing.Size(126, 17)
        Me.chkShowSelected.TabIndex = 6
        Me.chkShowSelected.Text = "Zobrazit vybraná data"
        Me.chkShowSelected.UseVisualStyleBackColor = True
        '
        'lblMethod
        '
        Me.lblMethod.AutoSize = True
        Me.lblMethod.Location = New System.Drawing.Point(12, 9)
        Me.lblMethod.Name = "lblMethod"
        Me.lblMethod.Size = New System.Drawing.Size(46, 13)
        Me.lblMethod.TabIndex = 1
        Me.lblMethod.Text = "Metoda:"
        '
        'cmbMethod
        '
        Me.cmbMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMethod.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbMethod.FormattingEnabled = True
        Me.cmbMethod.Location = New System.Drawing.Point(144, 6)
        Me.cmbMethod.Name = "cmbMethod"
        Me.cmbMethod.Size = New System.Drawing.Size(346, 21)
        Me.cmbMethod.TabIndex = 0
        '
        'lblOperators
        '
        Me.lblOperators.AutoSize = True
        Me.lblOperators.Location = New System.Drawing.Point(5, 3)
        Me.lblOperators.Name = "lblOperators"
        Me.lblOperators.Size = New System.Drawing.Size(56, 13)
        Me.lblOperators.TabIndex = 2
        Me.lblOperators.Text = "Operátory:"
        '
        'lstOperator
        '
        Me.lstOperator.FormattingEnabled = True
        Me.lstOperator.Location = New System.Drawing.Point(8, 19)
        Me.lstOperator.Name = "lstOperator"
        Me.lstOperator.Size = New System.Drawing.Size(213, 121)
        Me.lstOperator.TabIndex = 5
        '
        'lstFunction
        '
        Me.lstFunction.FormattingEnabled = True
        Me.lstFunction.Location = New System.Drawing.Point(261, 19)
        Me.lstFunction.Name = "lstFunction"
        Me.lstFunction.Size = New System.Drawing.Size(213, 121)
        Me.lstFunction.TabIndex = 6
        '
        'tcSelectType
        '
        Me.tcSelectType.Controls.Add(Me.tpSQL)
        Me.tcSelectType.Controls.Add(Me.tpFunction)
        Me.tcSelectType.Location = New System.Drawing.Point(12, 230)
        Me.tcSelectType.Name = "tcSelectType"
        Me.tcSelectType.SelectedIndex = 0
        Me.tcSelectType.Size = New System.Drawing.Size(488, 286)
        Me.tcSelectType.TabIndex = 0
        '
        'tpSQL
        '
        Me.tpSQL.Controls.Add(Me.lblFunction)
        Me.tpSQL.Controls.Add(Me.lblOperators)
        Me.tpSQL.Controls.Add(Me.lstFunction)
        Me.tpSQL.Controls.Add(Me.txtValue)
        Me.tpSQL.Controls.Add(Me.lstOperator)
        Me.tpSQL.Location = New System.Drawing.Point(4, 22)
        Me.tpSQL.Name = "tpSQL"
        Me.tpSQL.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSQL.Size = New System.Drawing.Size(480, 260)
        Me.tpSQL.TabIndex = 0
        Me.tpSQL.Text = "SQL"
        Me.tpSQL.UseVisualStyleBackColor = True
        '
        'tpFunction
        '
        Me.tpFunction.Controls.Add(Me.rbFunctionDuplicityByTopology)
        Me.tpFunction.Controls.Add(Me.rbFunctionDuplicityByAttribute)
        Me.tpFunction.Location = New System.Drawing.Point(4, 22)
        Me.tpFunction.Name = "tpFunction"
        Me.tpFunction.Padding = New System.Windows.Forms.Padding(3)
        Me.tpFunction.Size = New System.Drawing.Size(480, 260)
        Me.tpFunction.TabIndex = 1
        Me.tpFunction.Text = "Předdefinované funkce"
        Me.tpFunction.UseVisualStyleBackColor = True
        '
        'rbFunctionDuplicityByTopology
        '
        Me.rbFunctionDuplicityByTopology.AutoSize = True
        Me.rbFunctionDuplicityByTopology.Checked = True
        Me.rbFunctionDuplicityByTopology.Location = New System.Drawing.Point(8, 6)
        Me.rbFunctionDuplicityByTopology.Name = "rbFunctionDuplicityByTopology"
        Me.rbFunctionDuplicityByTopology.Size = New System.Drawing.Size(304, 17)
        Me.rbFunctionDuplicityByTopology.TabIndex = 21
        Me.rbFunctionDuplicityByTopology.TabStop = True
        Me.rbFunctionDuplicityByTopology.Text = "Výběr duplicitních objektů/záznamů (dle definice topologie)"
        Me.rbFunctionDuplicityByTopology.UseVisualStyleBackColor = True
        '
        'rbFunctionDuplicityByAttribute
        '
        Me.rbFunctionDuplicityByAttribute.AutoSize = True
        Me.rbFunctionDuplicityByAttribute.Location = New System.Drawing.Point(8, 29)
        Me.rbFunctionDuplicityByAttribute.Name = "rbFunctionDuplicityByAttribute"
        Me.rbFunctionDuplicityByAttribute.Size = New System.Drawing.Size(353, 17)
        Me.rbFunctionDuplicityByAttribute.TabIndex = 20
        Me.rbFunctionDuplicityByAttribute.Text = "Výběr objektů/záznamů s duplicitními položkami ve vybraném atributu"
        Me.rbFunctionDuplicityByAttribute.UseVisualStyleBackColor = True
        '
        'cbSystemTablesOnly
        '
        Me.cbSystemTablesOnly.AutoSize = True
        Me.cbSystemTablesOnly.Checked = True
        Me.cbSystemTablesOnly.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSystemTablesOnly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbSystemTablesOnly.Location = New System.Drawing.Point(12, 545)
        Me.cbSystemTablesOnly.Name = "cbSystemTablesOnly"
        Me.cbSystemTablesOnly.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbSystemTablesOnly.Size = New System.Drawing.Size(188, 17)
        Me.cbSystemTablesOnly.TabIndex = 11
        Me.cbSystemTablesOnly.Text = "Používat pouze systémové tabulky"
        Me.cbSystemTablesOnly.UseVisualStyleBackColor = True
        '
        'unEdFrmQueryAttrib
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(509, 572)
        Me.Controls.Add(Me.cbSystemTablesOnly)
        Me.Controls.Add(Me.tcSelectType)
        Me.Controls.Add(Me.chkShowSelected)
        Me.Controls.Add(Me.grbAttributes)
        Me.Controls.Add(Me.cmbMethod)
        Me.Controls.Add(Me.lblMethod)
        Me.Controls.Add(Me.cmbTable)
        Me.Controls.Add(Me.lblTable)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmQueryAttrib"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Výběr dat pomocí atributů"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.grbAttributes.ResumeLayout(False)
        Me.grbAttributes.PerformLayout()
        Me.tcSelectType.ResumeLayout(False)
        Me.tpSQL.ResumeLayout(False)
        Me.tpSQL.PerformLayout()
        Me.tpFunction.ResumeLayout(False)
        Me.tpFunction.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents grbAttributes As System.Windows.Forms.GroupBox
    Friend WithEvents lblFunction As System.Windows.Forms.Label
    Friend WithEvents cmbTable As System.Windows.Forms.ComboBox
    Friend WithEvents lblTable As System.Windows.Forms.Label
    Friend WithEvents lblColumn As System.Windows.Forms.Label
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents chkShowSelected As System.Windows.Forms.CheckBox
    Friend WithEvents lstColumn As System.Windows.Forms.ListBox
    Friend WithEvents lstValue As System.Windows.Forms.ListBox
    Friend WithEvents btnValues As System.Windows.Forms.Button
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents lblMethod As System.Windows.Forms.Label
    Friend WithEvents cmbMethod As System.Windows.Forms.ComboBox
    Friend WithEvents lblOperators As System.Windows.Forms.Label
    Friend WithEvents lstOperator As System.Windows.Forms.ListBox
    Friend WithEvents lstFunction As System.Windows.Forms.ListBox
    Friend WithEvents tcSelectType As System.Windows.Forms.TabControl
    Friend WithEvents tpSQL As System.Windows.Forms.TabPage
    Friend WithEvents tpFunction As System.Windows.Forms.TabPage
    Friend WithEvents rbFunctionDuplicityByAttribute As System.Windows.Forms.RadioButton
    Friend WithEvents cbSystemTablesOnly As System.Windows.Forms.CheckBox
    Friend WithEvents rbFunctionDuplicityByTopology As System.Windows.Forms.RadioButton
End Class
