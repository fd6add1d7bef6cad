Imports System.Windows.Forms

Partial Class unEdFrmProperties
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Friend WithEvents lblList As System.Windows.Forms.Label
    Friend WithEvents propGrid As System.Windows.Forms.PropertyGrid
    Private Sub InitializeComponent()
        Me.propGrid = New System.Windows.Forms.PropertyGrid()
        Me.lblList = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'propGrid
        '
        Me.propGrid.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.propGrid.Location = New System.Drawing.Point(0, 32)
        Me.propGrid.Name = "propGrid"
        Me.propGrid.PropertySort = System.Windows.Forms.PropertySort.NoSort
        Me.propGrid.Size = New System.Drawing.Size(327, 354)
        Me.propGrid.TabIndex = 0
        '
        'lblList
        '
        Me.lblList.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblList.ForeColor = System.Drawing.SystemColors.Control
        Me.lblList.Location = New System.Drawing.Point(-3, 9)
        Me.lblList.Name = "lblList"
        Me.lblList.Size = New System.Drawing.Size(201, 15)
        Me.lblList.TabIndex = 20
        Me.lblList.Text = "-"
        Me.lblList.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'unEdFrmProperties
        '
        Me.ClientSize = New System.Drawing.Size(327, 386)
        Me.Controls.Add(Me.lblList)
        Me.Controls.Add(Me.propGrid)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "unEdFrmProperties"
        Me.ResumeLayout(False)

    End Sub
End Class
