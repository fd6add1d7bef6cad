' Dialog that rewrites the vertex coordinates of enabled features in one chosen feature table. It
' can apply a per-axis scale or shift with an optional X/Y swap, or reproject between two
' coordinate systems picked from the parallel osrEPSGCodes/osrEPSGNames lists. On load it fills
' the table and EPSG combos, the radio buttons only move which settings group box is in view, and
' Apply dispatches to one of two transform routines. Both routines write changed vertexes back to
' each graphic object, refresh its extent and finish with RefreshFeatureTableExtends. They hold
' bGlobalStopRedrawing raised during the work and report progress through a unEdServis created
' only when there are features to process.
Imports sellaTia.TypeLib

Public Class unEdFrmCoorTransform
    Private hlp As HelpProvider

    Public Sub New()

        ' Toto volání je vyžadováno Návrhářem Windows Forms.
        InitializeComponent()
        ' Runs after InitializeComponent so the help attributes are set on controls that already
        ' exist.
        SetHelpNavigatorAttributes(hlp, Me)
        ' Přidat veškeré inicializace po volání InitializeComponent().

    End Sub

    Private Sub unEdFrmCoorTransform_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' The texts are translated first, then the combos are filled by
        ' PrepareDialogForDisplaying.
        UpdateLanguageOfForm(Me, True)
        PrepareDialogForDisplaying()
    End Sub
    ''' <summary>
    ''' Scale and shift share one layout: the per-axis settings box sits at the left edge, and the
    ''' spatial reference box is pushed to 312, past the 275-pixel form width set on load, so only
    ''' one box is in view.
    ''' </summary>
    Private Sub rgCoordsScale_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rgCoordsScale.CheckedChanged
        If rgCoordsScale.Checked Then
            gbTransformSettings.Left = 12
            gbSpatialReferenceSettings.Left = 312
        End If
    End Sub
    Private Sub rgCoordsShift_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rgCoordsShift.CheckedChanged
        If rgCoordsShift.Checked Then
            gbTransformSettings.Left = 12
            gbSpatialReferenceSettings.Left = 312
        End If
    End Sub
    ''' <summary>
    ''' Mirrors the other two handlers, bringing the EPSG settings box to the left and pushing the
    ''' per-axis box out of view.
    ''' </summary>
    Private Sub rgCoordsTransform_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rgCoordsTransform.CheckedChanged
        If rgCoordsTransform.Checked Then
            gbTransformSettings.Left = 312
            gbSpatialReferenceSettings.Left = 12
        End If
    End Sub
    ''' <summary>
    ''' Nothing happens without a selected table. In reprojection mode both EPSG combos need a
    ''' selection and must differ, and their indexes map straight into osrEPSGCodes because the
    ''' combos were filled from osrEPSGNames in the same order. Any other mode goes to
    ''' TransformCoordsOfFeatureTable, which reads the scale/shift radio itself. Apply never closes
    ''' the dialog, so it can be run repeatedly.
    ''' </summary>
    Private Sub cmdApply_Click(sender As System.Object, e As System.EventArgs) Handles cmdApply.Click
        If cmbSourceTable.SelectedIndex > -1 Then
            If rgCoordsTransform.Checked Then
                If cbSourceEPSG.SelectedIndex > -1 AndAlso
                    cbTargetEPSG.SelectedIndex > -1 AndAlso
                    cbSourceEPSG.SelectedIndex <> cbTargetEPSG.SelectedIndex AndAlso
                    osrEPSGCodes.Count > -1 Then
                    SpatialReferenceTransformationOfFeatureTable(cmbSourceTable.SelectedItem.ToString,
                                                                  osrEPSGCodes(cbSourceEPSG.SelectedIndex),
                                                                  osrEPSGCodes(cbTargetEPSG.SelectedIndex),
                                                                  chbSelectedOnly.Checked)
                End If
            Else
                TransformCoordsOfFeatureTable(cmbSourceTable.SelectedItem.ToString, chbSelectedOnly.Checked)
            End If
        End If
    End Sub
    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        ' The Cancel result is set before closing so a caller using ShowDialog can tell the dialog
        ' was dismissed.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub PrepareDialogForDisplaying()
        Try
            Me.Width = 275
            'Do comboboxu naplníme seznámen vrstev v aktivním datasouboru
            With cmbSourceTable
                ' Table names are added in the dictionary's enumeration order, and Apply passes
                ' the chosen name back as the objTables key.
                For Each fntb As Generic.KeyValuePair(Of String, clsFeatureTable) In objTables
                    .Items.Add(fntb.Key)
                Next
                ' With no tables this throws and the Catch logs it, so the EPSG combos below are
                ' left empty.
                .SelectedIndex = 0
            End With

            cbSourceEPSG.Items.Clear()
            cbTargetEPSG.Items.Clear()
            For i As Integer = 0 To osrEPSGCodes.Count - 1
                cbSourceEPSG.Items.Add(osrEPSGNames(i))
                cbTargetEPSG.Items.Add(osrEPSGNames(i))
            Next
            cbSourceEPSG.SelectedIndex = 0
            ' Source and target start on different entries so Apply works without changes; this
            ' needs at least two codes, or the Catch logs the out-of-range error.
            cbTargetEPSG.SelectedIndex = 1
        Catch ex As Exception
            GlobalWriteError("unEdFrmCoorTransform:PrepareDialogForDisplaying", ex, "", "unEd")
        End Try
    End Sub
    Private Sub TransformCoordsOfFeatureTable(FeatureTableName As String, boolSelectedOnly As Boolean)
        Dim objServis As unEdServis = Nothing
        Try
            ' Raised before any vertex changes and cleared in Finally, so the map does not redraw
            ' half-transformed geometry.
            bGlobalStopRedrawing = True
            Dim TempX As Double = 0.0,
                ScaleX As Double = 0.0,
                ScaleY As Double = 0.0,
                ScaleZ As Double = 0.0,
                SwapXY As Boolean = False,
                TransformX As Boolean = False,
                TransformY As Boolean = False,
                TransformZ As Boolean = False,
                ShiftCoord As Boolean = False
            ' When the scale radio is checked, the entered values multiply the coordinates; in
            ' shift mode they are added.
            ShiftCoord = rgCoordsScale.Checked
            SwapXY = chbSwapCoord.Checked
            If chbXTransform.Checked Then
                ' An unparsable value unchecks its box, so that axis is skipped and the user can
                ' see it was ignored.
                If Double.TryParse(txtXTransform.Text, ScaleX) = False Then chbXTransform.Checked = False
            End If
            TransformX = chbXTransform.Checked
            If chbYTransform.Checked Then
                If Double.TryParse(txtYTransform.Text, ScaleY) = False Then chbYTransform.Checked = False
            End If
            TransformY = chbYTransform.Checked
            If chbZTransform.Checked Then
                If Double.TryParse(txtZTransform.Text, ScaleZ) = False Then chbZTransform.Checked = False
            End If
            TransformZ = chbZTransform.Checked
            If objTables.ContainsKey(FeatureTableName) Then
                If objTables(FeatureTableName).FeatureType <> enumFeatureType.ftNonSpatial Then
                    ' The filter string is interpreted by SelectFeatures; the selected-only option
                    ' narrows it to enabled and selected features.
                    Dim strSELECT As String = "ENABLED=true"
                    If boolSelectedOnly = True Then
                        strSELECT += " AND SELECTED=True"
                    End If
                    Dim objGrObjects As List(Of IFeature) = objTables(FeatureTableName).SelectFeatures(strSELECT)
                    If objGrObjects IsNot Nothing AndAlso objGrObjects.Count > 0 Then
                        Dim numGrObjects As Integer = objGrObjects.Count - 1
                        objServis = New unEdServis
                        objServis.StatusValue(String.Format(UpdateLanguageOfItem("status.transforming_coordinates"), FeatureTableName))
                        objServis.StartProgress()
                        Dim objFeature As IFeature = Nothing
                        Dim objGObject As IGraphicObject = Nothing
                        Dim lstVertexes As List(Of unEdPoint) = Nothing
                        Dim pt As unEdPoint
                        Dim shPR As Integer = 0
                        For z As Integer = 0 To numGrObjects
                            ' Percent of features done, counted from one. For three features, z =
                            ' 0, 1, 2 gives 33, 67 and 100.
                            shPR = CInt(100 * (z + 1) / (numGrObjects + 1))
                            objServis.ProgressValue(shPR)
                            objFeature = objGrObjects(z)
                            ' Enabled is checked again per feature, even though the filter already
                            ' asked for enabled ones.
                            If objFeature IsNot Nothing AndAlso objFeature.Enabled Then
                                objGObject = objFeature.GraphicObject
                                lstVertexes = objGObject.Vertexes
                                For i As Integer = 0 To lstVertexes.Count - 1
                                    pt = lstVertexes(i)
                                    ' The swap runs before scaling or shifting, so the X value
                                    ' applies to the former Y. For example, (10, 20) with X scale
                                    ' 2 becomes (20, 10) and then (40, 10).
                                    If SwapXY Then
                                        TempX = pt.Y
                                        pt.Y = pt.X
                                        pt.X = TempX
                                    End If
                                    ' Example with value 5 on X: scale turns X = 3 into 15, while
                                    ' shift turns it into 8. Z changes only when its own box is
                                    ' checked.
                                    If ShiftCoord Then
                                        If TransformX Then
                                            pt.X *= ScaleX
                                        End If
                                        If TransformY Then
                                            pt.Y *= ScaleY
                                        End If
                                        If TransformZ Then
                                            pt.Z *= ScaleZ
                                        End If
                                    Else
                                        If TransformX Then
                                            pt.X += ScaleX
                                        End If
                                        If TransformY Then
                                            pt.Y += ScaleY
                                        End If
                                        If TransformZ Then
                                            pt.Z += ScaleZ
                                        End If
                                    End If
                                    ' The edited copy pt is stored back by index, so the change
                                    ' reaches the list even if unEdPoint is a value type.
                                    lstVertexes(i) = pt
                                Next
                                ' The vertex list is assigned back before ExtendsRefresh so the
                                ' object's extent is computed from the new coordinates, and then
                                ' the object is reattached to the feature.
                                objGObject.Vertexes = lstVertexes
                                objGObject.ExtendsRefresh()
                                objFeature.GraphicObject = objGObject
                                objFeature.GraphicObject.ExtendsRefresh()
                            End If
                        Next
                        ' The table extent is refreshed once, after all features have moved.
                        RefreshFeatureTableExtends(FeatureTableName)
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmCoorTransform:TransformCoordsOfFeatureTable", ex, "", "unEd")
        Finally
            ' unEdServis exists only when features were found, so progress is ended and the status
            ' cleared only in that case.
            If objServis IsNot Nothing Then
                objServis.EndProgress()
                objServis.ClearStatus()
                objServis = Nothing
            End If
            bGlobalStopRedrawing = False
        End Try
    End Sub
    Private Sub SpatialReferenceTransformationOfFeatureTable(FeatureTableName As String,
                                                              SourceEPSG As Integer,
                                                              TargetEPSG As Integer,
                                                              boolSelectedOnly As Boolean)
        Dim objServis As unEdServis = Nothing
        Try
            If objTables.ContainsKey(FeatureTableName) Then
                If objTables(FeatureTableName).FeatureType <> enumFeatureType.ftNonSpatial Then
                    Dim strSELECT As String = "ENABLED=true"
                    If boolSelectedOnly = True Then
                        strSELECT += " AND SELECTED=True"
                    End If
                    Dim objGrObjects As List(Of IFeature) = objTables(FeatureTableName).SelectFeatures(strSELECT)
                    If objGrObjects IsNot Nothing AndAlso objGrObjects.Count > 0 Then
                        Dim numGrObjects As Integer = objGrObjects.Count - 1
                        objServis = New unEdServis
                        objServis.StatusValue(String.Format(UpdateLanguageOfItem("status.transforming_coordinates"), FeatureTableName))
                        objServis.StartProgress()
                        'ziskame parametry transformace PR
                        SetCoordinateTransformation(SourceEPSG, TargetEPSG)
                        'transformace geometrii feature dle nactenych parametru
                        bGlobalStopRedrawing = True
                        Dim objFeature As IFeature = Nothing
                        Dim objGObject As IGraphicObject = Nothing
                        Dim lstVertexes As List(Of unEdPoint) = Nothing
                        'Progress
                        Dim shPR As Integer = 0
                        For z As Integer = 0 To numGrObjects
                            shPR = CInt(100 * (z + 1) / (numGrObjects + 1))
                            objServis.ProgressValue(shPR)
                            objFeature = objGrObjects(z)
                            If objFeature IsNot Nothing AndAlso objFeature.Enabled Then
                                objGObject = objFeature.GraphicObject
                                lstVertexes = objGObject.Vertexes
                                For i As Integer = 0 To lstVertexes.Count - 1
                                    ' Each vertex is converted in place by the helper; no swap,
                                    ' scale or shift applies in this mode.
                                    TransformPointCoordinates_FromSourceToTarget(lstVertexes(i))
                                Next
                                'aktualizace zmen v geometrii GObject
                                objGObject.Vertexes = lstVertexes
                                'aktualizace extends GObject
                                objGObject.ExtendsRefresh()
                                'aktualizace zmen v geometrii Feature
                                objFeature.GraphicObject = objGObject
                            End If
                        Next
                        ' Same final step as the scale/shift routine, including the dependent
                        ' tables.
                        RefreshFeatureTableExtends(FeatureTableName)
                    End If
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdFrmCoorTransform:SpatialReferenceTransformationOfFeatureTable", ex, "", "unEd")
        Finally
            If objServis IsNot Nothing Then
                objServis.EndProgress()
                objServis.ClearStatus()
                objServis = Nothing
            End If
            ' Cleared in Finally, as in TransformCoordsOfFeatureTable, so drawing resumes even when
            ' the transformation throws.
            bGlobalStopRedrawing = False
        End Try
    End Sub
#Region "Klasifikační systém"
    Private Sub RefreshFeatureTableExtends(FeatureTableName As String)
        ' The extent of the transformed table itself is always refreshed first.
        objTables(FeatureTableName).ExtendsRefresh()
        'Pokud se jedna o graficky objekt, jehož pripojitelnost je definovana klasifikacnim systemem, je nutno zaktualizovat i extends smerovych tabulek
        If IsSystemFeatureTable(FeatureTableName) Then
            ' For tables whose connectability comes from the classification system, the tables
            ' connectable to this one get their extents refreshed too. Names missing from
            ' objTables are skipped.
            Dim lstTabs As List(Of String) = CR_GetListOfConnectableTables(FeatureTableName)
            If lstTabs IsNot Nothing AndAlso lstTabs.Count > 0 Then
                Dim lstSelectedFeatures As List(Of IFeature) = Nothing
                For a As Integer = 0 To lstTabs.Count - 1
                    If objTables.ContainsKey(lstTabs(a)) Then
                        lstSelectedFeatures = objTables(lstTabs(a)).SelectFeatures("ENABLED=true")
                        If lstSelectedFeatures IsNot Nothing AndAlso lstSelectedFeatures.Count > 0 Then
                            For b As Integer = 0 To lstSelectedFeatures.Count - 1
                                ' Every enabled feature's graphic extent is refreshed before that
                                ' table's ExtendsRefresh, the same order the transform routines
                                ' use.
                                lstSelectedFeatures(b).GraphicObject.ExtendsRefresh()
                            Next
                            objTables(lstTabs(a)).ExtendsRefresh()
                        End If
                    End If
                Next
            End If
        End If
    End Sub
#End Region
End Class
