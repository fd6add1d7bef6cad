<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmSplash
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
        Me.lblWaitInfo = New System.Windows.Forms.Label
        Me.lblProductAndVersion = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblWaitInfo
        '
        Me.lblWaitInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblWaitInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblWaitInfo.ForeColor = System.Drawing.SystemColors.MenuHighlight
        Me.lblWaitInfo.Location = New System.Drawing.Point(173, 9)
        Me.lblWaitInfo.Name = "lblWaitInfo"
        Me.lblWaitInfo.Size = New System.Drawing.Size(273, 46)
        Me.lblWaitInfo.TabIndex = 0
        Me.lblWaitInfo.Text = "Wait, please, loading data ..."
        Me.lblWaitInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblProductAndVersion
        '
        Me.lblProductAndVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblProductAndVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblProductAndVersion.Location = New System.Drawing.Point(176, 232)
        Me.lblProductAndVersion.Name = "lblProductAndVersion"
        Me.lblProductAndVersion.Size = New System.Drawing.Size(267, 38)
        Me.lblProductAndVersion.TabIndex = 9
        Me.lblProductAndVersion.Text = "product & version"
        Me.lblProductAndVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'unEdFrmSplash
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(455, 279)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblProductAndVersion)
        Me.Controls.Add(Me.lblWaitInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmSplash"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblWaitInfo As System.Windows.Forms.Label
    Friend WithEvents lblProductAndVersion As System.Windows.Forms.Label
End Class
