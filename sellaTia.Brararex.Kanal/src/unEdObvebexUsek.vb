' Windows Forms dialog for editing records of the "k_usek" table, listing them in a grid and
' running hydraulic calculations on the current cross-section. A grid click passes the row index
' to GetDataUseku. Apply writes the fields back through SetDataUseku. The current record's
' identifier is held in _mSellaTiaID, which Apply, closing and renaming all read. The hydraulic
' buttons read slope, roughness and profile data from the fields, call the calculation routines
' and write rounded results into text boxes, with Integer.MaxValue used throughout as the "no
' usable value" marker. The pick-list buttons open a shared list dialog over related tables and
' copy the chosen value back into a field.
Partial Friend Class sellaTiaObvebexUsek
    Inherits System.Windows.Forms.Form

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        With DataGrid
            ' Users may not add, delete or reorder rows and columns, so the grid's contents change
            ' only through this form's own code.
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = False
            ' With auto-generation off, a bound data source creates no columns; the columns come
            ' only from the code that fills the grid.
            .AutoGenerateColumns = False
            .RowHeadersWidth = 20
            ' Clearing both counts makes the grid start empty until it is first filled.
            .ColumnCount = 0
            .RowCount = 0
            ' The grid takes the form's font so that its text matches the other controls.
            .Font = Me.Font
        End With

    End Sub

#Region "VARIABLES"
    ''' <summary>
    ''' Index of the grid row last loaded; -1 means none. toolRename reloads this row after
    ''' renaming.
    ''' </summary>
    Private _mRowIndex As Integer = -1
    ''' <summary>
    ''' Identifier of the record being edited; an empty string means no record, which Apply and
    ''' FormClosing both check.
    ''' </summary>
    Private _mSellaTiaID As String = String.Empty
    Private _mIsFillingGrid As Boolean = False
    Private _mFirstVisibleColumnIndex As Integer = -1
    Private _mIsQuery As Boolean = False
    ''' <summary>
    ''' Query text for the rows shown in the grid; toolDataOut uses it to select the same features
    ''' on the map, and does nothing while it is empty.
    ''' </summary>
    Private _mSqlDataGrid As String = String.Empty
    ''' <summary>
    ''' When True, the next Load skips the query reset and the grid fill. Load then sets it back to
    ''' False, so it affects only one load.
    ''' </summary>
    Private _mAcceleratedLoad As Boolean = False
#End Region

    Private Sub unEdObvebexUsek_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        Try
            ' The marker is set before UpdateLanguageOfForm so it is already on the grid when the
            ' form's controls are translated.
            DataGrid.Tag = "DONOTTRANSLATE"

            UpdateLanguageOfForm(Me)
            PrepareDialogueBeforeDisplay()

            ' Normal path: leave query mode and fill the grid from the table.
            If _mAcceleratedLoad = False Then
                SetQueryState(False)
                FillGridByTableData(False)
            End If

            If _mAcceleratedLoad = True Then
                ' On an accelerated load, _mQuery is cleared and the flag is reset so the next
                ' opening does the full fill.
                _mQuery = String.Empty
                _mAcceleratedLoad = False
            End If

            ' Setting the width raises Resize if the value changes, which lays out the panels for
            ' the new size.
            Me.Width = 520
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:unEdObvebexUsek_Load", ex, "")
        End Try

    End Sub

    Private Sub unEdObvebexUsek_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize

        Try
            ' scMain stretches to 25 px from the form's right edge and stops 5 px above
            ' TableLayoutPanel1. For example, a 520 px wide form with scMain.Left at 10 gives a
            ' width of 485.
            scMain.Width = Me.Width - scMain.Left - 25
            scMain.Height = TableLayoutPanel1.Top - scMain.Top - 5
            ' The curve selector fills the tab panel's width, less a 10 px margin.
            cbHWSPR.Width = tcPanel.Width - cbHWSPR.Left - 10
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:unEdObvebexUsek_Resize", ex, "")
        End Try

    End Sub

    Private Sub unEdObvebexUsek_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Try
            ' Removes the map highlight (flag False) from the record being edited; when no record
            ' is loaded there is nothing to clear.
            If _mSellaTiaID.Length > 0 Then
                sellaTiaService.HighlightFeature("k_usek", sellaTiaService.Table("k_usek").Feature(_mSellaTiaID).Index, False)
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:unEdObvebexUsek_FormClosing", ex, "")
        End Try

    End Sub

#Region "BUTTONS RIGHT"
    Private Sub btnApply_Click(sender As System.Object, e As System.EventArgs) Handles btnApply.Click

        ' Without a loaded record there is nothing to save, so the fields are not written.
        If _mSellaTiaID Is Nothing OrElse _mSellaTiaID.Length = 0 Then
            Exit Sub
        End If

        SetDataUseku()
        ' The property grid is refreshed only after SetDataUseku, so it shows the values just
        ' written.
        sellaTiaService.UpdatePropertyGrid()

    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        ' DialogResult is set before Close so a caller using ShowDialog receives Cancel.
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
#End Region

#Region "HYDRAULIC COMPUTATION"

    Private Sub bSlope_Click(sender As System.Object, e As System.EventArgs) Handles bSlope.Click

        Dim vtemp As Double = 0
        ' Copies the computed slope into the slope field, rounded to at most two decimals;
        ' "3.14159" becomes "3.14" and "2.5" stays "2.5". Text that is empty or does not parse
        ' under the current culture leaves txtSlope unchanged.
        If txtCSlope.Text.Length > 0 AndAlso Double.TryParse(txtCSlope.Text, vtemp) Then
            txtSlope.Text = String.Format("{0:0.##}", vtemp)
        End If

    End Sub

    Private Sub bLength_Click(sender As System.Object, e As System.EventArgs) Handles bLength.Click

        Dim vtemp As Double = 0
        ' Same rule for the length: "12.3456" becomes "12.35", and unparsable text leaves
        ' txtLength untouched.
        If txtCLength.Text.Length > 0 AndAlso Double.TryParse(txtCLength.Text, vtemp) Then
            txtLength.Text = String.Format("{0:0.##}", vtemp)
        End If

    End Sub

#End Region

#Region "DATA GRID"
    Private Sub DataGrid_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGrid.CellMouseClick

        ' For a click on the column header row, e.RowIndex is -1, and that value is passed on
        ' unchanged.
        GetDataUseku(e.RowIndex)

    End Sub

    Private Sub DataGrid_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles DataGrid.KeyUp
        ' Checked on KeyUp, so the copy happens when C is released while Control is held.
        If e.KeyCode = Keys.C AndAlso e.Control = True Then
            ' VZIT DATA TO CLIPBOARD
            DataGridViewCopyData(DataGrid)
        End If
    End Sub

    Private Sub cbProfileType_SelectedValueChanged(sender As System.Object, e As System.EventArgs) Handles cbProfileType.SelectedValueChanged

        ' Runs on every change of the selected profile type, including changes made by code.
        ProfileTypeChanged()

    End Sub

#End Region

#Region "HYDRAULICS BUTTONS"

    Private Sub bPresentQ_Click(sender As System.Object, e As System.EventArgs) Handles bPresentQ.Click

        Try
            ' Outputs are emptied first, so a failed calculation does not leave results from an
            ' earlier run on screen.
            txtH.Text = String.Empty
            txtVmax.Text = String.Empty

            ClearComputedValues(True, False, False)

            Dim slope As Double = GetSlope()
            Dim rough As Double = GetRoughness()
            ' The flow starts at the sentinel and keeps it unless txtQmax holds numeric text; the
            ' later check then skips the whole calculation.
            Dim qmax As Double = Integer.MaxValue

            If txtQmax.Text.Length > 0 AndAlso IsNumeric(txtQmax.Text) Then
                ' The text is converted to Double implicitly; the IsNumeric test above keeps this
                ' conversion from throwing.
                qmax = txtQmax.Text
            End If

            ' Slope and roughness are checked against the same sentinel, so a missing value for
            ' any of the three inputs skips the calculation without a message.
            If qmax <> Integer.MaxValue AndAlso slope <> Integer.MaxValue AndAlso rough <> Integer.MaxValue Then
                Dim profileType As Integer
                Dim profileWidth As Double
                Dim profileHeight As Double
                Dim geometry As sellaTia.Common.enumWKBGeometry
                Dim vX() As Double = {}
                Dim vY() As Double = {}

                If GetProfileCharacteristics(profileType, profileWidth, profileHeight, geometry, vX, vY) Then
                    Dim Vmax As Double = 0
                    Dim H As Double = 0
                    Dim B As Double = 0
                    Dim S As Double = 0
                    Dim R As Double = 0

                    ' Only the size of the slope is passed (-0.004 becomes 0.004). The routine
                    ' fills Vmax, H, B, S and R by reference, and on success they are shown
                    ' rounded to 2, 3, 3 and 3 decimals.
                    If GetAttributesOfProfile_UniformFlow_ByFlow(HydraulicCalculationAuthor, profileType, profileWidth, profileHeight, geometry, vX, vY, Math.Abs(slope), rough, qmax, Vmax, H, B, S, R) Then
                        txtH.Text = Math.Round(H, 2).ToString
                        txtS.Text = Math.Round(S, 3).ToString
                        txtR.Text = Math.Round(R, 3).ToString
                        txtVmax.Text = Math.Round(Vmax, 3).ToString

                    End If

                    ' The Froude number and shear stress are computed outside the success check,
                    ' so when the flow routine returns False they use the zero starting values of
                    ' Vmax, B, S and R.
                    Dim FroudeNumber As Double = GetFroudeNumber(Vmax, B, S)
                    txtFr.Text = Math.Round(FroudeNumber, 1).ToString

                    Dim ShearStress As Double = GetShearStress(R, Math.Abs(slope))
                    txtTu.Text = Math.Round(ShearStress, 1).ToString

                    ' Unlike the calls above, this one gets the signed slope together with the
                    ' entered flow.
                    RecomputeMinSlope(profileType, profileWidth, profileHeight, geometry, vX, vY, slope, rough, qmax)

                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:bPresentQ_Click", ex, "")
        End Try

    End Sub

    Private Sub bPresentH_Click(sender As System.Object, e As System.EventArgs) Handles bPresentH.Click

        Try
            ' Mirror of the flow button: the depth in txtH is the input, so the flow and velocity
            ' fields are cleared first.
            txtQmax.Text = String.Empty
            txtVmax.Text = String.Empty

            ClearComputedValues(False, True, False)

            Dim slope = GetSlope()
            Dim rough = GetRoughness()
            Dim hmax As Double = Integer.MaxValue

            If txtH.Text.Length > 0 AndAlso IsNumeric(txtH.Text) Then
                ' Implicit conversion after the IsNumeric check, as for the flow.
                hmax = txtH.Text
            End If

            If hmax <> Integer.MaxValue AndAlso slope <> Integer.MaxValue AndAlso rough <> Integer.MaxValue Then
                Dim profileType As Integer
                Dim profileWidth As Double
                Dim profileHeight As Double
                Dim geometry As sellaTia.Common.enumWKBGeometry
                Dim vX() As Double = {}
                Dim vY() As Double = {}

                If GetProfileCharacteristics(profileType, profileWidth, profileHeight, geometry, vX, vY) Then
                    Dim Qmax As Double = 0
                    Dim Vmax As Double = 0
                    Dim B As Double = 0
                    Dim S As Double = 0
                    Dim R As Double = 0

                    ' Qmax is returned by reference and shown with 2 decimals; S, R and Vmax are
                    ' shown with 3.
                    If GetAttributesOfProfile_UniformFlow_ByWaterDepth(HydraulicCalculationAuthor, profileType, profileWidth, profileHeight, geometry, vX, vY, Math.Abs(slope), rough, hmax, Qmax, Vmax, B, S, R) Then
                        txtQmax.Text = Math.Round(Qmax, 2).ToString
                        txtS.Text = Math.Round(S, 3).ToString
                        txtR.Text = Math.Round(R, 3).ToString
                        txtVmax.Text = Math.Round(Vmax, 3).ToString
                    End If

                    Dim FroudeNumber As Double = GetFroudeNumber(Vmax, B, S)
                    txtFr.Text = Math.Round(FroudeNumber, 1).ToString

                    Dim ShearStress As Double = GetShearStress(R, Math.Abs(slope))
                    txtTu.Text = Math.Round(ShearStress, 1).ToString

                    ' The computed Qmax is passed here; if the depth routine returned False, it is
                    ' still 0.
                    RecomputeMinSlope(profileType, profileWidth, profileHeight, geometry, vX, vY, slope, rough, Qmax)

                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:bPresentH_Click", ex, "")
        End Try

    End Sub

    Private Sub bPresentCapacity_Click(sender As System.Object, e As System.EventArgs) Handles bPresentCapacity.Click

        Try
            Dim slope As Double = GetSlope()
            Dim rough As Double = GetRoughness()

            ' Capacity needs only slope, roughness and the profile, with no flow or depth input.
            ' Old results are not cleared, so they remain if the routine returns False.
            If slope <> Integer.MaxValue AndAlso rough <> Integer.MaxValue Then
                Dim profileType As Integer
                Dim profileWidth As Double
                Dim profileHeight As Double
                Dim geometry As sellaTia.Common.enumWKBGeometry
                Dim vX() As Double = {}
                Dim vY() As Double = {}

                If GetProfileCharacteristics(profileType, profileWidth, profileHeight, geometry, vX, vY) Then
                    Dim Qkap As Double = 0
                    Dim Vkap As Double = 0

                    ' Qkap and Vkap come back by reference and are shown with 3 decimals.
                    If sellaTiaObvebexCalculation.GetAttributesOfProfile_Capacity(HydraulicCalculationAuthor, profileType, profileWidth, profileHeight, geometry, vX, vY, Math.Abs(slope), rough, Qkap, Vkap) Then
                        txtQkap.Text = Math.Round(Qkap, 3).ToString
                        txtVkap.Text = Math.Round(Vkap, 3).ToString
                    End If

                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:bPresentCapacity_Click", ex, "")
        End Try

    End Sub

    Private Sub bDesign_Click(sender As System.Object, e As System.EventArgs) Handles bDesign.Click

        Try

            ClearComputedValues(False, False, True)

            Dim qkap As Double = Integer.MaxValue
            Dim qmax As Double = Integer.MaxValue

            If txtQkap.Text.Length > 0 AndAlso IsNumeric(txtQkap.Text) Then
                qkap = txtQkap.Text
            End If

            If txtQmax.Text.Length > 0 AndAlso IsNumeric(txtQmax.Text) Then
                qmax = txtQmax.Text
            End If

            ' Both txtQkap and txtQmax must hold numbers before anything is computed, although
            ' only qmax is passed to the sizing call.
            If qkap <> Integer.MaxValue AndAlso qmax <> Integer.MaxValue Then

                Dim slope As Double = GetSlope()
                If slope <> Integer.MaxValue Then

                    Dim rough As Double = GetRoughness()
                    If rough <> Integer.MaxValue Then

                        Dim profileType As Integer
                        Dim profileWidth As Double
                        Dim profileHeight As Double
                        Dim geometry As sellaTia.Common.enumWKBGeometry
                        Dim vX() As Double = {}
                        Dim vY() As Double = {}

                        If GetProfileCharacteristics(profileType, profileWidth, profileHeight, geometry, vX, vY) Then
                            Dim profileName As String = String.Empty

                            ' GetDesignProfileSize overwrites profileName, profileWidth and
                            ' profileHeight by reference, so the capacity and uniform-flow calls
                            ' below work on the designed size rather than the entered one.
                            If GetDesignProfileSize(HydraulicCalculationAuthor, profileType, geometry, vX, vY, Math.Abs(slope), rough, qmax, profileName, profileWidth, profileHeight) Then
                                txtDesignProfileName.Text = profileName

                                ' Profile type 1 shows only the width (for example "0.4"); other
                                ' types show width/height (for example "0.6/0.9").
                                If profileType = 1 Then
                                    txtDesignProfileSize.Text = Math.Round(profileWidth, 3).ToString
                                Else
                                    txtDesignProfileSize.Text = String.Format("{0}/{1}", Math.Round(profileWidth, 3), Math.Round(profileHeight, 3))
                                End If

                                ' CAPACITY
                                Dim kapV As Double = 0
                                ' qkap is reset to 0 before it is reused as the by-reference
                                ' output of the capacity call.
                                qkap = 0
                                If sellaTiaObvebexCalculation.GetAttributesOfProfile_Capacity(HydraulicCalculationAuthor, profileType, profileWidth, profileHeight, geometry, vX, vY, Math.Abs(slope), rough, qkap, kapV) Then
                                    txtDesignProfileQkap.Text = Math.Round(qkap, 3).ToString
                                    txtDesignProfileVkap.Text = Math.Round(kapV, 3).ToString
                                End If

                                ' UNIFORM FLOW
                                Dim Vmax As Double = 0
                                Dim H As Double = 0
                                Dim B As Double = 0
                                Dim S As Double = 0
                                Dim R As Double = 0
                                ' Uniform flow for the designed profile at the entered flow;
                                ' results go only to the design fields, leaving the main result
                                ' fields as they were.
                                If sellaTiaObvebexCalculation.GetAttributesOfProfile_UniformFlow_ByFlow(HydraulicCalculationAuthor, profileType, profileWidth, profileHeight, geometry, vX, vY, Math.Abs(slope), rough, qmax, Vmax, H, B, S, R) Then
                                    txtDesignProfileWaterDepth.Text = Math.Round(H, 2).ToString
                                    txtDesignProfileArea.Text = Math.Round(S, 3).ToString
                                    txtDesignProfileHydraulicRadius.Text = Math.Round(R, 3).ToString
                                    txtDesignProfileVelocity.Text = Math.Round(Vmax, 3).ToString
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:bDesign_Click", ex, "")
        End Try

    End Sub

    Private Sub bCharGraph_Click(sender As System.Object, e As System.EventArgs) Handles bCharGraph.Click

        Try
            Dim rough As Double = GetRoughness()

            If rough <> Integer.MaxValue Then

                Dim profileType As Integer
                Dim profileWidth As Double
                Dim profileHeight As Double
                Dim geometry As sellaTia.Common.enumWKBGeometry
                Dim vX() As Double = {}
                Dim vY() As Double = {}

                If GetProfileCharacteristics(profileType, profileWidth, profileHeight, geometry, vX, vY) Then
                    Dim vh() As Double = Nothing

                    ' The selected curve decides which data are needed. Indexes 0 to 3 need only
                    ' roughness and the profile, while 4 and 5 also need a valid slope. Any other
                    ' index, such as -1 when nothing is selected, does nothing.
                    Select Case cbHWSPR.SelectedIndex
                        ' h W, S, P, R
                        Case Is = 0, 1, 2, 3
                            Dim vW() As Double = Nothing
                            Dim vP() As Double = Nothing
                            Dim vS() As Double = Nothing
                            Dim vR() As Double = Nothing

                            ' vh is the shared first series for every curve. Note that the output
                            ' order here is vS before vP, which differs from the order of the
                            ' index checks below.
                            If GetProfileCharacteristics_GetAllCurves(HydraulicCalculationAuthor, profileType, profileWidth, profileHeight, geometry, vX, vY, rough, vh, vW, vS, vP, vR) Then
                                If cbHWSPR.SelectedIndex = 0 Then
                                    ' The same pair of arrays goes to both the grid and the graph,
                                    ' so the two always show the same data.
                                    SetHWSPRDataToGrid(vh, vW)
                                    FillGraphHWSPR(vh, vW)
                                ElseIf cbHWSPR.SelectedIndex = 1 Then
                                    SetHWSPRDataToGrid(vh, vS)
                                    FillGraphHWSPR(vh, vS)
                                ElseIf cbHWSPR.SelectedIndex = 2 Then
                                    SetHWSPRDataToGrid(vh, vP)
                                    FillGraphHWSPR(vh, vP)
                                ElseIf cbHWSPR.SelectedIndex = 3 Then
                                    SetHWSPRDataToGrid(vh, vR)
                                    FillGraphHWSPR(vh, vR)
                                End If
                            End If

                        Case 4 To 5
                            ' vkap Qkap
                            Dim slope As Double = GetSlope()
                            If slope <> Integer.MaxValue Then

                                Dim vV() As Double = Nothing
                                Dim vQ() As Double = Nothing
                                ' The slope is passed as its absolute value, as in the other
                                ' hydraulic calls.
                                If GetHydraulicCharacteristics_GetAllCurves(HydraulicCalculationAuthor, profileType, profileWidth, profileHeight, geometry, vX, vY, rough, Math.Abs(slope), vh, vV, vQ) Then
                                    If cbHWSPR.SelectedIndex = 4 Then
                                        SetHWSPRDataToGrid(vh, vV)
                                        FillGraphHWSPR(vh, vV)
                                    ElseIf cbHWSPR.SelectedIndex = 5 Then
                                        SetHWSPRDataToGrid(vh, vQ)
                                        FillGraphHWSPR(vh, vQ)
                                    End If
                                End If

                            End If
                    End Select

                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:bCharGraph_Click", ex, "")
        End Try

    End Sub

#End Region

#Region "CHOICE FROM LIST"

    Private Sub btnFromNode_Click(sender As System.Object, e As System.EventArgs) Handles btnFromNode.Click
        Try
            'Vybira uzel
            Dim uff As New sellaTia.Common.sellaTiaList
            uff.Text = UpdateLanguageOfTextItem("list_of_manholes")
            ' Lists the "k_uzel" features by UNEDID and preselects the node already entered, if
            ' any.
            uff.ListAllFeatures("k_uzel", "UNEDID", Nothing, Nothing)
            If txtFromNode.Text.Length > 0 Then
                uff.SetSelectedBySellaTiaId(txtFromNode.Text)
            End If
            uff.ShowDialog(Me)

            ' The field changes only on OK with a non-empty identifier. The identifier is also
            ' stored in Tag, and a cancel keeps the previous node.
            If uff.DialogResult = Windows.Forms.DialogResult.OK AndAlso uff.SelectedSellatiaID.Length > 0 Then
                txtFromNode.Text = uff.SelectedSellatiaID
                txtFromNode.Tag = uff.SelectedSellatiaID
            End If

            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
            ' explicitly here.
            uff.Close()
            uff.Dispose()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:btnFromNode_Click", ex, "")
        End Try

    End Sub

    Private Sub btnToNode_Click(sender As System.Object, e As System.EventArgs) Handles btnToNode.Click
        Try
            'Vybira uzel
            Dim uff As New sellaTia.Common.sellaTiaList
            uff.Text = UpdateLanguageOfTextItem("list_of_manholes")
            ' Same flow as the upstream node button, but it fills txtToNode.
            uff.ListAllFeatures("k_uzel", "UNEDID", Nothing, Nothing)
            If txtToNode.Text.Length > 0 Then
                uff.SetSelectedBySellaTiaId(txtToNode.Text)
            End If
            uff.ShowDialog(Me)

            If uff.DialogResult = Windows.Forms.DialogResult.OK AndAlso uff.SelectedSellatiaID.Length > 0 Then
                txtToNode.Text = uff.SelectedSellatiaID
                txtToNode.Tag = uff.SelectedSellatiaID
            End If

            uff.Close()
            uff.Dispose()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:btnToNode_Click", ex, "")
        End Try

    End Sub

    Private Sub btnProfileName_Click(sender As System.Object, e As System.EventArgs) Handles btnProfileName.Click
        Try
            'Vybira profil
            Dim uff As New sellaTia.Common.sellaTiaList
            uff.Text = UpdateLanguageOfTextItem("list_of_user_profiles")
            uff.ListAllFeatures("c_profil_nazev", "nazev", Nothing, Nothing)

            If txtProfileName.Text.Length > 0 Then
                ' Preselection matches on the listed text (the profile name), not on an
                ' identifier.
                uff.SetSelectedByListedText(txtProfileName.Text)
            End If
            uff.ShowDialog(Me)

            If uff.DialogResult = Windows.Forms.DialogResult.OK AndAlso uff.SelectedIndex > -1 Then
                ' SelectedIndex is used directly as a row index into the "c_profil_nazev"
                ' DataTable, so this relies on the list showing rows in table order. Name, width
                ' and height are copied together.
                txtProfileName.Text = sellaTiaService.Table("c_profil_nazev").DataTable.Rows(uff.SelectedIndex)("nazev").ToString
                txtProfileWidth.Text = sellaTiaService.Table("c_profil_nazev").DataTable.Rows(uff.SelectedIndex)("sirka").ToString
                txtProfileHeight.Text = sellaTiaService.Table("c_profil_nazev").DataTable.Rows(uff.SelectedIndex)("vyska").ToString
            End If

            uff.Close()
            uff.Dispose()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:btnProfileName_Click", ex, "")
        End Try

    End Sub

    Private Sub btnMaterial_Click(sender As System.Object, e As System.EventArgs) Handles btnMaterial.Click
        Try
            Dim uff As New sellaTia.Common.sellaTiaList
            uff.Text = UpdateLanguageOfTextItem("list_of_materials")
            uff.ListAllFeatures("c_material", "nazev", Nothing, Nothing)

            If txtMaterial.Text.Length > 0 Then
                uff.SetSelectedByListedText(txtMaterial.Text)
            End If

            uff.ShowDialog(Me)

            ' Unlike the node pickers, confirming with no selection clears the material field.
            If uff.DialogResult = Windows.Forms.DialogResult.OK Then
                If uff.SelectedIndex > -1 Then
                    txtMaterial.Text = sellaTiaService.Table("c_material").DataTable.Rows(uff.SelectedIndex)("nazev").ToString
                Else
                    txtMaterial.Text = String.Empty
                End If
            End If

            uff.Close()
            uff.Dispose()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:btnMaterial_Click", ex, "")
        End Try

    End Sub

    Private Sub btnCatchment_Click(sender As System.Object, e As System.EventArgs) Handles btnCatchment.Click
        Try
            Dim uff As New sellaTia.Common.sellaTiaList
            uff.Text = UpdateLanguageOfTextItem("list_of_catchments")
            ' Catchments are listed and copied by their UNEDID column from the "povodi" table.
            uff.ListAllFeatures("povodi", "UNEDID", Nothing, Nothing)

            If txtCatchment.Text.Length > 0 Then
                uff.SetSelectedByListedText(txtCatchment.Text)
            End If

            uff.ShowDialog(Me)

            If uff.DialogResult = Windows.Forms.DialogResult.OK Then
                If uff.SelectedIndex > -1 Then
                    ' As with materials, the row index assumes the list and the DataTable share
                    ' the same order.
                    txtCatchment.Text = sellaTiaService.Table("povodi").DataTable.Rows(uff.SelectedIndex)("UNEDID").ToString
                Else
                    txtCatchment.Text = String.Empty
                End If
            End If

            uff.Close()
            uff.Dispose()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:btnCatchment_Click", ex, "")
        End Try

    End Sub

    Private Sub btnSewer_Click(sender As System.Object, e As System.EventArgs) Handles btnSewer.Click
        Try

            Dim uff As New sellaTia.Common.sellaTiaList
            uff.Text = UpdateLanguageOfTextItem("list_of_sewer_pipelines")
            ' Sewer lines come from "c_stoka" by name; confirming with no selection clears the
            ' field.
            uff.ListAllFeatures("c_stoka", "nazev", Nothing, Nothing)

            If txtSewer.Text.Length > 0 Then
                uff.SetSelectedByListedText(txtSewer.Text)
            End If

            uff.ShowDialog(Me)

            If uff.DialogResult = Windows.Forms.DialogResult.OK Then
                If uff.SelectedIndex > -1 Then
                    txtSewer.Text = sellaTiaService.Table("c_stoka").DataTable.Rows(uff.SelectedIndex)("nazev").ToString
                Else
                    txtSewer.Text = String.Empty
                End If
            End If

            uff.Close()
            uff.Dispose()
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:btnSewer_Click", ex, "")
        End Try

    End Sub

#End Region

#Region "INFO BOXES"

    Private Sub txtUpLevel_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtUpLevel.TextChanged

        ' Any edit of the upstream level refreshes the derived info boxes, including edits made by
        ' code such as the double-click below.
        UpdateInfoTextComputedBoxes()

    End Sub

    Private Sub txtDwnLevel_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtDwnLevel.TextChanged

        ' Same refresh for the downstream level.
        UpdateInfoTextComputedBoxes()

    End Sub

#End Region

    Private Sub lblUpLevel_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lblUpLevel.MouseDoubleClick
        If txtFromNode.Text.Length > 0 Then
            ' The upstream level can be derived from a depth only when a from-node is entered and
            ' found in "k_uzel".
            Dim uzel As sellaTia.TypeLib.IFeature = sellaTiaService.Table("k_uzel").Feature(txtFromNode.Text)
            If uzel IsNot Nothing Then
                Dim IL As Double = GetNodeInvertLevel(uzel)
                Dim TL As Double = GetNodeTerrainLevel(uzel)
                ' Both node levels must be known; the sentinel means one is missing.
                If TL <> Integer.MaxValue AndAlso IL <> Integer.MaxValue Then
                    Dim inputdepth As String = InputBox("Enter value of upstream depth:", "Depth input")
                    ' InputBox returns an empty string when cancelled, so a cancel ends here.
                    If inputdepth.Length > 0 Then
                        inputdepth = StringToNumber(inputdepth)
                        Dim vtemp As Single = 0
                        If Single.TryParse(inputdepth, vtemp) Then
                            ' The depth may not exceed the distance between terrain and invert.
                            ' With a terrain level of 250.00, an invert of 247.50 and a depth of
                            ' 1.2, the field gets 248.80; a depth of 3 is rejected silently.
                            If (TL - IL) >= vtemp Then
                                ' The "N2" format adds the culture's group separators, so 1248.8
                                ' is shown as "1,248.80" in an English culture.
                                txtUpLevel.Text = (TL - vtemp).ToString("N2")
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub lblDwnLevel_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lblDwnLevel.MouseDoubleClick
        If txtToNode.Text.Length > 0 Then
            ' Same rule for the downstream end, using the to-node.
            Dim uzel As sellaTia.TypeLib.IFeature = sellaTiaService.Table("k_uzel").Feature(txtToNode.Text)
            If uzel IsNot Nothing Then
                Dim IL As Double = GetNodeInvertLevel(uzel)
                Dim TL As Double = GetNodeTerrainLevel(uzel)
                If TL <> Integer.MaxValue AndAlso IL <> Integer.MaxValue Then
                    Dim inputdepth As String = InputBox("Enter value of downstream depth:", "Depth input")
                    If inputdepth.Length > 0 Then
                        inputdepth = StringToNumber(inputdepth)
                        Dim vtemp As Single = 0
                        If Single.TryParse(inputdepth, vtemp) Then
                            If (TL - IL) >= vtemp Then
                                txtDwnLevel.Text = (TL - vtemp).ToString("N2")
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub toolFce_ButtonClick(sender As Object, e As System.EventArgs) Handles toolFce.ButtonClick
        ' A click on the main part of the split button also opens its drop-down, so both parts
        ' behave the same.
        toolFce.ShowDropDown()
    End Sub

    Private Sub toolDataIn_Click(sender As System.Object, e As System.EventArgs) Handles toolDataIn.Click

        Try
            ' Leaves query mode and refills the grid from the whole table; True is passed here,
            ' while Load passes False.
            SetQueryState(False)
            FillGridByTableData(True)
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:toolDataIn_Click", ex, "")
        End Try

    End Sub

    Private Sub toolDataOut_Click(sender As System.Object, e As System.EventArgs) Handles toolDataOut.Click

        Try
            If _mSqlDataGrid.Length > 0 Then
                ' Selects on the map every "k_usek" feature matched by the grid's query. Existing
                ' selections are not cleared here, so the matches are added to them.
                Dim features As List(Of sellaTia.TypeLib.IFeature) = sellaTiaService.Table("k_usek").SelectFeatures(_mSqlDataGrid)

                If features.Count > 0 Then
                    For i As Integer = 0 To features.Count - 1
                        features(i).Selected = True
                    Next
                End If

                ' Redrawing makes the new selection visible.
                sellaTiaService.Redraw()
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:toolDataOut_Click", ex, "")
        End Try

    End Sub

    Private Sub toolRename_Click(sender As System.Object, e As System.EventArgs) Handles toolRename.Click

        Try
            Dim FeaturesFromGrid As List(Of sellaTia.TypeLib.IFeature) = GetListOfDisplayedFeatures()
            If FeaturesFromGrid IsNot Nothing AndAlso FeaturesFromGrid.Count > 0 Then

                Dim OldID As List(Of String) = Nothing
                ' OldID is passed as Nothing and filled by RenameListOfFeatures, in parallel with
                ' FeaturesFromGrid: OldID(i) is the previous identifier of feature i.
                RenameListOfFeatures(Me, FeaturesFromGrid, OldID)

                If OldID IsNot Nothing Then

                    If _mSellaTiaID.Length > 0 Then
                        ' If the record being edited was renamed, _mSellaTiaID follows it, so
                        ' Apply and FormClosing still find it.
                        Dim ibrada As Integer = OldID.IndexOf(_mSellaTiaID)
                        If ibrada > -1 Then
                            _mSellaTiaID = FeaturesFromGrid(ibrada).sellaTiaID
                        End If
                    End If

                    ' Rows are updated only when the grid holds exactly the listed features. Each
                    ' row's UNEDID is looked up among the old identifiers, the connected objects
                    ' are renamed, and then the cell is updated.
                    If DataGrid.RowCount = FeaturesFromGrid.Count Then
                        Dim index As Integer = 0
                        For i As Integer = 0 To DataGrid.RowCount - 1
                            index = OldID.IndexOf(DataGrid.Item("UNEDID", i).Value.ToString)
                            If index > -1 Then
                                DoRenamingInConnectedObjects(OldID(index), FeaturesFromGrid(index).sellaTiaID)
                                DataGrid.Item("UNEDID", i).Value = FeaturesFromGrid(index).sellaTiaID
                            End If
                        Next
                    End If

                    ' Reloads the current row so the edit fields show the new identifiers.
                    If _mRowIndex > -1 Then GetDataUseku(_mRowIndex)

                End If
            End If
        Catch ex As Exception
            GlobalWriteError("sellaTiaObvebexUsek:toolRename_Click", ex, "")
        End Try

    End Sub

End Class
