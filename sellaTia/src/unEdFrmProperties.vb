' Dockable panel that shows a property grid under a caption label. When it loads, it applies the
' current language to the whole form, and on each resize it stacks the label above the grid.
Partial Friend Class unEdFrmProperties
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Friend Sub UpdateFullFormLanguage()
        Call unEdLanguage.UpdateLanguageOfForm(Me, True)
    End Sub
    Private Sub unEdFrmProperties_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call UpdateFullFormLanguage()
    End Sub

    Private Sub unEdFrmProperties_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        lblList.Top = 2
        lblList.Left = propGrid.Left
        lblList.Width = propGrid.Width
        ' The grid takes the height left below the label, minus the 2-pixel top gap and a 2-pixel
        ' margin; Me.Height is the form's outer height, not its client height.
        propGrid.Height = Me.Height - lblList.Height - lblList.Top - 2
    End Sub
End Class
