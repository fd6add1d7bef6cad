Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmSheet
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(unEdFrmSheet))
        Me.dataGrid = New SpreadsheetGear.Windows.Forms.WorkbookView
        Me.SuspendLayout()
        '
        'dataGrid
        '
        Me.dataGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dataGrid.Location = New System.Drawing.Point(0, 0)
        Me.dataGrid.Name = "dataGrid"
        Me.dataGrid.Size = New System.Drawing.Size(780, 508)
        Me.dataGrid.TabIndex = 0
        Me.dataGrid.Tag = "DONOTTRANSLATE"
        Me.dataGrid.WorkbookSetState = resources.GetString("dataGrid.WorkbookSetState")
        '
        'unEdFrmSheet
        '
        Me.ClientSize = New System.Drawing.Size(780, 508)
        Me.Controls.Add(Me.dataGrid)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "unEdFrmSheet"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dataGrid As SpreadsheetGear.Windows.Forms.WorkbookView
End Class
