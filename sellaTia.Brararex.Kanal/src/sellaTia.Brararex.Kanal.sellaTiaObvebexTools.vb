' Provides a tools dialog whose Apply button runs one editing routine over the network data,
' chosen by the selected tab and the checked radio button, while redrawing is suspended through
' sellaTiaService.GlobalStopRedrawing. The regeneration routines walk the pipe features of the
' "k_usek" table and rebuild the catalog tables "c_profil_nazev", "c_material" and "c_stoka". They
' enable rows that are referenced and append rows for values not yet present through the InsertNew
' helpers, which number each row with GetAutoincrementUniqueInt32. NodeInvertRegeneration instead
' lowers each node's invert in "k_uzel" to the lowest end level of its connected pipes. Every
' routine shown reads its tables through sellaTiaService.Table, edits them, assigns them back,
' reports through the status and progress bars, and logs any exception with GlobalWriteError.
Imports sellaTia

Partial Friend Class sellaTiaObvebexTools
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Dispatches to one routine only: the selected tab is compared by reference with each tab
    ''' page, and within it the first checked radio button in the ElseIf chain wins. Redrawing is
    ''' switched off for the whole run so the view is not repainted after each feature change. It is
    ''' then restored, the property grid refreshed and the view redrawn once. If nothing on the tab
    ''' is checked, only these refresh steps run.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click

        sellaTiaService.GlobalStopRedrawing = True
        If tcTab.SelectedTab Is tpRegFunc Then
            If rbProfileRegenerationByProfileName.Checked = True Then
                ProfileRegenerationByProfileName()
            ElseIf rbMaterialRegeneration.Checked = True Then
                MaterialRegeneration()
            ElseIf rbSewerNameRegeneration.Checked = True Then
                SewerNameRegeneration()
            ElseIf rbNodeInvertRegeneration.Checked = True Then
                NodeInvertRegeneration()
            ElseIf rbPipeLevelAndNodeInvertRegeneration.Checked = True Then
                PipeLevelAndNodeInvertRegeneration()
            ElseIf rbPipeLevelByConnectedStructureInvert.Checked = True Then
                PipeLevelByConnectedStructureInvert()
            ElseIf rbCatchmentAssignmentToDwnstrNodeOfLastPipeBySuptype.Checked = True Then
                ' Both last-pipe options share one routine, with False passed for the downstream
                ' option and True for the upstream one; the closest-node pair below follows the
                ' same pattern, passing True for the subtype variant.
                CatchmentAssignmentToNodeOfPipeBySuptype(False)
            ElseIf rbCatchmentAssignmentToUpstrNodeOfLastPipeBySuptype.Checked = True Then
                CatchmentAssignmentToNodeOfPipeBySuptype(True)
            ElseIf rbCatchmentAssignmentToClosestNodeBySubtype.Checked = True Then
                CatchmentAssignmentToClosestNode(True)
            ElseIf rbCatchmentAssignmentToClosestNode.Checked = True Then
                CatchmentAssignmentToClosestNode(False)
            ElseIf rbCatchmentAssignmentCrossingPipesBySubtype.Checked = True Then
                CatchmentAssignmentCrossingPipesBySubtype()
            ElseIf rbCatchmentAssignmentPipeByManhole.Checked = True Then
                CatchmentAssignmentPipeByManhole()
            ElseIf rbNodeInflow.Checked = True Then
                NodeInflowAssignmentToClosestNode()
            ElseIf rbNetworkTypeFromPipeToNode.Checked = True Then
                NetworkTypeFromPipeToNode()
            ElseIf rbNetworkTypeFromNodeToCatchment.Checked = True Then
                NetworkTypeFromNodeToCatchment()
            ElseIf rbHouseConnectionToNodeToConnection.Checked = True Then
                HouseConnectionToNodeToConnection()
            End If
        ElseIf tcTab.SelectedTab Is tpFillFunc Then
            If rbAddGeometryToObjects.Checked = True Then
                AddGeometryToObjects()
            ElseIf rbAddPumpCurve.Checked = True Then
                AddPumpCurve()
            ElseIf rbAddPumpLevels.Checked = True Then
                AddPumpLevels()
            ElseIf rbAddWeirCurve.Checked = True Then
                AddWeirCurve()
            ElseIf rbAddWeirCrestData.Checked = True Then
                AddWeirCrestData()
            ElseIf rbAddNodeWidthByPipeProfile.Checked = True Then
                AddNodeWidthByPipeProfile()
            ElseIf rbAddElevationHouseConnection.Checked = True Then
                AddElevationHouseConnection()
            ElseIf rbAddRiders.Checked = True Then
                AddRiders()
            ElseIf rbAddFictiveRetentionTank.Checked = True Then
                AddFictiveRetentionTank()
            End If
        ElseIf tcTab.SelectedTab Is tpSelectionTools Then
            If rbChangeSelectedPipesDirection.Checked = True Then
                ChangeSelectedPipesDirection()
            ElseIf rbChangeSelectedPipesSetLength.Checked = True Then
                ChangeSelectedPipesSetLength()
            ElseIf rbSwapSelectedPipesConnections.Checked = True Then
                SwapSelectedPipesConnections()
            ElseIf rbSelectionShowLongProfile.Checked = True Then
                ' Only indexes 0 and 1 lead anywhere; with any other index, including -1 when the
                ' combo box has no selection, this option does nothing.
                If cbSelectionShowLongProfile.SelectedIndex = 0 Then
                    sellaTiaObvebexLongitudinalSection.ShowLongProfileOfSelection()
                ElseIf cbSelectionShowLongProfile.SelectedIndex = 1 Then
                    ShowLongProfileOfSelectionInWinplanModule()
                End If
            ElseIf rbShowTableLongProfileOfSelection.Checked = True Then
                ShowTableLongProfileOfSelection()
            ElseIf rbShowWaterLevelTableLongProfileOfSelection.Checked = True Then
                ShowWaterLevelTableLongProfileOfSelection()
            ElseIf rbSelectionTableOfCharacteristic.Checked = True Then
                ShowTableOfCharacteristic()
            ElseIf rbSelectedPipesCutByNodeInDistance.Checked = True Then
                CutSelectedPipesByNodeInDistance()
            ElseIf rbSelectedPipesCutByNodeInVertexes.Checked = True Then
                ' CutSelectedPipesByNodeInVertexes serves two options that differ only in the
                ' Boolean flag: False here, True for rbSelectedPipesCutInVertexes.
                CutSelectedPipesByNodeInVertexes(False)
            ElseIf rbSelectedPipesCutInVertexes.Checked = True Then
                CutSelectedPipesByNodeInVertexes(True)
            ElseIf rbFromSelectedManholesAddHouseConnection.Checked = True Then
                FromSelectedManholesAddHouseConnection()
            End If
        ElseIf tcTab.SelectedTab Is tpAutoCSO Then
            AutoCSOCreation()
        ElseIf tcTab.SelectedTab Is tpSimplification Then
            PipeSimplification()
        End If

        ' Reached after the chosen routine returns; the routines shown in this class catch their
        ' own exceptions, so redrawing is switched back on after them.
        sellaTiaService.GlobalStopRedrawing = False
        sellaTiaService.UpdatePropertyGrid()
        sellaTiaService.Redraw()

    End Sub

    ''' <summary>
    ''' Closes the dialog with a Cancel result without running any tool; changes already made by
    ''' Apply are not undone here.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    ''' <summary>
    ''' Lets the user pick the rider material from the "c_material" catalog, listed by its "nazev"
    ''' column, and writes the chosen name into txtRiderMaterial.
    ''' </summary>
    Private Sub btnRiderMaterial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRiderMaterial.Click

        Dim frmList As New sellaTia.Common.sellaTiaList
        frmList.Text = sellaTiaObvebexMain.UpdateLanguageOfTextItem("list_of_materials")
        frmList.ListAllFeatures("c_material", "nazev")
        ' Preselects the current entry so the list opens on it; an empty text box skips this.
        If Me.txtRiderMaterial.Text.Length > 0 Then
            frmList.SetSelectedByListedText(Me.txtRiderMaterial.Text)
        End If
        frmList.ShowDialog(Me)
        If frmList.DialogResult = System.Windows.Forms.DialogResult.OK Then
            ' The selected index is used directly as a row position in the "c_material" DataTable,
            ' so the order produced by ListAllFeatures must match the table's row order. An index
            ' of -1 means nothing was picked and leaves the text unchanged.
            If frmList.SelectedIndex > -1 Then
                Me.txtRiderMaterial.Text = sellaTiaService.Table("c_material").DataTable.Rows(frmList.SelectedIndex).Item("nazev").ToString
            End If
        End If

        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
        ' explicitly here.
        frmList.Close()
        frmList.Dispose()

    End Sub

    ''' <summary>
    ''' Each CheckedChanged handler below fires both when its radio button is checked and when it is
    ''' cleared, so the option's inputs are enabled while it is chosen and disabled as soon as
    ''' another option is picked.
    ''' </summary>
    Private Sub rbAddElevationHouseConnection_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAddElevationHouseConnection.CheckedChanged

        txtHCMinSlope.Enabled = rbAddElevationHouseConnection.Checked
        txtHCDefaultDN.Enabled = rbAddElevationHouseConnection.Checked

    End Sub

    Private Sub rbChangeSelectedPipesSetLength_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbChangeSelectedPipesSetLength.CheckedChanged

        txtChangeSelectedPipesSetLength.Enabled = rbChangeSelectedPipesSetLength.Checked

    End Sub

    Private Sub rbSwapSelectedPipesConnections_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSwapSelectedPipesConnections.CheckedChanged

        cbSwapSelectedPipesConnections.Enabled = rbSwapSelectedPipesConnections.Checked

    End Sub

    Private Sub rbSelectionShowLongProfile_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSelectionShowLongProfile.CheckedChanged

        cbSelectionShowLongProfile.Enabled = rbSelectionShowLongProfile.Checked

    End Sub

    Private Sub rbSelectedPipesCutByNodeInDistance_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSelectedPipesCutByNodeInDistance.CheckedChanged

        txtSelectedPipesCutByNodeInDistance.Enabled = rbSelectedPipesCutByNodeInDistance.Checked

    End Sub

    Private Sub rbSelectedPipesCutInVertexes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSelectedPipesCutInVertexes.CheckedChanged

        chkSelectedPipesCutInVertexes.Enabled = rbSelectedPipesCutInVertexes.Checked
        txtSelectedPipesCutInVertexes.Enabled = rbSelectedPipesCutInVertexes.Checked

    End Sub

    Private Sub rbFromSelectedManholesAddHouseConnection_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbFromSelectedManholesAddHouseConnection.CheckedChanged

        chkFromSelectedManholesAddHouseConnection.Enabled = rbFromSelectedManholesAddHouseConnection.Checked
        txtFromSelectedManholesAddHouseConnection_MaxDist.Enabled = rbFromSelectedManholesAddHouseConnection.Checked
        txtFromSelectedManholesAddHouseConnection_MaxDepth.Enabled = rbFromSelectedManholesAddHouseConnection.Checked
        txtFromSelectedManholesAddHouseConnection_MaxHeight.Enabled = rbFromSelectedManholesAddHouseConnection.Checked

    End Sub

    Private Sub rbAddRiders_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAddRiders.CheckedChanged

        txtRidersMinDepth.Enabled = rbAddRiders.Checked
        txtRidersMinSlope.Enabled = rbAddRiders.Checked
        txtRiderDN.Enabled = rbAddRiders.Checked
        txtRiderMaterial.Enabled = rbAddRiders.Checked
        btnRiderMaterial.Enabled = rbAddRiders.Checked

    End Sub

    ''' <summary>
    ''' The logic is reversed here: while the overflow is set to match the inflow, the separate
    ''' shape, width and height inputs and their labels are disabled.
    ''' </summary>
    Private Sub cbCSOAutoOverflowShapeEqualToInflow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCSOAutoOverflowShapeEqualToInflow.CheckedChanged

        lblCSOAutoOverflowShape.Enabled = Not cbCSOAutoOverflowShapeEqualToInflow.Checked
        cbCSOAutoOverflowShape.Enabled = Not cbCSOAutoOverflowShapeEqualToInflow.Checked
        lblCSOAutoOverflowWidth.Enabled = Not cbCSOAutoOverflowShapeEqualToInflow.Checked
        tbCSOAutoOverflowWidth.Enabled = Not cbCSOAutoOverflowShapeEqualToInflow.Checked
        lblCSOAutoOverflowHeight.Enabled = Not cbCSOAutoOverflowShapeEqualToInflow.Checked
        tbCSOAutoOverflowHeight.Enabled = Not cbCSOAutoOverflowShapeEqualToInflow.Checked

    End Sub

    ''' <summary>
    ''' Rebuilds each pipe's profile type, name, width and height from its profile name, in this
    ''' order of precedence: no name, a name known to IsInProfileList, a name already in
    ''' "c_profil_nazev", and finally a name parsed into numbers. A width or height written as
    ''' Integer.MaxValue marks that dimension as unknown, and type -1 marks a missing name.
    ''' </summary>
    Private Sub ProfileRegenerationByProfileName()

        Try
            sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_restoring_pipe_profiles"))
            sellaTiaService.StartProgress()

            'profil
            Dim sTableK_usek As sellaTia.TypeLib.IFeatureTable = Nothing
            Dim sTableC_profil_nazev As sellaTia.TypeLib.IFeatureTable = Nothing
            sTableK_usek = sellaTiaService.Table("k_usek")
            sTableC_profil_nazev = sellaTiaService.Table("c_profil_nazev")
            ' An empty "k_usek" skips the loop, but the tables are still assigned back and the
            ' finished status is still shown.
            If sTableK_usek.Features.Count > 0 Then
                Dim profileName As String
                ' Any of these strings splits the name, including a lowercase x and a space, so
                ' "800x600" and "800 600" give the same two numbers.
                Dim seps() As String = {"DN", "OBD", "RECT", "*", "/", "\", "x", " "}
                Dim dataRows() As DataRow
                Dim vals() As String
                Dim n As Integer
                Dim m As Integer
                Dim i As Integer
                Dim a As Integer
                Dim v, h As Double
                Dim i_MaxRecord As Integer = sTableK_usek.Features.Count - 1
                Dim i_ProgressValue As Integer = 0
                For a = 0 To i_MaxRecord
                    ' Percentage of features handled so far; for example, with 200 features, index
                    ' 50 gives CInt(100 * 50 / 200) = 25.
                    i_ProgressValue = CInt(100 * a / (i_MaxRecord + 1))
                    sellaTiaService.ProgressValue(i_ProgressValue)

                    Dim oFeature As sellaTia.TypeLib.IFeature = sTableK_usek.Features.Item(a)
                    ' A missing feature slot is skipped rather than ending the run.
                    If oFeature Is Nothing Then Continue For

                    profileName = GetPipeProfileName(oFeature)
                    If profileName.Length < 1 Then
                        ' neni definovano jmeno profilu
                        SetPipeProfileType(oFeature, -1)
                        ' Integer.MaxValue stands for an unknown dimension here, as it does for
                        ' levels in NodeInvertRegeneration.
                        SetPipeProfileWidth(oFeature, Integer.MaxValue)
                        SetPipeProfileHeight(oFeature, Integer.MaxValue)
                    ElseIf IsInProfileList(profileName, n, v, h) = True Then
                        ' obsahuje predefinovany profil ze seznamu znamych profilu
                        SetPipeProfileType(oFeature, n)
                        ' IsInProfileList returns the profile number, width and height through its
                        ' ByRef arguments n, v and h, and these overwrite the pipe's type and
                        ' dimensions.
                        SetPipeProfileName(oFeature, profileName)
                        SetPipeProfileWidth(oFeature, v * 1)
                        SetPipeProfileHeight(oFeature, h * 1)
                    Else
                        ' Exact match on the catalog name; single quotes are doubled because
                        ' DataTable.Select takes a filter expression in which a quote ends the
                        ' string literal.
                        dataRows = sTableC_profil_nazev.DataTable.Select(String.Format("nazev='{0}'", profileName.Replace("'", "''")))
                        If dataRows.Length > 0 Then
                            ' uz byl vlozen do ciselniku
                            dataRows(0)("ENABLED") = True
                            ' A catalogued name gets type 0, with the row's "sirka" and "vyska" as
                            ' width and height and DBNull becoming the unknown marker; the row is
                            ' also marked ENABLED.
                            SetPipeProfileType(oFeature, 0)
                            If dataRows(0)("sirka").GetType IsNot GetType(System.DBNull) Then
                                SetPipeProfileWidth(oFeature, dataRows(0)("sirka"))
                            Else
                                SetPipeProfileWidth(oFeature, Integer.MaxValue)
                            End If
                            If dataRows(0)("vyska").GetType IsNot GetType(System.DBNull) Then
                                SetPipeProfileHeight(oFeature, dataRows(0)("vyska"))
                            Else
                                SetPipeProfileHeight(oFeature, Integer.MaxValue)
                            End If
                        Else
                            ' je potreba zanest zaznam do ciselniku profilu
                            vals = profileName.Split(seps, StringSplitOptions.RemoveEmptyEntries)
                            ' For example, "OBD1000/500" splits into "1000" and "500", and "DN300"
                            ' into "300". A name with no separator stays one piece; if that piece
                            ' is not an integer, the pipe is left unchanged and nothing is
                            ' catalogued.
                            If vals.Length > 0 Then
                                If vals.Length = 1 Then
                                    ' zadny nazev neobsahuje
                                    If Integer.TryParse(vals(0), m) = False Then m = -1
                                    ' A single integer becomes type 1, with the name rewritten in
                                    ' DN form: "300" or "DN300" both become "DN300", with width
                                    ' and height 300 / 1000 = 0.3.
                                    If m <> -1 Then
                                        SetPipeProfileType(oFeature, 1)
                                        SetPipeProfileName(oFeature, String.Format("DN{0}", m))
                                        SetPipeProfileWidth(oFeature, m / 1000)
                                        SetPipeProfileHeight(oFeature, m / 1000)
                                    End If
                                Else
                                    ' Scans adjacent pairs and uses the first pair where both
                                    ' pieces parse as integers, taking them as width and then
                                    ' height; if no pair does, the pipe keeps its old type and
                                    ' dimensions.
                                    For n = 0 To vals.Length - 2
                                        ' v nazvu uz je predpokladan sirka a vyska 1000 * 500
                                        If Integer.TryParse(vals(n), i) = False Then i = -1
                                        If Integer.TryParse(vals(n + 1), m) = False Then m = -1
                                        If m <> -1 AndAlso i <> -1 Then
                                            ' Both numbers are divided by 1000 before storing, so
                                            ' "OBD1000/500" gives width 1.0 and height 0.5.
                                            SetPipeProfileWidth(oFeature, i / 1000)
                                            SetPipeProfileHeight(oFeature, m / 1000)
                                            ' The type is chosen by exact Double equality between
                                            ' the width and a multiple of the height: a width of
                                            ' two thirds of the height gives type 2.
                                            If i = m * (2 / 3) Then
                                                SetPipeProfileType(oFeature, 2)

                                            ElseIf i = m * 1.5772870662460567 Then
                                                SetPipeProfileType(oFeature, 3)

                                            ElseIf profileName.Contains("OBD") OrElse profileName.Contains("RECT") Then
                                                ' When neither ratio matches, the literal "OBD" or
                                                ' "RECT" in the name gives type 4; for
                                                ' "OBD1000/500", neither 500 * 2 / 3 nor 500 times
                                                ' the factor equals 1000, so it lands here.
                                                SetPipeProfileType(oFeature, 4)

                                            Else
                                                ' kvuli typum - neni pravouhly, kulaty ani vejcovy -
                                                ' bude to nejspise jen obdelnik u ktereho staci predefinovat 
                                                ' sirku a vysku.. viz nize
                                                SetPipeProfileType(oFeature, 0)
                                                ' Otherwise the pipe gets type 0 and the catalog is
                                                ' searched by size instead of by name, using the
                                                ' width and height just computed.
                                                v = i / 1000
                                                h = m / 1000

                                                ' Sorting by OBJECTID makes the lowest-numbered row
                                                ' of that size the one reused.
                                                dataRows = sTableC_profil_nazev.DataTable.Select(String.Format("sirka={0} and vyska={1}", GetSQLFormOfNumber(v), GetSQLFormOfNumber(h)), "OBJECTID")
                                                ' A new size adds a row whose name and description
                                                ' are both the pipe's own name, so later pipes with
                                                ' that name are found by the name lookup above; the
                                                ' pipe keeps its name.
                                                If dataRows.Length = 0 Then
                                                    ' zaznam neni vlozen v ciselniku
                                                    InsertNewProfile(sTableC_profil_nazev, profileName, profileName, v, h)
                                                Else
                                                    ' uz byl vlozen do ciselniku
                                                    dataRows(0)("ENABLED") = True
                                                    ' An existing row of the same size renames the pipe
                                                    ' to that row's name.
                                                    SetPipeProfileName(oFeature, dataRows(0)("nazev").ToString)
                                                End If
                                            End If
                                            ' Stops after the first usable pair; any later numbers
                                            ' in the name are ignored.
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                            dataRows = Nothing
                        End If

                    End If

                Next
            End If
            ' The edited tables are assigned back through sellaTiaService.Table after the loop; an
            ' exception inside the loop jumps to the Catch and skips this step.
            sellaTiaService.Table("k_usek") = sTableK_usek
            sellaTiaService.Table("c_profil_nazev") = sTableC_profil_nazev
            sTableK_usek = Nothing
            sTableC_profil_nazev = Nothing

        Catch ex As Exception
            ' An exception ends the whole run at the failing pipe and leaves later pipes
            ' untouched, while the Finally still closes the progress bar and shows the finished
            ' status.
            GlobalWriteError("sellaTiaObvebexTools:ProfileRegenerationByProfileName", ex)

        Finally
            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_pipe_profiles_restored"))

        End Try

    End Sub

    ''' <summary>
    ''' Appends one enabled, unselected row to the profile catalog, numbered with
    ''' GetAutoincrementUniqueInt32 over the "OBJECTID" column; a failure is logged and the row is
    ''' not added.
    ''' </summary>
    Private Sub InsertNewProfile(ByRef sTableProfil As sellaTia.TypeLib.IFeatureTable, ByVal nazev As String, ByVal popis As String, ByVal sirka As Double, ByVal vyska As Double)

        Try
            Dim dataRow As DataRow = sTableProfil.DataTable.NewRow
            dataRow("OBJECTID") = GetAutoincrementUniqueInt32(sTableProfil.DataTable, "OBJECTID")
            dataRow("nazev") = nazev
            dataRow("popis") = popis
            dataRow("sirka") = sirka
            dataRow("vyska") = vyska
            dataRow("ENABLED") = True
            dataRow("SELECTED") = False
            sTableProfil.DataTable.Rows.Add(dataRow)
            dataRow = Nothing

        Catch ex As Exception
            GlobalWriteError("sellaTiaImportMUP:InsertNewProfile", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Matches each pipe's trimmed material name against "c_material", first by catalog name with
    ''' asterisks and spaces removed from the catalog side, then by a two-character code, and
    ''' appends a catalog row when neither matches. An empty name is replaced on the pipe by a fixed
    ''' placeholder name.
    ''' </summary>
    Private Sub MaterialRegeneration()

        Try
            sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_restoring_materials"))
            sellaTiaService.StartProgress()

            'material
            Dim sTableK_usek As sellaTia.TypeLib.IFeatureTable = Nothing
            sTableK_usek = sellaTiaService.Table("k_usek")
            Dim sTableC_Material As sellaTia.TypeLib.IFeatureTable = Nothing
            sTableC_Material = sellaTiaService.Table("c_material")
            If sTableK_usek.Features.Count > 0 Then
                Dim materialName As String
                ' The LINQ queries below are deferred, so Count and the index each run the query
                ' again against the current table, which includes rows inserted for earlier pipes.
                Dim dataRows As EnumerableRowCollection(Of DataRow)
                Dim n As Integer
                Dim i_MaxRecord As Integer = sTableK_usek.Features.Count - 1
                Dim i_ProgressValue As Integer = 0
                For n = 0 To i_MaxRecord
                    i_ProgressValue = CInt(100 * n / (i_MaxRecord + 1))
                    sellaTiaService.ProgressValue(i_ProgressValue)

                    Dim oFeature As sellaTia.TypeLib.IFeature = sTableK_usek.Features.Item(n)
                    If oFeature Is Nothing Then Continue For

                    materialName = GetPipeMaterialName(oFeature)
                    ' Trimming matters because the comparison below strips spaces only from the
                    ' catalog names, never from this value.
                    materialName = materialName.Trim
                    If materialName.Length < 1 Then
                        ' neni definovano jmeno materialu
                        SetPipeMaterialName(oFeature, "nedefinováno")
                    Else
                        ' je potreba zanest zaznam do ciselniku materialu

                        dataRows = (From row In sTableC_Material.DataTable _
                                   Where row.Field(Of String)("nazev").Replace("*", "").Replace(" ", "") = materialName _
                                   Select row)
                        ' For example, a catalog name "PVC *" reduces to "PVC" and matches a pipe
                        ' named "PVC"; the row is then enabled and its "nazev" overwritten with
                        ' the reduced form, so pipe and catalog agree.
                        If dataRows.Count > 0 Then
                            dataRows(0).Item("ENABLED") = True
                            dataRows(0).Item("nazev") = materialName
                        Else
                            ' The code is the first two characters, so "PVC150" looks up "PV". A
                            ' one-character name is used whole as its code.
                            dataRows = (From row In sTableC_Material.DataTable _
                                        Where row.Field(Of String)("znacka") = materialName.Substring(0, Math.Min(2, materialName.Length)) _
                                        Select row)
                            If dataRows.Count > 0 Then
                                dataRows(0).Item("ENABLED") = True
                                ' When matched by code, the pipe takes the catalog row's full
                                ' name.
                                SetPipeMaterialName(oFeature, dataRows(0)("nazev").ToString)
                            Else
                                ' A new material gets fixed default k and n values, its own name
                                ' as "nazev" and its first two characters as "znacka". Because the
                                ' pipe already carries that name, it is not rewritten, and a later
                                ' pipe with the same name matches the first query.
                                Dim k As Double = 0.0025
                                Dim n_ As Double = 0.014
                                InsertNewMaterial(sTableC_Material, materialName, materialName.Substring(0, Math.Min(2, materialName.Length)), k, n_)
                            End If
                            dataRows = Nothing
                        End If
                    End If
                Next
            End If
            sellaTiaService.Table("k_usek") = sTableK_usek
            sellaTiaService.Table("c_material") = sTableC_Material
            sTableK_usek = Nothing
            sTableC_Material = Nothing

        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexTools:MaterialRegeneration", ex)

        Finally
            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_pipe_materials_restored"))

        End Try

    End Sub

    ''' <summary>
    ''' Appends one enabled, unselected material row with the given name, code, k and n under the
    ''' next OBJECTID; errors are logged and swallowed.
    ''' </summary>
    Private Sub InsertNewMaterial(ByRef sTableMaterial As sellaTia.TypeLib.IFeatureTable, ByVal nazev As String, ByVal znacka As String, ByVal k As Double, ByVal n As Double)

        Try
            Dim dataRow As DataRow = sTableMaterial.DataTable.NewRow
            dataRow("OBJECTID") = GetAutoincrementUniqueInt32(sTableMaterial.DataTable, "OBJECTID")
            dataRow("nazev") = nazev
            dataRow("znacka") = znacka
            dataRow("k") = k
            dataRow("n") = n
            dataRow("ENABLED") = True
            dataRow("SELECTED") = False
            sTableMaterial.DataTable.Rows.Add(dataRow)
            dataRow = Nothing

        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexTools:InsertNewMaterial", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Ensures that every non-empty sewer name used on a pipe has an enabled row in "c_stoka",
    ''' adding missing names with the name also as the description; the pipe features themselves are
    ''' not changed.
    ''' </summary>
    Private Sub SewerNameRegeneration()

        Try
            sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_restoring_sewer_pipeline_names"))
            sellaTiaService.StartProgress()

            ' sewer
            Dim sTableK_usek As sellaTia.TypeLib.IFeatureTable = sellaTiaService.Table("k_usek")
            Dim sTableC_sewer As sellaTia.TypeLib.IFeatureTable = sellaTiaService.Table("c_stoka")
            If sTableK_usek.Features.Count > 0 Then
                Dim sewerName As String
                Dim dataRows() As DataRow
                Dim n As Integer
                Dim i_MaxRecord As Integer = sTableK_usek.Features.Count - 1
                Dim i_ProgressValue As Integer = 0
                For n = 0 To i_MaxRecord
                    i_ProgressValue = CInt(100 * n / (i_MaxRecord + 1))
                    sellaTiaService.ProgressValue(i_ProgressValue)
                    ' Pipes are read by row position in the "k_usek" DataTable while the loop
                    ' bound comes from Features.Count, so the two counts must agree; a DBNull in
                    ' "c_stoka" skips the pipe.
                    If sTableK_usek.DataTable.Rows(n).Item("c_stoka").GetType IsNot GetType(System.DBNull) Then
                        sewerName = sTableK_usek.DataTable.Rows(n).Item("c_stoka").ToString
                        sewerName = sewerName.Trim
                        If sewerName.Length > 0 Then
                            ' The first row with the name is enabled, and an unmatched name is
                            ' inserted, so a repeated name on a later pipe finds that row instead
                            ' of adding another.
                            dataRows = sTableC_sewer.DataTable.Select(String.Format("nazev='{0}'", sewerName.Replace("'", "''")))
                            If dataRows.Count > 0 Then
                                dataRows(0)("ENABLED") = True
                            Else
                                InsertNewSewer(sTableC_sewer, sewerName, sewerName)
                            End If
                        End If
                    End If
                Next
            End If
            sellaTiaService.Table("k_usek") = sTableK_usek
            sellaTiaService.Table("c_stoka") = sTableC_sewer
            sTableK_usek = Nothing
            sTableC_sewer = Nothing

        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexTools:SewerNameRegeneration", ex)

        Finally
            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_sewer_pipeline_names_restored"))

        End Try

    End Sub

    ''' <summary>
    ''' Appends one enabled, unselected row to the sewer catalog under the next OBJECTID from
    ''' GetAutoincrementUniqueInt32, and logs and swallows any error.
    ''' </summary>
    Private Sub InsertNewSewer(ByRef sTableStoka As sellaTia.TypeLib.IFeatureTable, ByVal nazev As String, ByVal popis As String)

        Try
            Dim dataRow As DataRow = sTableStoka.DataTable.NewRow
            dataRow("OBJECTID") = GetAutoincrementUniqueInt32(sTableStoka.DataTable, "OBJECTID")
            dataRow("nazev") = nazev
            dataRow("popis") = popis
            dataRow("ENABLED") = True
            dataRow("SELECTED") = False
            sTableStoka.DataTable.Rows.Add(dataRow)
            dataRow = Nothing

        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexTools:InsertNewSewer", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Sets each node's invert to the lowest end level of its connected pipes when that is lower
    ''' than the stored invert or the stored one is unknown. For example, a stored 250.40, an
    ''' outgoing pipe starting at 250.10 and an incoming pipe ending at 250.30 give 250.10; a stored
    ''' 250.00 would stay.
    ''' </summary>
    Private Sub NodeInvertRegeneration()
        Dim existingLevel As Double
        Dim minLevel As Double
        Dim newLevel As Double
        Dim sTableK_uzel As sellaTia.TypeLib.IFeatureTable
        Dim oFeatures As List(Of sellaTia.TypeLib.IFeature)
        Dim i_ProgressValue As Integer = 0
        Dim i As Integer
        Dim i_MaxRecord As Integer
        Dim j As Integer
        Dim oFeature As sellaTia.TypeLib.IFeature
        Dim oPipes As List(Of sellaTia.TypeLib.IFeature)

        Try
            sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_filling_manhole_invert"))
            sellaTiaService.StartProgress()
            ' whereClause first holds the prompt text and is then replaced by the filter: Yes
            ' limits the run to selected nodes, and No takes every enabled node.
            Dim whereClause As String = sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_for_selected_manholes_only")
            If MessageBox.Show(whereClause, sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                whereClause = "ENABLED = True AND SELECTED = True"
            Else
                whereClause = "ENABLED = True"
            End If

            sTableK_uzel = sellaTiaService.Table("k_uzel")
            oFeatures = sTableK_uzel.SelectFeatures(whereClause)
            If Not oFeatures Is Nothing AndAlso oFeatures.Count > 0 Then

                i_MaxRecord = oFeatures.Count - 1
                i_ProgressValue = 0
                For i = 0 To i_MaxRecord
                    i_ProgressValue = CInt(100 * i / (i_MaxRecord + 1))
                    sellaTiaService.ProgressValue(i_ProgressValue)

                    oFeature = oFeatures.Item(i)
                    If oFeature Is Nothing Then Continue For

                    ' Double.MaxValue means no pipe level has been found yet; a pipe level of
                    ' Integer.MaxValue counts as unknown and is ignored.
                    minLevel = Double.MaxValue
                    existingLevel = GetNodeInvertLevel(oFeature)
                    ' For pipes leaving the node, the upstream level is taken; for pipes entering
                    ' it, the downstream level is taken, so both are the pipe ends at this node.
                    oPipes = GetNodeConnectedPipesLeadingOut(oFeature)
                    If oPipes IsNot Nothing AndAlso oPipes.Count > 0 Then
                        For j = 0 To oPipes.Count - 1
                            newLevel = GetPipeUpstreamLevel(oPipes(j), True)
                            If newLevel <> Integer.MaxValue AndAlso minLevel > newLevel Then minLevel = newLevel
                        Next
                    End If

                    oPipes = GetNodeConnectedPipesLeadingIn(oFeature)
                    If oPipes IsNot Nothing AndAlso oPipes.Count > 0 Then
                        For j = 0 To oPipes.Count - 1
                            newLevel = GetPipeDownstreamLevel(oPipes(j), True)
                            If newLevel <> Integer.MaxValue AndAlso minLevel > newLevel Then minLevel = newLevel
                        Next
                    End If

                    If minLevel <> Double.MaxValue Then
                        ' The stored invert is only ever lowered, or filled in when it holds the
                        ' Integer.MaxValue unknown marker.
                        If existingLevel = Integer.MaxValue OrElse existingLevel > minLevel Then existingLevel = minLevel
                    End If

                    ' The level is written even when unchanged, including when no connected pipe
                    ' gave a level.
                    SetNodeInvertLevel(oFeature, existingLevel)
                Next
            End If
            ' The table is assigned back only when no exception occurred; errors are logged, and
            ' the Finally closes the progress bar and shows the filled status either way.
            sellaTiaService.Table("k_uzel") = sTableK_uzel

        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexTools:NodeInvertRegeneration", ex)

        Finally
            sellaTiaService.EndProgress()
            sellaTiaService.StatusValue(sellaTiaObvebexMain.UpdateLanguageOfTextItem("status_manhole_invert_filled"))

        End Try

    End Sub

End Class
