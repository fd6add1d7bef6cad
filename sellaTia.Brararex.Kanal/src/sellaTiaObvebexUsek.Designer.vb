Imports System.Windows.Forms

Partial Class sellaTiaObvebexUsek
    Inherits System.Windows.Forms.Form

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents DataGrid As DataGridView
    Friend WithEvents txtFromNode As TextBox
    Friend WithEvents lblFromNode As Label
    Friend WithEvents txtToNode As TextBox
    Friend WithEvents lblToNode As Label
    Friend WithEvents txtDwnLevel As TextBox
    Friend WithEvents lblDwnLevel As Label
    Friend WithEvents txtUpLevel As TextBox
    Friend WithEvents lblUpLevel As Label
    Friend WithEvents txtCLength As TextBox
    Friend WithEvents txtLength As TextBox
    Friend WithEvents lblLength As Label
    Friend WithEvents txtCSlope As TextBox
    Friend WithEvents txtSlope As TextBox
    Friend WithEvents lblSlope As Label
    Friend WithEvents txtSellaTiaID As TextBox
    Friend WithEvents lblName As Label
    Friend WithEvents lblSubType As Label
    Friend WithEvents gbProfile As GroupBox
    Friend WithEvents cbProfileType As ComboBox
    Friend WithEvents lblProfiletype As Label
    Friend WithEvents cbSubType As ComboBox
    Friend WithEvents txtProfileHeight As TextBox
    Friend WithEvents lblProfileHeight As Label
    Friend WithEvents txtProfileWidth As TextBox
    Friend WithEvents lblProfileWidth As Label
    Friend WithEvents txtProfileName As TextBox
    Friend WithEvents lblProfileName As Label
    Friend WithEvents cbSystem As ComboBox
    Friend WithEvents lblSystem As Label
    Friend WithEvents txtMaterial As TextBox
    Friend WithEvents lblMaterial As Label
    Friend WithEvents txtNote As TextBox
    Friend WithEvents lblNote As Label
    Friend WithEvents txtSewer As TextBox
    Friend WithEvents lblSewer As Label
    Friend WithEvents btnFromNode As Button
    Friend WithEvents btnMaterial As Button
    Friend WithEvents btnToNode As Button
    Friend WithEvents btnProfileName As Button
    Friend WithEvents btnSewer As Button
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents toolQuery As ToolStripButton
    Friend WithEvents toolSelect As ToolStripButton
    Friend WithEvents bSlope As Button
    Friend WithEvents bLength As Button
    Friend WithEvents toolFce As ToolStripSplitButton
    Friend WithEvents toolRename As ToolStripMenuItem
    Friend WithEvents toolDataIn As ToolStripMenuItem
    Friend WithEvents toolDataOut As ToolStripMenuItem
    Friend WithEvents gbPresent As GroupBox
    Friend WithEvents txtQkap As TextBox
    Friend WithEvents lblQkap As Label
    Friend WithEvents txtQmax As TextBox
    Friend WithEvents lblQmax As Label
    Friend WithEvents txtDesignProfileSize As TextBox
    Friend WithEvents lblDesignProfileSize As Label
End Class
