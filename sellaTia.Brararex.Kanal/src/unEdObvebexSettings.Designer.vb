<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdObvebexSettings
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
        Me.lbList = New System.Windows.Forms.ListBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.pMiscellaneous = New System.Windows.Forms.Panel()
        Me.cbTableOfCharactericticsDataReport = New System.Windows.Forms.ComboBox()
        Me.lblTableOfCharactericticsDataReport = New System.Windows.Forms.Label()
        Me.cbAccelerateDialogueLoad = New System.Windows.Forms.CheckBox()
        Me.nudFlowThroughSystemBottomLevelDifference = New System.Windows.Forms.NumericUpDown()
        Me.lblFlowThroughSystemBottomLevelDifference = New System.Windows.Forms.Label()
        Me.pComputation = New System.Windows.Forms.Panel()
        Me.gbGlobalChatacteristics = New System.Windows.Forms.GroupBox()
        Me.txtRationalMethodCatchmentRunoffCoefficient = New System.Windows.Forms.TextBox()
        Me.lblRationalMethodCatchmentRunoffCoefficient = New System.Windows.Forms.Label()
        Me.cbRationalMethodCatchmentStorage = New System.Windows.Forms.ComboBox()
        Me.lblRationalMethodCatchmentStorage = New System.Windows.Forms.Label()
        Me.txtRationalMethodCatchmentInhabitants = New System.Windows.Forms.TextBox()
        Me.lblRationalMethodCatchmentInhabitants = New System.Windows.Forms.Label()
        Me.txtRationalMethodCatchmentName = New System.Windows.Forms.TextBox()
        Me.lblRationalMethodCatchmentName = New System.Windows.Forms.Label()
        Me.cbHydraulicCalculationAuthor = New System.Windows.Forms.ComboBox()
        Me.lblHydraulicCalculationAuthor = New System.Windows.Forms.Label()
        Me.pLongProf = New System.Windows.Forms.Panel()
        Me.lblLongProfTitle = New System.Windows.Forms.Label()
        Me.txtLongProfTitle = New System.Windows.Forms.TextBox()
        Me.lblLongProfFont = New System.Windows.Forms.Label()
        Me.txtLongProfFont = New System.Windows.Forms.TextBox()
        Me.cbLongProfVersion = New System.Windows.Forms.ComboBox()
        Me.lblLongProfVersion = New System.Windows.Forms.Label()
        Me.cbDrawCrossingPoints = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pMiscellaneous.SuspendLayout()
        CType(Me.nudFlowThroughSystemBottomLevelDifference, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pComputation.SuspendLayout()
        Me.gbGlobalChatacteristics.SuspendLayout()
        Me.pLongProf.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbList
        '
        Me.lbList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lbList.FormattingEnabled = True
        Me.lbList.ItemHeight = 30
        Me.lbList.Location = New System.Drawing.Point(12, 12)
        Me.lbList.Name = "lbList"
        Me.lbList.Size = New System.Drawing.Size(150, 332)
        Me.lbList.TabIndex = 8
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblTitle.Location = New System.Drawing.Point(168, 12)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(340, 25)
        Me.lblTitle.TabIndex = 9
        Me.lblTitle.Text = "Whatever"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdApply, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(713, 416)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 10
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdApply.Location = New System.Drawing.Point(3, 3)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(67, 23)
        Me.cmdApply.TabIndex = 0
        Me.cmdApply.Text = "Použít"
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
        'pMiscellaneous
        '
        Me.pMiscellaneous.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pMiscellaneous.Controls.Add(Me.cbTableOfCharactericticsDataReport)
        Me.pMiscellaneous.Controls.Add(Me.lblTableOfCharactericticsDataReport)
        Me.pMiscellaneous.Controls.Add(Me.cbDrawCrossingPoints)
        Me.pMiscellaneous.Controls.Add(Me.cbAccelerateDialogueLoad)
        Me.pMiscellaneous.Controls.Add(Me.nudFlowThroughSystemBottomLevelDifference)
        Me.pMiscellaneous.Controls.Add(Me.lblFlowThroughSystemBottomLevelDifference)
        Me.pMiscellaneous.Location = New System.Drawing.Point(168, 211)
        Me.pMiscellaneous.Name = "pMiscellaneous"
        Me.pMiscellaneous.Size = New System.Drawing.Size(340, 115)
        Me.pMiscellaneous.TabIndex = 11
        '
        'cbTableOfCharactericticsDataReport
        '
        Me.cbTableOfCharactericticsDataReport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTableOfCharactericticsDataReport.FormattingEnabled = True
        Me.cbTableOfCharactericticsDataReport.Location = New System.Drawing.Point(136, 52)
        Me.cbTableOfCharactericticsDataReport.Name = "cbTableOfCharactericticsDataReport"
        Me.cbTableOfCharactericticsDataReport.Size = New System.Drawing.Size(199, 21)
        Me.cbTableOfCharactericticsDataReport.TabIndex = 21
        '
        'lblTableOfCharactericticsDataReport
        '
        Me.lblTableOfCharactericticsDataReport.AutoSize = True
        Me.lblTableOfCharactericticsDataReport.Location = New System.Drawing.Point(3, 55)
        Me.lblTableOfCharactericticsDataReport.Name = "lblTableOfCharactericticsDataReport"
        Me.lblTableOfCharactericticsDataReport.Size = New System.Drawing.Size(115, 13)
        Me.lblTableOfCharactericticsDataReport.TabIndex = 20
        Me.lblTableOfCharactericticsDataReport.Text = "Tabulka charakteristik:"
        '
        'cbAccelerateDialogueLoad
        '
        Me.cbAccelerateDialogueLoad.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbAccelerateDialogueLoad.Location = New System.Drawing.Point(2, 3)
        Me.cbAccelerateDialogueLoad.Name = "cbAccelerateDialogueLoad"
        Me.cbAccelerateDialogueLoad.Size = New System.Drawing.Size(333, 17)
        Me.cbAccelerateDialogueLoad.TabIndex = 7
        Me.cbAccelerateDialogueLoad.Text = "Akcelerace načítání editačních dialogů"
        Me.cbAccelerateDialogueLoad.UseVisualStyleBackColor = True
        '
        'nudFlowThroughSystemBottomLevelDifference
        '
        Me.nudFlowThroughSystemBottomLevelDifference.DecimalPlaces = 2
        Me.nudFlowThroughSystemBottomLevelDifference.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.nudFlowThroughSystemBottomLevelDifference.Location = New System.Drawing.Point(284, 26)
        Me.nudFlowThroughSystemBottomLevelDifference.Maximum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudFlowThroughSystemBottomLevelDifference.Name = "nudFlowThroughSystemBottomLevelDifference"
        Me.nudFlowThroughSystemBottomLevelDifference.Size = New System.Drawing.Size(51, 20)
        Me.nudFlowThroughSystemBottomLevelDifference.TabIndex = 6
        Me.nudFlowThroughSystemBottomLevelDifference.Value = New Decimal(New Integer() {1, 0, 0, 131072})
        '
        'lblFlowThroughSystemBottomLevelDifference
        '
        Me.lblFlowThroughSystemBottomLevelDifference.AutoSize = True
        Me.lblFlowThroughSystemBottomLevelDifference.Location = New System.Drawing.Point(3, 28)
        Me.lblFlowThroughSystemBottomLevelDifference.Name = "lblFlowThroughSystemBottomLevelDifference"
        Me.lblFlowThroughSystemBottomLevelDifference.Size = New System.Drawing.Size(272, 13)
        Me.lblFlowThroughSystemBottomLevelDifference.TabIndex = 5
        Me.lblFlowThroughSystemBottomLevelDifference.Text = "Výškový rozdíl pro výpočty nad stokovým systémem [m]:"
        '
        'pComputation
        '
        Me.pComputation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pComputation.Controls.Add(Me.gbGlobalChatacteristics)
        Me.pComputation.Controls.Add(Me.cbHydraulicCalculationAuthor)
        Me.pComputation.Controls.Add(Me.lblHydraulicCalculationAuthor)
        Me.pComputation.Location = New System.Drawing.Point(168, 40)
        Me.pComputation.Name = "pComputation"
        Me.pComputation.Size = New System.Drawing.Size(340, 165)
        Me.pComputation.TabIndex = 12
        '
        'gbGlobalChatacteristics
        '
        Me.gbGlobalChatacteristics.Controls.Add(Me.txtRationalMethodCatchmentRunoffCoefficient)
        Me.gbGlobalChatacteristics.Controls.Add(Me.lblRationalMethodCatchmentRunoffCoefficient)
        Me.gbGlobalChatacteristics.Controls.Add(Me.cbRationalMethodCatchmentStorage)
        Me.gbGlobalChatacteristics.Controls.Add(Me.lblRationalMethodCatchmentStorage)
        Me.gbGlobalChatacteristics.Controls.Add(Me.txtRationalMethodCatchmentInhabitants)
        Me.gbGlobalChatacteristics.Controls.Add(Me.lblRationalMethodCatchmentInhabitants)
        Me.gbGlobalChatacteristics.Controls.Add(Me.txtRationalMethodCatchmentName)
        Me.gbGlobalChatacteristics.Controls.Add(Me.lblRationalMethodCatchmentName)
        Me.gbGlobalChatacteristics.Location = New System.Drawing.Point(3, 30)
        Me.gbGlobalChatacteristics.Name = "gbGlobalChatacteristics"
        Me.gbGlobalChatacteristics.Size = New System.Drawing.Size(332, 130)
        Me.gbGlobalChatacteristics.TabIndex = 25
        Me.gbGlobalChatacteristics.TabStop = False
        Me.gbGlobalChatacteristics.Text = "Globální charakteristiky oblasti"
        '
        'txtRationalMethodCatchmentRunoffCoefficient
        '
        Me.txtRationalMethodCatchmentRunoffCoefficient.Location = New System.Drawing.Point(134, 98)
        Me.txtRationalMethodCatchmentRunoffCoefficient.Name = "txtRationalMethodCatchmentRunoffCoefficient"
        Me.txtRationalMethodCatchmentRunoffCoefficient.Size = New System.Drawing.Size(86, 20)
        Me.txtRationalMethodCatchmentRunoffCoefficient.TabIndex = 21
        '
        'lblRationalMethodCatchmentRunoffCoefficient
        '
        Me.lblRationalMethodCatchmentRunoffCoefficient.AutoSize = True
        Me.lblRationalMethodCatchmentRunoffCoefficient.Location = New System.Drawing.Point(3, 101)
        Me.lblRationalMethodCatchmentRunoffCoefficient.Name = "lblRationalMethodCatchmentRunoffCoefficient"
        Me.lblRationalMethodCatchmentRunoffCoefficient.Size = New System.Drawing.Size(93, 13)
        Me.lblRationalMethodCatchmentRunoffCoefficient.TabIndex = 20
        Me.lblRationalMethodCatchmentRunoffCoefficient.Text = "Koeficient odtoku:"
        '
        'cbRationalMethodCatchmentStorage
        '
        Me.cbRationalMethodCatchmentStorage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbRationalMethodCatchmentStorage.FormattingEnabled = True
        Me.cbRationalMethodCatchmentStorage.Location = New System.Drawing.Point(134, 71)
        Me.cbRationalMethodCatchmentStorage.Name = "cbRationalMethodCatchmentStorage"
        Me.cbRationalMethodCatchmentStorage.Size = New System.Drawing.Size(188, 21)
        Me.cbRationalMethodCatchmentStorage.TabIndex = 19
        '
        'lblRationalMethodCatchmentStorage
        '
        Me.lblRationalMethodCatchmentStorage.AutoSize = True
        Me.lblRationalMethodCatchmentStorage.Location = New System.Drawing.Point(4, 74)
        Me.lblRationalMethodCatchmentStorage.Name = "lblRationalMethodCatchmentStorage"
        Me.lblRationalMethodCatchmentStorage.Size = New System.Drawing.Size(108, 13)
        Me.lblRationalMethodCatchmentStorage.TabIndex = 18
        Me.lblRationalMethodCatchmentStorage.Text = "Retence území [mm]:"
        '
        'txtRationalMethodCatchmentInhabitants
        '
        Me.txtRationalMethodCatchmentInhabitants.Location = New System.Drawing.Point(133, 45)
        Me.txtRationalMethodCatchmentInhabitants.Name = "txtRationalMethodCatchmentInhabitants"
        Me.txtRationalMethodCatchmentInhabitants.Size = New System.Drawing.Size(86, 20)
        Me.txtRationalMethodCatchmentInhabitants.TabIndex = 5
        '
        'lblRationalMethodCatchmentInhabitants
        '
        Me.lblRationalMethodCatchmentInhabitants.AutoSize = True
        Me.lblRationalMethodCatchmentInhabitants.Location = New System.Drawing.Point(4, 48)
        Me.lblRationalMethodCatchmentInhabitants.Name = "lblRationalMethodCatchmentInhabitants"
        Me.lblRationalMethodCatchmentInhabitants.Size = New System.Drawing.Size(81, 13)
        Me.lblRationalMethodCatchmentInhabitants.TabIndex = 8
        Me.lblRationalMethodCatchmentInhabitants.Text = "Počet obyvatel:"
        '
        'txtRationalMethodCatchmentName
        '
        Me.txtRationalMethodCatchmentName.Location = New System.Drawing.Point(133, 19)
        Me.txtRationalMethodCatchmentName.Name = "txtRationalMethodCatchmentName"
        Me.txtRationalMethodCatchmentName.Size = New System.Drawing.Size(189, 20)
        Me.txtRationalMethodCatchmentName.TabIndex = 3
        '
        'lblRationalMethodCatchmentName
        '
        Me.lblRationalMethodCatchmentName.AutoSize = True
        Me.lblRationalMethodCatchmentName.Location = New System.Drawing.Point(4, 22)
        Me.lblRationalMethodCatchmentName.Name = "lblRationalMethodCatchmentName"
        Me.lblRationalMethodCatchmentName.Size = New System.Drawing.Size(68, 13)
        Me.lblRationalMethodCatchmentName.TabIndex = 2
        Me.lblRationalMethodCatchmentName.Text = "Název obce:"
        '
        'cbHydraulicCalculationAuthor
        '
        Me.cbHydraulicCalculationAuthor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbHydraulicCalculationAuthor.FormattingEnabled = True
        Me.cbHydraulicCalculationAuthor.Location = New System.Drawing.Point(227, 3)
        Me.cbHydraulicCalculationAuthor.Name = "cbHydraulicCalculationAuthor"
        Me.cbHydraulicCalculationAuthor.Size = New System.Drawing.Size(108, 21)
        Me.cbHydraulicCalculationAuthor.TabIndex = 17
        '
        'lblHydraulicCalculationAuthor
        '
        Me.lblHydraulicCalculationAuthor.AutoSize = True
        Me.lblHydraulicCalculationAuthor.Location = New System.Drawing.Point(3, 6)
        Me.lblHydraulicCalculationAuthor.Name = "lblHydraulicCalculationAuthor"
        Me.lblHydraulicCalculationAuthor.Size = New System.Drawing.Size(218, 13)
        Me.lblHydraulicCalculationAuthor.TabIndex = 2
        Me.lblHydraulicCalculationAuthor.Text = "Drsnostní součinitel pro hydraulické výpočty:"
        '
        'pLongProf
        '
        Me.pLongProf.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pLongProf.Controls.Add(Me.lblLongProfTitle)
        Me.pLongProf.Controls.Add(Me.txtLongProfTitle)
        Me.pLongProf.Controls.Add(Me.lblLongProfFont)
        Me.pLongProf.Controls.Add(Me.txtLongProfFont)
        Me.pLongProf.Controls.Add(Me.cbLongProfVersion)
        Me.pLongProf.Controls.Add(Me.lblLongProfVersion)
        Me.pLongProf.Location = New System.Drawing.Point(514, 40)
        Me.pLongProf.Name = "pLongProf"
        Me.pLongProf.Size = New System.Drawing.Size(340, 94)
        Me.pLongProf.TabIndex = 13
        '
        'lblLongProfTitle
        '
        Me.lblLongProfTitle.AutoSize = True
        Me.lblLongProfTitle.Location = New System.Drawing.Point(3, 59)
        Me.lblLongProfTitle.Name = "lblLongProfTitle"
        Me.lblLongProfTitle.Size = New System.Drawing.Size(157, 13)
        Me.lblLongProfTitle.TabIndex = 21
        Me.lblLongProfTitle.Text = "Formát titulku podélného profilu:"
        '
        'txtLongProfTitle
        '
        Me.txtLongProfTitle.Location = New System.Drawing.Point(198, 56)
        Me.txtLongProfTitle.Name = "txtLongProfTitle"
        Me.txtLongProfTitle.Size = New System.Drawing.Size(137, 20)
        Me.txtLongProfTitle.TabIndex = 20
        Me.txtLongProfTitle.Text = "100"
        '
        'lblLongProfFont
        '
        Me.lblLongProfFont.AutoSize = True
        Me.lblLongProfFont.Location = New System.Drawing.Point(3, 33)
        Me.lblLongProfFont.Name = "lblLongProfFont"
        Me.lblLongProfFont.Size = New System.Drawing.Size(151, 13)
        Me.lblLongProfFont.TabIndex = 19
        Me.lblLongProfFont.Text = "Použítý font podélného profilu:"
        '
        'txtLongProfFont
        '
        Me.txtLongProfFont.Location = New System.Drawing.Point(198, 30)
        Me.txtLongProfFont.Name = "txtLongProfFont"
        Me.txtLongProfFont.Size = New System.Drawing.Size(137, 20)
        Me.txtLongProfFont.TabIndex = 18
        Me.txtLongProfFont.Text = "100"
        '
        'cbLongProfVersion
        '
        Me.cbLongProfVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbLongProfVersion.FormattingEnabled = True
        Me.cbLongProfVersion.Location = New System.Drawing.Point(243, 3)
        Me.cbLongProfVersion.Name = "cbLongProfVersion"
        Me.cbLongProfVersion.Size = New System.Drawing.Size(92, 21)
        Me.cbLongProfVersion.TabIndex = 17
        '
        'lblLongProfVersion
        '
        Me.lblLongProfVersion.AutoSize = True
        Me.lblLongProfVersion.Location = New System.Drawing.Point(3, 6)
        Me.lblLongProfVersion.Name = "lblLongProfVersion"
        Me.lblLongProfVersion.Size = New System.Drawing.Size(212, 13)
        Me.lblLongProfVersion.TabIndex = 2
        Me.lblLongProfVersion.Text = "Vytvářet soubor podélného profilu pro verzi:"
        '
        'cbDrawCrossingPoints
        '
        Me.cbDrawCrossingPoints.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbDrawCrossingPoints.Location = New System.Drawing.Point(3, 79)
        Me.cbDrawCrossingPoints.Name = "cbDrawCrossingPoints"
        Me.cbDrawCrossingPoints.Size = New System.Drawing.Size(333, 17)
        Me.cbDrawCrossingPoints.TabIndex = 7
        Me.cbDrawCrossingPoints.Text = "Zobrazit body křížení"
        Me.cbDrawCrossingPoints.UseVisualStyleBackColor = True
        '
        'unEdObvebexSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(871, 457)
        Me.Controls.Add(Me.pLongProf)
        Me.Controls.Add(Me.pComputation)
        Me.Controls.Add(Me.pMiscellaneous)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lbList)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdObvebexSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "BraraRex - nastavení"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.pMiscellaneous.ResumeLayout(False)
        Me.pMiscellaneous.PerformLayout()
        CType(Me.nudFlowThroughSystemBottomLevelDifference, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pComputation.ResumeLayout(False)
        Me.pComputation.PerformLayout()
        Me.gbGlobalChatacteristics.ResumeLayout(False)
        Me.gbGlobalChatacteristics.PerformLayout()
        Me.pLongProf.ResumeLayout(False)
        Me.pLongProf.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbList As System.Windows.Forms.ListBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents pMiscellaneous As System.Windows.Forms.Panel
    Friend WithEvents nudFlowThroughSystemBottomLevelDifference As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblFlowThroughSystemBottomLevelDifference As System.Windows.Forms.Label
    Friend WithEvents pComputation As System.Windows.Forms.Panel
    Friend WithEvents lblHydraulicCalculationAuthor As System.Windows.Forms.Label
    Friend WithEvents cbHydraulicCalculationAuthor As System.Windows.Forms.ComboBox
    Friend WithEvents cbAccelerateDialogueLoad As System.Windows.Forms.CheckBox
    Friend WithEvents pLongProf As System.Windows.Forms.Panel
    Friend WithEvents cbLongProfVersion As System.Windows.Forms.ComboBox
    Friend WithEvents lblLongProfVersion As System.Windows.Forms.Label
    Friend WithEvents lblLongProfTitle As System.Windows.Forms.Label
    Friend WithEvents txtLongProfTitle As System.Windows.Forms.TextBox
    Friend WithEvents lblLongProfFont As System.Windows.Forms.Label
    Friend WithEvents txtLongProfFont As System.Windows.Forms.TextBox
    Friend WithEvents gbGlobalChatacteristics As System.Windows.Forms.GroupBox
    Friend WithEvents txtRationalMethodCatchmentInhabitants As System.Windows.Forms.TextBox
    Friend WithEvents lblRationalMethodCatchmentInhabitants As System.Windows.Forms.Label
    Friend WithEvents txtRationalMethodCatchmentName As System.Windows.Forms.TextBox
    Friend WithEvents lblRationalMethodCatchmentName As System.Windows.Forms.Label
    Friend WithEvents lblRationalMethodCatchmentRunoffCoefficient As System.Windows.Forms.Label
    Friend WithEvents cbRationalMethodCatchmentStorage As System.Windows.Forms.ComboBox
    Friend WithEvents lblRationalMethodCatchmentStorage As System.Windows.Forms.Label
    Friend WithEvents txtRationalMethodCatchmentRunoffCoefficient As System.Windows.Forms.TextBox
    Friend WithEvents cbTableOfCharactericticsDataReport As System.Windows.Forms.ComboBox
    Friend WithEvents lblTableOfCharactericticsDataReport As System.Windows.Forms.Label
    Friend WithEvents cbDrawCrossingPoints As System.Windows.Forms.CheckBox
End Class
