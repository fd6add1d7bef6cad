' Prepares the tools form when it loads by localizing its text, disabling a set of parameter
' inputs, and filling the option combo boxes with localized choices, each starting on its first
' entry. The rider material name depends on the service's language mark. The overflow shape list
' is bound to a lookup table from the service instead of being filled by hand.
Partial Class sellaTiaObvebexTools
    Inherits System.Windows.Forms.Form

#Region "Public Events"
#End Region

#Region "Private & Public Data & Properties"
#End Region

#Region "Private Events"
    Private Sub sellaTiaObvebexTools_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This runs before the explicit assignments below, so any text it puts in the rider
        ' material box is replaced by them.
        UpdateLanguageOfForm(Me)

        ' These inputs start disabled when the form opens, and nothing in this handler enables
        ' them again.
        txtHCMinSlope.Enabled = False
        txtHCDefaultDN.Enabled = False

        txtRidersMinDepth.Enabled = False
        txtRidersMinSlope.Enabled = False
        txtRiderDN.Enabled = False
        ' Only the exact mark "CS" gets the Czech spelling, and every other mark falls back to the
        ' English word.
        If sellaTiaService.GetLanguageMark = "CS" Then
            txtRiderMaterial.Text = "polyetylen"
        Else
            txtRiderMaterial.Text = "polyethylene"
        End If

        txtRiderMaterial.Enabled = False
        btnRiderMaterial.Enabled = False

        ' Clearing before adding leaves exactly two entries, so index 0 exists when it is
        ' selected, and that selection stays even after the box is disabled below.
        cbSwapSelectedPipesConnections.Items.Clear()
        cbSwapSelectedPipesConnections.Items.Add(UpdateLanguageOfTextItem("elevation"))
        cbSwapSelectedPipesConnections.Items.Add(UpdateLanguageOfTextItem("depth"))
        cbSwapSelectedPipesConnections.SelectedIndex = 0

        cbSelectionShowLongProfile.Items.Clear()
        cbSelectionShowLongProfile.Items.Add(UpdateLanguageOfTextItem("in_edit_window"))
        cbSelectionShowLongProfile.Items.Add(UpdateLanguageOfTextItem("in_winplan_long_prof"))
        cbSelectionShowLongProfile.SelectedIndex = 0

        txtChangeSelectedPipesSetLength.Enabled = False
        cbSwapSelectedPipesConnections.Enabled = False
        cbSelectionShowLongProfile.Enabled = False
        txtSelectedPipesCutByNodeInDistance.Enabled = False
        chkSelectedPipesCutInVertexes.Enabled = False
        txtSelectedPipesCutInVertexes.Enabled = False

        chkFromSelectedManholesAddHouseConnection.Enabled = False
        txtFromSelectedManholesAddHouseConnection_MaxDist.Enabled = False
        txtFromSelectedManholesAddHouseConnection_MaxDepth.Enabled = False
        txtFromSelectedManholesAddHouseConnection_MaxHeight.Enabled = False

        cbCSOAutoCreationComposition.Items.Clear()
        cbCSOAutoCreationComposition.Items.Add(UpdateLanguageOfTextItem("cso_auto_pipe_set_1in_2out"))
        cbCSOAutoCreationComposition.Items.Add(UpdateLanguageOfTextItem("cso_auto_pipe_set_1in_1out"))
        cbCSOAutoCreationComposition.SelectedIndex = 0

        cbCSOAutoCreationDivider.Items.Clear()
        cbCSOAutoCreationDivider.Items.Add(UpdateLanguageOfTextItem("orifice"))
        cbCSOAutoCreationDivider.Items.Add(UpdateLanguageOfTextItem("overflow"))
        cbCSOAutoCreationDivider.SelectedIndex = 0

        With cbCSOAutoOverflowShape
            .Items.Clear()
            ' The bound table must contain both named columns, with "hodnota" giving SelectedValue
            ' and "nazev" giving the displayed text.
            .DataSource = sellaTiaService.Table("c_k_preliv_profil_typ").DataTable
            .ValueMember = "hodnota"
            .DisplayMember = "nazev"
        End With

    End Sub

#End Region

End Class 'sellaTiaObvebexTools
