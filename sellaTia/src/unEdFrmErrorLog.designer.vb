Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmErrorLog
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.lstView = New System.Windows.Forms.ListBox
        Me.ctxMenuErrorLog = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxMenuCopyAllToClipboard = New System.Windows.Forms.ToolStripMenuItem
        Me.ctxMenuCopySelectedToClipboard = New System.Windows.Forms.ToolStripMenuItem
        Me.ctxMenuErrorLog.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstView
        '
        Me.lstView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstView.FormattingEnabled = True
        Me.lstView.Location = New System.Drawing.Point(0, 0)
        Me.lstView.Name = "lstView"
        Me.lstView.Size = New System.Drawing.Size(654, 111)
        Me.lstView.TabIndex = 0
        '
        'ctxMenuErrorLog
        '
        Me.ctxMenuErrorLog.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxMenuCopySelectedToClipboard, Me.ctxMenuCopyAllToClipboard})
        Me.ctxMenuErrorLog.Name = "ctxMenuErrorLog"
        Me.ctxMenuErrorLog.Size = New System.Drawing.Size(245, 48)
        '
        'ctxMenuCopyAllToClipboard
        '
        Me.ctxMenuCopyAllToClipboard.Name = "ctxMenuCopyAllToClipboard"
        Me.ctxMenuCopyAllToClipboard.Size = New System.Drawing.Size(244, 22)
        Me.ctxMenuCopyAllToClipboard.Text = "Copy all to Clipboard"
        '
        'ctxMenuCopySelectedToClipboard
        '
        Me.ctxMenuCopySelectedToClipboard.Name = "ctxMenuCopySelectedToClipboard"
        Me.ctxMenuCopySelectedToClipboard.Size = New System.Drawing.Size(244, 22)
        Me.ctxMenuCopySelectedToClipboard.Text = "Copy selected item to Clipboard"
        '
        'unEdFrmErrorLog
        '
        Me.ClientSize = New System.Drawing.Size(654, 111)
        Me.Controls.Add(Me.lstView)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "unEdFrmErrorLog"
        Me.Text = "Error Log"
        Me.ctxMenuErrorLog.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstView As System.Windows.Forms.ListBox
    Friend WithEvents ctxMenuErrorLog As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxMenuCopyAllToClipboard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuCopySelectedToClipboard As System.Windows.Forms.ToolStripMenuItem
End Class
