<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdExportSynchroMU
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(unEdExportSynchroMU))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.bOK = New System.Windows.Forms.Button
        Me.bCancel = New System.Windows.Forms.Button
        Me.tvSynchro = New System.Windows.Forms.TreeView
        Me.toolTarget = New System.Windows.Forms.ToolStrip
        Me.toolOpenTarget = New System.Windows.Forms.ToolStripButton
        Me.tbTarget = New System.Windows.Forms.TextBox
        Me.TableLayoutPanel1.SuspendLayout()
        Me.toolTarget.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.bOK, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.bCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(158, 341)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'bOK
        '
        Me.bOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.bOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bOK.Location = New System.Drawing.Point(3, 3)
        Me.bOK.Name = "bOK"
        Me.bOK.Size = New System.Drawing.Size(67, 23)
        Me.bOK.TabIndex = 0
        Me.bOK.Text = "OK"
        '
        'bCancel
        '
        Me.bCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.bCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bCancel.Location = New System.Drawing.Point(76, 3)
        Me.bCancel.Name = "bCancel"
        Me.bCancel.Size = New System.Drawing.Size(67, 23)
        Me.bCancel.TabIndex = 1
        Me.bCancel.Text = "Zavřít"
        '
        'tvSynchro
        '
        Me.tvSynchro.CheckBoxes = True
        Me.tvSynchro.Location = New System.Drawing.Point(12, 38)
        Me.tvSynchro.Name = "tvSynchro"
        Me.tvSynchro.Size = New System.Drawing.Size(291, 293)
        Me.tvSynchro.TabIndex = 8
        '
        'toolTarget
        '
        Me.toolTarget.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.toolTarget.Dock = System.Windows.Forms.DockStyle.None
        Me.toolTarget.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolTarget.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolOpenTarget})
        Me.toolTarget.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.toolTarget.Location = New System.Drawing.Point(281, 12)
        Me.toolTarget.Name = "toolTarget"
        Me.toolTarget.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.toolTarget.Size = New System.Drawing.Size(24, 25)
        Me.toolTarget.TabIndex = 16
        Me.toolTarget.Text = "ToolStrip1"
        '
        'toolOpenTarget
        '
        Me.toolOpenTarget.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolOpenTarget.Image = CType(resources.GetObject("toolOpenTarget.Image"), System.Drawing.Image)
        Me.toolOpenTarget.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOpenTarget.Name = "toolOpenTarget"
        Me.toolOpenTarget.Size = New System.Drawing.Size(22, 20)
        Me.toolOpenTarget.Text = "Databáze MikeURBAN"
        '
        'tbTarget
        '
        Me.tbTarget.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbTarget.Enabled = False
        Me.tbTarget.Location = New System.Drawing.Point(12, 12)
        Me.tbTarget.Name = "tbTarget"
        Me.tbTarget.Size = New System.Drawing.Size(266, 20)
        Me.tbTarget.TabIndex = 15
        Me.tbTarget.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'unEdExportSynchroMU
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(316, 382)
        Me.Controls.Add(Me.toolTarget)
        Me.Controls.Add(Me.tbTarget)
        Me.Controls.Add(Me.tvSynchro)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdExportSynchroMU"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Synchronizace OBVEBEX4 => MU"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.toolTarget.ResumeLayout(False)
        Me.toolTarget.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents bOK As System.Windows.Forms.Button
    Friend WithEvents bCancel As System.Windows.Forms.Button
    Friend WithEvents tvSynchro As System.Windows.Forms.TreeView
    Friend WithEvents toolTarget As System.Windows.Forms.ToolStrip
    Friend WithEvents toolOpenTarget As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbTarget As System.Windows.Forms.TextBox
End Class
