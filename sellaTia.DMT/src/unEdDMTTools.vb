' Provides a dialog of tools that work on the digital terrain model held in the shared
' ListOfPoints and ListOfTriangles collections. On load, the dialog offers the spatial tables and
' their floating-point columns. Apply then does the work chosen by the active tab. The Z tab
' samples terrain heights into table vertices or columns through GetZValue. The transform tab
' swaps or scales the model's points in place. The tools tab exports the triangles, the convex
' hull or the points as a new feature table. Every action is skipped while either terrain
' collection is empty.
Imports sellaTia.TypeLib

Public Class unEdDMTTools

#Region "Form"
    'When loading the form, translate the appropriate parts
    Private Sub unEdDMTTools_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Language translations
        UpdateLanguageOfForm(Me)
        ' Fills the table list after the translation pass. Selecting the first table here raises
        ' cbTable_SelectedIndexChanged, which fills the column list before the user sees the form.
        FillPredefinedObjects()
    End Sub
    Private Sub unEdDMTTools_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
    End Sub

#Region "Button Apply/Close"
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            ' Both collections must hold data, because the Z lookup, the transform and the exports
            ' all read the points, and the TIN export also reads the triangles.
            If ListOfPoints.Count > 0 AndAlso ListOfTriangles.Count > 0 Then
                If tcTab.SelectedTab Is tpSetZValue Then
                    ' A table must be chosen and at least one target (a data column or the vertex
                    ' geometry) must be ticked. Otherwise Apply does nothing on this tab.
                    If cbTable.SelectedIndex > -1 AndAlso (chbColumn.Checked OrElse chbGraphicObject.Checked) Then
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_fill_terrain_data"))
                        unEdService.StartProgress()
                        FillZValueOfSelectedTable(chbColumn.Checked, chbGraphicObject.Checked)
                        unEdService.EndProgress()
                        unEdService.ClearStatus()
                    End If
                ElseIf tcTab.SelectedTab Is tpTransform Then
                    ' Runs only when at least one transform option is ticked. The option flags are
                    ' read again inside TransformDMTCoord.
                    If chbSwapCoord.Checked OrElse chbXTransform.Checked OrElse chbYTransform.Checked OrElse chbZTransform.Checked Then
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_transform_coords"))
                        unEdService.StartProgress()
                        TransformDMTCoord()
                        unEdService.EndProgress()
                        unEdService.ClearStatus()
                    End If
                ElseIf tcTab.SelectedTab Is tpTools Then
                    ' The three export choices are exclusive radio buttons, so only one branch
                    ' runs per click. Each export creates its own new table.
                    If rbDMTToTableTIN.Checked Then
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_export_dmt"))
                        unEdService.StartProgress()
                        SaveDMTAsFeatureTable()
                        unEdService.EndProgress()
                        unEdService.ClearStatus()
                    ElseIf rbDMTToTableConvexHull.Checked Then
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_export_dtm_bounds"))
                        SaveDMTBoundaryAsFeatureTable()
                        unEdService.ClearStatus()
                    ElseIf rbDMTToTablaPointArray.Checked Then
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.status_export_dmt_point_array"))
                        SaveDMTPointArrayFeatureTable()
                        unEdService.ClearStatus()
                    End If
                End If
            End If
        Catch Ex As Exception
            GlobalWriteError("unEdDMTTools:cmdApply_Click", Ex, "")
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
#End Region
#End Region

    Private Sub cbTable_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbTable.SelectedIndexChanged
        Try
            cbColumn.Items.Clear()
            ' Both the column names and the backing DataTable are fetched so that each column's
            ' .NET type can be checked.
            Dim nams() As String = unEdService.Table(cbTable.SelectedItem.ToString).ColumnNames
            Dim datStore As System.Data.DataTable = unEdService.Table(cbTable.SelectedItem.ToString).DataTable
            For i As Integer = 0 To nams.Length - 1
                ' Only Double and Single columns are offered, because the target column receives a
                ' Double height value from GetZValue.
                If datStore.Columns(nams(i)).DataType Is GetType(Double) OrElse datStore.Columns(nams(i)).DataType Is GetType(Single) Then
                    cbColumn.Items.Add(nams(i))
                End If
            Next
        Catch Ex As Exception
            GlobalWriteError("unEdDMTTools:cbTable_SelectedIndexChanged", Ex, "")
        End Try
    End Sub
    Private Sub FillPredefinedObjects()
        cbTable.Items.Clear()
        cbColumn.Items.Clear()
        Dim tables As List(Of String) = unEdService.GetListOfTableNames
        If tables.Count > 0 Then
            For i As Integer = 0 To tables.Count - 1
                ' Non-spatial tables and text tables are excluded because their features have no
                ' vertex coordinates to sample heights at.
                If unEdService.Table(tables(i)).FeatureType <> enumFeatureType.ftNonSpatial AndAlso
                    unEdService.Table(tables(i)).FeatureType <> enumFeatureType.enumText Then
                    cbTable.Items.Add(tables(i))
                End If
            Next
            If cbTable.Items.Count > 0 Then cbTable.SelectedIndex = 0
        End If
    End Sub
    Private Sub FillZValueOfSelectedTable(boolFillDataRowValue As Boolean, boolFillVertexValue As Boolean)
        Try
            ' Writing to a data column needs a chosen column. If none is chosen, that target is
            ' dropped silently and only the vertex target may remain.
            If boolFillDataRowValue AndAlso cbColumn.SelectedIndex < 0 Then boolFillDataRowValue = False
            If boolFillDataRowValue OrElse boolFillVertexValue Then
                Dim table As IFeatureTable = unEdService.Table(cbTable.SelectedItem.ToString)
                Dim feas As List(Of IFeature) = Nothing
                If chbSelectedOnly.Checked Then
                    ' Only enabled features are processed. The "selected only" option narrows this
                    ' further to the features currently selected.
                    feas = table.SelectFeatures("ENABLED=True and SELECTED=True")
                Else
                    feas = table.SelectFeatures("ENABLED=True")
                End If
                If feas IsNot Nothing AndAlso feas.Count > 0 Then
                    If boolFillVertexValue Then
                        ' Redrawing is paused while vertex geometry is rewritten, so the view does
                        ' not refresh after each feature.
                        unEdService.GlobalStopRedrawing = True
                    End If
                    Dim feaOrder As Integer = feas.Count - 1
                    Dim vertexOrder As Integer
                    Dim percProgr As Integer = 0
                    Dim zval As Double = 0
                    Dim pnt As unEdPoint = Nothing
                    Dim vertexes As List(Of unEdPoint) = Nothing
                    Dim gObjSet As IGraphicObject = Nothing
                    For i As Integer = 0 To feaOrder
                        ' Progress counts finished features. For example, with 4 features the
                        ' values are 25, 50, 75 and 100.
                        percProgr = 100 * (i + 1) / (feaOrder + 1)
                        unEdService.ProgressValue(percProgr)
                        vertexes = feas(i).GraphicObject.Vertexes
                        vertexOrder = vertexes.Count
                        If vertexOrder > 0 Then
                            vertexOrder -= 1
                            For j As Integer = 0 To vertexOrder
                                pnt = vertexes(j)
                                ' The height is sampled at the vertex's X and Y position on the
                                ' terrain model.
                                zval = GetZValue(pnt.X, pnt.Y)
                                If boolFillVertexValue Then
                                    pnt.Z = zval
                                    ' Writes the point back into the list, so the new Z is kept
                                    ' even when unEdPoint is a value type.
                                    vertexes(j) = pnt
                                End If
                                If boolFillDataRowValue Then
                                    If feas(i).DataRow IsNot Nothing Then
                                        ' The row value is written once per vertex, so for a line
                                        ' or polygon the column ends up holding the height at the
                                        ' last vertex.
                                        feas(i).DataRow(cbColumn.SelectedItem.ToString) = zval
                                    End If
                                End If
                            Next
                            If boolFillVertexValue Then
                                gObjSet = feas(i).GraphicObject
                                gObjSet.Vertexes = vertexes
                                ' The changed vertex list is assigned back through the Vertexes
                                ' and GraphicObject setters, so the feature stores the new
                                ' geometry.
                                feas(i).GraphicObject = gObjSet
                            End If
                        End If
                    Next
                    If boolFillVertexValue Then
                        unEdService.GlobalStopRedrawing = False
                    End If
                End If
            End If
        Catch Ex As Exception
            GlobalWriteError("unEdDMTTools:FillZValueOfSelectedTable", Ex, "")
        End Try
        ' Also runs after an exception has been logged, so redrawing is never left paused.
        unEdService.GlobalStopRedrawing = False
    End Sub
    Private Sub TransformDMTCoord()
        Try
            Dim xMultiplier, yMultiplier, zMultiplier As Double
            ' A multiplier that does not parse unticks its box. That axis is then skipped, and the
            ' user can see which value was rejected.
            If chbXTransform.Checked AndAlso Not Double.TryParse(txtXTransform.Text, xMultiplier) Then
                chbXTransform.Checked = False
            End If
            If chbYTransform.Checked AndAlso Not Double.TryParse(txtYTransform.Text, yMultiplier) Then
                chbYTransform.Checked = False
            End If
            If chbZTransform.Checked AndAlso Not Double.TryParse(txtZTransform.Text, zMultiplier) Then
                chbZTransform.Checked = False
            End If

            Dim pnt As unEdPoint
            Dim percProgr As Integer = 0
            Dim xVal As Double
            Dim lastAaddedUp As Integer = ListOfPoints.Count - 1
            For i As Integer = 0 To lastAaddedUp
                percProgr = 100 * (i + 1) / (lastAaddedUp + 1)
                unEdService.ProgressValue(percProgr)
                pnt = ListOfPoints(i)
                ' The swap runs before scaling, so the multipliers apply to the swapped axes. For
                ' example, (10, 20, 5) with a swap and an X factor of 2 becomes X=40, Y=10.
                If chbSwapCoord.Checked Then
                    xVal = pnt.Y
                    pnt.Y = pnt.X
                    pnt.X = xVal
                End If
                If chbXTransform.Checked Then
                    pnt.X *= xMultiplier
                End If
                If chbYTransform.Checked Then
                    pnt.Y *= yMultiplier
                End If
                If chbZTransform.Checked Then
                    pnt.Z *= zMultiplier
                End If
                ' Only point coordinates change. The triangles refer to points by index, so the
                ' mesh topology stays the same.
                ListOfPoints(i) = pnt
            Next
        Catch Ex As Exception
            GlobalWriteError("unEdDMTTools:TransformDMTCoord", Ex, "")
        End Try
    End Sub
    Private Sub SaveDMTAsFeatureTable()
        Try
            Dim factory As IObjectFactory = unEdService.GetObjectFactory()
            'Create the new FeatureTable
            Dim tableNew As IFeatureTable = factory.GetNewFeatureTable(enumFeatureType.Region, True)
            Dim tableStyle As IGraphicObjectStyle = factory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)
            tableNew.DefaultStyle = tableStyle
            tableNew.Name = "DMT_TIN"
            tableNew.Description = unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.DMT_TIN")
            ' No data source is set, so the result exists only in the project until it is saved
            ' elsewhere.
            tableNew.DataSourceName = ""
            tableNew.DataSourceType = enumDataSourceType.dstNone

            'Temporary variables for the Feature
            Dim feaNew As IFeature = Nothing
            Dim gobjNew As IGraphicObject = Nothing
            Dim gstyNew As IGraphicObjectStyle = Nothing
            Dim pnts As List(Of unEdPoint) = Nothing
            Dim percProgr As Integer = 0
            unEdService.ProgressValue(percProgr)
            Dim lastAaddedUp As Integer = ListOfTriangles.Count - 1
            For i As Integer = 0 To lastAaddedUp
                ' Progress is reported before each triangle is added. For example, 4 triangles
                ' report 0, 25, 50 and 75, and 100 is never sent from here.
                percProgr = 100 * (i) / (lastAaddedUp + 1)
                unEdService.ProgressValue(percProgr)
                pnts = New List(Of unEdPoint)
                ' The vv0, vv1 and vv2 fields of a triangle are indices into ListOfPoints, so the
                ' polygon gets the triangle's three corner points, Z included.
                pnts.Add(ListOfPoints(ListOfTriangles(i).vv0))
                pnts.Add(ListOfPoints(ListOfTriangles(i).vv1))
                pnts.Add(ListOfPoints(ListOfTriangles(i).vv2))
                gobjNew = factory.GetNewGraphicObject(enumGraphicObjectType.enumPolygon, pnts)
                gstyNew = factory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)
                ' The feature id is the triangle's zero-based index, and its name is the one-based
                ' position as text.
                feaNew = factory.GetNewFeature(gobjNew, i, (i + 1).ToString)
                feaNew.Style = gstyNew
                tableNew.FeatureAdd(feaNew)
            Next
            'Add the new FeatureTable to the project
            If tableNew.Features.Count > 0 Then
                ' The table is added to the project only if at least one feature was created.
                unEdService.AddTable(tableNew)
            End If
        Catch Ex As Exception
            GlobalWriteError("unEdDMTTools:SaveDMTAsFeatureTable", Ex, "")
        End Try
    End Sub
    Private Sub SaveDMTBoundaryAsFeatureTable()
        Try
            Dim factory As IObjectFactory = unEdService.GetObjectFactory()
            'Create the new FeatureTable
            Dim tableNew As IFeatureTable = factory.GetNewFeatureTable(enumFeatureType.Region, True)
            Dim tableStyle As IGraphicObjectStyle = factory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)
            tableNew.DefaultStyle = tableStyle
            tableNew.Name = "DMT_BOUND"
            tableNew.Description = unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.DMT_BOUND")
            tableNew.DataSourceName = ""
            tableNew.DataSourceType = enumDataSourceType.dstNone
            ' The whole point set is reduced to its convex hull, which becomes the one polygon in
            ' this table.
            Dim boundPnts As List(Of unEdPoint) = MakeConvexHull(ListOfPoints)
            Dim gobjNew As IGraphicObject = factory.GetNewGraphicObject(enumGraphicObjectType.enumPolygon, boundPnts)
            Dim gstyNew As IGraphicObjectStyle = factory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)
            ' This overload takes only the geometry, so no id or name is passed here, unlike the
            ' TIN and point exports.
            Dim feaNew As IFeature = factory.GetNewFeature(gobjNew)
            feaNew.Style = gstyNew
            'Add the Features to the new FeatureTable
            tableNew.FeatureAdd(feaNew)
            'Add the new FeatureTable to the project
            If tableNew.Features.Count > 0 Then
                unEdService.AddTable(tableNew)
            End If
        Catch Ex As Exception
            GlobalWriteError("unEdDMTTools:SaveDMTBoundaryAsFeatureTable", Ex, "")
        End Try
    End Sub
    Private Sub SaveDMTPointArrayFeatureTable()
        Try
            Dim factory As IObjectFactory = unEdService.GetObjectFactory()
            'Create the new FeatureTable
            Dim tableNew As IFeatureTable = factory.GetNewFeatureTable(enumFeatureType.Point, True)
            ' Uses the point geometry type, matching the Point feature type of the new table.
            Dim tableStyle As IGraphicObjectStyle = factory.GetNewGraphicObjectStyle(enumGraphicObjectType.POINT)
            tableNew.DefaultStyle = tableStyle
            tableNew.Name = "DMT_POINT"
            tableNew.Description = unEdService.GetLanguageCorrectTextOfItem("unEd.DMT.DMT_POINT")
            tableNew.DataSourceName = ""
            tableNew.DataSourceType = enumDataSourceType.dstNone

            'Temporary variables for the Feature
            Dim feaNew As IFeature = Nothing
            Dim gobjNew As IGraphicObject = Nothing
            Dim gstyNew As IGraphicObjectStyle = Nothing
            Dim pnts As List(Of unEdPoint) = Nothing
            Dim percProgr As Integer = 0
            unEdService.ProgressValue(percProgr)
            Dim lastAaddedUp As Integer = ListOfPoints.Count - 1
            For i As Integer = 0 To lastAaddedUp
                ' Uses the same zero-based progress formula as the TIN export, so the last value
                ' sent stays below 100.
                percProgr = 100 * (i) / (lastAaddedUp + 1)
                unEdService.ProgressValue(percProgr)
                pnts = New List(Of unEdPoint)
                ' Each terrain point becomes its own single-vertex point feature, keeping its Z
                ' value.
                pnts.Add(ListOfPoints(i))
                gobjNew = factory.GetNewGraphicObject(enumGraphicObjectType.POINT, pnts)
                gstyNew = factory.GetNewGraphicObjectStyle(enumGraphicObjectType.POINT)
                ' As in the TIN export, the id is the zero-based index and the name is the
                ' one-based number as text.
                feaNew = factory.GetNewFeature(gobjNew, i, (i + 1).ToString)
                feaNew.Style = gstyNew
                'Add the Features to the new FeatureTable
                tableNew.FeatureAdd(feaNew)
            Next
            'Add the new FeatureTable to the project
            If tableNew.Features.Count > 0 Then unEdService.AddTable(tableNew)
        Catch Ex As Exception
            GlobalWriteError("unEdDMTTools:SaveDMTPointArrayFeatureTable", Ex, "")
        End Try
    End Sub
End Class
