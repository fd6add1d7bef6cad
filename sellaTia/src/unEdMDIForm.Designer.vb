<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class unEdMDIForm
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
        Dim Resource1 As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(unEdMDIForm))
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileNewProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFilePrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileClipboard = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditUndo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditRedo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewToolbar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewStatusBar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.miToolsOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.miToolsLogin = New System.Windows.Forms.ToolStripMenuItem()
        Me.miToolsClearDatabase = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator22 = New System.Windows.Forms.ToolStripSeparator()
        Me.miDataFieldCalculator = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDataMultipleDataEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator20 = New System.Windows.Forms.ToolStripSeparator()
        Me.miDataQueryAttrib = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDataQuerySpace = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.miToolsAdjustModelStructure = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDataSynchronizeAttributes = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDataSynchronizeAttributesDialogue = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDataSynchronizeAttributesFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuGIS = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDataGeocoding = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDataAutomaticFeatureCreation = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDataLineFeatureEndPointAdjustment = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.miDataDuplicity = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.miDataCoorTransform = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDataDiagrams = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDataTopologyOverlay = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDataAggregation = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDataZonalStatistic = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.miDataCreateObjects = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDataTransferToFeature = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDataTransferToFeatureDialogue = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDataTransferToFeatureFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDataTransferToGrid = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWin = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWinNewPlan = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWinCopyPlan = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWinRenamePlan = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpContents = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHelpLanguage = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHelpLicence = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpSystemInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAdmin = New System.Windows.Forms.ToolStripMenuItem()
        Me.miAdminUndelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.miAdminComputerInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.miAdminRenameTarget = New System.Windows.Forms.ToolStripMenuItem()
        Me.miAdminBOBOExportAllTS = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.toolOpen = New System.Windows.Forms.ToolStripButton()
        Me.toolSave = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolPrint = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolUndo = New System.Windows.Forms.ToolStripButton()
        Me.toolRedo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolNewPlan = New System.Windows.Forms.ToolStripButton()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.hole = New System.Windows.Forms.ToolStripStatusLabel()
        Me.progress = New System.Windows.Forms.ToolStripProgressBar()
        Me.dockPanel = New WeifenLuo.WinFormsUI.Docking.DockPanel()
        Me.PanelForToolStrips = New System.Windows.Forms.Panel()
        Me.miDataJoinTables = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.PanelForToolStrips.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuView, Me.mnuTools, Me.mnuGIS, Me.mnuWin, Me.mnuHelp, Me.mnuAdmin})
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.MdiWindowListItem = Me.mnuWin
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(799, 24)
        Me.MenuStrip.TabIndex = 0
        Me.MenuStrip.Text = "MenuStrip"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileNewProject, Me.mnuFileOpen, Me.mnuFileSave, Me.mnuFileSaveAs, Me.toolStripSeparator3, Me.mnuFilePrint, Me.mnuFileClipboard, Me.toolStripSeparator4, Me.mnuFileExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(56, 20)
        Me.mnuFile.Text = "Projekt"
        '
        'mnuFileNewProject
        '
        Me.mnuFileNewProject.Name = "mnuFileNewProject"
        Me.mnuFileNewProject.Size = New System.Drawing.Size(144, 22)
        Me.mnuFileNewProject.Text = "Nový ..."
        '
        'mnuFileOpen
        '
        Me.mnuFileOpen.Image = CType(Resource1.GetObject("mnuFileOpen.Image"), System.Drawing.Image)
        Me.mnuFileOpen.Name = "mnuFileOpen"
        Me.mnuFileOpen.Size = New System.Drawing.Size(144, 22)
        Me.mnuFileOpen.Text = "Otevřít"
        '
        'mnuFileSave
        '
        Me.mnuFileSave.Image = CType(Resource1.GetObject("mnuFileSave.Image"), System.Drawing.Image)
        Me.mnuFileSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuFileSave.Name = "mnuFileSave"
        Me.mnuFileSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mnuFileSave.Size = New System.Drawing.Size(144, 22)
        Me.mnuFileSave.Text = "Uložit"
        '
        'mnuFileSaveAs
        '
        Me.mnuFileSaveAs.Name = "mnuFileSaveAs"
        Me.mnuFileSaveAs.Size = New System.Drawing.Size(144, 22)
        Me.mnuFileSaveAs.Text = "Uložit jako ..."
        '
        'toolStripSeparator3
        '
        Me.toolStripSeparator3.Name = "toolStripSeparator3"
        Me.toolStripSeparator3.Size = New System.Drawing.Size(141, 6)
        '
        'mnuFilePrint
        '
        Me.mnuFilePrint.Image = CType(Resource1.GetObject("mnuFilePrint.Image"), System.Drawing.Image)
        Me.mnuFilePrint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuFilePrint.Name = "mnuFilePrint"
        Me.mnuFilePrint.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.mnuFilePrint.Size = New System.Drawing.Size(144, 22)
        Me.mnuFilePrint.Text = "Tisk"
        '
        'mnuFileClipboard
        '
        Me.mnuFileClipboard.Name = "mnuFileClipboard"
        Me.mnuFileClipboard.Size = New System.Drawing.Size(144, 22)
        Me.mnuFileClipboard.Text = "Do schránky"
        '
        'toolStripSeparator4
        '
        Me.toolStripSeparator4.Name = "toolStripSeparator4"
        Me.toolStripSeparator4.Size = New System.Drawing.Size(141, 6)
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.Size = New System.Drawing.Size(144, 22)
        Me.mnuFileExit.Text = "E&xit"
        '
        'mnuEdit
        '
        Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEditUndo, Me.mnuEditRedo, Me.mnuEditSeparator})
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Size = New System.Drawing.Size(57, 20)
        Me.mnuEdit.Text = "Editace"
        '
        'mnuEditUndo
        '
        Me.mnuEditUndo.Name = "mnuEditUndo"
        Me.mnuEditUndo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.mnuEditUndo.Size = New System.Drawing.Size(144, 22)
        Me.mnuEditUndo.Text = "&Undo"
        '
        'mnuEditRedo
        '
        Me.mnuEditRedo.Name = "mnuEditRedo"
        Me.mnuEditRedo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
        Me.mnuEditRedo.Size = New System.Drawing.Size(144, 22)
        Me.mnuEditRedo.Text = "&Redo"
        '
        'mnuEditSeparator
        '
        Me.mnuEditSeparator.Name = "mnuEditSeparator"
        Me.mnuEditSeparator.Size = New System.Drawing.Size(141, 6)
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuViewToolbar, Me.mnuViewStatusBar, Me.mnuViewSeparator})
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Size = New System.Drawing.Size(62, 20)
        Me.mnuView.Text = "Zobrazit"
        '
        'mnuViewToolbar
        '
        Me.mnuViewToolbar.Checked = True
        Me.mnuViewToolbar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewToolbar.Name = "mnuViewToolbar"
        Me.mnuViewToolbar.Size = New System.Drawing.Size(126, 22)
        Me.mnuViewToolbar.Text = "&Toolbar"
        '
        'mnuViewStatusBar
        '
        Me.mnuViewStatusBar.Checked = True
        Me.mnuViewStatusBar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewStatusBar.Name = "mnuViewStatusBar"
        Me.mnuViewStatusBar.Size = New System.Drawing.Size(126, 22)
        Me.mnuViewStatusBar.Text = "&Status Bar"
        '
        'mnuViewSeparator
        '
        Me.mnuViewSeparator.Name = "mnuViewSeparator"
        Me.mnuViewSeparator.Size = New System.Drawing.Size(123, 6)
        '
        'mnuTools
        '
        Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miToolsOptions, Me.miToolsLogin, Me.miToolsClearDatabase, Me.ToolStripSeparator22, Me.miDataFieldCalculator, Me.miDataMultipleDataEdit, Me.ToolStripSeparator20, Me.miDataQueryAttrib, Me.miDataQuerySpace, Me.ToolStripSeparator5, Me.miToolsAdjustModelStructure, Me.miDataSynchronizeAttributes, Me.mnuToolsSeparator})
        Me.mnuTools.Name = "mnuTools"
        Me.mnuTools.Size = New System.Drawing.Size(63, 20)
        Me.mnuTools.Text = "Nástroje"
        '
        'miToolsOptions
        '
        Me.miToolsOptions.Name = "miToolsOptions"
        Me.miToolsOptions.Size = New System.Drawing.Size(236, 22)
        Me.miToolsOptions.Text = "Systémová nastavení"
        '
        'miToolsLogin
        '
        Me.miToolsLogin.Name = "miToolsLogin"
        Me.miToolsLogin.Size = New System.Drawing.Size(236, 22)
        Me.miToolsLogin.Text = "Přihlášení k databázi"
        '
        'miToolsClearDatabase
        '
        Me.miToolsClearDatabase.Name = "miToolsClearDatabase"
        Me.miToolsClearDatabase.Size = New System.Drawing.Size(236, 22)
        Me.miToolsClearDatabase.Text = "Vyčistit databázi"
        '
        'ToolStripSeparator22
        '
        Me.ToolStripSeparator22.Name = "ToolStripSeparator22"
        Me.ToolStripSeparator22.Size = New System.Drawing.Size(233, 6)
        '
        'miDataFieldCalculator
        '
        Me.miDataFieldCalculator.Name = "miDataFieldCalculator"
        Me.miDataFieldCalculator.Size = New System.Drawing.Size(236, 22)
        Me.miDataFieldCalculator.Text = "Kalkulátor hodnoty pole"
        '
        'miDataMultipleDataEdit
        '
        Me.miDataMultipleDataEdit.Name = "miDataMultipleDataEdit"
        Me.miDataMultipleDataEdit.Size = New System.Drawing.Size(236, 22)
        Me.miDataMultipleDataEdit.Text = "Hromadné vyplnění dat"
        '
        'ToolStripSeparator20
        '
        Me.ToolStripSeparator20.Name = "ToolStripSeparator20"
        Me.ToolStripSeparator20.Size = New System.Drawing.Size(233, 6)
        '
        'miDataQueryAttrib
        '
        Me.miDataQueryAttrib.Name = "miDataQueryAttrib"
        Me.miDataQueryAttrib.Size = New System.Drawing.Size(236, 22)
        Me.miDataQueryAttrib.Text = "Výběr pomocí atributů"
        '
        'miDataQuerySpace
        '
        Me.miDataQuerySpace.Name = "miDataQuerySpace"
        Me.miDataQuerySpace.Size = New System.Drawing.Size(236, 22)
        Me.miDataQuerySpace.Text = "Výběr pozicí (v prostoru)"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(233, 6)
        '
        'miToolsAdjustModelStructure
        '
        Me.miToolsAdjustModelStructure.Name = "miToolsAdjustModelStructure"
        Me.miToolsAdjustModelStructure.Size = New System.Drawing.Size(236, 22)
        Me.miToolsAdjustModelStructure.Text = "Přizpůsobení struktury modelu"
        '
        'miDataSynchronizeAttributes
        '
        Me.miDataSynchronizeAttributes.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miDataSynchronizeAttributesDialogue, Me.miDataSynchronizeAttributesFile})
        Me.miDataSynchronizeAttributes.Name = "miDataSynchronizeAttributes"
        Me.miDataSynchronizeAttributes.Size = New System.Drawing.Size(236, 22)
        Me.miDataSynchronizeAttributes.Text = "Synchronizace atributů"
        '
        'miDataSynchronizeAttributesDialogue
        '
        Me.miDataSynchronizeAttributesDialogue.Name = "miDataSynchronizeAttributesDialogue"
        Me.miDataSynchronizeAttributesDialogue.Size = New System.Drawing.Size(161, 22)
        Me.miDataSynchronizeAttributesDialogue.Text = "Dialog průvodce"
        '
        'miDataSynchronizeAttributesFile
        '
        Me.miDataSynchronizeAttributesFile.Name = "miDataSynchronizeAttributesFile"
        Me.miDataSynchronizeAttributesFile.Size = New System.Drawing.Size(161, 22)
        Me.miDataSynchronizeAttributesFile.Text = "Soubor definice"
        '
        'mnuToolsSeparator
        '
        Me.mnuToolsSeparator.Name = "mnuToolsSeparator"
        Me.mnuToolsSeparator.Size = New System.Drawing.Size(233, 6)
        '
        'mnuGIS
        '
        Me.mnuGIS.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miDataGeocoding, Me.miDataAutomaticFeatureCreation, Me.miDataLineFeatureEndPointAdjustment, Me.ToolStripSeparator13, Me.miDataDuplicity, Me.miDataJoinTables, Me.ToolStripSeparator8, Me.miDataCoorTransform, Me.miDataDiagrams, Me.miDataTopologyOverlay, Me.miDataAggregation, Me.miDataZonalStatistic, Me.ToolStripSeparator14, Me.miDataCreateObjects, Me.miDataTransferToFeature, Me.miDataTransferToGrid})
        Me.mnuGIS.Name = "mnuGIS"
        Me.mnuGIS.Size = New System.Drawing.Size(36, 20)
        Me.mnuGIS.Text = "GIS"
        '
        'miDataGeocoding
        '
        Me.miDataGeocoding.Name = "miDataGeocoding"
        Me.miDataGeocoding.Size = New System.Drawing.Size(297, 22)
        Me.miDataGeocoding.Text = "Propojení features geokódováním"
        '
        'miDataAutomaticFeatureCreation
        '
        Me.miDataAutomaticFeatureCreation.Name = "miDataAutomaticFeatureCreation"
        Me.miDataAutomaticFeatureCreation.Size = New System.Drawing.Size(297, 22)
        Me.miDataAutomaticFeatureCreation.Text = "Automatická tvorba features"
        '
        'miDataLineFeatureEndPointAdjustment
        '
        Me.miDataLineFeatureEndPointAdjustment.Name = "miDataLineFeatureEndPointAdjustment"
        Me.miDataLineFeatureEndPointAdjustment.Size = New System.Drawing.Size(297, 22)
        Me.miDataLineFeatureEndPointAdjustment.Text = "Úprava koncových bodů liniových objektů"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(294, 6)
        '
        'miDataDuplicity
        '
        Me.miDataDuplicity.Name = "miDataDuplicity"
        Me.miDataDuplicity.Size = New System.Drawing.Size(297, 22)
        Me.miDataDuplicity.Text = "Nalezení duplicit"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(294, 6)
        '
        'miDataCoorTransform
        '
        Me.miDataCoorTransform.Name = "miDataCoorTransform"
        Me.miDataCoorTransform.Size = New System.Drawing.Size(297, 22)
        Me.miDataCoorTransform.Text = "Transformace souřadnic"
        '
        'miDataDiagrams
        '
        Me.miDataDiagrams.Name = "miDataDiagrams"
        Me.miDataDiagrams.Size = New System.Drawing.Size(297, 22)
        Me.miDataDiagrams.Text = "Diagramy"
        '
        'miDataTopologyOverlay
        '
        Me.miDataTopologyOverlay.Name = "miDataTopologyOverlay"
        Me.miDataTopologyOverlay.Size = New System.Drawing.Size(297, 22)
        Me.miDataTopologyOverlay.Text = "Topologické překrytí"
        '
        'miDataAggregation
        '
        Me.miDataAggregation.Name = "miDataAggregation"
        Me.miDataAggregation.Size = New System.Drawing.Size(297, 22)
        Me.miDataAggregation.Text = "Přiřazení/agregace dat"
        '
        'miDataZonalStatistic
        '
        Me.miDataZonalStatistic.Name = "miDataZonalStatistic"
        Me.miDataZonalStatistic.Size = New System.Drawing.Size(297, 22)
        Me.miDataZonalStatistic.Text = "Zonální statistika"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(294, 6)
        '
        'miDataCreateObjects
        '
        Me.miDataCreateObjects.Name = "miDataCreateObjects"
        Me.miDataCreateObjects.Size = New System.Drawing.Size(297, 22)
        Me.miDataCreateObjects.Text = "Vytvořit objekty na základě souřadnic"
        '
        'miDataTransferToFeature
        '
        Me.miDataTransferToFeature.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miDataTransferToFeatureDialogue, Me.miDataTransferToFeatureFile})
        Me.miDataTransferToFeature.Name = "miDataTransferToFeature"
        Me.miDataTransferToFeature.Size = New System.Drawing.Size(297, 22)
        Me.miDataTransferToFeature.Text = "Převod na feature"
        '
        'miDataTransferToFeatureDialogue
        '
        Me.miDataTransferToFeatureDialogue.Name = "miDataTransferToFeatureDialogue"
        Me.miDataTransferToFeatureDialogue.Size = New System.Drawing.Size(161, 22)
        Me.miDataTransferToFeatureDialogue.Text = "Dialog průvodce"
        '
        'miDataTransferToFeatureFile
        '
        Me.miDataTransferToFeatureFile.Name = "miDataTransferToFeatureFile"
        Me.miDataTransferToFeatureFile.Size = New System.Drawing.Size(161, 22)
        Me.miDataTransferToFeatureFile.Text = "Soubor definice"
        '
        'miDataTransferToGrid
        '
        Me.miDataTransferToGrid.Name = "miDataTransferToGrid"
        Me.miDataTransferToGrid.Size = New System.Drawing.Size(297, 22)
        Me.miDataTransferToGrid.Text = "Převod na klad listů"
        '
        'mnuWin
        '
        Me.mnuWin.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuWinNewPlan, Me.mnuWinCopyPlan, Me.mnuWinRenamePlan})
        Me.mnuWin.Name = "mnuWin"
        Me.mnuWin.Size = New System.Drawing.Size(68, 20)
        Me.mnuWin.Text = "&Windows"
        '
        'mnuWinNewPlan
        '
        Me.mnuWinNewPlan.Name = "mnuWinNewPlan"
        Me.mnuWinNewPlan.Size = New System.Drawing.Size(190, 22)
        Me.mnuWinNewPlan.Text = "Nové mapové okno ..."
        '
        'mnuWinCopyPlan
        '
        Me.mnuWinCopyPlan.Name = "mnuWinCopyPlan"
        Me.mnuWinCopyPlan.Size = New System.Drawing.Size(190, 22)
        Me.mnuWinCopyPlan.Text = "Vytvořit kopii okna ..."
        '
        'mnuWinRenamePlan
        '
        Me.mnuWinRenamePlan.Name = "mnuWinRenamePlan"
        Me.mnuWinRenamePlan.Size = New System.Drawing.Size(190, 22)
        Me.mnuWinRenamePlan.Text = "Změnit název okna ..."
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpContents, Me.mnuHelpUpdate, Me.toolStripSeparator7, Me.mnuHelpLanguage, Me.ToolStripSeparator11, Me.mnuHelpLicence, Me.mnuHelpSystemInfo, Me.mnuHelpAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(73, 20)
        Me.mnuHelp.Text = "Nápověda"
        '
        'mnuHelpContents
        '
        Me.mnuHelpContents.Name = "mnuHelpContents"
        Me.mnuHelpContents.Size = New System.Drawing.Size(139, 22)
        Me.mnuHelpContents.Text = "Obsah"
        '
        'mnuHelpUpdate
        '
        Me.mnuHelpUpdate.Enabled = False
        Me.mnuHelpUpdate.Name = "mnuHelpUpdate"
        Me.mnuHelpUpdate.Size = New System.Drawing.Size(139, 22)
        Me.mnuHelpUpdate.Text = "Aktualizace"
        '
        'toolStripSeparator7
        '
        Me.toolStripSeparator7.Name = "toolStripSeparator7"
        Me.toolStripSeparator7.Size = New System.Drawing.Size(136, 6)
        '
        'mnuHelpLanguage
        '
        Me.mnuHelpLanguage.Name = "mnuHelpLanguage"
        Me.mnuHelpLanguage.Size = New System.Drawing.Size(139, 22)
        Me.mnuHelpLanguage.Text = "Language"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(136, 6)
        '
        'mnuHelpLicence
        '
        Me.mnuHelpLicence.Name = "mnuHelpLicence"
        Me.mnuHelpLicence.Size = New System.Drawing.Size(139, 22)
        Me.mnuHelpLicence.Text = "Licence"
        '
        'mnuHelpSystemInfo
        '
        Me.mnuHelpSystemInfo.Name = "mnuHelpSystemInfo"
        Me.mnuHelpSystemInfo.Size = New System.Drawing.Size(139, 22)
        Me.mnuHelpSystemInfo.Text = "System info"
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        Me.mnuHelpAbout.Size = New System.Drawing.Size(139, 22)
        Me.mnuHelpAbout.Text = "O programu"
        '
        'mnuAdmin
        '
        Me.mnuAdmin.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miAdminUndelete, Me.miAdminComputerInfo, Me.ToolStripSeparator9, Me.miAdminRenameTarget, Me.miAdminBOBOExportAllTS})
        Me.mnuAdmin.Name = "mnuAdmin"
        Me.mnuAdmin.Size = New System.Drawing.Size(55, 20)
        Me.mnuAdmin.Tag = "DONOTTRANSLATE"
        Me.mnuAdmin.Text = "Admin"
        '
        'miAdminUndelete
        '
        Me.miAdminUndelete.Name = "miAdminUndelete"
        Me.miAdminUndelete.Size = New System.Drawing.Size(291, 22)
        Me.miAdminUndelete.Tag = "DONOTTRANSLATE"
        Me.miAdminUndelete.Text = "Obnova smazaných prvků"
        '
        'miAdminComputerInfo
        '
        Me.miAdminComputerInfo.Name = "miAdminComputerInfo"
        Me.miAdminComputerInfo.Size = New System.Drawing.Size(291, 22)
        Me.miAdminComputerInfo.Tag = "DONOTTRANSLATE"
        Me.miAdminComputerInfo.Text = "Computer Info"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(288, 6)
        '
        'miAdminRenameTarget
        '
        Me.miAdminRenameTarget.Name = "miAdminRenameTarget"
        Me.miAdminRenameTarget.Size = New System.Drawing.Size(291, 22)
        Me.miAdminRenameTarget.Tag = "DONOTTRANSLATE"
        Me.miAdminRenameTarget.Text = "Přejmenování objektu v cílovém projektu"
        '
        'miAdminBOBOExportAllTS
        '
        Me.miAdminBOBOExportAllTS.Name = "miAdminBOBOExportAllTS"
        Me.miAdminBOBOExportAllTS.Size = New System.Drawing.Size(291, 22)
        Me.miAdminBOBOExportAllTS.Tag = "DONOTTRANSLATE"
        Me.miAdminBOBOExportAllTS.Text = "BOBO - export all TS"
        '
        'ToolStrip
        '
        Me.ToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolOpen, Me.toolSave, Me.ToolStripSeparator1, Me.toolPrint, Me.ToolStripSeparator2, Me.toolUndo, Me.toolRedo, Me.ToolStripSeparator6, Me.toolNewPlan})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(168, 25)
        Me.ToolStrip.TabIndex = 1
        Me.ToolStrip.Text = "ToolStrip"
        '
        'toolOpen
        '
        Me.toolOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolOpen.Image = CType(Resource1.GetObject("toolOpen.Image"), System.Drawing.Image)
        Me.toolOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOpen.Name = "toolOpen"
        Me.toolOpen.Size = New System.Drawing.Size(23, 22)
        Me.toolOpen.Text = "Otevřít projekt"
        '
        'toolSave
        '
        Me.toolSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolSave.Image = CType(Resource1.GetObject("toolSave.Image"), System.Drawing.Image)
        Me.toolSave.ImageTransparentColor = System.Drawing.Color.Black
        Me.toolSave.Name = "toolSave"
        Me.toolSave.Size = New System.Drawing.Size(23, 22)
        Me.toolSave.Text = "Uložit projekt"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'toolPrint
        '
        Me.toolPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolPrint.Image = CType(Resource1.GetObject("toolPrint.Image"), System.Drawing.Image)
        Me.toolPrint.ImageTransparentColor = System.Drawing.Color.Black
        Me.toolPrint.Name = "toolPrint"
        Me.toolPrint.Size = New System.Drawing.Size(23, 22)
        Me.toolPrint.Text = "Tisk aktivního okna"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'toolUndo
        '
        Me.toolUndo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolUndo.Image = CType(Resource1.GetObject("toolUndo.Image"), System.Drawing.Image)
        Me.toolUndo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolUndo.Name = "toolUndo"
        Me.toolUndo.Size = New System.Drawing.Size(23, 22)
        Me.toolUndo.Text = "Undo"
        '
        'toolRedo
        '
        Me.toolRedo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolRedo.Image = CType(Resource1.GetObject("toolRedo.Image"), System.Drawing.Image)
        Me.toolRedo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolRedo.Name = "toolRedo"
        Me.toolRedo.Size = New System.Drawing.Size(23, 22)
        Me.toolRedo.Text = "Redo"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'toolNewPlan
        '
        Me.toolNewPlan.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolNewPlan.Image = CType(Resource1.GetObject("toolNewPlan.Image"), System.Drawing.Image)
        Me.toolNewPlan.ImageTransparentColor = System.Drawing.Color.Black
        Me.toolNewPlan.Name = "toolNewPlan"
        Me.toolNewPlan.Size = New System.Drawing.Size(23, 22)
        Me.toolNewPlan.Text = "Nové mapové okno"
        '
        'StatusStrip
        '
        Me.StatusStrip.AllowMerge = False
        Me.StatusStrip.AutoSize = False
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.status, Me.hole, Me.progress})
        Me.StatusStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.StatusStrip.Location = New System.Drawing.Point(0, 461)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(799, 26)
        Me.StatusStrip.TabIndex = 3
        Me.StatusStrip.Text = "StatusStrip"
        '
        'status
        '
        Me.status.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.status.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.status.Name = "status"
        Me.status.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.status.Size = New System.Drawing.Size(49, 23)
        Me.status.Text = "Status"
        Me.status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'hole
        '
        Me.hole.AutoSize = False
        Me.hole.Name = "hole"
        Me.hole.Size = New System.Drawing.Size(20, 14)
        '
        'progress
        '
        Me.progress.AutoSize = False
        Me.progress.ForeColor = System.Drawing.SystemColors.MenuHighlight
        Me.progress.Margin = New System.Windows.Forms.Padding(1, 3, 1, 0)
        Me.progress.Name = "progress"
        Me.progress.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.progress.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.progress.Size = New System.Drawing.Size(160, 19)
        Me.progress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'dockPanel
        '
        Me.dockPanel.AllowEndUserDocking = False
        Me.dockPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dockPanel.DockBackColor = System.Drawing.SystemColors.AppWorkspace
        Me.dockPanel.DockBottomPortion = 150.0R
        Me.dockPanel.DockLeftPortion = 200.0R
        Me.dockPanel.DockRightPortion = 200.0R
        Me.dockPanel.DockTopPortion = 150.0R
        Me.dockPanel.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, CType(0, Byte))
        Me.dockPanel.Location = New System.Drawing.Point(0, 24)
        Me.dockPanel.Name = "dockPanel"
        Me.dockPanel.RightToLeftLayout = True
        Me.dockPanel.Size = New System.Drawing.Size(799, 437)
        Me.dockPanel.TabIndex = 2
        '
        'PanelForToolStrips
        '
        Me.PanelForToolStrips.Controls.Add(Me.ToolStrip)
        Me.PanelForToolStrips.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelForToolStrips.Location = New System.Drawing.Point(0, 24)
        Me.PanelForToolStrips.Name = "PanelForToolStrips"
        Me.PanelForToolStrips.Size = New System.Drawing.Size(799, 28)
        Me.PanelForToolStrips.TabIndex = 5
        '
        'miDataJoinTables
        '
        Me.miDataJoinTables.Name = "miDataJoinTables"
        Me.miDataJoinTables.Size = New System.Drawing.Size(297, 22)
        Me.miDataJoinTables.Text = "Propojení tabulek"
        '
        'unEdMDIForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ClientSize = New System.Drawing.Size(799, 487)
        Me.Controls.Add(Me.PanelForToolStrips)
        Me.Controls.Add(Me.dockPanel)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.MenuStrip)
        Me.Icon = CType(Resource1.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Name = "unEdMDIForm"
        Me.Text = "MDIEdit"
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.PanelForToolStrips.ResumeLayout(False)
        Me.PanelForToolStrips.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents toolNewPlan As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolPrint As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents status As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFilePrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpContents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpUpdate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWinNewPlan As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewToolbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewStatusBar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents progress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataQueryAttrib As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataFieldCalculator As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileClipboard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator20 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents miDataMultipleDataEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataQuerySpace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpLicence As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileNewProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuFileSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miToolsOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miToolsLogin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator22 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuHelpLanguage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents dockPanel As WeifenLuo.WinFormsUI.Docking.DockPanel
    Friend WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditUndo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditRedo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolUndo As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolRedo As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents miToolsClearDatabase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuGIS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataGeocoding As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataAutomaticFeatureCreation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents miDataCreateObjects As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataDiagrams As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataTopologyOverlay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents miDataTransferToFeature As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataTransferToFeatureDialogue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataTransferToFeatureFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataTransferToGrid As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataAggregation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWinCopyPlan As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAdmin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miAdminUndelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents miDataSynchronizeAttributes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataSynchronizeAttributesDialogue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataSynchronizeAttributesFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miAdminComputerInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataLineFeatureEndPointAdjustment As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents hole As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents miToolsAdjustModelStructure As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataCoorTransform As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWinRenamePlan As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpSystemInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataDuplicity As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PanelForToolStrips As System.Windows.Forms.Panel
    Friend WithEvents mnuEditSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuViewSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuToolsSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents miAdminRenameTarget As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miAdminBOBOExportAllTS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataZonalStatistic As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDataJoinTables As System.Windows.Forms.ToolStripMenuItem
End Class
