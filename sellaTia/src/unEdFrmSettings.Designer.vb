<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdFrmSettings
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.gbSelectedObject = New System.Windows.Forms.GroupBox()
        Me.bSelectedObject = New System.Windows.Forms.Button()
        Me.pbSelectedObject = New System.Windows.Forms.PictureBox()
        Me.gbJustEditedObject = New System.Windows.Forms.GroupBox()
        Me.bJustEditedObject = New System.Windows.Forms.Button()
        Me.pbJustEditedObject = New System.Windows.Forms.PictureBox()
        Me.pBasicObjectStyle = New System.Windows.Forms.Panel()
        Me.gbPointToConnectionPen = New System.Windows.Forms.GroupBox()
        Me.bPointToConnectionPen = New System.Windows.Forms.Button()
        Me.pbPointToConnectionPen = New System.Windows.Forms.PictureBox()
        Me.gbRegionToConnectionPen = New System.Windows.Forms.GroupBox()
        Me.bRegionToConnectionPen = New System.Windows.Forms.Button()
        Me.pbRegionToConnectionPen = New System.Windows.Forms.PictureBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pShowHide = New System.Windows.Forms.Panel()
        Me.cbUsePolylineEditor = New System.Windows.Forms.CheckBox()
        Me.cbShowPointToConnection = New System.Windows.Forms.CheckBox()
        Me.cbRewriteDefaultAttributesWhenLoadingProject = New System.Windows.Forms.CheckBox()
        Me.cbMouseUpShiftKeyShowProperties = New System.Windows.Forms.CheckBox()
        Me.cbShowRegionToConnection = New System.Windows.Forms.CheckBox()
        Me.cbEditSystemFeaturesOnly = New System.Windows.Forms.CheckBox()
        Me.pMiscellaneous = New System.Windows.Forms.Panel()
        Me.lblProjectInfoModel = New System.Windows.Forms.Label()
        Me.cbProjectInfoModel = New System.Windows.Forms.ComboBox()
        Me.nudGeocodingSnapTolerance = New System.Windows.Forms.NumericUpDown()
        Me.lblGeocodingSnapTolerance = New System.Windows.Forms.Label()
        Me.nudDirectionArrowHeight = New System.Windows.Forms.NumericUpDown()
        Me.lblDirectionArrowHeight = New System.Windows.Forms.Label()
        Me.nudTransparentAlphaValue = New System.Windows.Forms.NumericUpDown()
        Me.lblTransparentAlphaValue = New System.Windows.Forms.Label()
        Me.lbList = New System.Windows.Forms.ListBox()
        Me.cbDrawLegendOfThematicMaps = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gbSelectedObject.SuspendLayout()
        CType(Me.pbSelectedObject, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbJustEditedObject.SuspendLayout()
        CType(Me.pbJustEditedObject, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pBasicObjectStyle.SuspendLayout()
        Me.gbPointToConnectionPen.SuspendLayout()
        CType(Me.pbPointToConnectionPen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbRegionToConnectionPen.SuspendLayout()
        CType(Me.pbRegionToConnectionPen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pShowHide.SuspendLayout()
        Me.pMiscellaneous.SuspendLayout()
        CType(Me.nudGeocodingSnapTolerance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudDirectionArrowHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTransparentAlphaValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdApply, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(601, 530)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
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
        'gbSelectedObject
        '
        Me.gbSelectedObject.Controls.Add(Me.bSelectedObject)
        Me.gbSelectedObject.Controls.Add(Me.pbSelectedObject)
        Me.gbSelectedObject.Location = New System.Drawing.Point(3, 3)
        Me.gbSelectedObject.Name = "gbSelectedObject"
        Me.gbSelectedObject.Size = New System.Drawing.Size(180, 87)
        Me.gbSelectedObject.TabIndex = 0
        Me.gbSelectedObject.TabStop = False
        Me.gbSelectedObject.Text = "Vybraný objekt"
        '
        'bSelectedObject
        '
        Me.bSelectedObject.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bSelectedObject.Location = New System.Drawing.Point(112, 19)
        Me.bSelectedObject.Name = "bSelectedObject"
        Me.bSelectedObject.Size = New System.Drawing.Size(60, 23)
        Me.bSelectedObject.TabIndex = 1
        Me.bSelectedObject.Text = "Styl"
        '
        'pbSelectedObject
        '
        Me.pbSelectedObject.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbSelectedObject.ErrorImage = Nothing
        Me.pbSelectedObject.InitialImage = Nothing
        Me.pbSelectedObject.Location = New System.Drawing.Point(6, 19)
        Me.pbSelectedObject.Name = "pbSelectedObject"
        Me.pbSelectedObject.Size = New System.Drawing.Size(100, 60)
        Me.pbSelectedObject.TabIndex = 0
        Me.pbSelectedObject.TabStop = False
        '
        'gbJustEditedObject
        '
        Me.gbJustEditedObject.Controls.Add(Me.bJustEditedObject)
        Me.gbJustEditedObject.Controls.Add(Me.pbJustEditedObject)
        Me.gbJustEditedObject.Location = New System.Drawing.Point(189, 3)
        Me.gbJustEditedObject.Name = "gbJustEditedObject"
        Me.gbJustEditedObject.Size = New System.Drawing.Size(180, 87)
        Me.gbJustEditedObject.TabIndex = 1
        Me.gbJustEditedObject.TabStop = False
        Me.gbJustEditedObject.Text = "Editovaný objekt"
        '
        'bJustEditedObject
        '
        Me.bJustEditedObject.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bJustEditedObject.Location = New System.Drawing.Point(112, 19)
        Me.bJustEditedObject.Name = "bJustEditedObject"
        Me.bJustEditedObject.Size = New System.Drawing.Size(60, 23)
        Me.bJustEditedObject.TabIndex = 1
        Me.bJustEditedObject.Text = "Styl"
        '
        'pbJustEditedObject
        '
        Me.pbJustEditedObject.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbJustEditedObject.ErrorImage = Nothing
        Me.pbJustEditedObject.InitialImage = Nothing
        Me.pbJustEditedObject.Location = New System.Drawing.Point(6, 19)
        Me.pbJustEditedObject.Name = "pbJustEditedObject"
        Me.pbJustEditedObject.Size = New System.Drawing.Size(100, 60)
        Me.pbJustEditedObject.TabIndex = 0
        Me.pbJustEditedObject.TabStop = False
        '
        'pBasicObjectStyle
        '
        Me.pBasicObjectStyle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pBasicObjectStyle.Controls.Add(Me.gbPointToConnectionPen)
        Me.pBasicObjectStyle.Controls.Add(Me.gbRegionToConnectionPen)
        Me.pBasicObjectStyle.Controls.Add(Me.gbJustEditedObject)
        Me.pBasicObjectStyle.Controls.Add(Me.gbSelectedObject)
        Me.pBasicObjectStyle.Location = New System.Drawing.Point(unEdFrmSettings.GB_X, unEdFrmSettings.GB_Y)
        Me.pBasicObjectStyle.Name = "pBasicObjectStyle"
        Me.pBasicObjectStyle.Size = New System.Drawing.Size(unEdFrmSettings.GB_WIDTH, 199)
        Me.pBasicObjectStyle.TabIndex = 3
        '
        'gbPointToConnectionPen
        '
        Me.gbPointToConnectionPen.Controls.Add(Me.bPointToConnectionPen)
        Me.gbPointToConnectionPen.Controls.Add(Me.pbPointToConnectionPen)
        Me.gbPointToConnectionPen.Location = New System.Drawing.Point(190, 96)
        Me.gbPointToConnectionPen.Name = "gbPointToConnectionPen"
        Me.gbPointToConnectionPen.Size = New System.Drawing.Size(180, 87)
        Me.gbPointToConnectionPen.TabIndex = 3
        Me.gbPointToConnectionPen.TabStop = False
        Me.gbPointToConnectionPen.Text = "Pero napojení bodu"
        '
        'bPointToConnectionPen
        '
        Me.bPointToConnectionPen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bPointToConnectionPen.Location = New System.Drawing.Point(112, 19)
        Me.bPointToConnectionPen.Name = "bPointToConnectionPen"
        Me.bPointToConnectionPen.Size = New System.Drawing.Size(60, 23)
        Me.bPointToConnectionPen.TabIndex = 1
        Me.bPointToConnectionPen.Text = "Styl"
        '
        'pbPointToConnectionPen
        '
        Me.pbPointToConnectionPen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbPointToConnectionPen.ErrorImage = Nothing
        Me.pbPointToConnectionPen.InitialImage = Nothing
        Me.pbPointToConnectionPen.Location = New System.Drawing.Point(6, 19)
        Me.pbPointToConnectionPen.Name = "pbPointToConnectionPen"
        Me.pbPointToConnectionPen.Size = New System.Drawing.Size(100, 60)
        Me.pbPointToConnectionPen.TabIndex = 0
        Me.pbPointToConnectionPen.TabStop = False
        '
        'gbRegionToConnectionPen
        '
        Me.gbRegionToConnectionPen.Controls.Add(Me.bRegionToConnectionPen)
        Me.gbRegionToConnectionPen.Controls.Add(Me.pbRegionToConnectionPen)
        Me.gbRegionToConnectionPen.Location = New System.Drawing.Point(3, 96)
        Me.gbRegionToConnectionPen.Name = "gbRegionToConnectionPen"
        Me.gbRegionToConnectionPen.Size = New System.Drawing.Size(180, 87)
        Me.gbRegionToConnectionPen.TabIndex = 2
        Me.gbRegionToConnectionPen.TabStop = False
        Me.gbRegionToConnectionPen.Text = "Pero napojení regionu"
        '
        'bRegionToConnectionPen
        '
        Me.bRegionToConnectionPen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bRegionToConnectionPen.Location = New System.Drawing.Point(112, 19)
        Me.bRegionToConnectionPen.Name = "bRegionToConnectionPen"
        Me.bRegionToConnectionPen.Size = New System.Drawing.Size(60, 23)
        Me.bRegionToConnectionPen.TabIndex = 1
        Me.bRegionToConnectionPen.Text = "Styl"
        '
        'pbRegionToConnectionPen
        '
        Me.pbRegionToConnectionPen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbRegionToConnectionPen.ErrorImage = Nothing
        Me.pbRegionToConnectionPen.InitialImage = Nothing
        Me.pbRegionToConnectionPen.Location = New System.Drawing.Point(6, 19)
        Me.pbRegionToConnectionPen.Name = "pbRegionToConnectionPen"
        Me.pbRegionToConnectionPen.Size = New System.Drawing.Size(100, 60)
        Me.pbRegionToConnectionPen.TabIndex = 0
        Me.pbRegionToConnectionPen.TabStop = False
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lblTitle.Location = New System.Drawing.Point(unEdFrmSettings.GB_X, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(unEdFrmSettings.GB_WIDTH, 25)
        Me.lblTitle.TabIndex = 4
        Me.lblTitle.Text = "Whatever"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pShowHide
        '
        Me.pShowHide.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pShowHide.Controls.Add(Me.cbDrawLegendOfThematicMaps)
        Me.pShowHide.Controls.Add(Me.cbUsePolylineEditor)
        Me.pShowHide.Controls.Add(Me.cbShowPointToConnection)
        Me.pShowHide.Controls.Add(Me.cbRewriteDefaultAttributesWhenLoadingProject)
        Me.pShowHide.Controls.Add(Me.cbMouseUpShiftKeyShowProperties)
        Me.pShowHide.Controls.Add(Me.cbShowRegionToConnection)
        Me.pShowHide.Controls.Add(Me.cbEditSystemFeaturesOnly)
        Me.pShowHide.Location = New System.Drawing.Point(unEdFrmSettings.GB_X, 255)
        Me.pShowHide.Name = "pShowHide"
        Me.pShowHide.Size = New System.Drawing.Size(unEdFrmSettings.GB_WIDTH, 166)
        Me.pShowHide.TabIndex = 5
        '
        'cbUsePolylineEditor
        '
        Me.cbUsePolylineEditor.AutoSize = True
        Me.cbUsePolylineEditor.Location = New System.Drawing.Point(2, 118)
        Me.cbUsePolylineEditor.Name = "cbUsePolylineEditor"
        Me.cbUsePolylineEditor.Size = New System.Drawing.Size(216, 17)
        Me.cbUsePolylineEditor.TabIndex = 7
        Me.cbUsePolylineEditor.Text = "Editor polyline: používat speciální dialog"
        Me.cbUsePolylineEditor.UseVisualStyleBackColor = True
        '
        'cbShowPointToConnection
        '
        Me.cbShowPointToConnection.AutoSize = True
        Me.cbShowPointToConnection.Location = New System.Drawing.Point(2, 49)
        Me.cbShowPointToConnection.Name = "cbShowPointToConnection"
        Me.cbShowPointToConnection.Size = New System.Drawing.Size(153, 17)
        Me.cbShowPointToConnection.TabIndex = 6
        Me.cbShowPointToConnection.Text = "Zobrazit linii napojení bodů"
        Me.cbShowPointToConnection.UseVisualStyleBackColor = True
        '
        'cbRewriteDefaultAttributesWhenLoadingProject
        '
        Me.cbRewriteDefaultAttributesWhenLoadingProject.AutoSize = True
        Me.cbRewriteDefaultAttributesWhenLoadingProject.Location = New System.Drawing.Point(2, 95)
        Me.cbRewriteDefaultAttributesWhenLoadingProject.Name = "cbRewriteDefaultAttributesWhenLoadingProject"
        Me.cbRewriteDefaultAttributesWhenLoadingProject.Size = New System.Drawing.Size(309, 17)
        Me.cbRewriteDefaultAttributesWhenLoadingProject.TabIndex = 5
        Me.cbRewriteDefaultAttributesWhenLoadingProject.Text = "Přepsat přednastavené atributy tabulek při načtení projektu"
        Me.cbRewriteDefaultAttributesWhenLoadingProject.UseVisualStyleBackColor = True
        '
        'cbMouseUpShiftKeyShowProperties
        '
        Me.cbMouseUpShiftKeyShowProperties.AutoSize = True
        Me.cbMouseUpShiftKeyShowProperties.Location = New System.Drawing.Point(2, 72)
        Me.cbMouseUpShiftKeyShowProperties.Name = "cbMouseUpShiftKeyShowProperties"
        Me.cbMouseUpShiftKeyShowProperties.Size = New System.Drawing.Size(298, 17)
        Me.cbMouseUpShiftKeyShowProperties.TabIndex = 4
        Me.cbMouseUpShiftKeyShowProperties.Text = "Zobrazit přiřazený dialog v plug-in aplikacích (SHIFT key)"
        Me.cbMouseUpShiftKeyShowProperties.UseVisualStyleBackColor = True
        '
        'cbShowRegionToConnection
        '
        Me.cbShowRegionToConnection.AutoSize = True
        Me.cbShowRegionToConnection.Location = New System.Drawing.Point(2, 26)
        Me.cbShowRegionToConnection.Name = "cbShowRegionToConnection"
        Me.cbShowRegionToConnection.Size = New System.Drawing.Size(164, 17)
        Me.cbShowRegionToConnection.TabIndex = 3
        Me.cbShowRegionToConnection.Text = "Zobrazit linii napojení regionů"
        Me.cbShowRegionToConnection.UseVisualStyleBackColor = True
        '
        'cbEditSystemFeaturesOnly
        '
        Me.cbEditSystemFeaturesOnly.AutoSize = True
        Me.cbEditSystemFeaturesOnly.Location = New System.Drawing.Point(3, 3)
        Me.cbEditSystemFeaturesOnly.Name = "cbEditSystemFeaturesOnly"
        Me.cbEditSystemFeaturesOnly.Size = New System.Drawing.Size(299, 17)
        Me.cbEditSystemFeaturesOnly.TabIndex = 0
        Me.cbEditSystemFeaturesOnly.Text = "V okně mapa povolit editaci pouze systémových elementů"
        Me.cbEditSystemFeaturesOnly.UseVisualStyleBackColor = True
        '
        'pMiscellaneous
        '
        Me.pMiscellaneous.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pMiscellaneous.Controls.Add(Me.lblProjectInfoModel)
        Me.pMiscellaneous.Controls.Add(Me.cbProjectInfoModel)
        Me.pMiscellaneous.Controls.Add(Me.nudGeocodingSnapTolerance)
        Me.pMiscellaneous.Controls.Add(Me.lblGeocodingSnapTolerance)
        Me.pMiscellaneous.Controls.Add(Me.nudDirectionArrowHeight)
        Me.pMiscellaneous.Controls.Add(Me.lblDirectionArrowHeight)
        Me.pMiscellaneous.Controls.Add(Me.nudTransparentAlphaValue)
        Me.pMiscellaneous.Controls.Add(Me.lblTransparentAlphaValue)
        Me.pMiscellaneous.Location = New System.Drawing.Point(unEdFrmSettings.GB_X, 427)
        Me.pMiscellaneous.Name = "pMiscellaneous"
        Me.pMiscellaneous.Size = New System.Drawing.Size(unEdFrmSettings.GB_WIDTH, 129)
        Me.pMiscellaneous.TabIndex = 6
        '
        'lblProjectInfoModel
        '
        Me.lblProjectInfoModel.AutoSize = True
        Me.lblProjectInfoModel.Location = New System.Drawing.Point(6, 84)
        Me.lblProjectInfoModel.Name = "lblProjectInfoModel"
        Me.lblProjectInfoModel.Size = New System.Drawing.Size(140, 13)
        Me.lblProjectInfoModel.TabIndex = 8
        Me.lblProjectInfoModel.Text = "Data jsou určena pro model:"
        '
        'cbProjectInfoModel
        '
        Me.cbProjectInfoModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbProjectInfoModel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbProjectInfoModel.FormattingEnabled = True
        Me.cbProjectInfoModel.Location = New System.Drawing.Point(182, 81)
        Me.cbProjectInfoModel.Name = "cbProjectInfoModel"
        Me.cbProjectInfoModel.Size = New System.Drawing.Size(150, 21)
        Me.cbProjectInfoModel.TabIndex = 7
        '
        'nudGeocodingSnapTolerance
        '
        Me.nudGeocodingSnapTolerance.DecimalPlaces = 2
        Me.nudGeocodingSnapTolerance.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.nudGeocodingSnapTolerance.Location = New System.Drawing.Point(277, 55)
        Me.nudGeocodingSnapTolerance.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.nudGeocodingSnapTolerance.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.nudGeocodingSnapTolerance.Name = "nudGeocodingSnapTolerance"
        Me.nudGeocodingSnapTolerance.Size = New System.Drawing.Size(55, 20)
        Me.nudGeocodingSnapTolerance.TabIndex = 6
        Me.nudGeocodingSnapTolerance.Value = New Decimal(New Integer() {1, 0, 0, 131072})
        '
        'lblGeocodingSnapTolerance
        '
        Me.lblGeocodingSnapTolerance.AutoSize = True
        Me.lblGeocodingSnapTolerance.Location = New System.Drawing.Point(3, 57)
        Me.lblGeocodingSnapTolerance.Name = "lblGeocodingSnapTolerance"
        Me.lblGeocodingSnapTolerance.Size = New System.Drawing.Size(268, 13)
        Me.lblGeocodingSnapTolerance.TabIndex = 5
        Me.lblGeocodingSnapTolerance.Text = "Vzdálenost přichycení (geocoding snap tolerance)  [m]:"
        '
        'nudDirectionArrowHeight
        '
        Me.nudDirectionArrowHeight.DecimalPlaces = 1
        Me.nudDirectionArrowHeight.Location = New System.Drawing.Point(277, 29)
        Me.nudDirectionArrowHeight.Name = "nudDirectionArrowHeight"
        Me.nudDirectionArrowHeight.Size = New System.Drawing.Size(55, 20)
        Me.nudDirectionArrowHeight.TabIndex = 4
        '
        'lblDirectionArrowHeight
        '
        Me.lblDirectionArrowHeight.AutoSize = True
        Me.lblDirectionArrowHeight.Location = New System.Drawing.Point(3, 31)
        Me.lblDirectionArrowHeight.Name = "lblDirectionArrowHeight"
        Me.lblDirectionArrowHeight.Size = New System.Drawing.Size(134, 13)
        Me.lblDirectionArrowHeight.TabIndex = 3
        Me.lblDirectionArrowHeight.Text = "Velikost směrové šipky [m]:"
        '
        'nudTransparentAlphaValue
        '
        Me.nudTransparentAlphaValue.Location = New System.Drawing.Point(277, 3)
        Me.nudTransparentAlphaValue.Maximum = New Decimal(New Integer() {250, 0, 0, 0})
        Me.nudTransparentAlphaValue.Name = "nudTransparentAlphaValue"
        Me.nudTransparentAlphaValue.Size = New System.Drawing.Size(55, 20)
        Me.nudTransparentAlphaValue.TabIndex = 2
        '
        'lblTransparentAlphaValue
        '
        Me.lblTransparentAlphaValue.AutoSize = True
        Me.lblTransparentAlphaValue.Location = New System.Drawing.Point(3, 5)
        Me.lblTransparentAlphaValue.Name = "lblTransparentAlphaValue"
        Me.lblTransparentAlphaValue.Size = New System.Drawing.Size(204, 13)
        Me.lblTransparentAlphaValue.TabIndex = 1
        Me.lblTransparentAlphaValue.Text = "Hodnota průhlednosti barvy (alpha value):"
        '
        'lbList
        '
        Me.lbList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lbList.FormattingEnabled = True
        Me.lbList.ItemHeight = 30
        Me.lbList.Location = New System.Drawing.Point(9, 9)
        Me.lbList.Name = "lbList"
        Me.lbList.Size = New System.Drawing.Size(150, 362)
        Me.lbList.TabIndex = 7
        '
        'cbDrawLegendOfThematicMaps
        '
        Me.cbDrawLegendOfThematicMaps.AutoSize = True
        Me.cbDrawLegendOfThematicMaps.Location = New System.Drawing.Point(2, 141)
        Me.cbDrawLegendOfThematicMaps.Name = "cbDrawLegendOfThematicMaps"
        Me.cbDrawLegendOfThematicMaps.Size = New System.Drawing.Size(304, 17)
        Me.cbDrawLegendOfThematicMaps.TabIndex = 7
        Me.cbDrawLegendOfThematicMaps.Text = "Zobrazit legendu tematických map přímo v grafickém okně"
        Me.cbDrawLegendOfThematicMaps.UseVisualStyleBackColor = True
        '
        'unEdFrmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(759, 571)
        Me.Controls.Add(Me.lbList)
        Me.Controls.Add(Me.pMiscellaneous)
        Me.Controls.Add(Me.pShowHide)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.pBasicObjectStyle)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "unEdFrmSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Systémová nastavení"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.gbSelectedObject.ResumeLayout(False)
        CType(Me.pbSelectedObject, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbJustEditedObject.ResumeLayout(False)
        CType(Me.pbJustEditedObject, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pBasicObjectStyle.ResumeLayout(False)
        Me.gbPointToConnectionPen.ResumeLayout(False)
        CType(Me.pbPointToConnectionPen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbRegionToConnectionPen.ResumeLayout(False)
        CType(Me.pbRegionToConnectionPen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pShowHide.ResumeLayout(False)
        Me.pShowHide.PerformLayout()
        Me.pMiscellaneous.ResumeLayout(False)
        Me.pMiscellaneous.PerformLayout()
        CType(Me.nudGeocodingSnapTolerance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudDirectionArrowHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTransparentAlphaValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents gbSelectedObject As System.Windows.Forms.GroupBox
    Friend WithEvents pbSelectedObject As System.Windows.Forms.PictureBox
    Friend WithEvents gbJustEditedObject As System.Windows.Forms.GroupBox
    Friend WithEvents bJustEditedObject As System.Windows.Forms.Button
    Friend WithEvents pbJustEditedObject As System.Windows.Forms.PictureBox
    Friend WithEvents bSelectedObject As System.Windows.Forms.Button
    Friend WithEvents pBasicObjectStyle As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents gbRegionToConnectionPen As System.Windows.Forms.GroupBox
    Friend WithEvents bRegionToConnectionPen As System.Windows.Forms.Button
    Friend WithEvents pbRegionToConnectionPen As System.Windows.Forms.PictureBox
    Friend WithEvents pShowHide As System.Windows.Forms.Panel
    Friend WithEvents cbEditSystemFeaturesOnly As System.Windows.Forms.CheckBox
    Friend WithEvents cbShowRegionToConnection As System.Windows.Forms.CheckBox
    Friend WithEvents pMiscellaneous As System.Windows.Forms.Panel
    Friend WithEvents nudTransparentAlphaValue As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblTransparentAlphaValue As System.Windows.Forms.Label
    Friend WithEvents nudDirectionArrowHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblDirectionArrowHeight As System.Windows.Forms.Label
    Friend WithEvents lbList As System.Windows.Forms.ListBox
    Friend WithEvents cbMouseUpShiftKeyShowProperties As System.Windows.Forms.CheckBox
    Friend WithEvents cbRewriteDefaultAttributesWhenLoadingProject As System.Windows.Forms.CheckBox
    Friend WithEvents nudGeocodingSnapTolerance As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblGeocodingSnapTolerance As System.Windows.Forms.Label
    Friend WithEvents cbShowPointToConnection As System.Windows.Forms.CheckBox
    Friend WithEvents gbPointToConnectionPen As System.Windows.Forms.GroupBox
    Friend WithEvents bPointToConnectionPen As System.Windows.Forms.Button
    Friend WithEvents pbPointToConnectionPen As System.Windows.Forms.PictureBox
    Friend WithEvents cbUsePolylineEditor As System.Windows.Forms.CheckBox
    Friend WithEvents lblProjectInfoModel As System.Windows.Forms.Label
    Friend WithEvents cbProjectInfoModel As System.Windows.Forms.ComboBox
    Friend WithEvents cbDrawLegendOfThematicMaps As CheckBox
End Class
