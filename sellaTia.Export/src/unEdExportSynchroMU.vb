''' <summary>
''' Lets the user pick a target file and choose which model categories to synchronise in a dialog
''' whose captions follow the current language. On load, the form's language is updated and then the
''' checkbox tree is built, with every entry checked. Each tree entry has a fixed string key, such
''' as "pump" or "pump_curve", and a caption looked up from the language service by a matching item
''' key. OK leaves the chosen path in tbTarget and the check states in tvSynchro, and Cancel closes
''' the form.
''' </summary>
Public Class unEdExportSynchroMU

#Region "FORM EVENTS"
    ''' <summary>
    ''' The tree is built after the language update, and each tree caption is fetched by its own
    ''' service key while the tree is filled.
    ''' </summary>
    Private Sub unEdExportSynchroMU_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateLanguageOfForm(Me)

        ' Fill Treeview
        OnLoad_FillTreeWiew()
    End Sub
#End Region

    Private Sub toolOpenTarget_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolOpenTarget.Click
        ' A zero-length name from the dialogue leaves the current target text unchanged.
        Dim strName As String = ShowOpenFileDialogue(FileType.MIKEURBAN)
        If strName.Length > 0 Then tbTarget.Text = strName
    End Sub

#Region "INPUT"
    ''' <summary>
    ''' Setting DialogResult ends a modal ShowDialog with OK, and the form is only hidden, so its
    ''' target text and check states remain in place.
    ''' </summary>
    Private Sub bOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub
    Private Sub cCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' A WinForms TreeView does not pass a parent's check state down to its children, so every
    ''' parent and child is set Checked one by one. Material and profile have no children, link has
    ''' one child ("link_topo"), and weir has two ("weir_topo" and "weir_curve").
    ''' </summary>
    Private Sub OnLoad_FillTreeWiew()
        With tvSynchro.Nodes
            ' Materials
            .Add("material", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_material")).Checked = True

            ' Profiles
            .Add("profile", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_profile")).Checked = True

            ' Nodes
            Dim tnode As TreeNode = Nothing
            ' The tnode variable is reused for each parent so that its sub-items can be attached
            ' under it.
            tnode = .Add("node", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_node"))
            tnode.Checked = True
            tnode.Nodes.Add("node_topo", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_node_topo")).Checked = True
            tnode.Nodes.Add("node_geometry", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_node_geometry")).Checked = True

            ' Links
            tnode = .Add("link", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_link"))
            tnode.Checked = True
            tnode.Nodes.Add("link_topo", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_link_topo")).Checked = True

            ' Weirs
            tnode = .Add("weir", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_weir"))
            tnode.Checked = True
            tnode.Nodes.Add("weir_topo", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_weir_topo")).Checked = True
            tnode.Nodes.Add("weir_curve", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_weir_curve")).Checked = True

            ' Orifices
            tnode = .Add("orifice", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_orifice"))
            tnode.Checked = True
            tnode.Nodes.Add("orifice_topo", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_orifice_topo")).Checked = True

            ' Pumps
            tnode = .Add("pump", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_pump"))
            tnode.Checked = True
            tnode.Nodes.Add("pump_topo", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_pump_topo")).Checked = True
            tnode.Nodes.Add("pump_curve", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_pump_curve")).Checked = True

            ' Catchments
            tnode = .Add("catchment", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_catchment"))
            tnode.Checked = True
            tnode.Nodes.Add("catchment_topo", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_catchment_topo")).Checked = True

            ' External WW
            tnode = .Add("point_inflow", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_point_inflow"))
            tnode.Checked = True
            tnode.Nodes.Add("point_inflow_topo", unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.unEdExportSynchroMU.tvSynchro_point_inflow_topo")).Checked = True

        End With

        ' Expanding all nodes shows every sub-item's checkbox without the user having to open each
        ' parent.
        tvSynchro.ExpandAll()
    End Sub
#End Region

End Class
