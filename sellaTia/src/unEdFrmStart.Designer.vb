<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmStart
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
        Me.gbSettings = New System.Windows.Forms.GroupBox()
        Me.txtPrevious = New System.Windows.Forms.TextBox()
        Me.rbExisting = New System.Windows.Forms.RadioButton()
        Me.rbPrevious = New System.Windows.Forms.RadioButton()
        Me.rbNew = New System.Windows.Forms.RadioButton()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.gbSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbSettings
        '
        Me.gbSettings.Controls.Add(Me.txtPrevious)
        Me.gbSettings.Controls.Add(Me.rbExisting)
        Me.gbSettings.Controls.Add(Me.rbPrevious)
        Me.gbSettings.Controls.Add(Me.rbNew)
        Me.gbSettings.Location = New System.Drawing.Point(12, 12)
        Me.gbSettings.Name = "gbSettings"
        Me.gbSettings.Size = New System.Drawing.Size(237, 119)
        Me.gbSettings.TabIndex = 0
        Me.gbSettings.TabStop = False
        Me.gbSettings.Text = "Nastavení pro spuštění"
        '
        'txtPrevious
        '
        Me.txtPrevious.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPrevious.Enabled = False
        Me.txtPrevious.Location = New System.Drawing.Point(6, 91)
        Me.txtPrevious.Name = "txtPrevious"
        Me.txtPrevious.Size = New System.Drawing.Size(225, 13)
        Me.txtPrevious.TabIndex = 3
        Me.txtPrevious.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'rbExisting
        '
        Me.rbExisting.AutoSize = True
        Me.rbExisting.Location = New System.Drawing.Point(10, 46)
        Me.rbExisting.Name = "rbExisting"
        Me.rbExisting.Size = New System.Drawing.Size(140, 17)
        Me.rbExisting.TabIndex = 1
        Me.rbExisting.Text = "Otevřít existující projekt"
        Me.rbExisting.UseVisualStyleBackColor = True
        '
        'rbPrevious
        '
        Me.rbPrevious.AutoSize = True
        Me.rbPrevious.Location = New System.Drawing.Point(10, 68)
        Me.rbPrevious.Name = "rbPrevious"
        Me.rbPrevious.Size = New System.Drawing.Size(193, 17)
        Me.rbPrevious.TabIndex = 2
        Me.rbPrevious.Text = "Obnovit naposledy otevřený projekt"
        Me.rbPrevious.UseVisualStyleBackColor = True
        '
        'rbNew
        '
        Me.rbNew.AutoSize = True
        Me.rbNew.Checked = True
        Me.rbNew.Location = New System.Drawing.Point(10, 23)
        Me.rbNew.Name = "rbNew"
        Me.rbNew.Size = New System.Drawing.Size(85, 17)
        Me.rbNew.TabIndex = 0
        Me.rbNew.TabStop = True
        Me.rbNew.Text = "Nový projekt"
        Me.rbNew.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Location = New System.Drawing.Point(182, 140)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(67, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "OK"
        '
        'unEdFrmStart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(261, 175)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.gbSettings)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmStart"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Rychlý start"
        Me.TopMost = True
        Me.gbSettings.ResumeLayout(False)
        Me.gbSettings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbSettings As System.Windows.Forms.GroupBox
    Friend WithEvents rbNew As System.Windows.Forms.RadioButton
    Friend WithEvents rbExisting As System.Windows.Forms.RadioButton
    Friend WithEvents rbPrevious As System.Windows.Forms.RadioButton
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents txtPrevious As System.Windows.Forms.TextBox
End Class
