<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sellaTiaObvebexLongProfDXF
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
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnDXFApply = New System.Windows.Forms.Button()
        Me.btnDXFCancel = New System.Windows.Forms.Button()
        Me.chbDXFTerrainBreaks = New System.Windows.Forms.CheckBox()
        Me.txtDXFMaxLength = New System.Windows.Forms.TextBox()
        Me.lblDXFMaxLength = New System.Windows.Forms.Label()
        Me.chbDXFCutLongProf = New System.Windows.Forms.CheckBox()
        Me.cbDXFPattern = New System.Windows.Forms.ComboBox()
        Me.lblDXFPattern = New System.Windows.Forms.Label()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.btnDXFApply, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnDXFCancel, 1, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(182, 109)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel2.TabIndex = 14
        '
        'btnDXFApply
        '
        Me.btnDXFApply.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnDXFApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDXFApply.Location = New System.Drawing.Point(3, 3)
        Me.btnDXFApply.Name = "btnDXFApply"
        Me.btnDXFApply.Size = New System.Drawing.Size(67, 23)
        Me.btnDXFApply.TabIndex = 0
        Me.btnDXFApply.Text = "Použít"
        '
        'btnDXFCancel
        '
        Me.btnDXFCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnDXFCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDXFCancel.Location = New System.Drawing.Point(76, 3)
        Me.btnDXFCancel.Name = "btnDXFCancel"
        Me.btnDXFCancel.Size = New System.Drawing.Size(67, 23)
        Me.btnDXFCancel.TabIndex = 1
        Me.btnDXFCancel.Text = "Zavřít"
        '
        'chbDXFTerrainBreaks
        '
        Me.chbDXFTerrainBreaks.AutoSize = True
        Me.chbDXFTerrainBreaks.Location = New System.Drawing.Point(12, 84)
        Me.chbDXFTerrainBreaks.Name = "chbDXFTerrainBreaks"
        Me.chbDXFTerrainBreaks.Size = New System.Drawing.Size(153, 17)
        Me.chbDXFTerrainBreaks.TabIndex = 13
        Me.chbDXFTerrainBreaks.Text = "Převzít lomy terénu z DMT"
        Me.chbDXFTerrainBreaks.UseVisualStyleBackColor = True
        '
        'txtDXFMaxLength
        '
        Me.txtDXFMaxLength.Enabled = False
        Me.txtDXFMaxLength.Location = New System.Drawing.Point(264, 56)
        Me.txtDXFMaxLength.Name = "txtDXFMaxLength"
        Me.txtDXFMaxLength.Size = New System.Drawing.Size(62, 20)
        Me.txtDXFMaxLength.TabIndex = 12
        Me.txtDXFMaxLength.Text = "250"
        '
        'lblDXFMaxLength
        '
        Me.lblDXFMaxLength.AutoSize = True
        Me.lblDXFMaxLength.Enabled = False
        Me.lblDXFMaxLength.Location = New System.Drawing.Point(12, 59)
        Me.lblDXFMaxLength.Name = "lblDXFMaxLength"
        Me.lblDXFMaxLength.Size = New System.Drawing.Size(213, 13)
        Me.lblDXFMaxLength.TabIndex = 11
        Me.lblDXFMaxLength.Text = "Maximální délka části podélného profilu [m]:"
        '
        'chbDXFCutLongProf
        '
        Me.chbDXFCutLongProf.AutoSize = True
        Me.chbDXFCutLongProf.Location = New System.Drawing.Point(12, 39)
        Me.chbDXFCutLongProf.Name = "chbDXFCutLongProf"
        Me.chbDXFCutLongProf.Size = New System.Drawing.Size(169, 17)
        Me.chbDXFCutLongProf.TabIndex = 10
        Me.chbDXFCutLongProf.Text = "Rozdělit podélný profil na části"
        Me.chbDXFCutLongProf.UseVisualStyleBackColor = True
        '
        'cbDXFPattern
        '
        Me.cbDXFPattern.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDXFPattern.FormattingEnabled = True
        Me.cbDXFPattern.Location = New System.Drawing.Point(110, 12)
        Me.cbDXFPattern.Name = "cbDXFPattern"
        Me.cbDXFPattern.Size = New System.Drawing.Size(216, 21)
        Me.cbDXFPattern.TabIndex = 9
        '
        'lblDXFPattern
        '
        Me.lblDXFPattern.AutoSize = True
        Me.lblDXFPattern.Location = New System.Drawing.Point(12, 15)
        Me.lblDXFPattern.Name = "lblDXFPattern"
        Me.lblDXFPattern.Size = New System.Drawing.Size(81, 13)
        Me.lblDXFPattern.TabIndex = 8
        Me.lblDXFPattern.Text = "Použít šablonu:"
        '
        'sellaTiaObvebexLongProfDXF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(340, 150)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Controls.Add(Me.chbDXFTerrainBreaks)
        Me.Controls.Add(Me.txtDXFMaxLength)
        Me.Controls.Add(Me.lblDXFMaxLength)
        Me.Controls.Add(Me.chbDXFCutLongProf)
        Me.Controls.Add(Me.cbDXFPattern)
        Me.Controls.Add(Me.lblDXFPattern)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "sellaTiaObvebexLongProfDXF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export do DXF"
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnDXFApply As System.Windows.Forms.Button
    Friend WithEvents btnDXFCancel As System.Windows.Forms.Button
    Friend WithEvents chbDXFTerrainBreaks As System.Windows.Forms.CheckBox
    Friend WithEvents txtDXFMaxLength As System.Windows.Forms.TextBox
    Friend WithEvents lblDXFMaxLength As System.Windows.Forms.Label
    Friend WithEvents chbDXFCutLongProf As System.Windows.Forms.CheckBox
    Friend WithEvents cbDXFPattern As System.Windows.Forms.ComboBox
    Friend WithEvents lblDXFPattern As System.Windows.Forms.Label
End Class
