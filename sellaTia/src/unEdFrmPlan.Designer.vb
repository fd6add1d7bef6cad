Partial Class unEdFrmPlan
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(unEdFrmPlan))
        Me.scSplit = New System.Windows.Forms.SplitContainer()
        Me.cbCanvasTable = New System.Windows.Forms.ComboBox()
        Me.picShow = New System.Windows.Forms.PictureBox()
        Me.cmbList = New System.Windows.Forms.ComboBox()
        Me.picHide = New System.Windows.Forms.PictureBox()
        Me.lstList = New System.Windows.Forms.ListBox()
        Me.picPic = New System.Windows.Forms.PictureBox()
        Me.ctxMenuAdd = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxMenuAddInsert = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuAddStorno = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuEdit = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxMenuEditSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuEditSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctxMenuEditInsertPoint = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuEditDeletePoint = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuEditSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctxMenuEditReverse = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenuEditSetLength = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripView = New System.Windows.Forms.ToolStrip()
        Me.toolInfoEdit = New System.Windows.Forms.ToolStripButton()
        Me.toolInfoMeasure = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolZoomIn = New System.Windows.Forms.ToolStripButton()
        Me.toolZoomOut = New System.Windows.Forms.ToolStripButton()
        Me.toolZoomAll = New System.Windows.Forms.ToolStripButton()
        Me.toolZoomSelected = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolSelectionByMouse = New System.Windows.Forms.ToolStripButton()
        Me.toolSelectionByPolygon = New System.Windows.Forms.ToolStripButton()
        Me.toolSelectionBetween = New System.Windows.Forms.ToolStripButton()
        Me.toolSelectionTreeUp = New System.Windows.Forms.ToolStripButton()
        Me.toolSelectionTreeDown = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolSelectionMove = New System.Windows.Forms.ToolStripButton()
        Me.toolSelectionCopy = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolSelectionClear = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolSnapPoint = New System.Windows.Forms.ToolStripButton()
        Me.toolSnapLine = New System.Windows.Forms.ToolStripButton()
        Me.toolSnapPerpendicular = New System.Windows.Forms.ToolStripButton()
        Me.stsStatus = New System.Windows.Forms.StatusStrip()
        Me.info = New System.Windows.Forms.ToolStripStatusLabel()
        Me.scalefactor = New System.Windows.Forms.ToolStripStatusLabel()
        Me.epsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.coor = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripEdit = New System.Windows.Forms.ToolStrip()
        Me.toolTable = New System.Windows.Forms.ToolStripComboBox()
        Me.toolSubType = New System.Windows.Forms.ToolStripComboBox()
        Me.toolAdd = New System.Windows.Forms.ToolStripButton()
        Me.toolAddPoint = New System.Windows.Forms.ToolStripButton()
        Me.toolAddLine = New System.Windows.Forms.ToolStripButton()
        Me.toolAddSpline = New System.Windows.Forms.ToolStripButton()
        Me.toolAddPolygon = New System.Windows.Forms.ToolStripButton()
        Me.toolAddCircle = New System.Windows.Forms.ToolStripButton()
        Me.toolAddRectangle = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolDelete = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolEdit = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripTool = New System.Windows.Forms.ToolStrip()
        Me.toolSpecEditLineTrim = New System.Windows.Forms.ToolStripButton()
        Me.toolSpecEditLineExtend = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolSpecEditJoin = New System.Windows.Forms.ToolStripButton()
        Me.toolSpecEditCut = New System.Windows.Forms.ToolStripButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ctxMenuInfo = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxMenuInfoShowDialogue = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.scSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scSplit.Panel1.SuspendLayout()
        Me.scSplit.Panel2.SuspendLayout()
        Me.scSplit.SuspendLayout()
        CType(Me.picShow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picHide, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctxMenuAdd.SuspendLayout()
        Me.ctxMenuEdit.SuspendLayout()
        Me.ToolStripView.SuspendLayout()
        Me.stsStatus.SuspendLayout()
        Me.ToolStripEdit.SuspendLayout()
        Me.ToolStripTool.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.ctxMenuInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'scSplit
        '
        Me.scSplit.Location = New System.Drawing.Point(5, 31)
        Me.scSplit.Name = "scSplit"
        '
        'scSplit.Panel1
        '
        Me.scSplit.Panel1.Controls.Add(Me.cbCanvasTable)
        Me.scSplit.Panel1.Controls.Add(Me.picShow)
        Me.scSplit.Panel1.Controls.Add(Me.cmbList)
        Me.scSplit.Panel1.Controls.Add(Me.picHide)
        Me.scSplit.Panel1.Controls.Add(Me.lstList)
        Me.scSplit.Panel1MinSize = 20
        '
        'scSplit.Panel2
        '
        Me.scSplit.Panel2.Controls.Add(Me.picPic)
        Me.scSplit.Panel2MinSize = 20
        Me.scSplit.Size = New System.Drawing.Size(504, 331)
        Me.scSplit.SplitterDistance = 167
        Me.scSplit.TabIndex = 1
        '
        'cbCanvasTable
        '
        Me.cbCanvasTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCanvasTable.FormattingEnabled = True
        Me.cbCanvasTable.Location = New System.Drawing.Point(5, 5)
        Me.cbCanvasTable.Name = "cbCanvasTable"
        Me.cbCanvasTable.Size = New System.Drawing.Size(138, 21)
        Me.cbCanvasTable.TabIndex = 21
        '
        'picShow
        '
        Me.picShow.BackColor = System.Drawing.SystemColors.Window
        Me.picShow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picShow.Location = New System.Drawing.Point(5, 30)
        Me.picShow.Name = "picShow"
        Me.picShow.Size = New System.Drawing.Size(138, 16)
        Me.picShow.TabIndex = 20
        Me.picShow.TabStop = False
        '
        'cmbList
        '
        Me.cmbList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbList.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmbList.FormattingEnabled = True
        Me.cmbList.Location = New System.Drawing.Point(60, 234)
        Me.cmbList.Name = "cmbList"
        Me.cmbList.Size = New System.Drawing.Size(85, 21)
        Me.cmbList.TabIndex = 1
        '
        'picHide
        '
        Me.picHide.Location = New System.Drawing.Point(147, 8)
        Me.picHide.Name = "picHide"
        Me.picHide.Size = New System.Drawing.Size(16, 16)
        Me.picHide.TabIndex = 18
        Me.picHide.TabStop = False
        '
        'lstList
        '
        Me.lstList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstList.FormattingEnabled = True
        Me.lstList.ItemHeight = 30
        Me.lstList.Location = New System.Drawing.Point(16, 78)
        Me.lstList.Name = "lstList"
        Me.lstList.Size = New System.Drawing.Size(140, 152)
        Me.lstList.TabIndex = 0
        '
        'picPic
        '
        Me.picPic.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.picPic.BackColor = System.Drawing.SystemColors.Window
        Me.picPic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picPic.Location = New System.Drawing.Point(18, 43)
        Me.picPic.Name = "picPic"
        Me.picPic.Size = New System.Drawing.Size(306, 217)
        Me.picPic.TabIndex = 0
        Me.picPic.TabStop = False
        '
        'ctxMenuAdd
        '
        Me.ctxMenuAdd.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxMenuAddInsert, Me.ctxMenuAddStorno})
        Me.ctxMenuAdd.Name = "ctxMenuAdd"
        Me.ctxMenuAdd.Size = New System.Drawing.Size(156, 48)
        '
        'ctxMenuAddInsert
        '
        Me.ctxMenuAddInsert.Name = "ctxMenuAddInsert"
        Me.ctxMenuAddInsert.Size = New System.Drawing.Size(155, 22)
        Me.ctxMenuAddInsert.Text = "Ukončit a vložit"
        '
        'ctxMenuAddStorno
        '
        Me.ctxMenuAddStorno.Name = "ctxMenuAddStorno"
        Me.ctxMenuAddStorno.Size = New System.Drawing.Size(155, 22)
        Me.ctxMenuAddStorno.Text = "Storno"
        '
        'ctxMenuEdit
        '
        Me.ctxMenuEdit.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxMenuEditSave, Me.ctxMenuEditSeparator1, Me.ctxMenuEditInsertPoint, Me.ctxMenuEditDeletePoint, Me.ctxMenuEditSeparator2, Me.ctxMenuEditReverse, Me.ctxMenuEditSetLength})
        Me.ctxMenuEdit.Name = "ctxMenuAdd"
        Me.ctxMenuEdit.Size = New System.Drawing.Size(150, 126)
        '
        'ctxMenuEditSave
        '
        Me.ctxMenuEditSave.Name = "ctxMenuEditSave"
        Me.ctxMenuEditSave.Size = New System.Drawing.Size(149, 22)
        Me.ctxMenuEditSave.Text = "Uložit"
        '
        'ctxMenuEditSeparator1
        '
        Me.ctxMenuEditSeparator1.Name = "ctxMenuEditSeparator1"
        Me.ctxMenuEditSeparator1.Size = New System.Drawing.Size(146, 6)
        '
        'ctxMenuEditInsertPoint
        '
        Me.ctxMenuEditInsertPoint.Name = "ctxMenuEditInsertPoint"
        Me.ctxMenuEditInsertPoint.Size = New System.Drawing.Size(149, 22)
        Me.ctxMenuEditInsertPoint.Text = "Vložit bod"
        '
        'ctxMenuEditDeletePoint
        '
        Me.ctxMenuEditDeletePoint.Name = "ctxMenuEditDeletePoint"
        Me.ctxMenuEditDeletePoint.Size = New System.Drawing.Size(149, 22)
        Me.ctxMenuEditDeletePoint.Text = "Smazat bod"
        '
        'ctxMenuEditSeparator2
        '
        Me.ctxMenuEditSeparator2.Name = "ctxMenuEditSeparator2"
        Me.ctxMenuEditSeparator2.Size = New System.Drawing.Size(146, 6)
        '
        'ctxMenuEditReverse
        '
        Me.ctxMenuEditReverse.Name = "ctxMenuEditReverse"
        Me.ctxMenuEditReverse.Size = New System.Drawing.Size(149, 22)
        Me.ctxMenuEditReverse.Text = "Převrátit směr"
        '
        'ctxMenuEditSetLength
        '
        Me.ctxMenuEditSetLength.Name = "ctxMenuEditSetLength"
        Me.ctxMenuEditSetLength.Size = New System.Drawing.Size(149, 22)
        Me.ctxMenuEditSetLength.Text = "Nastavit délku"
        '
        'ToolStripView
        '
        Me.ToolStripView.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStripView.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolInfoEdit, Me.toolInfoMeasure, Me.ToolStripSeparator5, Me.toolZoomIn, Me.toolZoomOut, Me.toolZoomAll, Me.toolZoomSelected, Me.ToolStripSeparator6, Me.toolSelectionByMouse, Me.toolSelectionByPolygon, Me.toolSelectionBetween, Me.toolSelectionTreeUp, Me.toolSelectionTreeDown, Me.ToolStripSeparator1, Me.toolSelectionMove, Me.toolSelectionCopy, Me.ToolStripSeparator7, Me.toolSelectionClear, Me.ToolStripSeparator8, Me.toolSnapPoint, Me.toolSnapLine, Me.toolSnapPerpendicular})
        Me.ToolStripView.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStripView.Location = New System.Drawing.Point(5, 3)
        Me.ToolStripView.Name = "ToolStripView"
        Me.ToolStripView.Size = New System.Drawing.Size(433, 25)
        Me.ToolStripView.TabIndex = 2
        Me.ToolStripView.Text = "View"
        '
        'toolInfoEdit
        '
        Me.toolInfoEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolInfoEdit.Image = CType(resources.GetObject("toolInfoEdit.Image"), System.Drawing.Image)
        Me.toolInfoEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolInfoEdit.Name = "toolInfoEdit"
        Me.toolInfoEdit.Size = New System.Drawing.Size(23, 22)
        Me.toolInfoEdit.Text = "ToolStripButton1"
        Me.toolInfoEdit.ToolTipText = "Info/Edit"
        '
        'toolInfoMeasure
        '
        Me.toolInfoMeasure.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolInfoMeasure.Image = CType(resources.GetObject("toolInfoMeasure.Image"), System.Drawing.Image)
        Me.toolInfoMeasure.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolInfoMeasure.Name = "toolInfoMeasure"
        Me.toolInfoMeasure.Size = New System.Drawing.Size(23, 22)
        Me.toolInfoMeasure.Text = "Měření vzdálenosti"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'toolZoomIn
        '
        Me.toolZoomIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolZoomIn.Image = CType(resources.GetObject("toolZoomIn.Image"), System.Drawing.Image)
        Me.toolZoomIn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolZoomIn.Name = "toolZoomIn"
        Me.toolZoomIn.Size = New System.Drawing.Size(23, 22)
        Me.toolZoomIn.Text = "Přiblížit"
        '
        'toolZoomOut
        '
        Me.toolZoomOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolZoomOut.Image = CType(resources.GetObject("toolZoomOut.Image"), System.Drawing.Image)
        Me.toolZoomOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolZoomOut.Name = "toolZoomOut"
        Me.toolZoomOut.Size = New System.Drawing.Size(23, 22)
        Me.toolZoomOut.Text = "Oddálit"
        '
        'toolZoomAll
        '
        Me.toolZoomAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolZoomAll.Image = CType(resources.GetObject("toolZoomAll.Image"), System.Drawing.Image)
        Me.toolZoomAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolZoomAll.Name = "toolZoomAll"
        Me.toolZoomAll.Size = New System.Drawing.Size(23, 22)
        Me.toolZoomAll.Text = "Zobrazit vše"
        '
        'toolZoomSelected
        '
        Me.toolZoomSelected.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolZoomSelected.Image = CType(resources.GetObject("toolZoomSelected.Image"), System.Drawing.Image)
        Me.toolZoomSelected.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolZoomSelected.Name = "toolZoomSelected"
        Me.toolZoomSelected.Size = New System.Drawing.Size(23, 22)
        Me.toolZoomSelected.Text = "Zobrazit vybrané"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'toolSelectionByMouse
        '
        Me.toolSelectionByMouse.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolSelectionByMouse.Image = CType(resources.GetObject("toolSelectionByMouse.Image"), System.Drawing.Image)
        Me.toolSelectionByMouse.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSelectionByMouse.Name = "toolSelectionByMouse"
        Me.toolSelectionByMouse.Size = New System.Drawing.Size(23, 22)
        Me.toolSelectionByMouse.Text = "Výběr objektu"
        '
        'toolSelectionByPolygon
        '
        Me.toolSelectionByPolygon.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolSelectionByPolygon.Image = CType(resources.GetObject("toolSelectionByPolygon.Image"), System.Drawing.Image)
        Me.toolSelectionByPolygon.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSelectionByPolygon.Name = "toolSelectionByPolygon"
        Me.toolSelectionByPolygon.Size = New System.Drawing.Size(23, 22)
        Me.toolSelectionByPolygon.Text = "Výběr polygonem"
        '
        'toolSelectionBetween
        '
        Me.toolSelectionBetween.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolSelectionBetween.Image = CType(resources.GetObject("toolSelectionBetween.Image"), System.Drawing.Image)
        Me.toolSelectionBetween.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSelectionBetween.Name = "toolSelectionBetween"
        Me.toolSelectionBetween.Size = New System.Drawing.Size(23, 22)
        Me.toolSelectionBetween.Text = "Výběr mezi prvky"
        '
        'toolSelectionTreeUp
        '
        Me.toolSelectionTreeUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolSelectionTreeUp.Image = CType(resources.GetObject("toolSelectionTreeUp.Image"), System.Drawing.Image)
        Me.toolSelectionTreeUp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSelectionTreeUp.Name = "toolSelectionTreeUp"
        Me.toolSelectionTreeUp.Size = New System.Drawing.Size(23, 22)
        Me.toolSelectionTreeUp.Text = "Výběr stromu vzad"
        '
        'toolSelectionTreeDown
        '
        Me.toolSelectionTreeDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolSelectionTreeDown.Image = CType(resources.GetObject("toolSelectionTreeDown.Image"), System.Drawing.Image)
        Me.toolSelectionTreeDown.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSelectionTreeDown.Name = "toolSelectionTreeDown"
        Me.toolSelectionTreeDown.Size = New System.Drawing.Size(23, 22)
        Me.toolSelectionTreeDown.Text = "Výběr stromu vpřed"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'toolSelectionMove
        '
        Me.toolSelectionMove.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolSelectionMove.Image = CType(resources.GetObject("toolSelectionMove.Image"), System.Drawing.Image)
        Me.toolSelectionMove.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSelectionMove.Name = "toolSelectionMove"
        Me.toolSelectionMove.Size = New System.Drawing.Size(23, 22)
        Me.toolSelectionMove.Text = "Přesunout výběr"
        '
        'toolSelectionCopy
        '
        Me.toolSelectionCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolSelectionCopy.Image = CType(resources.GetObject("toolSelectionCopy.Image"), System.Drawing.Image)
        Me.toolSelectionCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSelectionCopy.Name = "toolSelectionCopy"
        Me.toolSelectionCopy.Size = New System.Drawing.Size(23, 22)
        Me.toolSelectionCopy.Text = "Zkopírovat výběr"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'toolSelectionClear
        '
        Me.toolSelectionClear.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolSelectionClear.Image = CType(resources.GetObject("toolSelectionClear.Image"), System.Drawing.Image)
        Me.toolSelectionClear.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSelectionClear.Name = "toolSelectionClear"
        Me.toolSelectionClear.Size = New System.Drawing.Size(23, 22)
        Me.toolSelectionClear.Text = "Zrušit výběr"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 25)
        '
        'toolSnapPoint
        '
        Me.toolSnapPoint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolSnapPoint.Image = CType(resources.GetObject("toolSnapPoint.Image"), System.Drawing.Image)
        Me.toolSnapPoint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSnapPoint.Name = "toolSnapPoint"
        Me.toolSnapPoint.Size = New System.Drawing.Size(23, 22)
        Me.toolSnapPoint.Text = "ToolStripButton1"
        Me.toolSnapPoint.ToolTipText = "Úchyt na bod"
        '
        'toolSnapLine
        '
        Me.toolSnapLine.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolSnapLine.Image = CType(resources.GetObject("toolSnapLine.Image"), System.Drawing.Image)
        Me.toolSnapLine.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSnapLine.Name = "toolSnapLine"
        Me.toolSnapLine.Size = New System.Drawing.Size(23, 22)
        Me.toolSnapLine.Text = "ToolStripButton2"
        Me.toolSnapLine.ToolTipText = "Úchyt na čáru"
        '
        'toolSnapPerpendicular
        '
        Me.toolSnapPerpendicular.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolSnapPerpendicular.Enabled = False
        Me.toolSnapPerpendicular.Image = CType(resources.GetObject("toolSnapPerpendicular.Image"), System.Drawing.Image)
        Me.toolSnapPerpendicular.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSnapPerpendicular.Name = "toolSnapPerpendicular"
        Me.toolSnapPerpendicular.Size = New System.Drawing.Size(23, 22)
        Me.toolSnapPerpendicular.Text = "ToolStripButton3"
        Me.toolSnapPerpendicular.ToolTipText = "Úycht na kolmici"
        '
        'stsStatus
        '
        Me.stsStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.info, Me.scalefactor, Me.epsg, Me.coor})
        Me.stsStatus.Location = New System.Drawing.Point(0, 566)
        Me.stsStatus.Name = "stsStatus"
        Me.stsStatus.Size = New System.Drawing.Size(1223, 22)
        Me.stsStatus.TabIndex = 3
        Me.stsStatus.Text = "StatusStrip1"
        '
        'info
        '
        Me.info.AutoSize = False
        Me.info.Name = "info"
        Me.info.Size = New System.Drawing.Size(200, 17)
        Me.info.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'scalefactor
        '
        Me.scalefactor.AutoSize = False
        Me.scalefactor.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.scalefactor.Name = "scalefactor"
        Me.scalefactor.Size = New System.Drawing.Size(70, 17)
        '
        'epsg
        '
        Me.epsg.AutoSize = False
        Me.epsg.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.epsg.Name = "epsg"
        Me.epsg.Size = New System.Drawing.Size(90, 17)
        '
        'coor
        '
        Me.coor.AutoSize = False
        Me.coor.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.coor.Name = "coor"
        Me.coor.Size = New System.Drawing.Size(180, 17)
        Me.coor.Text = "huš"
        '
        'ToolStripEdit
        '
        Me.ToolStripEdit.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStripEdit.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolTable, Me.toolSubType, Me.toolAdd, Me.toolAddPoint, Me.toolAddLine, Me.toolAddSpline, Me.toolAddPolygon, Me.toolAddCircle, Me.toolAddRectangle, Me.ToolStripSeparator2, Me.toolDelete, Me.ToolStripSeparator4, Me.toolEdit})
        Me.ToolStripEdit.Location = New System.Drawing.Point(438, 3)
        Me.ToolStripEdit.Name = "ToolStripEdit"
        Me.ToolStripEdit.Size = New System.Drawing.Size(595, 25)
        Me.ToolStripEdit.TabIndex = 4
        Me.ToolStripEdit.Text = "Edit"
        '
        'toolTable
        '
        Me.toolTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.toolTable.Name = "toolTable"
        Me.toolTable.Size = New System.Drawing.Size(180, 25)
        '
        'toolSubType
        '
        Me.toolSubType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.toolSubType.Name = "toolSubType"
        Me.toolSubType.Size = New System.Drawing.Size(180, 25)
        '
        'toolAdd
        '
        Me.toolAdd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolAdd.Image = CType(resources.GetObject("toolAdd.Image"), System.Drawing.Image)
        Me.toolAdd.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolAdd.Name = "toolAdd"
        Me.toolAdd.Size = New System.Drawing.Size(23, 22)
        Me.toolAdd.Text = "ToolStripButton2"
        Me.toolAdd.ToolTipText = "Vložit nový objekt"
        '
        'toolAddPoint
        '
        Me.toolAddPoint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolAddPoint.Enabled = False
        Me.toolAddPoint.Image = CType(resources.GetObject("toolAddPoint.Image"), System.Drawing.Image)
        Me.toolAddPoint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolAddPoint.Name = "toolAddPoint"
        Me.toolAddPoint.Size = New System.Drawing.Size(23, 22)
        Me.toolAddPoint.Text = "Vložit nový bod"
        '
        'toolAddLine
        '
        Me.toolAddLine.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolAddLine.Enabled = False
        Me.toolAddLine.Image = CType(resources.GetObject("toolAddLine.Image"), System.Drawing.Image)
        Me.toolAddLine.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolAddLine.Name = "toolAddLine"
        Me.toolAddLine.Size = New System.Drawing.Size(23, 22)
        Me.toolAddLine.Text = "Vložit novou linii"
        '
        'toolAddSpline
        '
        Me.toolAddSpline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolAddSpline.Enabled = False
        Me.toolAddSpline.Image = CType(resources.GetObject("toolAddSpline.Image"), System.Drawing.Image)
        Me.toolAddSpline.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolAddSpline.Name = "toolAddSpline"
        Me.toolAddSpline.Size = New System.Drawing.Size(23, 22)
        Me.toolAddSpline.Text = "Vložit novou spline"
        '
        'toolAddPolygon
        '
        Me.toolAddPolygon.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolAddPolygon.Enabled = False
        Me.toolAddPolygon.Image = CType(resources.GetObject("toolAddPolygon.Image"), System.Drawing.Image)
        Me.toolAddPolygon.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolAddPolygon.Name = "toolAddPolygon"
        Me.toolAddPolygon.Size = New System.Drawing.Size(23, 22)
        Me.toolAddPolygon.Text = "Vložit nový polygon"
        '
        'toolAddCircle
        '
        Me.toolAddCircle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolAddCircle.Enabled = False
        Me.toolAddCircle.Image = CType(resources.GetObject("toolAddCircle.Image"), System.Drawing.Image)
        Me.toolAddCircle.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolAddCircle.Name = "toolAddCircle"
        Me.toolAddCircle.Size = New System.Drawing.Size(23, 22)
        Me.toolAddCircle.Text = "Vložit nový kruh"
        '
        'toolAddRectangle
        '
        Me.toolAddRectangle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolAddRectangle.Enabled = False
        Me.toolAddRectangle.Image = CType(resources.GetObject("toolAddRectangle.Image"), System.Drawing.Image)
        Me.toolAddRectangle.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolAddRectangle.Name = "toolAddRectangle"
        Me.toolAddRectangle.Size = New System.Drawing.Size(23, 22)
        Me.toolAddRectangle.Text = "Vložit nový obdélník"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'toolDelete
        '
        Me.toolDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolDelete.Image = CType(resources.GetObject("toolDelete.Image"), System.Drawing.Image)
        Me.toolDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolDelete.Name = "toolDelete"
        Me.toolDelete.Size = New System.Drawing.Size(23, 22)
        Me.toolDelete.Text = "ToolStripButton1"
        Me.toolDelete.ToolTipText = "Smazat objekt"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'toolEdit
        '
        Me.toolEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolEdit.Image = CType(resources.GetObject("toolEdit.Image"), System.Drawing.Image)
        Me.toolEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolEdit.Name = "toolEdit"
        Me.toolEdit.Size = New System.Drawing.Size(23, 22)
        Me.toolEdit.Text = "ToolStripButton3"
        Me.toolEdit.ToolTipText = "Upravit tvar objektu"
        '
        'ToolStripTool
        '
        Me.ToolStripTool.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStripTool.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolSpecEditLineTrim, Me.toolSpecEditLineExtend, Me.ToolStripSeparator3, Me.toolSpecEditJoin, Me.toolSpecEditCut})
        Me.ToolStripTool.Location = New System.Drawing.Point(1033, 3)
        Me.ToolStripTool.Name = "ToolStripTool"
        Me.ToolStripTool.Size = New System.Drawing.Size(110, 25)
        Me.ToolStripTool.TabIndex = 5
        Me.ToolStripTool.Text = "Tools"
        '
        'toolSpecEditLineTrim
        '
        Me.toolSpecEditLineTrim.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolSpecEditLineTrim.Image = CType(resources.GetObject("toolSpecEditLineTrim.Image"), System.Drawing.Image)
        Me.toolSpecEditLineTrim.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSpecEditLineTrim.Name = "toolSpecEditLineTrim"
        Me.toolSpecEditLineTrim.Size = New System.Drawing.Size(23, 22)
        Me.toolSpecEditLineTrim.Text = "Oříznout k průniku"
        '
        'toolSpecEditLineExtend
        '
        Me.toolSpecEditLineExtend.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolSpecEditLineExtend.Image = CType(resources.GetObject("toolSpecEditLineExtend.Image"), System.Drawing.Image)
        Me.toolSpecEditLineExtend.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSpecEditLineExtend.Name = "toolSpecEditLineExtend"
        Me.toolSpecEditLineExtend.Size = New System.Drawing.Size(23, 22)
        Me.toolSpecEditLineExtend.Text = "Prodloužit k průniku"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'toolSpecEditJoin
        '
        Me.toolSpecEditJoin.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolSpecEditJoin.Image = CType(resources.GetObject("toolSpecEditJoin.Image"), System.Drawing.Image)
        Me.toolSpecEditJoin.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSpecEditJoin.Name = "toolSpecEditJoin"
        Me.toolSpecEditJoin.Size = New System.Drawing.Size(23, 22)
        Me.toolSpecEditJoin.Text = "Sloučit objecty"
        '
        'toolSpecEditCut
        '
        Me.toolSpecEditCut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.[Image]
        Me.toolSpecEditCut.Image = CType(resources.GetObject("toolSpecEditCut.Image"), System.Drawing.Image)
        Me.toolSpecEditCut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolSpecEditCut.Name = "toolSpecEditCut"
        Me.toolSpecEditCut.Size = New System.Drawing.Size(23, 22)
        Me.toolSpecEditCut.Text = "Rozdělit objekt"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ToolStripView)
        Me.Panel1.Controls.Add(Me.ToolStripEdit)
        Me.Panel1.Controls.Add(Me.ToolStripTool)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1223, 30)
        Me.Panel1.TabIndex = 6
        '
        'ctxMenuInfo
        '
        Me.ctxMenuInfo.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxMenuInfoShowDialogue})
        Me.ctxMenuInfo.Name = "ctxMenuInfo"
        Me.ctxMenuInfo.Size = New System.Drawing.Size(151, 26)
        '
        'ctxMenuInfoShowDialogue
        '
        Me.ctxMenuInfoShowDialogue.Name = "ctxMenuInfoShowDialogue"
        Me.ctxMenuInfoShowDialogue.Size = New System.Drawing.Size(150, 22)
        Me.ctxMenuInfoShowDialogue.Text = "ShowDialogue"
        '
        'unEdFrmPlan
        '
        Me.ClientSize = New System.Drawing.Size(1223, 588)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.stsStatus)
        Me.Controls.Add(Me.scSplit)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "unEdFrmPlan"
        Me.scSplit.Panel1.ResumeLayout(False)
        Me.scSplit.Panel2.ResumeLayout(False)
        CType(Me.scSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scSplit.ResumeLayout(False)
        CType(Me.picShow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picHide, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctxMenuAdd.ResumeLayout(False)
        Me.ctxMenuEdit.ResumeLayout(False)
        Me.ToolStripView.ResumeLayout(False)
        Me.ToolStripView.PerformLayout()
        Me.stsStatus.ResumeLayout(False)
        Me.stsStatus.PerformLayout()
        Me.ToolStripEdit.ResumeLayout(False)
        Me.ToolStripEdit.PerformLayout()
        Me.ToolStripTool.ResumeLayout(False)
        Me.ToolStripTool.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ctxMenuInfo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
