Imports ZedGraph

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdBOBOGraph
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
        Me.components = New System.ComponentModel.Container()
        Me.zg = New ZedGraph.ZedGraphControl()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'zg
        '
        Me.zg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zg.EditButtons = System.Windows.Forms.MouseButtons.Left
        Me.zg.Location = New System.Drawing.Point(0, 24)
        Me.zg.Name = "zg"
        Me.zg.PanModifierKeys = System.Windows.Forms.Keys.Shift
        Me.zg.ScrollGrace = 0R
        Me.zg.ScrollMaxX = 0R
        Me.zg.ScrollMaxY = 0R
        Me.zg.ScrollMaxY2 = 0R
        Me.zg.ScrollMinX = 0R
        Me.zg.ScrollMinY = 0R
        Me.zg.ScrollMinY2 = 0R
        Me.zg.Size = New System.Drawing.Size(682, 414)
        Me.zg.TabIndex = 5
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCopy})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(682, 24)
        Me.MenuStrip1.TabIndex = 6
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnuCopy
        '
        Me.mnuCopy.Name = "mnuCopy"
        Me.mnuCopy.Size = New System.Drawing.Size(127, 20)
        Me.mnuCopy.Text = "Kopírovat do paměti"
        '
        'unEdBOBOGraph
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(682, 438)
        Me.Controls.Add(Me.zg)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdBOBOGraph"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Porovnání časových řad"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents zg As ZedGraph.ZedGraphControl
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuCopy As System.Windows.Forms.ToolStripMenuItem
End Class
