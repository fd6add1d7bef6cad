Imports WeifenLuo.WinFormsUI.Docking

''' <summary>
''' The docked project explorer: datasets with their child datasets and tables, then the rasters,
''' map windows and print layouts. A double-click opens the item; the context menu opens the
''' table, dataset, relation, sub-type, label, raster and layout dialogs.
''' </summary>
Friend Class unEdFrmDataset
    Inherits DockContent

    ''' <summary>
    ''' Kind of a node, kept in its Tag; the node's Name is the item's key.
    ''' </summary>
    Private Enum enumNodeType
        Group
        Dataset
        Table
        Raster
        Plan
        Layout
    End Enum

    ''' <summary>
    ''' True while the tree is rebuilt, when clearing and expanding the nodes must not change the
    ''' stored expanded state.
    ''' </summary>
    Private bRefreshing As Boolean = False

    ''' <summary>
    ''' Called on load. The context menu is translated on its own, cast to Control and keyed by the
    ''' form's name, and the tree is then rebuilt.
    ''' </summary>
    Friend Sub UpdateFullFormLanguage()
        unEdLanguage.UpdateLanguageOfForm(Me, True)
        unEdLanguage.UpdateControl(Me.Name, CType(Me.ctxMenuData, Control))
        ' The group captions are translated when the tree is rebuilt.
        RefreshListOfData()
    End Sub

    Private Sub unEdFrmDataset_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.UpdateFullFormLanguage()
    End Sub

    ''' <summary>
    ''' Rebuilds the tree. A dataset or table whose parent dataset is unknown stands at the root.
    ''' </summary>
    Public Sub RefreshListOfData()
        Try
            bRefreshing = True
            ' BeginUpdate is paired with EndUpdate in Finally, so an error while building never
            ' leaves the tree frozen.
            tvData.BeginUpdate()
            tvData.Nodes.Clear()

            ' Two passes: the first makes a node for every dataset, so the second can attach a
            ' child to a parent listed after it. For example, with A (parent B) and then B (no
            ' parent), pass one makes both nodes and pass two puts A under B and B at the root.
            Dim dataset_nodes As New Dictionary(Of String, TreeNode)
            For Each ds As structDatasets In objDataSets
                dataset_nodes(ds.name) = NewNode(ds.name, If(String.IsNullOrEmpty(ds.description), ds.name, ds.description), enumNodeType.Dataset)
            Next
            For Each ds As structDatasets In objDataSets
                ' A dataset naming itself as parent goes to the root, so a node is never added
                ' under itself.
                If Not String.IsNullOrEmpty(ds.parent) AndAlso dataset_nodes.ContainsKey(ds.parent) AndAlso Not String.Equals(ds.parent, ds.name) Then
                    dataset_nodes(ds.parent).Nodes.Add(dataset_nodes(ds.name))
                Else
                    tvData.Nodes.Add(dataset_nodes(ds.name))
                End If
            Next

            Dim node As TreeNode
            ' Tables follow the datasets, in objTables order. Each shows its description, or its
            ' key when the description is empty.
            For Each kvpTable As KeyValuePair(Of String, clsFeatureTable) In objTables
                node = NewNode(kvpTable.Key, If(String.IsNullOrEmpty(kvpTable.Value.Description), kvpTable.Key, kvpTable.Value.Description), enumNodeType.Table)
                If Not String.IsNullOrEmpty(kvpTable.Value.DataSet) AndAlso dataset_nodes.ContainsKey(kvpTable.Value.DataSet) Then
                    dataset_nodes(kvpTable.Value.DataSet).Nodes.Add(node)
                Else
                    tvData.Nodes.Add(node)
                End If
            Next

            ' The raster, map and layout groups come after all tables. Each group appears only
            ' when its collection has entries.
            AddGroupNode("unEdFrmDataset.rasters", objRasters.Keys, enumNodeType.Raster)
            AddGroupNode("unEdFrmDataset.plans", objPlans.Keys, enumNodeType.Plan)
            AddGroupNode("unEdFrmDataset.layouts", objReportLayouts.Keys, enumNodeType.Layout)

            ' Expansion is restored last, once every node is attached. bRefreshing is still True
            ' here, so the AfterExpand events raised by Expand do not write back to objDataSets.
            For Each ds As structDatasets In objDataSets
                If ds.expanded Then dataset_nodes(ds.name).Expand()
            Next
        Catch ex As Exception
            GlobalWriteError("unEdFrmDataset:RefreshListOfData", ex, "", "unEd")
        Finally
            tvData.EndUpdate()
            bRefreshing = False
        End Try
    End Sub

    ''' <summary>
    ''' Name holds the key that the menu handlers look items up by. Text is what is shown, and Tag
    ''' carries the node type read by GetNodeType.
    ''' </summary>
    Private Function NewNode(ByVal key As String, ByVal text As String, ByVal node_type As enumNodeType) As TreeNode
        Dim node As New TreeNode(text)
        node.Name = key
        node.Tag = node_type
        node.ToolTipText = key
        Return node
    End Function

    ''' <summary>
    ''' The group node's Name is its language key and its Tag is Group, so the context menu hides
    ''' every type-specific item on it.
    ''' </summary>
    Private Sub AddGroupNode(ByVal language_key As String, ByVal names As IEnumerable(Of String), ByVal node_type As enumNodeType)
        If names.Count > 0 Then
            Dim group As TreeNode = NewNode(language_key, UpdateLanguageOfItem(language_key), enumNodeType.Group)
            For Each name As String In names
                group.Nodes.Add(NewNode(name, name, node_type))
            Next
            tvData.Nodes.Add(group)
        End If
    End Sub

    ''' <summary>
    ''' A missing node or Tag reads as Group. With nothing selected, every item whose visibility
    ''' depends on the type is therefore hidden.
    ''' </summary>
    Private Function GetNodeType(ByVal node As TreeNode) As enumNodeType
        If node Is Nothing OrElse node.Tag Is Nothing Then Return enumNodeType.Group
        Return CType(node.Tag, enumNodeType)
    End Function

    ''' <summary>
    ''' The expanded state of a dataset is kept in objDataSets, which the project saves.
    ''' </summary>
    Private Sub tvData_AfterExpandCollapse(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvData.AfterExpand, tvData.AfterCollapse
        ' Every entry of objDataSets with the node's name is updated, not only the first.
        If Not bRefreshing AndAlso GetNodeType(e.Node) = enumNodeType.Dataset Then
            For i As Integer = 0 To objDataSets.Count - 1
                If String.Equals(objDataSets(i).name, e.Node.Name) Then
                    ' The list holds structures, so the changed copy is written back.
                    Dim ds As structDatasets = objDataSets(i)
                    ds.expanded = e.Node.IsExpanded
                    objDataSets(i) = ds
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' A raster has no open action, so a double-click shows its properties. Everything else goes
    ''' through Open, which does nothing for datasets and groups because they have no case there.
    ''' </summary>
    Private Sub tvData_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles tvData.NodeMouseDoubleClick
        If GetNodeType(e.Node) = enumNodeType.Raster Then
            ctxMenu_Click(ctxMenuProperties, e)
        Else
            ctxMenu_Click(ctxMenuOpen, e)
        End If
    End Sub

    Private Sub ctxMenuData_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ctxMenuData.Opening
        ' The menu opens before the tree selects the right-clicked node, so the node under the
        ' mouse is selected here, and the menu acts on it.
        Dim node As TreeNode = tvData.GetNodeAt(tvData.PointToClient(Control.MousePosition))
        ' On empty space the earlier selection stays, and the menu acts on that node.
        If node IsNot Nothing Then tvData.SelectedNode = node
        Dim node_type As enumNodeType = GetNodeType(tvData.SelectedNode)
        Dim is_table As Boolean = (node_type = enumNodeType.Table)

        ctxMenuOpen.Visible = is_table OrElse node_type = enumNodeType.Plan OrElse node_type = enumNodeType.Layout
        ctxMenuStructure.Visible = is_table
        ctxMenuProperties.Visible = (node_type = enumNodeType.Raster OrElse node_type = enumNodeType.Layout)
        ' Available is read rather than Visible, because Visible returns False while the menu
        ' itself is not yet shown. Available reflects the values just set above.
        ctxMenuSeparator1.Visible = ctxMenuOpen.Available OrElse ctxMenuProperties.Available
        ctxMenuRename.Visible = is_table OrElse node_type = enumNodeType.Dataset
        ctxMenuCopyTable.Visible = is_table
        ctxMenuSplitTable.Visible = is_table
        ctxMenuSeparator2.Visible = is_table
        ctxMenuDataRelation.Visible = is_table
        ctxMenuSubTypes.Visible = is_table
        ctxMenuLabelDef.Visible = is_table
        ' AndAlso limits the objTables lookup to table nodes, whose Name is the objTables key set
        ' in RefreshListOfData.
        ctxMenuTextTableLabel.Visible = is_table AndAlso objTables(tvData.SelectedNode.Name).FeatureType = enumFeatureType.enumText
    End Sub

    ''' <summary>
    ''' One handler serves every menu item and branches on sender. The target is always the selected
    ''' node, and name stays empty when there is none.
    ''' </summary>
    Private Sub ctxMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctxMenuOpen.Click, ctxMenuStructure.Click, ctxMenuProperties.Click, _
        ctxMenuNewTable.Click, ctxMenuNewDataset.Click, ctxMenuRename.Click, ctxMenuCopyTable.Click, ctxMenuSplitTable.Click, _
        ctxMenuDataRelation.Click, ctxMenuSubTypes.Click, ctxMenuLabelDef.Click, ctxMenuTextTableLabel.Click
        Try
            Dim frmMain As unEdMDIForm = CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm)
            Dim node_type As enumNodeType = GetNodeType(tvData.SelectedNode)
            Dim name As String = ""
            If tvData.SelectedNode IsNot Nothing Then name = tvData.SelectedNode.Name

            If sender Is ctxMenuOpen OrElse sender Is ctxMenuStructure Then
                Select Case node_type
                    Case enumNodeType.Table
                        ' The table window shows the records, or with WhatToShow 1 the columns; the mode
                        ' comes first, since the structure grid cannot be filled over bound records.
                        Dim frmTE As unEdFrmTableEdit = CType(frmMain.ShowFreeDockedForm("unEdFrmTableEdit"), unEdFrmTableEdit)
                        If sender Is ctxMenuStructure Then frmTE.WhatToShow = 1
                        frmTE.TableName = name
                    Case enumNodeType.Plan, enumNodeType.Layout
                        ' A map or layout already shown in a window is brought to the front.
                        For Each doc As DockContent In frmMain.dockPanel.Documents.OfType(Of DockContent)()
                            ' A window matches only when its type agrees with the node type and
                            ' its name is equal, so a map and a layout sharing a name are not
                            ' confused.
                            If (TypeOf doc Is unEdFrmPlan AndAlso node_type = enumNodeType.Plan AndAlso String.Equals(CType(doc, unEdFrmPlan).PlanName, name)) OrElse _
                               (TypeOf doc Is unEdFrmLayout AndAlso node_type = enumNodeType.Layout AndAlso String.Equals(CType(doc, unEdFrmLayout).ReportLayoutName, name)) Then
                                doc.Activate()
                                Exit Sub
                            End If
                        Next
                        If node_type = enumNodeType.Plan Then
                            ' When no new window is returned, nothing is opened and no error is
                            ' raised.
                            Dim frmPlan As unEdFrmPlan = frmMain.GetNewPlanWindow()
                            If frmPlan IsNot Nothing Then
                                frmPlan.PlanName = name
                                frmPlan.IsShown = True
                            End If
                        Else
                            Dim frmLayout As unEdFrmLayout = frmMain.GetNewLayoutWindow()
                            If frmLayout IsNot Nothing Then frmLayout.ReportLayoutName = name
                        End If
                End Select

            ElseIf sender Is ctxMenuProperties Then
                ' Properties is shown only for rasters and layouts, and each opens its own modal
                ' dialog with the node's name.
                If node_type = enumNodeType.Raster Then
                    Dim frmRaster As New unEdFrmRaster
                    frmRaster.TableName = name
                    frmRaster.ShowDialog()
                ElseIf node_type = enumNodeType.Layout Then
                    Dim frmLayoutEdit As New unEdFrmLayoutEdit
                    frmLayoutEdit.ReportLayoutName = name
                    frmLayoutEdit.ShowDialog()
                End If

            ElseIf sender Is ctxMenuDataRelation Then
                Dim frmDR As New unEdFrmDataRelation
                frmDR.TableName = name
                frmDR.ShowDialog()
            ElseIf sender Is ctxMenuSubTypes Then
                Dim frmST As New unEdFrmSubTypeEdit
                frmST.FeatureTable = name
                frmST.ShowDialog()
            ElseIf sender Is ctxMenuLabelDef Then
                Dim frmLD As New unEdFrmLabelDef
                frmLD.SetTableName(name)
                frmLD.ShowDialog()
            ElseIf sender Is ctxMenuTextTableLabel Then
                Dim frmTTL As New unEdFrmTextTableLabel
                frmTTL.TableName = name
                frmTTL.ShowDialog()

            Else
                ' The order of unEdFrmTableDataset's modes: new table, new dataset, rename table,
                ' rename dataset, copy table, split table.
                Dim frmTD As New unEdFrmTableDataset
                ' ctxMenuNewTable sets no mode, so the dialog keeps its own default.
                If sender Is ctxMenuNewDataset Then
                    frmTD.WhatToCreate = 1
                ElseIf sender Is ctxMenuRename Then
                    ' One Rename item serves both kinds; the node type picks between the dataset
                    ' mode 3 and the table mode 2.
                    frmTD.WhatToCreate = If(node_type = enumNodeType.Dataset, 3, 2)
                ElseIf sender Is ctxMenuCopyTable Then
                    frmTD.WhatToCreate = 4
                ElseIf sender Is ctxMenuSplitTable Then
                    frmTD.WhatToCreate = 5
                End If
                ' The selected node's name is passed in every mode, even when creating new items.
                frmTD.AdditionalName = name
                ' The tree and the map are redrawn only when the dialog returns OK; a cancelled
                ' dialog changes nothing here.
                If frmTD.ShowDialog() = DialogResult.OK Then
                    RefreshListOfData()
                    frmMain.PublicRedrawAll(0, Nothing)
                End If
                ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
                ' here.
                frmTD.Dispose()
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so a failed action leaves the explorer open.
            GlobalWriteError("unEdFrmDataset:ctxMenu_Click", ex, "", "unEd")
        End Try
    End Sub

End Class
