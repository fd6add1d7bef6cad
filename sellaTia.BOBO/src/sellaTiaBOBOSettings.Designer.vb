<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sellaTiaBOBOSettings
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
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.grbOverload = New System.Windows.Forms.GroupBox()
        Me.lblLTSGap = New System.Windows.Forms.Label()
        Me.txtLTSGap = New System.Windows.Forms.TextBox()
        Me.chkBothSides = New System.Windows.Forms.CheckBox()
        Me.txtTimeGap = New System.Windows.Forms.TextBox()
        Me.lblTimeGap = New System.Windows.Forms.Label()
        Me.txtTimeLimit = New System.Windows.Forms.TextBox()
        Me.lblTimeLimit = New System.Windows.Forms.Label()
        Me.txtDischargeLimit = New System.Windows.Forms.TextBox()
        Me.txtWaterLevelLimit = New System.Windows.Forms.TextBox()
        Me.lblDischargeLimit = New System.Windows.Forms.Label()
        Me.lblWaterLevelLimit = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblWeirDilutionRateTimeStepShift = New System.Windows.Forms.Label()
        Me.txtWeirDilutionRateTimeStepShift = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.grbOverload.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(203, 232)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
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
        'grbOverload
        '
        Me.grbOverload.Controls.Add(Me.lblLTSGap)
        Me.grbOverload.Controls.Add(Me.txtLTSGap)
        Me.grbOverload.Controls.Add(Me.chkBothSides)
        Me.grbOverload.Controls.Add(Me.txtTimeGap)
        Me.grbOverload.Controls.Add(Me.lblTimeGap)
        Me.grbOverload.Controls.Add(Me.txtTimeLimit)
        Me.grbOverload.Controls.Add(Me.lblTimeLimit)
        Me.grbOverload.Controls.Add(Me.txtDischargeLimit)
        Me.grbOverload.Controls.Add(Me.txtWaterLevelLimit)
        Me.grbOverload.Controls.Add(Me.lblDischargeLimit)
        Me.grbOverload.Controls.Add(Me.lblWaterLevelLimit)
        Me.grbOverload.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.grbOverload.Location = New System.Drawing.Point(12, 12)
        Me.grbOverload.Name = "grbOverload"
        Me.grbOverload.Size = New System.Drawing.Size(337, 155)
        Me.grbOverload.TabIndex = 6
        Me.grbOverload.TabStop = False
        Me.grbOverload.Text = "Pro výpočet přetížení"
        '
        'lblLTSGap
        '
        Me.lblLTSGap.AutoSize = True
        Me.lblLTSGap.Location = New System.Drawing.Point(6, 107)
        Me.lblLTSGap.Name = "lblLTSGap"
        Me.lblLTSGap.Size = New System.Drawing.Size(204, 13)
        Me.lblLTSGap.TabIndex = 18
        Me.lblLTSGap.Text = "Podle LTS: spoj události, mezera <= [min]:"
        '
        'txtLTSGap
        '
        Me.txtLTSGap.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLTSGap.Location = New System.Drawing.Point(276, 105)
        Me.txtLTSGap.Name = "txtLTSGap"
        Me.txtLTSGap.Size = New System.Drawing.Size(49, 20)
        Me.txtLTSGap.TabIndex = 17
        Me.txtLTSGap.Text = "15"
        '
        'chkBothSides
        '
        Me.chkBothSides.AutoSize = True
        Me.chkBothSides.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkBothSides.Location = New System.Drawing.Point(9, 128)
        Me.chkBothSides.Name = "chkBothSides"
        Me.chkBothSides.Size = New System.Drawing.Size(111, 17)
        Me.chkBothSides.TabIndex = 16
        Me.chkBothSides.Text = "Obě strany potrubí"
        Me.chkBothSides.UseVisualStyleBackColor = True
        '
        'txtTimeGap
        '
        Me.txtTimeGap.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTimeGap.Location = New System.Drawing.Point(276, 83)
        Me.txtTimeGap.Name = "txtTimeGap"
        Me.txtTimeGap.Size = New System.Drawing.Size(49, 20)
        Me.txtTimeGap.TabIndex = 12
        Me.txtTimeGap.Text = "24"
        '
        'lblTimeGap
        '
        Me.lblTimeGap.AutoSize = True
        Me.lblTimeGap.Location = New System.Drawing.Point(6, 85)
        Me.lblTimeGap.Name = "lblTimeGap"
        Me.lblTimeGap.Size = New System.Drawing.Size(193, 13)
        Me.lblTimeGap.TabIndex = 11
        Me.lblTimeGap.Text = "Po časových úsecích: délka úseku [h]:"
        '
        'txtTimeLimit
        '
        Me.txtTimeLimit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTimeLimit.Location = New System.Drawing.Point(276, 61)
        Me.txtTimeLimit.Name = "txtTimeLimit"
        Me.txtTimeLimit.Size = New System.Drawing.Size(49, 20)
        Me.txtTimeLimit.TabIndex = 10
        Me.txtTimeLimit.Text = "5"
        '
        'lblTimeLimit
        '
        Me.lblTimeLimit.AutoSize = True
        Me.lblTimeLimit.Location = New System.Drawing.Point(6, 63)
        Me.lblTimeLimit.Name = "lblTimeLimit"
        Me.lblTimeLimit.Size = New System.Drawing.Size(156, 13)
        Me.lblTimeLimit.TabIndex = 9
        Me.lblTimeLimit.Text = "Minimální délka přetížení [min]:"
        '
        'txtDischargeLimit
        '
        Me.txtDischargeLimit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDischargeLimit.Location = New System.Drawing.Point(276, 39)
        Me.txtDischargeLimit.Name = "txtDischargeLimit"
        Me.txtDischargeLimit.Size = New System.Drawing.Size(49, 20)
        Me.txtDischargeLimit.TabIndex = 8
        Me.txtDischargeLimit.Text = "1.07"
        '
        'txtWaterLevelLimit
        '
        Me.txtWaterLevelLimit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWaterLevelLimit.Location = New System.Drawing.Point(276, 17)
        Me.txtWaterLevelLimit.Name = "txtWaterLevelLimit"
        Me.txtWaterLevelLimit.Size = New System.Drawing.Size(49, 20)
        Me.txtWaterLevelLimit.TabIndex = 7
        Me.txtWaterLevelLimit.Text = "10"
        '
        'lblDischargeLimit
        '
        Me.lblDischargeLimit.AutoSize = True
        Me.lblDischargeLimit.Location = New System.Drawing.Point(6, 41)
        Me.lblDischargeLimit.Name = "lblDischargeLimit"
        Me.lblDischargeLimit.Size = New System.Drawing.Size(215, 13)
        Me.lblDischargeLimit.TabIndex = 6
        Me.lblDischargeLimit.Text = "Násobek Qkap pro přetížení podle průtoku:"
        '
        'lblWaterLevelLimit
        '
        Me.lblWaterLevelLimit.AutoSize = True
        Me.lblWaterLevelLimit.Location = New System.Drawing.Point(6, 19)
        Me.lblWaterLevelLimit.Name = "lblWaterLevelLimit"
        Me.lblWaterLevelLimit.Size = New System.Drawing.Size(175, 13)
        Me.lblWaterLevelLimit.TabIndex = 5
        Me.lblWaterLevelLimit.Text = "Hladina nad záklenkem profilu [cm]:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblWeirDilutionRateTimeStepShift)
        Me.GroupBox1.Controls.Add(Me.txtWeirDilutionRateTimeStepShift)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 173)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(337, 50)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Pro vyhodnocení OK"
        '
        'lblWeirDilutionRateTimeStepShift
        '
        Me.lblWeirDilutionRateTimeStepShift.AutoSize = True
        Me.lblWeirDilutionRateTimeStepShift.Location = New System.Drawing.Point(6, 19)
        Me.lblWeirDilutionRateTimeStepShift.Name = "lblWeirDilutionRateTimeStepShift"
        Me.lblWeirDilutionRateTimeStepShift.Size = New System.Drawing.Size(238, 13)
        Me.lblWeirDilutionRateTimeStepShift.TabIndex = 20
        Me.lblWeirDilutionRateTimeStepShift.Text = "Posun časového kroku pro poměr ředění <-1;1>:"
        '
        'txtWeirDilutionRateTimeStepShift
        '
        Me.txtWeirDilutionRateTimeStepShift.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWeirDilutionRateTimeStepShift.Location = New System.Drawing.Point(276, 17)
        Me.txtWeirDilutionRateTimeStepShift.Name = "txtWeirDilutionRateTimeStepShift"
        Me.txtWeirDilutionRateTimeStepShift.Size = New System.Drawing.Size(49, 20)
        Me.txtWeirDilutionRateTimeStepShift.TabIndex = 19
        Me.txtWeirDilutionRateTimeStepShift.Text = "0"
        '
        'sellaTiaBOBOSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(361, 273)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.grbOverload)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "sellaTiaBOBOSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Nastavení"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.grbOverload.ResumeLayout(False)
        Me.grbOverload.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents btnApply As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents grbOverload As GroupBox
    Friend WithEvents txtLTSGap As TextBox
    Friend WithEvents chkBothSides As CheckBox
    Friend WithEvents txtTimeGap As TextBox
    Friend WithEvents lblTimeGap As Label
    Friend WithEvents txtTimeLimit As TextBox
    Friend WithEvents lblTimeLimit As Label
    Friend WithEvents txtDischargeLimit As TextBox
    Friend WithEvents txtWaterLevelLimit As TextBox
    Friend WithEvents lblDischargeLimit As Label
    Friend WithEvents lblWaterLevelLimit As Label
    Friend WithEvents lblLTSGap As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents lblWeirDilutionRateTimeStepShift As Label
    Friend WithEvents txtWeirDilutionRateTimeStepShift As TextBox
End Class
