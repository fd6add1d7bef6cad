' Declares the designer half of a dockable window derived from DockContent, holding its toolbar
' buttons, context-menu items, combo boxes and status label as WithEvents fields. Those fields let
' event handlers in the rest of the partial class attach through Handles clauses. The Dispose
' override tears down the designer's component container before the docking base class releases
' its own resources.
Imports WeifenLuo.WinFormsUI.Docking

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class unEdFrmPlan
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Formular overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container can be Nothing when the designer added no non-control components. The
        ' disposing flag is false on the finalizer path, where managed objects must not be
        ' touched.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs on both paths, so DockContent and its child controls are released
        ' whether or not the container existed.
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring these WithEvents lets Handles clauses in the other part of this partial class bind
    ''' directly to each control's events.
    ''' </summary>
    Friend WithEvents toolSpecEditCut As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents toolInfoMeasure As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolAddCircle As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolAddRectangle As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolAddPoint As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolAddLine As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolAddSpline As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolAddPolygon As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolZoomSelected As System.Windows.Forms.ToolStripButton
    Friend WithEvents ctxMenuEditReverse As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuEditSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ctxMenuEditInsertPoint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuEditDeletePoint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuEditSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolSelectionMove As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolSelectionCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cbCanvasTable As System.Windows.Forms.ComboBox
    Friend WithEvents ctxMenuEditSetLength As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolSubType As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ctxMenuInfo As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxMenuInfoShowDialogue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents epsg As System.Windows.Forms.ToolStripStatusLabel

    ''' <summary>
    ''' Without WithEvents, Handles clauses cannot bind to this provider's events.
    ''' </summary>
    Private hlp As HelpProvider

#Region "Locals"

    ''' <summary>
    ''' WithEvents lets this class handle events raised by the canvas through Handles clauses; the
    ''' field is Private, unlike the Friend designer controls.
    ''' </summary>
    Private WithEvents objCanvas As unEdCanvas 'draw canvass

    ''' <summary>
    ''' As a Point structure it starts as (0,0) until assigned, never Nothing.
    ''' </summary>
    Private mMouseUpButtonRightPoint As Point
#End Region

End Class
