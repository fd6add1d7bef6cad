<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdExportFrmList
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(unEdExportFrmList))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lstList = New System.Windows.Forms.ListBox()
        Me.lblFormat = New System.Windows.Forms.Label()
        Me.cmbFormat = New System.Windows.Forms.ComboBox()
        Me.gbDataType = New System.Windows.Forms.GroupBox()
        Me.chkSelectedOnly = New System.Windows.Forms.CheckBox()
        Me.rbMap = New System.Windows.Forms.RadioButton()
        Me.rbTable = New System.Windows.Forms.RadioButton()
        Me.ToolBaseExport = New System.Windows.Forms.ToolStrip()
        Me.toolOpenPath = New System.Windows.Forms.ToolStripButton()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.lblPath = New System.Windows.Forms.Label()
        Me.rbTableByThema = New System.Windows.Forms.RadioButton()
        Me.cmbTema = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gbDataType.SuspendLayout()
        Me.ToolBaseExport.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdOK, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(319, 255)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Location = New System.Drawing.Point(3, 3)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(67, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Location = New System.Drawing.Point(76, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(67, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Zavřít"
        '
        'lstList
        '
        Me.lstList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstList.FormattingEnabled = True
        Me.lstList.ItemHeight = 18
        Me.lstList.Location = New System.Drawing.Point(253, 12)
        Me.lstList.Name = "lstList"
        Me.lstList.Size = New System.Drawing.Size(211, 236)
        Me.lstList.TabIndex = 2
        '
        'lblFormat
        '
        Me.lblFormat.AutoSize = True
        Me.lblFormat.Location = New System.Drawing.Point(12, 12)
        Me.lblFormat.Name = "lblFormat"
        Me.lblFormat.Size = New System.Drawing.Size(146, 13)
        Me.lblFormat.TabIndex = 3
        Me.lblFormat.Text = "Formát vektorového souboru:"
        '
        'cmbFormat
        '
        Me.cmbFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFormat.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbFormat.FormattingEnabled = True
        Me.cmbFormat.Location = New System.Drawing.Point(12, 28)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.Size = New System.Drawing.Size(211, 21)
        Me.cmbFormat.TabIndex = 4
        '
        'gbDataType
        '
        Me.gbDataType.Controls.Add(Me.cmbTema)
        Me.gbDataType.Controls.Add(Me.rbTableByThema)
        Me.gbDataType.Controls.Add(Me.chkSelectedOnly)
        Me.gbDataType.Controls.Add(Me.rbMap)
        Me.gbDataType.Controls.Add(Me.rbTable)
        Me.gbDataType.Location = New System.Drawing.Point(12, 99)
        Me.gbDataType.Name = "gbDataType"
        Me.gbDataType.Size = New System.Drawing.Size(211, 149)
        Me.gbDataType.TabIndex = 5
        Me.gbDataType.TabStop = False
        Me.gbDataType.Text = "Typ dat k exportu"
        '
        'chkSelectedOnly
        '
        Me.chkSelectedOnly.AutoSize = True
        Me.chkSelectedOnly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkSelectedOnly.Location = New System.Drawing.Point(31, 92)
        Me.chkSelectedOnly.Name = "chkSelectedOnly"
        Me.chkSelectedOnly.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelectedOnly.Size = New System.Drawing.Size(131, 17)
        Me.chkSelectedOnly.TabIndex = 11
        Me.chkSelectedOnly.Text = "Pouze vybrané objekty"
        Me.chkSelectedOnly.UseVisualStyleBackColor = True
        '
        'rbMap
        '
        Me.rbMap.AutoSize = True
        Me.rbMap.Location = New System.Drawing.Point(13, 115)
        Me.rbMap.Name = "rbMap"
        Me.rbMap.Size = New System.Drawing.Size(97, 17)
        Me.rbMap.TabIndex = 1
        Me.rbMap.TabStop = True
        Me.rbMap.Text = "mapový pohled"
        Me.rbMap.UseVisualStyleBackColor = True
        '
        'rbTable
        '
        Me.rbTable.AutoSize = True
        Me.rbTable.Location = New System.Drawing.Point(13, 69)
        Me.rbTable.Name = "rbTable"
        Me.rbTable.Size = New System.Drawing.Size(59, 17)
        Me.rbTable.TabIndex = 0
        Me.rbTable.TabStop = True
        Me.rbTable.Text = "tabulky"
        Me.rbTable.UseVisualStyleBackColor = True
        '
        'ToolBaseExport
        '
        Me.ToolBaseExport.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ToolBaseExport.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolBaseExport.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolBaseExport.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolOpenPath})
        Me.ToolBaseExport.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolBaseExport.Location = New System.Drawing.Point(226, 73)
        Me.ToolBaseExport.Name = "ToolBaseExport"
        Me.ToolBaseExport.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolBaseExport.Size = New System.Drawing.Size(24, 25)
        Me.ToolBaseExport.TabIndex = 10
        Me.ToolBaseExport.Text = "ToolStrip1"
        '
        'toolOpenPath
        '
        Me.toolOpenPath.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolOpenPath.Image = CType(resources.GetObject("toolOpenPath.Image"), System.Drawing.Image)
        Me.toolOpenPath.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOpenPath.Name = "toolOpenPath"
        Me.toolOpenPath.Size = New System.Drawing.Size(22, 20)
        Me.toolOpenPath.Text = "Adresář lokalizace exportu"
        '
        'txtPath
        '
        Me.txtPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPath.Location = New System.Drawing.Point(12, 73)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(211, 20)
        Me.txtPath.TabIndex = 9
        Me.txtPath.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblPath
        '
        Me.lblPath.AutoSize = True
        Me.lblPath.Location = New System.Drawing.Point(12, 57)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(141, 13)
        Me.lblPath.TabIndex = 8
        Me.lblPath.Text = "Uložit soubor(y) v adresáři ..."
        '
        'rbTableByThema
        '
        Me.rbTableByThema.AutoSize = True
        Me.rbTableByThema.Location = New System.Drawing.Point(13, 19)
        Me.rbTableByThema.Name = "rbTableByThema"
        Me.rbTableByThema.Size = New System.Drawing.Size(166, 17)
        Me.rbTableByThema.TabIndex = 12
        Me.rbTableByThema.TabStop = True
        Me.rbTableByThema.Text = "tabulka podle tematické mapy"
        Me.rbTableByThema.UseVisualStyleBackColor = True
        '
        'cmbTema
        '
        Me.cmbTema.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTema.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbTema.FormattingEnabled = True
        Me.cmbTema.Location = New System.Drawing.Point(31, 42)
        Me.cmbTema.Name = "cmbTema"
        Me.cmbTema.Size = New System.Drawing.Size(174, 21)
        Me.cmbTema.TabIndex = 11
        '
        'unEdExportFrmList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(477, 296)
        Me.Controls.Add(Me.ToolBaseExport)
        Me.Controls.Add(Me.txtPath)
        Me.Controls.Add(Me.lblPath)
        Me.Controls.Add(Me.gbDataType)
        Me.Controls.Add(Me.cmbFormat)
        Me.Controls.Add(Me.lblFormat)
        Me.Controls.Add(Me.lstList)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdExportFrmList"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Výběr dat k exportu"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.gbDataType.ResumeLayout(False)
        Me.gbDataType.PerformLayout()
        Me.ToolBaseExport.ResumeLayout(False)
        Me.ToolBaseExport.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents lstList As ListBox
    Friend WithEvents lblFormat As Label
    Friend WithEvents cmbFormat As ComboBox
    Friend WithEvents gbDataType As GroupBox
    Friend WithEvents rbMap As RadioButton
    Friend WithEvents rbTable As RadioButton
    Friend WithEvents ToolBaseExport As ToolStrip
    Friend WithEvents toolOpenPath As ToolStripButton
    Friend WithEvents txtPath As TextBox
    Friend WithEvents lblPath As Label
    Friend WithEvents chkSelectedOnly As CheckBox
    Friend WithEvents cmbTema As ComboBox
    Friend WithEvents rbTableByThema As RadioButton
End Class
