''' <summary>
''' Dialog that, depending on WhatToCreate, creates a table or a dataset, renames a table, edits a
''' dataset's description and parent, copies a table, or splits a table into one table per distinct
''' value of a text column. WhatToCreate and AdditionalName (the existing table or dataset name)
''' must be set before the form is shown, because the Shown handler reads them and runs the matching
''' Activate method to fill and show the shared controls. cmdOK then runs the matching action
''' method, which reads and changes the shared collections objTables, objDataSets, objThematicMaps
''' and objTablesToDelete. The same four input controls serve every mode. cbTableDataset lists
''' dataset descriptions in objDataSets order, except in split mode, where it lists string column
''' names. The dialog closes with OK only when the action returns True.
''' </summary>
Friend Class unEdFrmTableDataset
    Private Enum enumWhatToCreate
        new_table
        new_dataset
        rename_table
        rename_dataset
        copy_table
        split_table
    End Enum
    ''' <summary>
    ''' Defaults to creating a new table when the caller never sets WhatToCreate.
    ''' </summary>
    Private iWhatToCreate As enumWhatToCreate = enumWhatToCreate.new_table
    ''' <summary>
    ''' Exposed as Integer. Values outside the enum are silently ignored, so an invalid number
    ''' leaves the previous mode in place. For example, 3 selects rename_dataset and 9 changes
    ''' nothing.
    ''' </summary>
    Public Property WhatToCreate As Integer
        Get
            Return iWhatToCreate
        End Get
        Set(value As Integer)
            If [Enum].IsDefined(iWhatToCreate.GetType(), value) Then
                iWhatToCreate = DirectCast(value, enumWhatToCreate)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Name of the existing table or dataset the rename, copy and split modes work on. After a
    ''' successful copy it holds the new table's name.
    ''' </summary>
    Private sAdditionalName As String = String.Empty
    ''' <summary>
    ''' The empty default makes every mode that needs an existing object disable OK, because each
    ''' one checks that the length is above zero first.
    ''' </summary>
    Public Property AdditionalName As String
        Get
            Return sAdditionalName
        End Get
        Set(value As String)
            sAdditionalName = value
        End Set
    End Property
    ''' <summary>
    ''' Result of the last action run by cmdOK. It is reset at the start of each click.
    ''' </summary>
    Private boolStatus As Boolean = False

    ''' <summary>
    ''' Runs before Shown, so the mode-specific title and label texts set later by the Activate
    ''' methods replace the generic language texts applied here.
    ''' </summary>
    Private Sub unEdFrmTableDataset_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'jazykove nastaveni
        unEdLanguage.UpdateLanguageOfForm(Me, False)
    End Sub

    ''' <summary>
    ''' Configures the controls for the current mode after Load has finished. Exactly one Activate
    ''' method runs, and an unset mode falls back to new_table.
    ''' </summary>
    Private Sub unEdFrmNewTable_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Select Case iWhatToCreate
            Case enumWhatToCreate.new_table
                ActivateNewTable()
            Case enumWhatToCreate.new_dataset
                ActivateNewDataset()
            Case enumWhatToCreate.rename_table
                ActivateRenameTable()
            Case enumWhatToCreate.rename_dataset
                ActivateRenameDataset()
            Case enumWhatToCreate.copy_table
                ActivateCopyTable()
            Case enumWhatToCreate.split_table
                ActivateSplitTable()
        End Select
    End Sub

    ''' <summary>
    ''' A failed or refused action leaves the dialog open so the user can correct the input. Each
    ''' action shows its own message or logs its own exception.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        boolStatus = False

        Select Case iWhatToCreate
            Case enumWhatToCreate.new_table
                boolStatus = CreateNewDataTable()
            Case enumWhatToCreate.new_dataset
                boolStatus = CreateNewDataset()
            Case enumWhatToCreate.rename_table
                boolStatus = RenameDataTable()
            Case enumWhatToCreate.rename_dataset
                boolStatus = RenameDataset()
            Case enumWhatToCreate.copy_table
                boolStatus = CopyDataTable()
            Case enumWhatToCreate.split_table
                boolStatus = SplitDataTable()
        End Select

        If boolStatus Then
            ' Setting DialogResult ends a modal dialog. The form is hidden rather than closed, so
            ' its properties, such as AdditionalName after a copy, can still be read.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Hide()
        End If
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Prepares the new-table mode with a unique default name, an editable graphic type defaulting
    ''' to the third item, and the dataset list preselected on "unassigned".
    ''' </summary>
    Private Sub ActivateNewTable()
        Me.Text = UpdateLanguageOfItem("unEdFrmTableDataset.text_new_table")

        cmdOK.Enabled = True

        ' Prefix plus a 14-digit timestamp gives a 15-character name such as T followed by year,
        ' month, day, hour, minute and second. Two tables created within the same second would get
        ' the same default.
        tbTableName.Text = "T" & Now.ToString("yyyyMMddHHmmss")
        tbTableName.Enabled = True

        tbTableDescription.Text = tbTableName.Text
        lblTableDescription.Visible = True
        tbTableDescription.Visible = True

        lblTableGraphicType.Visible = True
        cbTableGraphicType.Visible = True
        cbTableGraphicType.Enabled = True
        ' Item order must match the numeric values of TypeLib.enumFeatureType, because
        ' CreateNewDataTable casts the selected index straight to that enum.
        With cbTableGraphicType.Items
            .Clear()
            .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftUnknown"))
            .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftPoint"))
            .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftEdge"))
            .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftRegion"))
            .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftAnnotation"))
        End With
        ' Index 2 is the ftEdge entry, so new tables default to edges.
        cbTableGraphicType.SelectedIndex = 2

        lblTableDataset.Text = UpdateLanguageOfItem("unEdFrmTableDataset.lblTableDataset.Text")
        cbTableDataset.Items.Clear()

        ' Combo items are added in objDataSets order so that SelectedIndex can later index
        ' objDataSets directly. If several datasets are named "unassigned", the last one wins. If
        ' there is none, the first dataset is selected. For example, with datasets [root,
        ' unassigned, roads], atnI ends at 1.
        If objDataSets.Count > 0 Then
            Dim atnI As Integer = 0
            With cbTableDataset.Items
                For atnJ As Integer = 0 To objDataSets.Count - 1
                    .Add(objDataSets(atnJ).description)
                    If objDataSets(atnJ).name.Equals("unassigned") Then atnI = atnJ
                Next
            End With
            cbTableDataset.SelectedIndex = atnI
        End If

    End Sub
    ''' <summary>
    ''' Same as the table mode, but with a "D" prefix, no graphic type, and cbTableDataset
    ''' relabelled to choose the parent dataset for the new one.
    ''' </summary>
    Private Sub ActivateNewDataset()
        Me.Text = UpdateLanguageOfItem("unEdFrmTableDataset.text_new_dataset")

        cmdOK.Enabled = True

        tbTableName.Text = "D" & Now.ToString("yyyyMMddHHmmss")
        tbTableName.Enabled = True

        tbTableDescription.Text = tbTableName.Text
        lblTableDescription.Visible = True
        tbTableDescription.Visible = True

        lblTableGraphicType.Visible = False
        cbTableGraphicType.Visible = False

        lblTableDataset.Text = UpdateLanguageOfItem("unEdFrmTableDataset.lblTableDataset_Text_dataset")
        cbTableDataset.Items.Clear()

        If objDataSets.Count > 0 Then
            Dim atnI As Integer = 0
            With cbTableDataset.Items
                For atnJ As Integer = 0 To objDataSets.Count - 1
                    .Add(objDataSets(atnJ).description)
                    If objDataSets(atnJ).name.Equals("unassigned") Then atnI = atnJ
                Next
            End With
            cbTableDataset.SelectedIndex = atnI
        End If
    End Sub
    ''' <summary>
    ''' Loads the existing table's name, description, read-only feature type and current dataset. OK
    ''' is disabled when AdditionalName is empty or not a key in objTables.
    ''' </summary>
    Private Sub ActivateRenameTable()
        Me.Text = UpdateLanguageOfItem("unEdFrmTableDataset.text_rename_table")

        cmdOK.Enabled = True

        If sAdditionalName.Length > 0 AndAlso objTables.ContainsKey(sAdditionalName) Then
            tbTableName.Text = sAdditionalName
            tbTableName.Enabled = True

            tbTableDescription.Text = objTables(sAdditionalName).Description
            lblTableDescription.Visible = True
            tbTableDescription.Visible = True

            lblTableGraphicType.Visible = True
            cbTableGraphicType.Visible = True
            cbTableGraphicType.Enabled = False
            With cbTableGraphicType.Items
                .Clear()
                .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftUnknown"))
                .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftPoint"))
                .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftEdge"))
                .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftRegion"))
                .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftAnnotation"))
            End With
            ' The stored FeatureType is used as the combo index, relying on the same enum-to-item
            ' order as above.
            cbTableGraphicType.SelectedIndex = objTables(sAdditionalName).FeatureType

            lblTableDataset.Text = UpdateLanguageOfItem("unEdFrmTableDataset.lblTableDataset.Text")
            cbTableDataset.Items.Clear()
            ' Stays -1 when the table's DataSet matches no dataset name, which leaves the combo
            ' with no selection. TableData_Update then keeps the table's dataset unchanged.
            Dim atnI As Integer = -1
            If objDataSets.Count > 0 Then
                With cbTableDataset.Items
                    For atnJ As Integer = 0 To objDataSets.Count - 1
                        .Add(objDataSets(atnJ).description)
                        If String.Equals(objDataSets(atnJ).name, objTables(sAdditionalName).DataSet) Then atnI = atnJ
                    Next
                End With
            End If
            cbTableDataset.SelectedIndex = atnI
        Else
            cmdOK.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Only the description and parent can be changed here. The name box is disabled because
    ''' RenameDataset never reads it.
    ''' </summary>
    Private Sub ActivateRenameDataset()
        Me.Text = UpdateLanguageOfItem("unEdFrmTableDataset.text_rename_dataset")

        cmdOK.Enabled = True
        If sAdditionalName.Length > 0 Then
            Dim sDDName As String = String.Empty
            Dim sDescr As String = String.Empty
            Dim bExists As Boolean = False
            ' Finds the first dataset with the given name and remembers its parent and
            ' description. The name comparison is case-sensitive.
            For Each dd As structDatasets In objDataSets
                If String.Equals(dd.name, sAdditionalName) Then
                    sDDName = dd.parent
                    sDescr = dd.description
                    bExists = True
                    Exit For
                End If
            Next

            If bExists Then
                tbTableName.Text = sAdditionalName
                tbTableName.Enabled = False

                tbTableDescription.Text = sDescr
                lblTableDescription.Visible = True
                tbTableDescription.Visible = True

                lblTableGraphicType.Visible = False
                cbTableGraphicType.Visible = False

                lblTableDataset.Text = UpdateLanguageOfItem("unEdFrmTableDataset.lblTableDataset_Text_dataset")
                cbTableDataset.Items.Clear()
                ' Preselects the current parent. A dataset whose parent matches no listed name,
                ' for example a top-level one, gets no selection.
                Dim atnI1 As Integer = -1
                If objDataSets.Count > 0 Then
                    With cbTableDataset.Items
                        For atnJ As Integer = 0 To objDataSets.Count - 1
                            .Add(objDataSets(atnJ).description)
                            If String.Equals(objDataSets(atnJ).name, sDDName) Then atnI1 = atnJ
                        Next
                    End With
                End If
                cbTableDataset.SelectedIndex = atnI1
            Else
                cmdOK.Enabled = False
            End If
        Else
            cmdOK.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Proposes the source name plus a localized suffix as the copy's name. The dataset combo
    ''' starts on "unassigned", not on the source table's dataset.
    ''' </summary>
    Private Sub ActivateCopyTable()
        Me.Text = UpdateLanguageOfItem("unEdFrmTableDataset.text_table_copy")

        cmdOK.Enabled = True

        If sAdditionalName.Length > 0 AndAlso objTables.ContainsKey(sAdditionalName) Then
            tbTableName.Text = sAdditionalName & UpdateLanguageOfItem("unEdFrmTableDataset.add_copy")
            tbTableName.Enabled = True

            tbTableDescription.Text = objTables(sAdditionalName).Description
            lblTableDescription.Visible = True
            tbTableDescription.Visible = True

            lblTableGraphicType.Visible = True
            cbTableGraphicType.Visible = True
            cbTableGraphicType.Enabled = False
            With cbTableGraphicType.Items
                .Clear()
                .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftUnknown"))
                .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftPoint"))
                .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftEdge"))
                .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftRegion"))
                .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftAnnotation"))
            End With
            cbTableGraphicType.SelectedIndex = objTables(sAdditionalName).FeatureType

            lblTableDataset.Text = UpdateLanguageOfItem("unEdFrmTableDataset.lblTableDataset.Text")
            cbTableDataset.Items.Clear()
            If objDataSets.Count > 0 Then
                Dim atnI As Integer = 0
                With cbTableDataset.Items
                    For atnJ As Integer = 0 To objDataSets.Count - 1
                        .Add(objDataSets(atnJ).description)
                        If objDataSets(atnJ).name.Equals("unassigned") Then atnI = atnJ
                    Next
                End With
                cbTableDataset.SelectedIndex = atnI
            End If
        Else
            cmdOK.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Shows the fixed source name and read-only feature type. It relabels cbTableDataset and fills
    ''' it with the table's column names instead of datasets.
    ''' </summary>
    Private Sub ActivateSplitTable()
        Me.Text = UpdateLanguageOfItem("unEdFrmTableDataset.text_table_split")

        cmdOK.Enabled = True

        If sAdditionalName.Length > 0 AndAlso objTables.ContainsKey(sAdditionalName) Then
            tbTableName.Text = sAdditionalName
            tbTableName.Enabled = False

            ' The description is hidden in this mode. It is filled only to keep the control
            ' consistent, because SplitDataTable builds its own descriptions.
            tbTableDescription.Text = sAdditionalName
            lblTableDescription.Visible = False
            tbTableDescription.Visible = False

            lblTableGraphicType.Visible = True
            cbTableGraphicType.Visible = True
            cbTableGraphicType.Enabled = False
            With cbTableGraphicType.Items
                .Clear()
                .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftUnknown"))
                .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftPoint"))
                .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftEdge"))
                .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftRegion"))
                .Add(UpdateLanguageOfItem("names.unEd.TypeLib.enumFeatureType.ftAnnotation"))
            End With
            cbTableGraphicType.SelectedIndex = objTables(sAdditionalName).FeatureType

            lblTableDataset.Text = UpdateLanguageOfItem("unEdFrmTableDataset.lblTableDataset_Text_atribute")
            cbTableDataset.Items.Clear()
            If objTables(sAdditionalName).DataTable.Columns.Count > 0 Then
                With objTables(sAdditionalName).DataTable.Columns
                    With cbTableDataset.Items
                        ' Only columns of type String are offered. When the table has none, the
                        ' combo stays empty and SplitDataTable returns False without a message.
                        For Each dc As DataColumn In objTables(sAdditionalName).DataTable.Columns
                            If dc.DataType Is GetType(String) Then .Add(dc.ColumnName)
                        Next
                    End With
                End With
            End If
            If cbTableDataset.Items.Count > 0 Then cbTableDataset.SelectedIndex = 0
        Else
            cmdOK.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Validates the name, dataset and graphic type, then creates the table through
    ''' unEdFeatures.CreateNewTable. It returns True only after creation. Every refusal shows a
    ''' warning and returns False.
    ''' </summary>
    Private Function CreateNewDataTable() As Boolean
        Try
            ' The adjusted name is trimmed again because the adjustment may leave or add edge
            ' spaces. A name that ends up empty returns False without any message.
            Dim sTableName As String = AdjustTableNameColumnName(tbTableName.Text.Trim())
            sTableName = sTableName.Trim()
            If sTableName.Length > 0 Then
                ' Duplicate names are refused rather than overwritten. The key lookup follows the
                ' comparer of objTables.
                If objTables.Keys.Contains(sTableName) Then
                    sTableName = String.Format(UpdateLanguageOfItem("unEdFrmTableDataset.table_exists"), sTableName)
                    sTableName = UpdateLanguageOfItem("unEdFrmTableDataset.table_cannot_be_created") & Environment.NewLine & sTableName
                    MessageBox.Show(sTableName, UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    If cbTableDataset.SelectedIndex > -1 Then
                        ' Valid only because the Activate methods add dataset items in objDataSets
                        ' order.
                        Dim sTableDataset As String = objDataSets(cbTableDataset.SelectedIndex).name
                        If cbTableGraphicType.SelectedIndex > -1 Then
                            Dim iGraphicType As TypeLib.enumFeatureType = DirectCast(cbTableGraphicType.SelectedIndex, TypeLib.enumFeatureType)
                            unEdFeatures.CreateNewTable(sTableName, sTableDataset, iGraphicType, "")
                            Dim sTableDescription As String = tbTableDescription.Text
                            sTableDescription = sTableDescription.Trim()
                            ' A blank description keeps whatever description CreateNewTable
                            ' assigned.
                            If sTableDescription.Length > 0 Then objTables(sTableName).Description = sTableDescription
                            Return True
                        Else
                            sTableName = UpdateLanguageOfItem("unEdFrmTableDataset.graphic_type_not_set")
                            sTableName = UpdateLanguageOfItem("unEdFrmTableDataset.table_cannot_be_created") & Environment.NewLine & sTableName
                            MessageBox.Show(sTableName, UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                    Else
                        sTableName = UpdateLanguageOfItem("unEdFrmTableDataset.dataset_not_set")
                        sTableName = UpdateLanguageOfItem("unEdFrmTableDataset.table_cannot_be_created") & Environment.NewLine & sTableName
                        MessageBox.Show(sTableName, UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception is logged and falls through to return False, so the dialog stays open.
            GlobalWriteError("unEdFrmTableDataset:CreateNewDataTable", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Builds a new dataset entry and appends it to objDataSets. Unlike tables, a dataset needs a
    ''' non-blank description and a selected parent.
    ''' </summary>
    Private Function CreateNewDataset() As Boolean
        Try
            Dim sDatasetName As String = tbTableName.Text
            sDatasetName = sDatasetName.Trim()
            If sDatasetName.Length > 0 Then
                ' Spaces become underscores before the duplicate check, so "my set" is compared
                ' and stored as "my_set".
                If sDatasetName.Contains(" ") Then sDatasetName = sDatasetName.Replace(" ", "_")
                Dim bDatasetExists As Boolean = False
                For Each dsdd As structDatasets In objDataSets
                    If String.Equals(dsdd.name, sDatasetName) Then
                        ' The name variable is reused for the message text. Any later match in the
                        ' loop therefore compares against the formatted message, not the name.
                        sDatasetName = String.Format(UpdateLanguageOfItem("unEdFrmTableDataset.dataset_exists"), sDatasetName)
                        MessageBox.Show(sDatasetName, UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        bDatasetExists = True
                    End If
                Next
                If Not bDatasetExists Then
                    If cbTableDataset.SelectedIndex > -1 Then
                        Dim sTableDataset As String = objDataSets(cbTableDataset.SelectedIndex).name

                        Dim sDescription As String = tbTableDescription.Text
                        sDescription = sDescription.Trim()
                        If sDescription.Length > 0 Then
                            Dim DatasetData As New structDatasets
                            With DatasetData
                                .name = sDatasetName
                                ' The parent is stored by name, not by index, so it still refers
                                ' to the right dataset when the list order changes.
                                .parent = sTableDataset
                                .expanded = False
                                .description = sDescription
                            End With
                            objDataSets.Add(DatasetData)
                            Return True
                        Else
                            sDatasetName = UpdateLanguageOfItem("unEdFrmTableDataset.dataset_description_not_set")
                            sDatasetName = UpdateLanguageOfItem("unEdFrmTableDataset.table_cannot_be_created") & Environment.NewLine & sDatasetName
                            MessageBox.Show(sDatasetName, UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                    Else
                        sDatasetName = UpdateLanguageOfItem("unEdFrmTableDataset.dataset_not_set")
                        sDatasetName = UpdateLanguageOfItem("unEdFrmTableDataset.table_cannot_be_created") & Environment.NewLine & sDatasetName
                        MessageBox.Show(sDatasetName, UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableDataset:CreateNewDataset", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' With an unchanged or empty name, only the description and dataset are updated. Otherwise a
    ''' new table is created, filled from the old one, substituted everywhere the old name is used,
    ''' and the old name is queued for deletion.
    ''' </summary>
    Private Function RenameDataTable() As Boolean
        Try
            Dim sTableName As String = sAdditionalName
            Dim sTableDescr As String = objTables(sTableName).Description
            Dim sNewTableName As String = AdjustTableNameColumnName(tbTableName.Text.Trim())
            ' An adjusted name that is empty, for example one made only of spaces, is treated as
            ' keeping the current name.
            If sNewTableName.Length < 1 OrElse String.Equals(sNewTableName, sTableName) Then
                sNewTableName = sTableName
                TableData_Update(sNewTableName)
                Return True
            Else
                If objTables.Keys.Contains(sNewTableName) Then
                    sNewTableName = String.Format(UpdateLanguageOfItem("unEdFrmTableDataset.table_exists"), sNewTableName)
                    sNewTableName = UpdateLanguageOfItem("unEdFrmTableDataset.table_cannot_be_created") & Environment.NewLine & sNewTableName
                    MessageBox.Show(sNewTableName, UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    'vyrobit novou tabulku
                    unEdFeatures.CreateNewTable(sNewTableName, objTables(sTableName).DataSet, objTables(sTableName).FeatureType, "")
                    ' Must run before objTables.Remove, because it reads the old table through its
                    ' key.
                    objTables(sNewTableName).Copy(objTables(sTableName))
                    'refreshnout okno tabulka
                    If My.Application.OpenForms.Count > 0 Then
                        ' Each open plan window drops the old table and adds the new one, so the
                        ' window no longer holds the removed name.
                        For Each plan As unEdFrmPlan In My.Application.OpenForms.OfType(Of unEdFrmPlan)()
                            plan.TableRemove(sTableName)
                            plan.TableAdd(sNewTableName, True, False, False, False, False, "")
                        Next
                        ' Table edit windows showing the old table are re-pointed to the new name
                        ' and redrawn.
                        For Each tabulka As unEdFrmTableEdit In My.Application.OpenForms.OfType(Of unEdFrmTableEdit)()
                            If String.Equals(tabulka.TableName, sTableName) Then
                                tabulka.TableName = sNewTableName
                                tabulka.Refresh()
                            End If
                        Next
                    End If
                    'renamovat vse co ma pracovat s touto tabulkou
                    For d As Integer = 0 To objThematicMaps.Count - 1
                        ' Each thematic map item is copied out, changed and written back at the
                        ' same index, so the change is stored in the list itself.
                        If objThematicMaps(d).src_table.Equals(sTableName) Then
                            Dim tmItem As structThematicMap = objThematicMaps(d)
                            tmItem.src_table = sNewTableName
                            objThematicMaps(d) = tmItem
                        End If
                    Next
                    objTables.Remove(sTableName)
                    ' The old name is removed from the live collection and recorded in
                    ' objTablesToDelete.
                    objTablesToDelete.Add(sTableName)
                    'update
                    TableData_Update(sNewTableName)
                    Return True
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableDataset:RenameDataTable", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Applies the form's description and dataset to an existing table. A blank description or no
    ''' dataset selection leaves that property unchanged. The dataset index relies on the combo
    ''' being filled in objDataSets order.
    ''' </summary>
    Private Sub TableData_Update(table_name As String)
        Dim sTableDescription As String = tbTableDescription.Text
        sTableDescription = sTableDescription.Trim()
        If sTableDescription.Length > 0 Then objTables(table_name).Description = sTableDescription
        If cbTableDataset.SelectedIndex > -1 Then objTables(table_name).DataSet = objDataSets(cbTableDataset.SelectedIndex).name
    End Sub

    ''' <summary>
    ''' Changes the description and, when one is selected, the parent of the dataset named in
    ''' AdditionalName. It returns False when the name is not found or the description is blank.
    ''' </summary>
    Private Function RenameDataset() As Boolean
        Try
            Dim sDDName As String = sAdditionalName
            Dim iItem As Integer = -1
            ' The count is turned into the last valid index, so an empty list skips the search and
            ' iItem stays -1.
            Dim dsCount As Integer = objDataSets.Count
            If dsCount > 0 Then
                dsCount -= 1
                For atnI As Integer = 0 To dsCount
                    If String.Equals(objDataSets(atnI).name, sDDName) Then
                        iItem = atnI : Exit For
                    End If
                Next
            End If
            If iItem > -1 Then
                Dim sDescription As String = tbTableDescription.Text
                sDescription = sDescription.Trim()
                If sDescription.Length > 0 Then
                    ' The item is copied out, changed and written back by assigning it to the same
                    ' index.
                    Dim dsItem As structDatasets = objDataSets(iItem)
                    dsItem.description = sDescription
                    If cbTableDataset.SelectedIndex > -1 Then dsItem.parent = objDataSets(cbTableDataset.SelectedIndex).name
                    objDataSets(iItem) = dsItem
                    Return True
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableDataset:RenameDataset", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Copies the source table into a new one. The copy goes into the selected dataset, or the
    ''' source's dataset when nothing is selected. The form's description and dataset are applied to
    ''' the copy.
    ''' </summary>
    Private Function CopyDataTable() As Boolean
        Try
            Dim sTableName As String = sAdditionalName
            Dim sTableDescr As String = objTables(sTableName).Description
            Dim sNewTableName As String = AdjustTableNameColumnName(tbTableName.Text.Trim())
            ' When the name is empty or unchanged, no copy is made and the form values are applied
            ' to the source table itself.
            If sNewTableName.Length < 1 OrElse String.Equals(sNewTableName, sTableName) Then 'To znamena nechces kopirovat
                sNewTableName = sTableName
                TableData_Update(sNewTableName)
                Return True
            Else
                If objTables.Keys.Contains(sNewTableName) Then
                    sNewTableName = String.Format(UpdateLanguageOfItem("unEdFrmTableDataset.table_exists"), sNewTableName)
                    sNewTableName = UpdateLanguageOfItem("unEdFrmTableDataset.table_cannot_be_created") & Environment.NewLine & sNewTableName
                    MessageBox.Show(sNewTableName, UpdateLanguageOfItem("message.error"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    'vyrobit novou tabulku
                    If cbTableDataset.SelectedIndex > -1 Then
                        unEdFeatures.CreateNewTable(sNewTableName, objDataSets(cbTableDataset.SelectedIndex).name, objTables(sTableName).FeatureType, "")
                    Else
                        unEdFeatures.CreateNewTable(sNewTableName, objTables(sTableName).DataSet, objTables(sTableName).FeatureType, "")
                    End If
                    'nakopirit tabulku
                    objTables(sNewTableName).Copy(objTables(sTableName))
                    'update
                    TableData_Update(sNewTableName)
                    ' Lets the caller read the created table's name through AdditionalName after
                    ' the dialog closes with OK.
                    sAdditionalName = sNewTableName
                    Return True
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableDataset:CopyDataTable", ex, "", "unEd")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Creates one new table for each distinct value of the chosen string column. Each new table
    ''' receives the rows with that value, the source's graphics settings, style and dataset. The
    ''' source table stays unchanged.
    ''' </summary>
    Private Function SplitDataTable() As Boolean
        Try
            Dim sTableName As String = sAdditionalName
            If cbTableDataset.SelectedIndex > -1 Then
                Dim sRozfiknout As String = cbTableDataset.SelectedItem.ToString
                ' ToTable with distinct set to True returns one row per distinct value of that
                ' single column. The values are taken from the source's DefaultView.
                Dim tbl As DataTable = objTables(sTableName).DataTable.DefaultView.ToTable(True, sRozfiknout)
                If tbl.Rows.Count > 0 Then
                    Dim aHodnoty As New List(Of String)
                    For Each dr As DataRow In tbl.Rows
                        aHodnoty.Add(dr.Item(sRozfiknout).ToString)
                    Next
                    Dim drFiltered() As DataRow = Nothing
                    For atnK As Integer = 0 To aHodnoty.Count - 1
                        ' The table name is derived from the value itself, after trimming and
                        ' AdjustTableNameColumnName.
                        Dim sTableNameNew As String = AdjustTableNameColumnName(aHodnoty(atnK).Trim())
                        'vyrobit novou tabulku
                        unEdFeatures.CreateNewTable(sTableNameNew, objTables(sTableName).DataSet, objTables(sTableName).FeatureType, "")
                        'nakopirit data
                        sTableNameNew = objTables.Keys.Last
                        ' Clone copies only the schema, so the new table starts empty with the
                        ' source's columns.
                        objTables(sTableNameNew).SetDataTable(objTables(sTableName).DataTable.Clone)
                        ' Builds a filter such as [Type]='O''Neil'. Backslash and ] are escaped
                        ' inside the bracketed column name, and single quotes in the value are
                        ' doubled.
                        drFiltered = objTables(sTableName).DataTable.Select(String.Format("[{0}]='{1}'", sRozfiknout.Replace("\", "\\").Replace("]", "\]"), aHodnoty.Item(atnK).Replace("'", "''")))
                        If Not drFiltered Is Nothing AndAlso drFiltered.Count > 0 Then
                            For atnJ As Integer = 0 To drFiltered.Count - 1
                                ' ImportRow keeps the row's values and RowState.
                                objTables(sTableNameNew).DataTable.ImportRow(drFiltered(atnJ))
                            Next
                        End If
                        'atributy
                        objTables(sTableNameNew).RegenerateGraphicsFromDataTable()
                        objTables(sTableNameNew).ExtendsRefresh()
                        objTables(sTableNameNew).DefaultStyle.Copy(objTables(sTableName).DefaultStyle)
                        ' The description records the split column and value, for example "A:
                        ' Type=road".
                        objTables(sTableNameNew).Description = String.Format("A: {0}={1}", sRozfiknout, aHodnoty.Item(atnK))
                        ' Every new table joins the source's dataset, whichever dataset
                        ' CreateNewTable gave it.
                        objTables(sTableNameNew).DataSet = objTables(sTableName).DataSet
                    Next
                    ' True is returned once every distinct value has been processed. A column with
                    ' no rows returns False.
                    Return True
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmTableDataset:SplitDataTable", ex, "", "unEd")
        End Try
        Return False
    End Function
End Class
