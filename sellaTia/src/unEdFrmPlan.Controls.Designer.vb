Partial Class unEdFrmPlan
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Friend WithEvents scSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents picShow As System.Windows.Forms.PictureBox
    Friend WithEvents cmbList As System.Windows.Forms.ComboBox
    Friend WithEvents picHide As System.Windows.Forms.PictureBox
    Friend WithEvents lstList As System.Windows.Forms.ListBox
    Friend WithEvents picPic As System.Windows.Forms.PictureBox
    Friend WithEvents ctxMenuAdd As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxMenuAddInsert As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuAddStorno As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuEdit As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxMenuEditSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripView As System.Windows.Forms.ToolStrip
    Friend WithEvents toolInfoEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolZoomIn As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolZoomOut As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolZoomAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolSnapPoint As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSnapLine As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSnapPerpendicular As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSelectionByMouse As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSelectionByPolygon As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSelectionBetween As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSelectionTreeUp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolSelectionTreeDown As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSelectionClear As System.Windows.Forms.ToolStripButton
    Friend WithEvents stsStatus As System.Windows.Forms.StatusStrip
    Friend WithEvents scalefactor As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents coor As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents info As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripEdit As System.Windows.Forms.ToolStrip
    Friend WithEvents toolTable As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents toolAdd As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripTool As System.Windows.Forms.ToolStrip
    Friend WithEvents toolSpecEditLineTrim As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSpecEditLineExtend As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolSpecEditJoin As System.Windows.Forms.ToolStripButton
End Class
