' Runs sewer-network computations picked on the tab that is selected when Apply is pressed. The
' basic tab covers pipe, node and catchment recalculations. The system tab sums areas, inflows,
' inhabitants or chosen attributes across nodes and links. The rational-method tab runs the
' rational method. Each runner shows a translated status through the service, wraps the work in
' StartProgress and EndProgress, and sends any exception to GlobalWriteError. The form keeps no
' state of its own: rational-method choices are read from shared module settings when the form
' opens and are written back and saved before each rational run. The radio-button handlers refill
' the From and To combos that the attribute summaries read.
Imports sellaTia.TypeLib

Friend Class unEdObvebexComputation

#Region "Form"
    ''' <summary>
    ''' Checking rbSumNodeAttrib raises its CheckedChanged handler when the state actually changes.
    ''' That handler fills the attribute combos and the method-type combo, and the method-type combo
    ''' in turn fills the duration combo.
    ''' </summary>
    Private Sub unEdObvebexComputation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Aktualizace jazyka
        UpdateLanguageOfForm(Me)

        'Prvotni nastaveni
        rbSumNodeAttrib.Checked = True
        ' The chamber check boxes only mirror the stored design settings here;
        ' RunRationalMethodComputation writes them back when a rational run starts.
        Me.cbDistributionChamber_DivideQMaxDNMax.Checked = RationalMethodDesignSettings_DistributionChamber_DivideQMaxDNMax
        Me.cbConnectionChamber_IncreaseDNmax.Checked = RationalMethodDesignSettings_ConnectionChamber_IncreaseDNmax
        ' The stored inflow size is shown multiplied by 1000 and converted to an integer, so a
        ' stored 0.3 appears as "300". The rational run divides the entered text by 1000 again.
        Me.txtConnectionChamberInflowDNSize.Text = Convert.ToInt32(1000 * RationalMethodConnectionChamberInflowDNSize).ToString
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        ' Only the selected tab decides what runs, so choices on the other tabs are ignored. The
        ' dialog stays open after Apply, and the property grid is refreshed after each run.
        If tcTab.SelectedTab Is tpBasic Then
            'Zakladni tab
            Call RunBasicComputation()
            Call sellaTiaObvebexMain.sellaTiaService.UpdatePropertyGrid()
        ElseIf tcTab.SelectedTab Is tpOverSystem Then
            'Nad stokovym systemem
            Call RunComputationOverSewerSystem()
            Call sellaTiaObvebexMain.sellaTiaService.UpdatePropertyGrid()
        ElseIf tcTab.SelectedTab Is tpRationalMethod Then
            'Racionalni metoda
            Call RunRationalMethodComputation()
            Call sellaTiaObvebexMain.sellaTiaService.UpdatePropertyGrid()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel is the only path here that closes the dialog and sets a DialogResult.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' None of the three summary handlers tests Checked, so each also runs when its button becomes
    ''' unchecked.
    ''' </summary>
    Private Sub rbSumNodeAttrib_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSumNodeAttrib.CheckedChanged
        Call FillCombosForNodes()
    End Sub

    Private Sub rbSumLinkAttrib_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSumLinkAttrib.CheckedChanged
        Call FillCombosForLinks()
    End Sub

    Private Sub rbSumNodeAndLinkAttrib_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSumNodeAndLinkAttrib.CheckedChanged
        Call FillCombosForNodesAndLinks()
    End Sub

    Private Sub cbRationalMethodType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbRationalMethodType.SelectedIndexChanged
        Dim i As Integer = 0
        Dim j As Integer = 0
        ' Index 2 is the third method added in FillCombosForNodes. For that method only durations
        ' of 5 and 10 are offered, and a stored duration above 10 is forced to 5 before the list
        ' is built. A stored value that is neither 5 nor 10, such as 7, leaves the combo with no
        ' selection.
        If cbRationalMethodType.SelectedIndex = 2 Then
            lblRationalMethodDuration.Text = UpdateLanguageOfTextItem("first_zone_length")
            If RationalMethodDesignRainDuration > 10 Then
                RationalMethodDesignRainDuration = 5
            End If
            With cbRationalMethodDuration.Items
                .Clear()
                .Add(5)
                .Add(10)
                If RationalMethodDesignRainDuration = 5 Then
                    cbRationalMethodDuration.SelectedIndex = 0
                ElseIf RationalMethodDesignRainDuration = 10 Then
                    cbRationalMethodDuration.SelectedIndex = 1
                End If
            End With
        Else
            lblRationalMethodDuration.Text = UpdateLanguageOfTextItem("unEdObvebexComputation.lblRationalMethodDuration.Text")
            With cbRationalMethodDuration.Items
                .Clear()
                ' Builds 24 durations from 5 to 120 in steps of 5 (j = 5 + 5i) and selects the one
                ' equal to the stored duration. A stored 15 selects index 2; a value off this grid
                ' leaves nothing selected after the Clear.
                For i = 0 To 23
                    j = 5 + i * 5
                    .Add(j)
                    If j = RationalMethodDesignRainDuration Then
                        cbRationalMethodDuration.SelectedIndex = i
                    End If
                Next
            End With
        End If
    End Sub

#End Region

#Region "Basic computation"
    Private Sub RunBasicComputation()
        Try
            'Kontrola a start
            Dim ComputationName As String = ""
            ' The name only feeds the status messages; options with no branch here keep the empty
            ' name.
            If rbLengthSlope.Checked Then
                ComputationName = rbLengthSlope.Text
            ElseIf rbCapacity.Checked Then
                ComputationName = rbCapacity.Text
            ElseIf rbSkutVHBSR.Checked Then
                ComputationName = rbSkutVHBSR.Text
            ElseIf rbMinQVHRTuI.Checked Then
                ComputationName = rbMinQVHRTuI.Text
            End If
            ' The translated format string receives the option label in {0}, and progress is
            ' started before the work and ended after it.
            sellaTiaObvebexMain.sellaTiaService.StatusValue(String.Format(UpdateLanguageOfTextItem("running_computation"), ComputationName))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()

            'Proved basic vypocet
            If rbLengthSlope.Checked Then
                GlobalRecomputePipeValuesOfSlopeAndLength()
            ElseIf rbCapacity.Checked Then
                ' The second argument selects the calculation mode inside
                ' GlobalRecomputePipeValuesByHydraVyp; the three radio buttons map to 1, 2 and 3.
                GlobalRecomputePipeValuesByHydraVyp(HydraulicCalculationAuthor, 1)
            ElseIf rbSkutVHBSR.Checked Then
                GlobalRecomputePipeValuesByHydraVyp(HydraulicCalculationAuthor, 2)
            ElseIf rbMinQVHRTuI.Checked Then
                GlobalRecomputePipeValuesByHydraVyp(HydraulicCalculationAuthor, 3)
            ElseIf rbWaterDepth.Checked Then
                ' Node depths are recomputed before pipe depths.
                GlobalRecomputeNodeWaterDepth()
                GlobalRecomputePipeWaterDepth()
            ElseIf rbCatchmentLengthSlope.Checked Then
                GlobalRecomputeCatchmentLengthSlopeToc()
            End If

            'Dokonci vypocet
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(String.Format(UpdateLanguageOfTextItem("computation_finished"), ComputationName))
        Catch ex As Exception
            GlobalWriteError("unEdObvebexComputation:RunBasicComputation", ex, "")
        End Try
    End Sub
#End Region

#Region "Over sewer system"
    Private Sub RunComputationOverSewerSystem()
        Try
            'Kontrola a start
            Dim ComputationName As String = String.Empty
            If rbSumNodeArea.Checked Then
                ' Each name starts with a space and is inserted into the running_what template.
                ' The prefix is the translated "summary" text for the fixed sums and
                ' "attribute_summary" for attribute sums.
                ComputationName = String.Format(" {0} {1}", UpdateLanguageOfTextItem("summary"), rbSumNodeArea.Text)
            ElseIf rbSumLinkArea.Checked Then
                ComputationName = String.Format(" {0} {1}", UpdateLanguageOfTextItem("summary"), rbSumLinkArea.Text)
            ElseIf rbSumNodeLocalInflow.Checked Then
                ComputationName = String.Format(" {0} {1}", UpdateLanguageOfTextItem("summary"), rbSumNodeLocalInflow.Text)
            ElseIf rbSumNodeInhabitants.Checked Then
                ComputationName = String.Format(" {0} {1}", UpdateLanguageOfTextItem("summary"), rbSumNodeInhabitants.Text)
            ElseIf rbSumNodeAttrib.Checked Then
                ComputationName = String.Format(" {0} {1}", UpdateLanguageOfTextItem("attribute_summary"), rbSumNodeAttrib.Text)
            ElseIf rbSumLinkAttrib.Checked Then
                ComputationName = String.Format(" {0} {1}", UpdateLanguageOfTextItem("attribute_summary"), rbSumLinkAttrib.Text)
            End If
            sellaTiaObvebexMain.sellaTiaService.StatusValue(String.Format(UpdateLanguageOfTextItem("running_what"), ComputationName))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()

            'Proved sumarizaci
            Dim erCode As Integer = 1
            If rbSumNodeArea.Checked Then
                erCode = GlobalSumToNode_ConnectedArea()
            ElseIf rbSumLinkArea.Checked Then
                erCode = GlobalSumToLink_ConnectedArea()
            ElseIf rbSumNodeLocalInflow.Checked Then
                erCode = GlobalSumToNode_ConnectedLocalInflow(True)
            ElseIf rbSumNodeInhabitants.Checked Then
                erCode = GlobalSumToNode_ConnectedInhabitants()
            ElseIf rbSumNodeAttrib.Checked Then
                ' Attribute summaries pass the names selected in the From and To combos as text.
                ' The radio handlers fill those combos from the node table, the link table, or the
                ' names the two tables share.
                erCode = GlobalOverSystemRecomputeOrder(enumOverSystemFunction.SumOverNodes, cbSumAttribFrom.SelectedItem.ToString, cbSumAttribTo.SelectedItem.ToString)
            ElseIf rbSumLinkAttrib.Checked Then
                erCode = GlobalOverSystemRecomputeOrder(enumOverSystemFunction.SumOverLinks, cbSumAttribFrom.SelectedItem.ToString, cbSumAttribTo.SelectedItem.ToString)
            ElseIf rbSumNodeAndLinkAttrib.Checked Then
                erCode = GlobalOverSystemRecomputeOrder(enumOverSystemFunction.SumOverNodesAndLinks, cbSumAttribFrom.SelectedItem.ToString, cbSumAttribTo.SelectedItem.ToString)
            End If


            'Dokonci vypocet
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            ' The same name is used for both outcomes; only the template changes.
            If erCode = 0 Then
                sellaTiaObvebexMain.sellaTiaService.StatusValue(String.Format(UpdateLanguageOfTextItem("computation_finished"), ComputationName))
            Else
                sellaTiaObvebexMain.sellaTiaService.StatusValue(String.Format(UpdateLanguageOfTextItem("error_occured_during_computation"), ComputationName))
            End If
        Catch ex As Exception
            GlobalWriteError("unEdObvebexComputation:RunComputationOverSewerSystem", ex, "")
        End Try
    End Sub
#End Region

#Region "Rational method computation"
    Private Sub RunRationalMethodComputation()
        Try
            'Kontrola a nastaveni
            Dim rmName As String = String.Format(" {0} {1}", UpdateLanguageOfTextItem("rational_method_computation"), cbRationalMethodType.SelectedItem.ToString)
            ' Settings are reloaded only when a block-rain definition is already present. The form
            ' values read right after this override whatever was loaded.
            If RationalMethodBlockRainDefinition Is Nothing = False Then
                LoadRationalMethodSettings()
            End If
            ' The method is stored as the combo index, so the order of items in FillCombosForNodes
            ' is what gives each stored number its meaning.
            RationalMethodRunoffMethod = cbRationalMethodType.SelectedIndex
            RationalMethodDesignRainDuration = cbRationalMethodDuration.SelectedItem

            RationalMethodDesignSettings_DistributionChamber_DivideQMaxDNMax = cbDistributionChamber_DivideQMaxDNMax.Checked

            RationalMethodDesignSettings_ConnectionChamber_IncreaseDNmax = cbConnectionChamber_IncreaseDNmax.Checked
            Dim inflowDNSize As Integer = 0
            ' Text that does not parse as an integer is not saved; the box is reset to the stored
            ' size instead. A valid entry such as 300 is stored as 300 / 1000 = 0.3, since VB "/"
            ' yields a Double before the conversion to Single.
            If Integer.TryParse(txtConnectionChamberInflowDNSize.Text, inflowDNSize) = False Then
                txtConnectionChamberInflowDNSize.Text = Convert.ToInt32(1000 * RationalMethodConnectionChamberInflowDNSize).ToString
            Else
                RationalMethodConnectionChamberInflowDNSize = Convert.ToSingle(inflowDNSize / 1000)
            End If
            ' Settings are saved before the structures are reset and the computation runs, so they
            ' persist even if the run reports an error.
            SaveRationalMethodSettings()
            sellaTiaObvebexMain.sellaTiaService.StatusValue(String.Format(UpdateLanguageOfTextItem("running_what"), rmName))
            sellaTiaObvebexMain.sellaTiaService.StartProgress()

            'Reset objektu
            ResetStructuresDataForRationaMethodComputation()

            'Proved rational method
            Dim erCode As Integer = RationalMethodComputation()

            'Dokonci vypocet
            sellaTiaObvebexMain.sellaTiaService.EndProgress()
            If erCode = 0 Then
                sellaTiaObvebexMain.sellaTiaService.StatusValue(String.Format(UpdateLanguageOfTextItem("computation_finished"), rmName))
            Else
                sellaTiaObvebexMain.sellaTiaService.StatusValue(String.Format(UpdateLanguageOfTextItem("error_occured_during_computation"), rmName))
            End If
        Catch ex As Exception
            GlobalWriteError("unEdObvebexComputation:RunRationalMethodComputation", ex, "")
        End Try
        
    End Sub

    ''' <summary>
    ''' Nastavi hodnoty ve vybranych objektech na DBNull a resetuje predrazene hodnoty (standardni)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetStructuresDataForRationaMethodComputation()
        'Uzly
        Dim tmpVal As Single = 0
        ' Each block acts only when its check box is on. Where a size is needed, the text goes
        ' through StringToNumber and must parse as Single; otherwise that table is left untouched.
        ' Only features matching ENABLED=true AND c_stav=2 are changed.
        If cbNodeWidthLengthReset.Checked AndAlso Single.TryParse(StringToNumber(txtNodeWidthLengthReset.Text), tmpVal) Then
            Dim tmpFeatureTable As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel")
            Dim tmpFeatures As List(Of IFeature) = tmpFeatureTable.SelectFeatures("ENABLED=true AND c_stav=2")
            If tmpFeatures Is Nothing = False AndAlso tmpFeatures.Count > 0 Then
                'Projektovany stav, vypnuty svrchni modul => nastavim sirku a delku uzlu
                Dim tmpColNames() As String = tmpFeatureTable.ColumnNames
                Dim tmpMaxRow As Integer = tmpFeatures.Count - 1
                ' c is the last column index. Every column whose name begins with "rm_" is set to
                ' DBNull on each selected feature.
                Dim c As Integer = tmpColNames.Count - 1
                For r = 0 To tmpMaxRow
                    'Zmena sirky a delky 
                    sellaTiaObvebexAttributes.SetNodeWidth(tmpFeatures(r), tmpVal)
                    sellaTiaObvebexAttributes.SetNodeLength(tmpFeatures(r), tmpVal)

                    'Reset slozek
                    For i = 0 To c
                        If tmpColNames(i).Substring(0, 3).Equals("rm_") Then
                            tmpFeatures(r).DataRow(tmpColNames(i)) = DBNull.Value
                        End If
                    Next
                Next
            End If
        End If

        'Potrubi
        If cbPipeWidthHeightReset.Checked AndAlso Single.TryParse(StringToNumber(txtPipeWidthHeightReset.Text), tmpVal) Then
            Dim tmpFeatureTable As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_usek")
            Dim tmpFeatures As List(Of IFeature) = tmpFeatureTable.SelectFeatures("ENABLED=true AND c_stav=2")
            If tmpFeatures Is Nothing = False AndAlso tmpFeatures.Count > 0 Then
                'Projektovany stav, vypnuty svrchni modul => nastavim sirku a vysku potrubi
                Dim tmpColNames() As String = tmpFeatureTable.ColumnNames
                Dim tmpMaxRow As Integer = tmpFeatures.Count - 1
                Dim c As Integer = tmpColNames.Count - 1
                Dim profileType As Integer = 0
                For r = 0 To tmpMaxRow
                    'Zmena sirky a vysky 
                    sellaTiaObvebexAttributes.SetPipeProfileWidth(tmpFeatures(r), tmpVal)
                    sellaTiaObvebexAttributes.SetPipeProfileHeight(tmpFeatures(r), tmpVal)

                    'Reset nazvu profilu
                    profileType = sellaTiaObvebexAttributes.GetPipeProfileType(tmpFeatures(r))
                    If profileType = 1 Then
                        sellaTiaObvebexAttributes.SetPipeProfileName(tmpFeatures(r), String.Format("DN{0:N0}", 1000 * tmpVal))
                    ElseIf profileType = 2 OrElse profileType = 3 Then
                        sellaTiaObvebexAttributes.SetPipeProfileName(tmpFeatures(r), String.Format("{0:N0}/{0:N0}", 1000 * tmpVal))
                    ElseIf profileType = 4 Then
                        sellaTiaObvebexAttributes.SetPipeProfileName(tmpFeatures(r), String.Format("OBD*{0:N0}/{0:N0}", 1000 * tmpVal))
                    End If

                    'Reset slozek
                    For i = 0 To c
                        If tmpColNames(i).Substring(0, 3).Equals("rm_") Then
                            tmpFeatures(r).DataRow(tmpColNames(i)) = DBNull.Value
                        End If
                    Next
                Next
            End If
        End If

        'Preliv
        If cbWeirDesignDataReset.Checked Then
            'Preliv
            Dim tmpFeatureTable As IFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_preliv")
            ' Weirs and openings are both reset under the single weir check box, and neither needs
            ' a size entry of its own.
            Dim tmpFeatures As List(Of IFeature) = tmpFeatureTable.SelectFeatures("ENABLED=true AND c_stav=2")
            If tmpFeatures Is Nothing = False AndAlso tmpFeatures.Count > 0 Then
                Dim tmpColNames() As String = tmpFeatureTable.ColumnNames
                Dim tmpMaxRow As Integer = tmpFeatures.Count - 1
                Dim c As Integer = tmpColNames.Count - 1
                For r = 0 To tmpMaxRow
                    'Zmena urovne a sirky prelivne hrany
                    sellaTiaObvebexAttributes.SetWeirCrestLevel(tmpFeatures(r), Integer.MaxValue)
                    sellaTiaObvebexAttributes.SetWeirOverflowWidth(tmpFeatures(r), Integer.MaxValue)

                    'Reset slozek
                    For i = 0 To c
                        If tmpColNames(i).Substring(0, 3).Equals("rm_") Then
                            tmpFeatures(r).DataRow(tmpColNames(i)) = DBNull.Value
                        End If
                    Next
                Next
            End If

            'Otvor
            tmpFeatureTable = sellaTiaObvebexMain.sellaTiaService.Table("k_otvor")
            tmpFeatures = tmpFeatureTable.SelectFeatures("ENABLED=true AND c_stav=2")
            If tmpFeatures Is Nothing = False AndAlso tmpFeatures.Count > 0 Then
                Dim tmpColNames() As String = tmpFeatureTable.ColumnNames
                Dim tmpMaxRow As Integer = tmpFeatures.Count - 1
                Dim c As Integer = tmpColNames.Count - 1
                For r = 0 To tmpMaxRow
                    'Zmena sirky a vysky 
                    ' Openings take the pipe size, and keep their own when the pipe reset is off or
                    ' its text does not parse.
                    If cbPipeWidthHeightReset.Checked AndAlso Single.TryParse(StringToNumber(txtPipeWidthHeightReset.Text), tmpVal) Then
                        sellaTiaObvebexAttributes.SetPipeProfileWidth(tmpFeatures(r), tmpVal)
                        sellaTiaObvebexAttributes.SetPipeProfileHeight(tmpFeatures(r), tmpVal)
                    End If

                    'Reset slozek
                    For i = 0 To c
                        If tmpColNames(i).Substring(0, 3).Equals("rm_") Then
                            tmpFeatures(r).DataRow(tmpColNames(i)) = DBNull.Value
                        End If
                    Next
                Next
            End If
        End If
    End Sub

#End Region

#Region "Privat functions"
    ''' <summary>
    ''' Fills both attribute combos with the same k_uzel list and selects the first entry in each.
    ''' It also loads the rational-method settings once, guarded by
    ''' boolRationalMethodSettingsLoaded. It then refills the method-type combo, and setting that
    ''' combo's selection fires cbRationalMethodType_SelectedIndexChanged, which fills the duration
    ''' combo.
    ''' </summary>
    Private Sub FillCombosForNodes()
        'Uzlove atributy:
        Dim listAttrib As List(Of String) = sellaTiaObvebexMain.sellaTiaService.GetListOfTableAttributes("k_uzel", True)
        Dim listCnt As Integer = listAttrib.Count - 1
        With Me.cbSumAttribFrom.Items
            .Clear()
            For i = 0 To listCnt
                .Add(listAttrib(i))
            Next i
        End With
        Me.cbSumAttribFrom.SelectedIndex = 0
        With Me.cbSumAttribTo.Items
            .Clear()
            For i = 0 To listCnt
                .Add(listAttrib(i))
            Next i
        End With
        Me.cbSumAttribTo.SelectedIndex = 0

        'Nastaveni limitu a defaultnich nastaveni
        If boolRationalMethodSettingsLoaded = False Then
            LoadRationalMethodSettings()
        End If
        'Metody
        With Me.cbRationalMethodType.Items
            .Clear()
            .Add(UpdateLanguageOfTextItem("rm_type_summary"))
            .Add(UpdateLanguageOfTextItem("rm_type_bartoska"))
            .Add(UpdateLanguageOfTextItem("rm_type_maslo"))
            Me.cbRationalMethodType.SelectedIndex = RationalMethodRunoffMethod
        End With
    End Sub

    ''' <summary>
    ''' Works like the node version but reads k_usek, and it leaves the rational-method combos
    ''' untouched.
    ''' </summary>
    Private Sub FillCombosForLinks()
        'Atributy useku:
        Dim listAttrib As List(Of String) = sellaTiaObvebexMain.sellaTiaService.GetListOfTableAttributes("k_usek", True)
        Dim listCnt As Integer = listAttrib.Count - 1
        With Me.cbSumAttribFrom.Items
            .Clear()
            For i = 0 To listCnt
                .Add(listAttrib(i))
            Next i
        End With
        Me.cbSumAttribFrom.SelectedIndex = 0
        With Me.cbSumAttribTo.Items
            .Clear()
            For i = 0 To listCnt
                .Add(listAttrib(i))
            Next i
        End With
        Me.cbSumAttribTo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Offers only attribute names found in both k_uzel and k_usek, in the node list's order. For
    ''' example, node names [a, b, c] and link names [c, a] give [a, c]. An empty result leaves both
    ''' combos without a selection.
    ''' </summary>
    Private Sub FillCombosForNodesAndLinks()
        Dim listAttribNode As List(Of String) = sellaTiaObvebexMain.sellaTiaService.GetListOfTableAttributes("k_uzel", True)
        Dim listAttribLink As List(Of String) = sellaTiaObvebexMain.sellaTiaService.GetListOfTableAttributes("k_usek", True)
        Dim listCnt As Integer = listAttribNode.Count - 1
        With Me.cbSumAttribFrom.Items
            .Clear()
            For i = 0 To listCnt
                If listAttribLink.Contains(listAttribNode(i)) Then .Add(listAttribNode(i))
            Next i
            If .Count > 0 Then Me.cbSumAttribFrom.SelectedIndex = 0
        End With

        With Me.cbSumAttribTo.Items
            .Clear()
            For i = 0 To listCnt
                If listAttribLink.Contains(listAttribNode(i)) Then .Add(listAttribNode(i))
            Next i
            If .Count > 0 Then Me.cbSumAttribTo.SelectedIndex = 0
        End With
    End Sub
#End Region

End Class
