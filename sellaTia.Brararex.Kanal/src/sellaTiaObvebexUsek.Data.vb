' Loads one selected row of the form's grid into edit controls as a feature of the k_usek table,
' derives depths, length and slope from those controls, and writes the edited values back to the
' feature and the grid. GetDataUseku sets the shared fields _mRowIndex and _mSellaTiaID, and
' SetDataUseku and UpdateInfoTextComputedBoxes rely on them, so a row must be loaded before either
' runs. The Tag of each node level box carries the node invert level from loading to saving, and
' the Tag of each node box carries the node ID. Integer.MaxValue serves throughout as the marker
' for a missing number, both when reading attributes and when clearing them. The remaining helpers
' turn the profile, slope and material controls into inputs for hydraulic routines and fill the
' height relation grid.
Imports sellaTia.Common
Imports sellaTia.TypeLib
Imports sellaTia.Brararex

Partial Friend Class sellaTiaObvebexUsek
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills every edit control from the feature behind the given grid row and highlights that
    ''' feature. A negative index, such as when no row is selected, leaves the form unchanged.
    ''' </summary>
    Private Sub GetDataUseku(ByVal row_index As Integer)
        If (row_index < 0) Then
            Return
        End If
        Try
            ' The row index is stored before any check can return, so SetDataUseku later updates
            ' the cells of this row even if loading stops partway.
            Me._mRowIndex = row_index
            If (Not Me.DataGrid.Columns.Contains("UNEDID")) Then Return
            Me._mSellaTiaID = Me.DataGrid.Rows.Item(row_index).Cells("UNEDID").Value.ToString()
            ' The ID in the UNEDID cell is the key for the lookup. If no feature matches, the next
            ' line throws, and the catch only logs the error, which leaves the controls holding
            ' the previous row's values.
            Dim fPipe As TypeLib.IFeature = sellaTiaObvebexMain.sellaTiaService.Table("k_usek").Feature(Me._mSellaTiaID)
            sellaTiaObvebexMain.sellaTiaService.HighlightFeature("k_usek", fPipe.Index, True)
            ' f1, dFrom and f2 are scratch values. dTo is reused for every level and measure
            ' below, and each reading is tested against Integer.MaxValue before it is shown.
            Dim f1, f2, dFrom, dTo As Double
            Dim nd As TypeLib.IFeature = sellaTiaObvebexAttributes.GetPipeUpstreamNode(fPipe)
            If (nd IsNot Nothing) Then
                Me.txtFromNode.Text = nd.sellaTiaID
                ' The Tag keeps the node ID apart from the Text, so SetDataUseku connects the
                ' feature only when both are present.
                Me.txtFromNode.Tag = nd.sellaTiaID

                ' The invert level goes into the Tag as a number. UpdateInfoTextComputedBoxes uses
                ' it as a fallback level, and SetDataUseku uses it as the lower bound for the
                ' typed level.
                dTo = sellaTiaObvebexAttributes.GetNodeInvertLevel(nd)
                f2 = sellaTiaObvebexAttributes.GetNodeTerrainLevel(nd)
                If (dTo <> Integer.MaxValue) Then
                    Me.txtFromNodeLevelInfo.Tag = dTo
                    If (f2 <> Integer.MaxValue) Then
                        ' Shows terrain/invert (depth). For example, terrain 250.5 and invert
                        ' 248.25 give "250.5/248.25 (2.25)". A missing part is shown as "#".
                        Me.txtFromNodeLevelInfo.Text = String.Format("{0:0.##}/{1:0.##} ({2:0.##})", f2, dTo, (f2 - dTo))
                    Else
                        Me.txtFromNodeLevelInfo.Text = String.Format("#/{0:0.##} (#)", dTo)
                    End If
                Else
                    ' With no invert level the Tag is cleared, so later code sees no lower bound
                    ' for this node.
                    Me.txtFromNodeLevelInfo.Tag = Nothing
                    If (f2 <> Integer.MaxValue) Then
                        Me.txtFromNodeLevelInfo.Text = String.Format("{0:0.##}/# (#)", f2)
                    Else
                        Me.txtFromNodeLevelInfo.Text = String.Empty
                    End If
                End If
            Else
                Me.txtFromNode.Text = String.Empty
                Me.txtFromNode.Tag = Nothing
                Me.txtFromNodeLevelInfo.Text = String.Empty
                Me.txtFromNodeLevelInfo.Tag = Nothing
            End If

            ' The same steps are repeated for the downstream end, reusing nd, dTo and f2.
            nd = sellaTiaObvebexAttributes.GetPipeDownstreamNode(fPipe)
            If (nd IsNot Nothing) Then
                Me.txtToNode.Text = nd.sellaTiaID
                Me.txtToNode.Tag = nd.sellaTiaID
                dTo = sellaTiaObvebexAttributes.GetNodeInvertLevel(nd)
                f2 = sellaTiaObvebexAttributes.GetNodeTerrainLevel(nd)
                If (dTo <> Integer.MaxValue) Then
                    Me.txtToNodeLevelInfo.Tag = dTo
                    If (f2 <> Integer.MaxValue) Then
                        Me.txtToNodeLevelInfo.Text = String.Format("{0:0.##}/{1:0.##} ({2:0.##})", f2, dTo, (f2 - dTo))
                    Else
                        Me.txtToNodeLevelInfo.Text = String.Format("#/{0:0.##} (#)", dTo)
                    End If
                Else
                    Me.txtToNodeLevelInfo.Tag = Nothing
                    If (f2 <> Integer.MaxValue) Then
                        Me.txtToNodeLevelInfo.Text = String.Format("{0:0.##}/# (#)", f2)
                    Else
                        Me.txtToNodeLevelInfo.Text = String.Empty
                    End If
                End If
            Else
                Me.txtToNode.Text = String.Empty
                Me.txtToNode.Tag = Nothing
                Me.txtToNodeLevelInfo.Text = String.Empty
                Me.txtToNodeLevelInfo.Tag = Nothing
            End If

            Me.txtSellaTiaID.Text = fPipe.sellaTiaID

            Dim iVal As Integer = fPipe.SubType
            ' Each combo box is cleared before its value is set. A subtype with no match in the
            ' list is set as is, while a missing system or state is set to -1.
            sellaTiaObvebexMain.ClearComboBox(Me.cbSubType)
            Me.cbSubType.SelectedValue = iVal

            iVal = sellaTiaObvebexAttributes.GetPipeNetType(fPipe)
            sellaTiaObvebexMain.ClearComboBox(Me.cbSystem)
            If (iVal <> Integer.MaxValue) Then
                Me.cbSystem.SelectedValue = iVal
            Else
                Me.cbSystem.SelectedValue = -1
            End If

            iVal = sellaTiaObvebexAttributes.GetPipeState(fPipe)
            sellaTiaObvebexMain.ClearComboBox(Me.cbState)
            If (iVal <> Integer.MaxValue) Then
                Me.cbState.SelectedValue = iVal
            Else
                Me.cbState.SelectedValue = -1
            End If

            ' The True argument is passed on by each of the four level and measure readers. Each
            ' value is rounded to three decimals for display, and an empty box means the attribute
            ' is missing.
            dTo = sellaTiaObvebexAttributes.GetPipeUpstreamLevel(fPipe, True)
            If (dTo <> Integer.MaxValue) Then
                Me.txtUpLevel.Text = Math.Round(dTo, 3).ToString()
            Else
                Me.txtUpLevel.Text = String.Empty
            End If

            dTo = sellaTiaObvebexAttributes.GetPipeDownstreamLevel(fPipe, True)
            If (dTo <> Integer.MaxValue) Then
                Me.txtDwnLevel.Text = Math.Round(dTo, 3).ToString()
            Else
                Me.txtDwnLevel.Text = String.Empty
            End If

            dTo = sellaTiaObvebexAttributes.GetPipeLength(fPipe, True)
            If (dTo <> Integer.MaxValue) Then
                Me.txtLength.Text = Math.Round(dTo, 3).ToString()
            Else
                Me.txtLength.Text = String.Empty
            End If

            dTo = sellaTiaObvebexAttributes.GetPipeSlope(fPipe, True)
            If (dTo <> Integer.MaxValue) Then
                Me.txtSlope.Text = Math.Round(dTo, 3).ToString()
            Else
                Me.txtSlope.Text = String.Empty
            End If

            sellaTiaObvebexMain.ClearComboBox(Me.cbProfileType)
            ' The profile type is assigned without a missing-value check, unlike the widths and
            ' heights below.
            Me.cbProfileType.SelectedValue = sellaTiaObvebexAttributes.GetPipeProfileType(fPipe)
            Me.txtProfileName.Text = sellaTiaObvebexAttributes.GetPipeProfileName(fPipe)
            dTo = sellaTiaObvebexAttributes.GetPipeProfileWidth(fPipe)
            If (dTo <> Integer.MaxValue) Then
                Me.txtProfileWidth.Text = Math.Round(dTo, 3).ToString()
            Else
                Me.txtProfileWidth.Text = String.Empty
            End If

            dTo = sellaTiaObvebexAttributes.GetPipeProfileHeight(fPipe)
            If (dTo <> Integer.MaxValue) Then
                Me.txtProfileHeight.Text = Math.Round(dTo, 3).ToString()
            Else
                Me.txtProfileHeight.Text = String.Empty
            End If

            Me.txtMaterial.Text = sellaTiaObvebexAttributes.GetPipeMaterialName(fPipe)
            Me.txtCatchment.Text = sellaTiaObvebexAttributes.GetPipeConnectedCatchment(fPipe)
            Me.txtSewer.Text = sellaTiaObvebexAttributes.GetPipeSewerName(fPipe)
            Me.txtNote.Text = sellaTiaObvebexAttributes.GetPipeNote(fPipe)

            dTo = sellaTiaObvebexAttributes.GetPipeCapacityFlow(fPipe)
            If (dTo <> Integer.MaxValue) Then
                Me.txtQkap.Text = Math.Round(dTo, 3).ToString()
            Else
                Me.txtQkap.Text = String.Empty
            End If

            dTo = sellaTiaObvebexAttributes.GetPipeCapacityVelocity(fPipe)
            If (dTo <> Integer.MaxValue) Then
                Me.txtVkap.Text = Math.Round(dTo, 3).ToString()
            Else
                Me.txtVkap.Text = String.Empty
            End If

            dTo = sellaTiaObvebexAttributes.GetPipeMaxFlow(fPipe)
            ' The maximum flow is shown when present. Otherwise the real flow fills the same box,
            ' so the box does not show which of the two it holds.
            If (dTo = Integer.MaxValue) Then dTo = sellaTiaObvebexAttributes.GetPipeRealFlow(fPipe)
            If (dTo <> Integer.MaxValue) Then
                Me.txtQmax.Text = Math.Round(dTo, 3).ToString()
            Else
                Me.txtQmax.Text = String.Empty
            End If

            dTo = sellaTiaObvebexAttributes.GetPipeMaxVelocity(fPipe)
            ' The maximum velocity falls back to the real velocity in the same way as the flow
            ' above.
            If (dTo = Integer.MaxValue) Then dTo = sellaTiaObvebexAttributes.GetPipeRealVelocity(fPipe)
            If (dTo <> Integer.MaxValue) Then
                Me.txtVmax.Text = Math.Round(dTo, 3).ToString()
            Else
                Me.txtVmax.Text = String.Empty
            End If

            ' Once a new row is shown, the computed values are cleared so that no results from the
            ' previous row remain.
            Me.ClearComputedValues(True, True, True)
        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUsek:GetDataUseku", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the read-only depth, length and slope boxes from the current form input, without
    ''' writing anything to the data. Every box is emptied first, so a value that cannot be derived
    ''' ends up blank rather than stale.
    ''' </summary>
    Private Sub UpdateInfoTextComputedBoxes()

        Me.txtFromNodeUpDepth.Text = String.Empty
        Me.txtToNodeDwnDepth.Text = String.Empty
        Me.txtCLength.Text = String.Empty
        Me.txtCSlope.Text = String.Empty

        Dim dInput As Double = 0.0
        Dim dTopFromNode As Double = Double.NaN
        Dim dTerFromNode As Double = Double.NaN
        Dim dTopToNode As Double = Double.NaN
        Dim dTerToNode As Double = Double.NaN

        ' Level lookup order for each end: the typed level if it parses, else the invert level in
        ' the Tag, else the invert level read from the node in the k_uzel table. Typed text that
        ' does not parse does not fall back to the Tag.
        If (Me.txtUpLevel.Text.Length > 0) Then
            If (Double.TryParse(Me.txtUpLevel.Text, dInput)) Then dTopFromNode = dInput
        ElseIf (Me.txtFromNodeLevelInfo.Tag IsNot Nothing) Then
            dTopFromNode = Convert.ToDouble(Me.txtFromNodeLevelInfo.Tag)
        End If

        ' The node is looked up by the text shown in the box, so a node ID the user has typed is
        ' honored here before it is saved.
        Dim feature As TypeLib.IFeature = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").Feature(Me.txtFromNode.Text)
        If (feature IsNot Nothing) Then
            dTerFromNode = sellaTiaObvebexAttributes.GetNodeTerrainLevel(feature)
            ' The Integer.MaxValue marker is turned into NaN so that one IsNaN test covers both
            ' missing data and absent input.
            If (dTerFromNode = Integer.MaxValue) Then dTerFromNode = Double.NaN
            If (Double.IsNaN(dTopFromNode)) Then
                dTopFromNode = sellaTiaObvebexAttributes.GetNodeInvertLevel(feature)
                If (dTopFromNode = Integer.MaxValue) Then dTopFromNode = Double.NaN
            End If
        End If
        If (Not Double.IsNaN(dTerFromNode) AndAlso Not Double.IsNaN(dTopFromNode)) Then
            ' Depth is terrain minus level. For example, terrain 250.5 and level 248.1 give 2.4.
            Me.txtFromNodeUpDepth.Text = Math.Round((dTerFromNode - dTopFromNode), 3).ToString()
        End If

        If (Me.txtDwnLevel.Text.Length > 0) Then
            If (Double.TryParse(Me.txtDwnLevel.Text, dInput)) Then dTopToNode = dInput
        ElseIf (Me.txtToNodeLevelInfo.Tag IsNot Nothing) Then
            dTopToNode = Convert.ToDouble(Me.txtToNodeLevelInfo.Tag)
        End If

        feature = sellaTiaObvebexMain.sellaTiaService.Table("k_uzel").Feature(Me.txtToNode.Text)
        If (feature IsNot Nothing) Then
            dTerToNode = sellaTiaObvebexAttributes.GetNodeTerrainLevel(feature)
            If (dTerToNode = Integer.MaxValue) Then dTerToNode = Double.NaN
            If (Double.IsNaN(dTopToNode)) Then
                dTopToNode = sellaTiaObvebexAttributes.GetNodeInvertLevel(feature)
                If (dTopToNode = Integer.MaxValue) Then dTopToNode = Double.NaN
            End If
        End If

        If (Not Double.IsNaN(dTerToNode) AndAlso Not Double.IsNaN(dTopToNode)) Then
            Me.txtToNodeDwnDepth.Text = Math.Round((dTerToNode - dTopToNode), 3).ToString()
        End If

        Dim fPipe As IFeature

        ' The length and slope need the loaded feature, so they stay blank until GetDataUseku has
        ' set _mSellaTiaID. The depths above do not depend on it.
        If (_mSellaTiaID.Length < 1) Then Return
        fPipe = sellaTiaObvebexMain.sellaTiaService.Table("k_usek").Feature(_mSellaTiaID)
        If (fPipe Is Nothing) Then Return
        ' The length is measured from the geometry vertices, not taken from the stored length
        ' attribute, so it can be compared with the typed length.
        dInput = sellaTiaObvebexMath.LengthOfPolyline(fPipe.GraphicObject.Vertexes)
        Me.txtCLength.Text = Math.Round(dInput, 3).ToString()

        If (Not Double.IsNaN(dTopFromNode) AndAlso Not Double.IsNaN(dTopToNode)) Then
            ' The slope is in per mille over the measured length. For example, levels 250.0 and
            ' 249.5 over a length of 100 give 1000 × 0.5 / 100 = 5.
            Me.txtCSlope.Text = Math.Round(1000 * (dTopFromNode - dTopToNode) / dInput, 3).ToString()
        End If

    End Sub

    ''' <summary>
    ''' Writes every edit control back to the loaded feature through the attribute setters, then
    ''' syncs the shown grid cells. Empty or unparsable numeric input is written as
    ''' Integer.MaxValue, which clears the attribute.
    ''' </summary>
    Private Sub SetDataUseku()

        Dim reload_grid As Boolean = False
        Try
            ' The Finally block still runs after this early return, so ShowFeature and the long
            ' profile refresh run even when nothing was saved.
            If (_mSellaTiaID.Length < 1) Then
                Return
            End If

            Dim iValSetup As Integer = -1
            Dim fPipe As TypeLib.IFeature = sellaTiaObvebexMain.sellaTiaService.Table("k_usek").Feature(_mSellaTiaID)

            ' New connection objects are assigned even when a node box is empty. In that case the
            ' connection keeps its default table and ID, which detaches that end.
            Dim conn As TypeLib.IFeatureConnection = sellaTiaObvebexMain.objFactory.GetNewFeatureConnection("", "")
            If (Me.txtFromNode.Text.Length > 0 AndAlso Me.txtFromNode.Tag IsNot Nothing) Then
                conn.FeatureTable = "k_uzel"
                conn.FeatureID = Me.txtFromNode.Tag.ToString()
            End If
            fPipe.FromConnection = conn

            conn = sellaTiaObvebexMain.objFactory.GetNewFeatureConnection("", "")
            If (Me.txtToNode.Text.Length > 0 AndAlso Me.txtToNode.Tag IsNot Nothing) Then
                conn.FeatureTable = "k_uzel"
                conn.FeatureID = Me.txtToNode.Tag.ToString()
            End If
            fPipe.ToConnection = conn

            '1.UNEDID 
            Dim sNewID As String = fPipe.sellaTiaID
            ' The ID is read back from the feature after it is assigned, and that value becomes
            ' the form's key, so the form follows whatever ID the feature actually holds.
            fPipe.sellaTiaID = Me.txtSellaTiaID.Text
            Me._mSellaTiaID = fPipe.sellaTiaID
            If (Not String.Equals(sNewID, Me._mSellaTiaID)) Then
                Me.txtSellaTiaID.Text = Me._mSellaTiaID
                ' AccelerateDialogueLoad is called with the new ID, once the fields are written, only
                ' when the grid holds no rows; otherwise the pipe's row takes the new ID.
                If (Me.DataGrid.Rows.Count < 1) Then reload_grid = True Else Me.DataGrid.Rows.Item(Me._mRowIndex).Cells("UNEDID").Value = Me._mSellaTiaID
                Me.DoRenamingInConnectedObjects(sNewID, Me._mSellaTiaID)
            End If

            '2.DRUH 
            iValSetup = -1
            ' The value is read from the bound DataRowView through ValueMember. With no selection,
            ' no ValueMember, or a non-integer value, -1 is written.
            If (Me.cbSubType.SelectedItem IsNot Nothing AndAlso Me.cbSubType.ValueMember.Length > 0) Then
                If (Not Integer.TryParse(CType(Me.cbSubType.SelectedItem, System.Data.DataRowView).Row(Me.cbSubType.ValueMember).ToString(), iValSetup)) Then
                    iValSetup = -1
                End If
            End If
            ' The subtype is set only when it differs, while the system and state are always
            ' written.
            If (fPipe.SubType <> iValSetup) Then fPipe.SubType = iValSetup

            '3.SYSTEM
            iValSetup = -1
            If (Me.cbSystem.SelectedItem IsNot Nothing AndAlso Me.cbSystem.ValueMember.Length > 0) Then
                If (Not Integer.TryParse(CType(Me.cbSystem.SelectedItem, System.Data.DataRowView).Row(Me.cbSystem.ValueMember).ToString(), iValSetup)) Then
                    iValSetup = -1
                End If
            End If
            sellaTiaObvebexAttributes.SetPipeNetType(fPipe, iValSetup)

            '4.STAV
            iValSetup = -1
            If (Me.cbState.SelectedItem IsNot Nothing AndAlso Me.cbState.ValueMember.Length > 0) Then
                If (Not Integer.TryParse(CType(Me.cbState.SelectedItem, System.Data.DataRowView).Row(Me.cbState.ValueMember).ToString(), iValSetup)) Then
                    iValSetup = -1
                End If
            End If
            sellaTiaObvebexAttributes.SetPipeState(fPipe, iValSetup)

            '5.TOP NAHORE UP LEVEL (RUCNE ZADANE - SMERODATNE - HLAVNI, K ODVOZENI SKLONU)
            '6.TOP DOLE DOWN LEVEL (RUCNE ZADANE - SMERODATNE - HLAVNI, K ODVOZENI SKLONU)
            Dim dVal As Double = 0.0#
            Dim dVal2 As Double = 0.0#
            ' A typed upstream level is kept only if it lies above the node invert level held in
            ' the Tag. For example, invert 248.25 and typed 248.10 clear the attribute. With no
            ' Tag, any parsed value is stored.
            If (Me.txtUpLevel.Text.Length > 0 AndAlso Double.TryParse(Me.txtUpLevel.Text, dVal)) Then
                If (Me.txtFromNodeLevelInfo.Tag IsNot Nothing AndAlso Double.TryParse(Me.txtFromNodeLevelInfo.Tag.ToString(), dVal2)) Then
                    If (dVal > dVal2) Then
                        sellaTiaObvebexAttributes.SetPipeUpstreamLevel(fPipe, dVal)
                    Else
                        sellaTiaObvebexAttributes.SetPipeUpstreamLevel(fPipe, Integer.MaxValue)
                    End If
                Else
                    sellaTiaObvebexAttributes.SetPipeUpstreamLevel(fPipe, dVal)
                End If
            Else
                sellaTiaObvebexAttributes.SetPipeUpstreamLevel(fPipe, Integer.MaxValue)
            End If

            ' The downstream level follows the same rule against the downstream node's invert
            ' level.
            If (Me.txtDwnLevel.Text.Length > 0 AndAlso Double.TryParse(Me.txtDwnLevel.Text, dVal)) Then
                If (Me.txtToNodeLevelInfo.Tag IsNot Nothing AndAlso Double.TryParse(Me.txtToNodeLevelInfo.Tag.ToString(), dVal2)) Then
                    If (dVal > dVal2) Then
                        sellaTiaObvebexAttributes.SetPipeDownstreamLevel(fPipe, dVal)
                    Else
                        sellaTiaObvebexAttributes.SetPipeDownstreamLevel(fPipe, Integer.MaxValue)
                    End If
                Else
                    sellaTiaObvebexAttributes.SetPipeDownstreamLevel(fPipe, dVal)
                End If
            Else
                sellaTiaObvebexAttributes.SetPipeDownstreamLevel(fPipe, Integer.MaxValue)
            End If

            '7.DELKA
            If (Me.txtLength.Text.Length > 0 AndAlso Double.TryParse(Me.txtLength.Text, dVal)) Then
                sellaTiaObvebexAttributes.SetPipeLength(fPipe, dVal)
                ' The grid cell is updated only when a row was loaded, and it uses the N3 format
                ' with three decimals.
                If (Me._mRowIndex > -1) Then Me.DataGrid.Rows.Item(Me._mRowIndex).Cells("delka").Value = dVal.ToString("N3")
            Else
                sellaTiaObvebexAttributes.SetPipeLength(fPipe, Integer.MaxValue)
            End If

            '8.SKLON
            If (Me.txtSlope.Text.Length > 0 AndAlso Double.TryParse(Me.txtSlope.Text, dVal)) Then
                sellaTiaObvebexAttributes.SetPipeSlope(fPipe, dVal)
                If (Me._mRowIndex > -1) Then Me.DataGrid.Rows.Item(Me._mRowIndex).Cells("sklon").Value = dVal.ToString("N3")
            Else
                sellaTiaObvebexAttributes.SetPipeSlope(fPipe, Integer.MaxValue)
            End If

            '9.PROFIL - TYP PROFILU
            Dim iTypeProf As Integer = -1
            If (Me.cbProfileType.SelectedItem IsNot Nothing AndAlso Me.cbProfileType.ValueMember.Length > 0) Then
                ' The raw row value is converted to Integer implicitly, so a value that cannot be
                ' converted throws and ends the save at this step.
                iTypeProf = CType(Me.cbProfileType.SelectedItem, System.Data.DataRowView).Row(Me.cbProfileType.ValueMember)
            End If
            sellaTiaObvebexAttributes.SetPipeProfileType(fPipe, iTypeProf)

            '10.PROFIL - NAZEV PROFILU
            Select Case iTypeProf
                Case 0
                    '"0;# neznamy profil"

                Case 1
                    'Kruhový profil

                    Me.txtProfileWidth.Text = Me.txtProfileHeight.Text
                    ' A circular profile uses the height as its diameter and copies it into the
                    ' width. For example, a height of 0.3 gives the name "DN300".
                    Call Double.TryParse(Me.txtProfileHeight.Text, dVal)
                    Me.txtProfileName.Text = String.Format("DN{0}", Math.Round(1000 * dVal))
                Case 2
                    'Obdélníkovy profil

                    If (Me.txtProfileWidth.Text.Length > 0 AndAlso Double.TryParse(Me.txtProfileWidth.Text, dVal)) Then
                        ' The width takes precedence: height = width × 3/2, else width = height ×
                        ' 2/3. For example, width 0.6 gives height 0.9 and the name "600/900".
                        Me.txtProfileHeight.Text = System.Math.Round(dVal * 3 / 2, 2).ToString()
                    ElseIf (Me.txtProfileHeight.Text.Length > 0 AndAlso Double.TryParse(Me.txtProfileHeight.Text, dVal)) Then
                        Me.txtProfileWidth.Text = Math.Round(dVal * 2 / 3, 2).ToString()
                    End If
                    dVal = 0.0
                    Call Double.TryParse(Me.txtProfileWidth.Text, dVal)
                    Call Double.TryParse(Me.txtProfileHeight.Text, dVal2)
                    Me.txtProfileName.Text = String.Format("{0}/{1}", Math.Round(1000 * dVal), Math.Round(1000 * dVal2))

                Case 3
                    'Hrušková

                    If (Me.txtProfileWidth.Text.Length > 0 AndAlso _
                        Double.TryParse(Me.txtProfileWidth.Text, dVal)) Then

                        Me.txtProfileHeight.Text = Math.Round(dVal * 0.634, 2).ToString()
                    ElseIf (Me.txtProfileHeight.Text.Length > 0 AndAlso _
                            Double.TryParse(Me.txtProfileHeight.Text, dVal)) Then

                        ' The factor is the reciprocal of the 0.634 used in the opposite
                        ' direction, so converting back and forth keeps the ratio apart from
                        ' rounding. The width takes precedence here as well.
                        Me.txtProfileWidth.Text = Math.Round(dVal * 1.5772870662460567, 2).ToString()
                    End If

                    dVal = 0.0
                    Call Double.TryParse(Me.txtProfileWidth.Text, dVal)
                    Call Double.TryParse(Me.txtProfileHeight.Text, dVal2)
                    Me.txtProfileName.Text = String.Format("{0}/{1}", Math.Round(1000 * dVal), Math.Round(1000 * dVal2))

                Case 4
                    'Obdélníkovy trubní profil

                    Dim dTubeWidth As Double = 0.0#
                    Call Double.TryParse(Me.txtProfileWidth.Text, dTubeWidth)
                    Call Double.TryParse(Me.txtProfileHeight.Text, dVal)
                    ' This type does not derive one size from the other. Only the name prefix
                    ' changes, and it depends on the language mark.
                    If (sellaTiaObvebexMain.sellaTiaService.GetLanguageMark().Equals("CS")) Then
                        Me.txtProfileName.Text = String.Format("OBD{0}/{1}", Math.Round(1000 * dTubeWidth), Math.Round(1000 * dVal))
                    Else
                        Me.txtProfileName.Text = String.Format("RECT{0}/{1}", Math.Round(1000 * dTubeWidth), Math.Round(1000 * dVal))
                    End If


                Case -1
                    '"-1;Neprirazeno"
            End Select
            ' The name is saved after the Select so that any name derived above is the one stored.
            sellaTiaObvebexAttributes.SetPipeProfileName(fPipe, Me.txtProfileName.Text)
            If (Me._mRowIndex > -1) Then Me.DataGrid.Rows.Item(Me._mRowIndex).Cells("c_profil_nazev").Value = Me.txtProfileName.Text

            '11.PROFIL - SIRKA
            If (Me.txtProfileWidth.Text.Length > 0 AndAlso Double.TryParse(Me.txtProfileWidth.Text, dVal)) Then
                sellaTiaObvebexAttributes.SetPipeProfileWidth(fPipe, dVal)
            Else
                sellaTiaObvebexAttributes.SetPipeProfileWidth(fPipe, Integer.MaxValue)
            End If

            '12.PROFIL - VYSKA
            If (Me.txtProfileHeight.Text.Length > 0 AndAlso Double.TryParse(Me.txtProfileHeight.Text, dVal)) Then
                sellaTiaObvebexAttributes.SetPipeProfileHeight(fPipe, dVal)
            Else
                sellaTiaObvebexAttributes.SetPipeProfileHeight(fPipe, Integer.MaxValue)
            End If

            '13.MATERIAL
            sellaTiaObvebexAttributes.SetPipeMaterialName(fPipe, Me.txtMaterial.Text)
            If (Me._mRowIndex > -1) Then Me.DataGrid.Rows.Item(Me._mRowIndex).Cells("c_material").Value = Me.txtMaterial.Text

            '14.CATCHMENT
            sellaTiaObvebexAttributes.SetPipeConnectedCatchment(fPipe, Me.txtCatchment.Text)

            '15.STOKA
            sellaTiaObvebexAttributes.SetPipeSewerName(fPipe, Me.txtSewer.Text)

            '16. POZNAMKA
            sellaTiaObvebexAttributes.SetPipeNote(fPipe, Me.txtNote.Text)

        Catch ex As Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUsek:SetDataUseku", ex, "")
        Finally
            '"zvyraznit vybrany objekt"
            If (reload_grid) Then Me.AccelerateDialogueLoad(Me._mSellaTiaID)
            Me.ShowFeature(Me._mSellaTiaID)

            sellaTiaObvebexMain.RefreshAllLongProfForms()
        End Try
    End Sub

    Private Sub DoRenamingInConnectedObjects(ByVal old_name As String, ByVal new_name As String)

    End Sub

    ''' <summary>
    ''' Enables the profile name, width and height boxes to match the selected profile type, and
    ''' shows the name button only for type 0. An unknown type resets the selection to the first
    ''' item.
    ''' </summary>
    Private Sub ProfileTypeChanged()
        Try

            If (Me.cbProfileType.SelectedItem Is Nothing OrElse Me.cbProfileType.ValueMember.Length < 1) Then
                Return
            End If

            Select Case CInt(CType(Me.cbProfileType.SelectedItem, System.Data.DataRowView).Row(Me.cbProfileType.ValueMember))
                Case -1
                    '"-1;Neprirazeno"

                    Me.txtProfileName.Enabled = False
                    Me.txtProfileWidth.Enabled = False
                    Me.txtProfileHeight.Enabled = False
                    Me.btnProfileName.Visible = False

                Case 0
                    '"0;# neznamy profil"

                    Me.txtProfileName.Enabled = True
                    Me.txtProfileWidth.Enabled = False
                    Me.txtProfileHeight.Enabled = False
                    Me.btnProfileName.Visible = True

                Case 1
                    'Kruhový profil

                    Me.txtProfileName.Enabled = False
                    Me.txtProfileWidth.Enabled = False
                    Me.txtProfileHeight.Enabled = True
                    Me.btnProfileName.Visible = False

                ' Types 2, 3 and 4 all take both sizes. SetDataUseku then derives the missing one
                ' for types 2 and 3, but not for type 4.
                Case 2, 3, 4
                    'Obdélníkovy profil

                    Me.txtProfileName.Enabled = False
                    Me.txtProfileWidth.Enabled = True
                    Me.txtProfileHeight.Enabled = True
                    Me.btnProfileName.Visible = False

                Case Else
                    Me.cbProfileType.SelectedIndex = 0

            End Select

        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUsek:ProfileTypeChanged", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Collects the k_usek features for the IDs in the grid's UNEDID column, in row order, skipping
    ''' IDs that match no feature. It returns Nothing, not an empty list, when nothing is found, so
    ''' callers must test for Nothing.
    ''' </summary>
    Private Function GetListOfDisplayedFeatures() As List(Of TypeLib.IFeature)
        Dim retval As List(Of TypeLib.IFeature) = Nothing

        If (Me.DataGrid.RowCount > 0 AndAlso Me.DataGrid.ColumnCount > 0 AndAlso Me.DataGrid.Columns.Contains("UNEDID")) Then
            Dim sID As String = String.Empty
            Dim ftr As TypeLib.IFeature = Nothing
            For i As Integer = 0 To Me.DataGrid.RowCount - 1
                sID = Me.DataGrid.Rows.Item(i).Cells("UNEDID").Value.ToString()
                ftr = sellaTiaObvebexMain.sellaTiaService.Table("k_usek").Feature(sID)
                If (ftr IsNot Nothing) Then
                    If (retval Is Nothing) Then retval = New List(Of TypeLib.IFeature)()
                    retval.Add(ftr)
                End If
            Next
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Turns the per mille slope text into a ratio. For example, "5" gives 0.005. Non-numeric text
    ''' gives the Integer.MaxValue marker.
    ''' </summary>
    Private Function GetSlope() As Double
        Try
            If (IsNumeric(Me.txtSlope.Text)) Then
                GetSlope = CDbl(Me.txtSlope.Text) / 1000
                Exit Function
            End If
        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUsek:GetSlope", ex, "")
        End Try
        GetSlope = Integer.MaxValue
    End Function

    ''' <summary>
    ''' Picks the roughness of the typed material for the active calculation author. An empty
    ''' material, a non-positive value, another author, or an error all give Integer.MaxValue.
    ''' </summary>
    Private Function GetRoughness() As Double
        Try
            '"vybrat z databaze, pokud neni u dani pak nastavit default"
            If (Me.txtMaterial.Text.Length < 1) Then Exit Try

            Dim dRn As Double = -1
            Dim dRm As Double = -1
            sellaTiaObvebexAttributes.GetMaterialRoughnessParameters(Me.txtMaterial.Text, dRm, dRn)
            Select Case sellaTiaObvebexMain.HydraulicCalculationAuthor
                Case CalculationAuthor.STOKA 'PROSTOR 
                    If (dRm <= 0) Then Exit Try '"prevest na deafultni postup"
                    Return dRm

                Case CalculationAuthor.CHEZY, CalculationAuthor.BERNOULLI 'STOKER
                    If (dRn <= 0) Then Exit Try '"prevest na deafultni postup"
                    ' A value above 1 is taken as a reciprocal and inverted. For example, 75
                    ' becomes about 0.0133.
                    If (dRn > 1) Then dRn = 1 / dRn
                    Return dRn
            End Select
        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUsek:GetRoughness", ex, "")
        End Try
        Return Integer.MaxValue
    End Function

    ''' <summary>
    ''' Reads the profile type, width and height from the form into the ByRef parameters and
    ''' validates them. It returns True only when they can be used. The parameters are reset first,
    ''' so on False the caller holds marker values and empty arrays.
    ''' </summary>
    Private Function GetProfileCharacteristics(ByRef intType As Integer, ByRef dSirka As Double, ByRef dVyska As Double, ByRef wkbType As enumWKBGeometry, ByRef x() As Double, ByRef y() As Double) As Boolean
        Try
            intType = Integer.MaxValue
            dSirka = Integer.MaxValue
            dVyska = Integer.MaxValue
            ReDim x(-1)
            ReDim y(-1)

            If (IsNumeric(Me.cbProfileType.SelectedValue)) Then
                intType = CInt(Me.cbProfileType.SelectedValue)
            End If
            If (IsNumeric(Me.txtProfileWidth.Text)) Then
                dSirka = CDbl(Me.txtProfileWidth.Text)
            End If
            If (IsNumeric(Me.txtProfileHeight.Text)) Then
                dVyska = CDbl(Me.txtProfileHeight.Text)
            End If

            ' Both sizes must be numeric even for type 0, whose sizes come from the named profile.
            If (intType > -1) AndAlso (dSirka <> Integer.MaxValue) AndAlso (dVyska <> Integer.MaxValue) Then
                Select Case intType
                    Case 0 '"volba podle defaulni nabidky profilu"
                        Dim bRes As Boolean = False
                        If (Me.txtProfileName.Text.Length > 0) Then _
                            bRes = sellaTiaObvebexMain.CommonData.GetProfileParameters(Me.txtProfileName.Text, dSirka, dVyska, wkbType, x, y)
                        Return bRes

                    Case 1 '"kruhový profil"
                        If dVyska <= 0 Then dVyska = dSirka
                        If dVyska <= 0 Then Return False

                    Case 2 '"obdélníkový profil"
                        ' A zero or negative size is derived from the other one with the same
                        ' ratios SetDataUseku uses. A size that is still not positive gives False.
                        If dSirka <= 0 Then dSirka = dVyska * (2 / 3)
                        If dSirka <= 0 Then Return False

                    Case 3 '"hruškovité profil"
                        If dSirka <= 0 Then dSirka = dVyska * 1.5772870662460567
                        If dSirka <= 0 Then Return False

                    Case 4 '"obdélníkový trubní profil"
                        If dVyska <= 0 Then Return False
                        If dSirka <= 0 Then Return False

                    ' Any type above 4 is accepted unchanged and returns True.
                    Case Else

                End Select
                Return True

            End If
        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUsek:GetProfileCharacteristics", ex, "")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Asks the user for a division coefficient and works out the minimum slope for the reduced
    ''' flow, showing it in per mille.
    ''' </summary>
    Private Sub RecomputeMinSlope(ByVal intType As Integer, ByVal dSirka As Double, ByVal dVyska As Double, ByVal wkbType As Integer, ByVal x() As Double, ByVal y() As Double, ByVal dSklon As Double, ByVal dDrsnost As Double, ByVal dQskut As Double)
        Try
            '"pouzit data k výpoctu zanesenosti"
            ' Sedimentace

            Dim iCoefRis As Double = 3.0#
            Dim sMsg As String = sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_min_slope_input")
            Dim sTitl As String = sellaTiaObvebexMain.UpdateLanguageOfTextItem("prompt_min_slope_title")
            Dim sRes As String = InputBox(sMsg, sTitl, iCoefRis.ToString())
            ' An empty reply, such as after Cancel, keeps 3, and text that does not parse falls
            ' back to 3. A zero coefficient also becomes 3, which avoids dividing by zero.
            If (sRes.Length > 0) AndAlso (Not Double.TryParse(sRes, iCoefRis)) Then iCoefRis = 3.0#
            If (iCoefRis = 0) Then iCoefRis = 3

            ' For example, an actual flow of 0.09 with coefficient 3 gives a minimum flow of 0.03.
            Dim dQmin As Double = dQskut / iCoefRis
            Dim dVmin As Double = 0.0
            Dim dHmin As Double = 0.0
            Dim dRmin As Double = 0.0
            Dim dTuMin As Double = 0.0
            Dim dImin As Double = 0.0

            If (sellaTiaObvebexCalculation.ComputePipeSiltingParameters(sellaTiaObvebexMain.HydraulicCalculationAuthor, _
                                                   intType, dSirka, dVyska, wkbType, x, y, Math.Abs(dSklon), dDrsnost, _
                                                   dQmin, dVmin, dHmin, dRmin, dTuMin, dImin) = True) Then

                Me.txtImin.Text = Math.Round((1000 * dImin), 2).ToString

            End If

        Catch ex As System.Exception
            sellaTiaObvebexMain.GlobalWriteError("sellaTiaObvebexUsek:RecomputeMinSlope", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the two-column grid with pairs of height and a chosen quantity. The second column
    ''' header follows the combo box index from 0 to 5, and any other index keeps the current
    ''' header.
    ''' </summary>
    Private Sub SetHWSPRDataToGrid(ByVal arrH() As Double, ByVal arrWSPRVQ() As Double)
        With Me.gHWSPR
            Select Case Me.cbHWSPR.SelectedIndex
                Case 0
                    .Columns(1).HeaderText = sellaTiaObvebexMain.UpdateLanguageOfTextItem("relation_axis_height_width")
                Case 1
                    .Columns(1).HeaderText = sellaTiaObvebexMain.UpdateLanguageOfTextItem("relation_axis_height_area")
                Case 2
                    .Columns(1).HeaderText = sellaTiaObvebexMain.UpdateLanguageOfTextItem("relation_axis_height_circumreference")
                Case 3
                    .Columns(1).HeaderText = sellaTiaObvebexMain.UpdateLanguageOfTextItem("relation_axis_height_radius")
                Case 4
                    .Columns(1).HeaderText = sellaTiaObvebexMain.UpdateLanguageOfTextItem("relation_axis_height_velocity")
                Case 5
                    .Columns(1).HeaderText = sellaTiaObvebexMain.UpdateLanguageOfTextItem("relation_axis_height_flow")
            End Select
            .Columns(0).HeaderText = sellaTiaObvebexMain.UpdateLanguageOfTextItem("relation_axis_height")
        End With

        If (arrH IsNot Nothing AndAlso arrH.Length > 0) Then
            Dim iLen As Integer = 0
            ' The row count comes from the second array. An empty or missing second array gives
            ' zero rows even when heights are present.
            If (arrWSPRVQ IsNot Nothing AndAlso arrWSPRVQ.Length > 0) Then iLen = arrWSPRVQ.Length
            With Me.gHWSPR
                .RowCount = iLen
                If (iLen > 0) Then
                    iLen -= 1
                    For i As Integer = 0 To iLen
                        ' Both arrays are rounded to three decimals in place, so the caller's
                        ' arrays hold the rounded values after the call.
                        arrH(i) = Math.Round(arrH(i), 3)
                        .Item(0, i).Value = arrH(i)
                        arrWSPRVQ(i) = Math.Round(arrWSPRVQ(i), 3)
                        .Item(1, i).Value = arrWSPRVQ(i)
                    Next
                End If
            End With
        Else
            ' Missing or empty heights clear the grid.
            Me.gHWSPR.RowCount = 0
        End If
    End Sub


End Class
