<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdBOBOStandard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(unEdBOBOStandard))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ToolBaseFlowPRF = New System.Windows.Forms.ToolStrip()
        Me.toolOpenBaseFlowPRF = New System.Windows.Forms.ToolStripButton()
        Me.txtBaseFlowPRF = New System.Windows.Forms.TextBox()
        Me.lblBaseFlowPRF = New System.Windows.Forms.Label()
        Me.ToolExtremPRF = New System.Windows.Forms.ToolStrip()
        Me.toolOpenExtremPRF = New System.Windows.Forms.ToolStripButton()
        Me.txtExtremPRF = New System.Windows.Forms.TextBox()
        Me.lblExtremPRF = New System.Windows.Forms.Label()
        Me.cbWeirPump = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.ToolBaseFlowPRF.SuspendLayout()
        Me.ToolExtremPRF.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnOK, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(237, 123)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOK.Location = New System.Drawing.Point(3, 3)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(67, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "Spustit"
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
        'ToolBaseFlowPRF
        '
        Me.ToolBaseFlowPRF.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ToolBaseFlowPRF.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolBaseFlowPRF.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolBaseFlowPRF.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolOpenBaseFlowPRF})
        Me.ToolBaseFlowPRF.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolBaseFlowPRF.Location = New System.Drawing.Point(358, 25)
        Me.ToolBaseFlowPRF.Name = "ToolBaseFlowPRF"
        Me.ToolBaseFlowPRF.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolBaseFlowPRF.Size = New System.Drawing.Size(24, 25)
        Me.ToolBaseFlowPRF.TabIndex = 7
        Me.ToolBaseFlowPRF.Text = "ToolStrip1"
        '
        'toolOpenBaseFlowPRF
        '
        Me.toolOpenBaseFlowPRF.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolOpenBaseFlowPRF.Image = CType(resources.GetObject("toolOpenBaseFlowPRF.Image"), System.Drawing.Image)
        Me.toolOpenBaseFlowPRF.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOpenBaseFlowPRF.Name = "toolOpenBaseFlowPRF"
        Me.toolOpenBaseFlowPRF.Size = New System.Drawing.Size(22, 20)
        Me.toolOpenBaseFlowPRF.Text = "Výsledkový soubor splaškového průtoku"
        '
        'txtBaseFlowPRF
        '
        Me.txtBaseFlowPRF.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBaseFlowPRF.Location = New System.Drawing.Point(15, 25)
        Me.txtBaseFlowPRF.Name = "txtBaseFlowPRF"
        Me.txtBaseFlowPRF.Size = New System.Drawing.Size(340, 20)
        Me.txtBaseFlowPRF.TabIndex = 6
        '
        'lblBaseFlowPRF
        '
        Me.lblBaseFlowPRF.AutoSize = True
        Me.lblBaseFlowPRF.Location = New System.Drawing.Point(12, 9)
        Me.lblBaseFlowPRF.Name = "lblBaseFlowPRF"
        Me.lblBaseFlowPRF.Size = New System.Drawing.Size(92, 13)
        Me.lblBaseFlowPRF.TabIndex = 5
        Me.lblBaseFlowPRF.Text = "Splaškový průtok:"
        '
        'ToolExtremPRF
        '
        Me.ToolExtremPRF.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ToolExtremPRF.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolExtremPRF.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolExtremPRF.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolOpenExtremPRF})
        Me.ToolExtremPRF.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolExtremPRF.Location = New System.Drawing.Point(358, 73)
        Me.ToolExtremPRF.Name = "ToolExtremPRF"
        Me.ToolExtremPRF.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolExtremPRF.Size = New System.Drawing.Size(24, 25)
        Me.ToolExtremPRF.TabIndex = 10
        Me.ToolExtremPRF.Text = "ToolStrip1"
        '
        'toolOpenExtremPRF
        '
        Me.toolOpenExtremPRF.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolOpenExtremPRF.Image = CType(resources.GetObject("toolOpenExtremPRF.Image"), System.Drawing.Image)
        Me.toolOpenExtremPRF.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOpenExtremPRF.Name = "toolOpenExtremPRF"
        Me.toolOpenExtremPRF.Size = New System.Drawing.Size(22, 20)
        Me.toolOpenExtremPRF.Text = "Výsledkový soubor průtoku extrémní události"
        '
        'txtExtremPRF
        '
        Me.txtExtremPRF.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtExtremPRF.Location = New System.Drawing.Point(15, 73)
        Me.txtExtremPRF.Name = "txtExtremPRF"
        Me.txtExtremPRF.Size = New System.Drawing.Size(340, 20)
        Me.txtExtremPRF.TabIndex = 9
        '
        'lblExtremPRF
        '
        Me.lblExtremPRF.AutoSize = True
        Me.lblExtremPRF.Location = New System.Drawing.Point(12, 57)
        Me.lblExtremPRF.Name = "lblExtremPRF"
        Me.lblExtremPRF.Size = New System.Drawing.Size(89, 13)
        Me.lblExtremPRF.TabIndex = 8
        Me.lblExtremPRF.Text = "Extrémní událost:"
        '
        'cbWeirPump
        '
        Me.cbWeirPump.AutoSize = True
        Me.cbWeirPump.Location = New System.Drawing.Point(15, 99)
        Me.cbWeirPump.Name = "cbWeirPump"
        Me.cbWeirPump.Size = New System.Drawing.Size(164, 17)
        Me.cbWeirPump.TabIndex = 15
        Me.cbWeirPump.Text = "Včetně vyhodnocení objektů"
        Me.cbWeirPump.UseVisualStyleBackColor = True
        '
        'unEdBOBOStandard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(395, 164)
        Me.Controls.Add(Me.cbWeirPump)
        Me.Controls.Add(Me.ToolExtremPRF)
        Me.Controls.Add(Me.txtExtremPRF)
        Me.Controls.Add(Me.lblExtremPRF)
        Me.Controls.Add(Me.ToolBaseFlowPRF)
        Me.Controls.Add(Me.txtBaseFlowPRF)
        Me.Controls.Add(Me.lblBaseFlowPRF)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdBOBOStandard"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Standardní vyhodnocení"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ToolBaseFlowPRF.ResumeLayout(False)
        Me.ToolBaseFlowPRF.PerformLayout()
        Me.ToolExtremPRF.ResumeLayout(False)
        Me.ToolExtremPRF.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ToolBaseFlowPRF As System.Windows.Forms.ToolStrip
    Friend WithEvents toolOpenBaseFlowPRF As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtBaseFlowPRF As System.Windows.Forms.TextBox
    Friend WithEvents lblBaseFlowPRF As System.Windows.Forms.Label
    Friend WithEvents ToolExtremPRF As System.Windows.Forms.ToolStrip
    Friend WithEvents toolOpenExtremPRF As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtExtremPRF As System.Windows.Forms.TextBox
    Friend WithEvents lblExtremPRF As System.Windows.Forms.Label
    Friend WithEvents cbWeirPump As System.Windows.Forms.CheckBox
End Class
