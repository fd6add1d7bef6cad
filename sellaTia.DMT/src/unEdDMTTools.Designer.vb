Imports sellaTia.TypeLib

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdDMTTools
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
        Me.tcTab = New System.Windows.Forms.TabControl()
        Me.tpSetZValue = New System.Windows.Forms.TabPage()
        Me.chbSelectedOnly = New System.Windows.Forms.CheckBox()
        Me.cbColumn = New System.Windows.Forms.ComboBox()
        Me.chbGraphicObject = New System.Windows.Forms.CheckBox()
        Me.chbColumn = New System.Windows.Forms.CheckBox()
        Me.cbTable = New System.Windows.Forms.ComboBox()
        Me.lblTable = New System.Windows.Forms.Label()
        Me.tpTransform = New System.Windows.Forms.TabPage()
        Me.txtZTransform = New System.Windows.Forms.TextBox()
        Me.chbZTransform = New System.Windows.Forms.CheckBox()
        Me.txtYTransform = New System.Windows.Forms.TextBox()
        Me.chbYTransform = New System.Windows.Forms.CheckBox()
        Me.txtXTransform = New System.Windows.Forms.TextBox()
        Me.chbXTransform = New System.Windows.Forms.CheckBox()
        Me.chbSwapCoord = New System.Windows.Forms.CheckBox()
        Me.tpTools = New System.Windows.Forms.TabPage()
        Me.rbDMTToTablaPointArray = New System.Windows.Forms.RadioButton()
        Me.rbDMTToTableConvexHull = New System.Windows.Forms.RadioButton()
        Me.rbDMTToTableTIN = New System.Windows.Forms.RadioButton()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tcTab.SuspendLayout()
        Me.tpSetZValue.SuspendLayout()
        Me.tpTransform.SuspendLayout()
        Me.tpTools.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(271, 230)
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
        'tcTab
        '
        Me.tcTab.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tcTab.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tcTab.Controls.Add(Me.tpSetZValue)
        Me.tcTab.Controls.Add(Me.tpTransform)
        Me.tcTab.Controls.Add(Me.tpTools)
        Me.tcTab.Location = New System.Drawing.Point(12, 12)
        Me.tcTab.Name = "tcTab"
        Me.tcTab.SelectedIndex = 0
        Me.tcTab.Size = New System.Drawing.Size(405, 212)
        Me.tcTab.TabIndex = 0
        '
        'tpSetZValue
        '
        Me.tpSetZValue.Controls.Add(Me.chbSelectedOnly)
        Me.tpSetZValue.Controls.Add(Me.cbColumn)
        Me.tpSetZValue.Controls.Add(Me.chbGraphicObject)
        Me.tpSetZValue.Controls.Add(Me.chbColumn)
        Me.tpSetZValue.Controls.Add(Me.cbTable)
        Me.tpSetZValue.Controls.Add(Me.lblTable)
        Me.tpSetZValue.Location = New System.Drawing.Point(4, 25)
        Me.tpSetZValue.Name = "tpSetZValue"
        Me.tpSetZValue.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSetZValue.Size = New System.Drawing.Size(397, 183)
        Me.tpSetZValue.TabIndex = 0
        Me.tpSetZValue.Text = "Vyplnit hodnoty"
        Me.tpSetZValue.UseVisualStyleBackColor = True
        '
        'chbSelectedOnly
        '
        Me.chbSelectedOnly.AutoSize = True
        Me.chbSelectedOnly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chbSelectedOnly.Location = New System.Drawing.Point(9, 58)
        Me.chbSelectedOnly.Name = "chbSelectedOnly"
        Me.chbSelectedOnly.Size = New System.Drawing.Size(149, 17)
        Me.chbSelectedOnly.TabIndex = 5
        Me.chbSelectedOnly.Text = "Pouze pro vybrané objekty"
        Me.chbSelectedOnly.UseVisualStyleBackColor = True
        '
        'cbColumn
        '
        Me.cbColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbColumn.FormattingEnabled = True
        Me.cbColumn.Location = New System.Drawing.Point(179, 33)
        Me.cbColumn.Name = "cbColumn"
        Me.cbColumn.Size = New System.Drawing.Size(211, 21)
        Me.cbColumn.TabIndex = 3
        '
        'chbGraphicObject
        '
        Me.chbGraphicObject.AutoSize = True
        Me.chbGraphicObject.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chbGraphicObject.Location = New System.Drawing.Point(9, 81)
        Me.chbGraphicObject.Name = "chbGraphicObject"
        Me.chbGraphicObject.Size = New System.Drawing.Size(240, 17)
        Me.chbGraphicObject.TabIndex = 4
        Me.chbGraphicObject.Text = "Vyplnit hodnotu do vrcholů grafického objektu"
        Me.chbGraphicObject.UseVisualStyleBackColor = True
        '
        'chbColumn
        '
        Me.chbColumn.AutoSize = True
        Me.chbColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chbColumn.Location = New System.Drawing.Point(9, 35)
        Me.chbColumn.Name = "chbColumn"
        Me.chbColumn.Size = New System.Drawing.Size(157, 17)
        Me.chbColumn.TabIndex = 2
        Me.chbColumn.Text = "Vyplnit hodnotu do sloupce: "
        Me.chbColumn.UseVisualStyleBackColor = True
        '
        'cbTable
        '
        Me.cbTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTable.FormattingEnabled = True
        Me.cbTable.Location = New System.Drawing.Point(179, 6)
        Me.cbTable.Name = "cbTable"
        Me.cbTable.Size = New System.Drawing.Size(211, 21)
        Me.cbTable.TabIndex = 1
        '
        'lblTable
        '
        Me.lblTable.AutoSize = True
        Me.lblTable.Location = New System.Drawing.Point(6, 9)
        Me.lblTable.Name = "lblTable"
        Me.lblTable.Size = New System.Drawing.Size(137, 13)
        Me.lblTable.TabIndex = 0
        Me.lblTable.Text = "Feature tabulka k vyplnění:"
        '
        'tpTransform
        '
        Me.tpTransform.Controls.Add(Me.txtZTransform)
        Me.tpTransform.Controls.Add(Me.chbZTransform)
        Me.tpTransform.Controls.Add(Me.txtYTransform)
        Me.tpTransform.Controls.Add(Me.chbYTransform)
        Me.tpTransform.Controls.Add(Me.txtXTransform)
        Me.tpTransform.Controls.Add(Me.chbXTransform)
        Me.tpTransform.Controls.Add(Me.chbSwapCoord)
        Me.tpTransform.Location = New System.Drawing.Point(4, 25)
        Me.tpTransform.Name = "tpTransform"
        Me.tpTransform.Padding = New System.Windows.Forms.Padding(3)
        Me.tpTransform.Size = New System.Drawing.Size(397, 183)
        Me.tpTransform.TabIndex = 1
        Me.tpTransform.Text = "Transformace"
        Me.tpTransform.UseVisualStyleBackColor = True
        '
        'txtZTransform
        '
        Me.txtZTransform.Location = New System.Drawing.Point(157, 79)
        Me.txtZTransform.Name = "txtZTransform"
        Me.txtZTransform.Size = New System.Drawing.Size(49, 20)
        Me.txtZTransform.TabIndex = 6
        Me.txtZTransform.Text = "1"
        '
        'chbZTransform
        '
        Me.chbZTransform.AutoSize = True
        Me.chbZTransform.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chbZTransform.Location = New System.Drawing.Point(6, 80)
        Me.chbZTransform.Name = "chbZTransform"
        Me.chbZTransform.Size = New System.Drawing.Size(115, 17)
        Me.chbZTransform.TabIndex = 5
        Me.chbZTransform.Text = "Z-ová transformace"
        Me.chbZTransform.UseVisualStyleBackColor = True
        '
        'txtYTransform
        '
        Me.txtYTransform.Location = New System.Drawing.Point(157, 53)
        Me.txtYTransform.Name = "txtYTransform"
        Me.txtYTransform.Size = New System.Drawing.Size(49, 20)
        Me.txtYTransform.TabIndex = 4
        Me.txtYTransform.Text = "1"
        '
        'chbYTransform
        '
        Me.chbYTransform.AutoSize = True
        Me.chbYTransform.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chbYTransform.Location = New System.Drawing.Point(6, 54)
        Me.chbYTransform.Name = "chbYTransform"
        Me.chbYTransform.Size = New System.Drawing.Size(115, 17)
        Me.chbYTransform.TabIndex = 3
        Me.chbYTransform.Text = "Y-ová transformace"
        Me.chbYTransform.UseVisualStyleBackColor = True
        '
        'txtXTransform
        '
        Me.txtXTransform.Location = New System.Drawing.Point(157, 27)
        Me.txtXTransform.Name = "txtXTransform"
        Me.txtXTransform.Size = New System.Drawing.Size(49, 20)
        Me.txtXTransform.TabIndex = 2
        Me.txtXTransform.Text = "1"
        '
        'chbXTransform
        '
        Me.chbXTransform.AutoSize = True
        Me.chbXTransform.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chbXTransform.Location = New System.Drawing.Point(6, 28)
        Me.chbXTransform.Name = "chbXTransform"
        Me.chbXTransform.Size = New System.Drawing.Size(115, 17)
        Me.chbXTransform.TabIndex = 1
        Me.chbXTransform.Text = "X-ová transformace"
        Me.chbXTransform.UseVisualStyleBackColor = True
        '
        'chbSwapCoord
        '
        Me.chbSwapCoord.AutoSize = True
        Me.chbSwapCoord.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chbSwapCoord.Location = New System.Drawing.Point(5, 5)
        Me.chbSwapCoord.Name = "chbSwapCoord"
        Me.chbSwapCoord.Size = New System.Drawing.Size(155, 17)
        Me.chbSwapCoord.TabIndex = 0
        Me.chbSwapCoord.Text = "Zaměnit souřadnice X <-> Y"
        Me.chbSwapCoord.UseVisualStyleBackColor = True
        '
        'tpTools
        '
        Me.tpTools.Controls.Add(Me.rbDMTToTablaPointArray)
        Me.tpTools.Controls.Add(Me.rbDMTToTableConvexHull)
        Me.tpTools.Controls.Add(Me.rbDMTToTableTIN)
        Me.tpTools.Location = New System.Drawing.Point(4, 25)
        Me.tpTools.Name = "tpTools"
        Me.tpTools.Padding = New System.Windows.Forms.Padding(3)
        Me.tpTools.Size = New System.Drawing.Size(397, 183)
        Me.tpTools.TabIndex = 2
        Me.tpTools.Text = "Další ..."
        Me.tpTools.UseVisualStyleBackColor = True
        '
        'rbDMTToTablaPointArray
        '
        Me.rbDMTToTablaPointArray.AutoSize = True
        Me.rbDMTToTablaPointArray.Location = New System.Drawing.Point(6, 52)
        Me.rbDMTToTablaPointArray.Name = "rbDMTToTablaPointArray"
        Me.rbDMTToTablaPointArray.Size = New System.Drawing.Size(254, 17)
        Me.rbDMTToTablaPointArray.TabIndex = 2
        Me.rbDMTToTablaPointArray.Text = "Zobrazit bodové pole DMT jako tabulku projektu"
        Me.rbDMTToTablaPointArray.UseVisualStyleBackColor = True
        '
        'rbDMTToTableConvexHull
        '
        Me.rbDMTToTableConvexHull.AutoSize = True
        Me.rbDMTToTableConvexHull.Location = New System.Drawing.Point(6, 29)
        Me.rbDMTToTableConvexHull.Name = "rbDMTToTableConvexHull"
        Me.rbDMTToTableConvexHull.Size = New System.Drawing.Size(312, 17)
        Me.rbDMTToTableConvexHull.TabIndex = 1
        Me.rbDMTToTableConvexHull.Text = "Zobrazit DMT jako tabulku projektu - pouze hraniční polygon"
        Me.rbDMTToTableConvexHull.UseVisualStyleBackColor = True
        '
        'rbDMTToTableTIN
        '
        Me.rbDMTToTableTIN.AutoSize = True
        Me.rbDMTToTableTIN.Location = New System.Drawing.Point(6, 6)
        Me.rbDMTToTableTIN.Name = "rbDMTToTableTIN"
        Me.rbDMTToTableTIN.Size = New System.Drawing.Size(241, 17)
        Me.rbDMTToTableTIN.TabIndex = 0
        Me.rbDMTToTableTIN.Text = "Zobrazit DMT jako tabulku projektu - celý TIN"
        Me.rbDMTToTableTIN.UseVisualStyleBackColor = True
        '
        'unEdDMTTools
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(429, 271)
        Me.Controls.Add(Me.tcTab)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdDMTTools"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Nástroje"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.tcTab.ResumeLayout(False)
        Me.tpSetZValue.ResumeLayout(False)
        Me.tpSetZValue.PerformLayout()
        Me.tpTransform.ResumeLayout(False)
        Me.tpTransform.PerformLayout()
        Me.tpTools.ResumeLayout(False)
        Me.tpTools.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents tcTab As System.Windows.Forms.TabControl
    Friend WithEvents tpSetZValue As System.Windows.Forms.TabPage
    Friend WithEvents tpTransform As System.Windows.Forms.TabPage
    Friend WithEvents lblTable As System.Windows.Forms.Label
    Friend WithEvents cbTable As System.Windows.Forms.ComboBox
    Friend WithEvents cbColumn As System.Windows.Forms.ComboBox
    Friend WithEvents chbGraphicObject As System.Windows.Forms.CheckBox
    Friend WithEvents chbColumn As System.Windows.Forms.CheckBox
    Friend WithEvents tpTools As System.Windows.Forms.TabPage
    Friend WithEvents rbDMTToTableTIN As System.Windows.Forms.RadioButton
    Friend WithEvents chbSwapCoord As System.Windows.Forms.CheckBox
    Friend WithEvents txtZTransform As System.Windows.Forms.TextBox
    Friend WithEvents chbZTransform As System.Windows.Forms.CheckBox
    Friend WithEvents txtYTransform As System.Windows.Forms.TextBox
    Friend WithEvents chbYTransform As System.Windows.Forms.CheckBox
    Friend WithEvents txtXTransform As System.Windows.Forms.TextBox
    Friend WithEvents chbXTransform As System.Windows.Forms.CheckBox
    Friend WithEvents rbDMTToTableConvexHull As System.Windows.Forms.RadioButton
    Friend WithEvents chbSelectedOnly As System.Windows.Forms.CheckBox
    Friend WithEvents rbDMTToTablaPointArray As System.Windows.Forms.RadioButton
End Class
