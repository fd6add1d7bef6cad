' Imports geometry tables from a geodatabase reached through an OLE DB connection into the
' application's feature tables. OpenArcGISPersonalGeodatabase drives the flow. LoadArcGISFeatures
' reads the geometry-column catalog into a sorted list of GDB_GeomColumns descriptors, the user
' picks tables in an unEdImportList dialog, and LoadArcGISFeatureTable then reads each chosen
' table. Each row's geometry blob is decoded by GetGraphicObjectFromArcGISMDBByteArray, wrapped as
' a feature with its attribute values, and the filled table is registered with unEdService. Every
' routine logs exceptions through GlobalWriteError instead of passing them to its caller.
Imports System.Data.OleDb

Module unEdImportArcGIS

    ''' <summary>
    ''' Entry point for the import: builds the catalog, lets the user choose tables, then imports
    ''' each chosen table in turn; nothing is imported if the dialog is cancelled or nothing is
    ''' selected.
    ''' </summary>
    Public Sub OpenArcGISPersonalGeodatabase(ByVal dbCon As OleDbConnection)
        Try
            Dim listGDB_GeomColumns As List(Of GDB_GeomColumns) = New List(Of GDB_GeomColumns)
            LoadArcGISFeatures(dbCon, listGDB_GeomColumns)
            Dim listOfTables As List(Of String) = Nothing
            Dim f As New unEdImportList
            f.Text = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.select_tables_to_import")
            f.ListAllFeatureTables(listGDB_GeomColumns)
            f.ShowDialog()
            ' Maps selected list box rows back to descriptors by position, so row i must
            ' correspond to item i of listGDB_GeomColumns as filled by ListAllFeatureTables.
            If f.DialogResult = Windows.Forms.DialogResult.OK AndAlso f.lstList.SelectedItems.Count > 0 Then
                listOfTables = New List(Of String)
                For i As Integer = 0 To f.lstList.Items.Count - 1
                    If f.lstList.GetSelected(i) = True Then listOfTables.Add(listGDB_GeomColumns.Item(i).TableName)
                Next
            End If
            f.Close()
            f.Dispose()

            ' listOfTables stays Nothing when the dialog was cancelled, which skips the import
            ' loop entirely.
            If Not listOfTables Is Nothing AndAlso listOfTables.Count > 0 Then
                Dim smc As New GDB_GeomColumns
                For i As Integer = 0 To listOfTables.Count - 1
                    smc = GetTableGDB_GeomColumns(listGDB_GeomColumns, listOfTables.Item(i))
                    ' A descriptor with an empty TableName is taken as "not found" and the table
                    ' is skipped without a status message.
                    If Not smc.TableName.Length = 0 Then
                        unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_table") & " " & listOfTables.Item(i))
                        LoadArcGISFeatureTable(dbCon, smc)
                    End If
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportArcGIS:OpenArcGISPersonalGeodatabase", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Appends one descriptor per catalog row to the caller's list without clearing it first. The
    ''' query is chosen by which system tables exist, because the catalog layout differs between
    ''' geodatabase schemas.
    ''' </summary>
    Friend Sub LoadArcGISFeatures(ByVal dbCon As OleDbConnection, ByRef listGDB_GeomColumns As List(Of GDB_GeomColumns))
        Try
            Dim listOfTables As List(Of String) = GetListOfUserTables(dbCon)
            If Not listOfTables Is Nothing AndAlso listOfTables.Count > 0 Then
                Dim ArcGIS10version As Boolean = True
                Dim cmd As String = "SELECT * FROM GDB_GeomColumns"
                ' When GDB_FeatureClasses exists, the columns are read from the joined
                ' object-class tables instead (Name, GeometryType, ShapeField, AliasName), so
                ' ArcGIS10version is switched off.
                If listOfTables.Contains("GDB_FeatureClasses") Then
                    ArcGIS10version = False
                    cmd = "SELECT GDB_ObjectClasses.*, GDB_FeatureClasses.*, GDB_GeomColumns.* FROM GDB_GeomColumns INNER JOIN (GDB_FeatureClasses INNER JOIN GDB_ObjectClasses ON GDB_FeatureClasses.ObjectClassID = GDB_ObjectClasses.ID) ON GDB_GeomColumns.TableName = GDB_ObjectClasses.Name"
                ElseIf listOfTables.Contains("GDB_Items") Then
                    ' The GDB_Items join leaves ArcGIS10version True, so its rows are read through
                    ' the same TableName, ShapeType and FieldName columns as the plain
                    ' GDB_GeomColumns query.
                    cmd = "SELECT  GDB_Items.*, GDB_Items_Shape_Index.*, GDB_GeomColumns.* FROM (GDB_Items INNER JOIN GDB_Items_Shape_Index ON GDB_Items.ObjectID = GDB_Items_Shape_Index.IndexedObjectId) INNER JOIN GDB_GeomColumns ON GDB_Items.Name = GDB_GeomColumns.TableName"
                End If
                Dim dt As System.Data.DataTable = GetDataTable(dbCon, cmd)

                If dt.Rows.Count > 0 Then
                    Dim ub As Integer = dt.Rows.Count - 1
                    Dim vanue_progress As Integer = 0
                    unEdService.ProgressValue(vanue_progress)
                    Dim tmp_gdb_gc As GDB_GeomColumns
                    For i As Integer = 0 To ub
                        ' Progress is a percentage of rows processed and is only pushed when it
                        ' changes. Example: with 200 rows, at i = 3 the value is CInt(300 / 200) =
                        ' CInt(1.5) = 2, because CInt rounds halves to even.
                        If CInt((100 * i) / (ub + 1)) <> vanue_progress Then
                            vanue_progress = CInt((100 * i) / (ub + 1))
                            unEdService.ProgressValue(vanue_progress)
                        End If

                        tmp_gdb_gc = New GDB_GeomColumns
                        If ArcGIS10version Then
                            tmp_gdb_gc.TableName = dt.Rows.Item(i).Item("TableName").ToString
                            tmp_gdb_gc.ShapeType = CInt(dt.Rows.Item(i).Item("ShapeType"))
                            tmp_gdb_gc.FieldName = dt.Rows.Item(i).Item("FieldName").ToString
                            tmp_gdb_gc.Description = dt.Rows.Item(i).Item("TableName").ToString
                        Else
                            tmp_gdb_gc.TableName = dt.Rows.Item(i).Item("Name").ToString
                            tmp_gdb_gc.ShapeType = CInt(dt.Rows.Item(i).Item("GeometryType"))
                            tmp_gdb_gc.FieldName = dt.Rows.Item(i).Item("ShapeField").ToString
                            tmp_gdb_gc.Description = dt.Rows.Item(i).Item("AliasName").ToString
                        End If
                        ' An empty alias falls back to the table name, so every descriptor has a
                        ' displayable description.
                        If tmp_gdb_gc.Description.Length < 1 Then tmp_gdb_gc.Description = tmp_gdb_gc.TableName
                        listGDB_GeomColumns.Add(tmp_gdb_gc)
                    Next
                End If
                ' Sorting by table name gives the order in which the selection dialog lists the
                ' tables.
                listGDB_GeomColumns.Sort(AddressOf CompareGDBGeomColumnsByTableName)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportArcGIS:LoadArcGISFeatures", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds one feature table from a descriptor. Rows are read only if the shape column exists
    ''' and holds byte arrays. The table is registered only when at least one feature was created,
    ''' so a table whose geometries all fail to decode is dropped.
    ''' </summary>
    Private Sub LoadArcGISFeatureTable(ByVal dbCon As OleDbConnection, ByVal g As GDB_GeomColumns)
        Try
            Dim unEdFeatureTable As sellaTia.TypeLib.IFeatureTable = GetNewFeatureTableForArcGISGeometryDefinition(g)
            ' On a name clash with an existing table, the source table name is prefixed to the new
            ' table's own default name rather than replacing it, so the existing table keeps its
            ' name.
            If unEdService.Tables.ContainsKey(g.TableName) = True Then
                unEdFeatureTable.Name = g.TableName & "_" & unEdFeatureTable.Name
            Else
                unEdFeatureTable.Name = g.TableName
            End If

            unEdFeatureTable.Description = g.Description
            ' The table name is bracket-quoted with any closing bracket doubled, e.g. a]b becomes
            ' [a]]b], so names containing brackets or spaces still form a valid query.
            Dim dt As System.Data.DataTable = GetDataTable(dbCon, "SELECT * FROM [" & g.TableName.Replace("]", "]]") & "]")
            If Not unEdFeatureTable Is Nothing AndAlso Not dt Is Nothing AndAlso dt.Rows.Count > 0 AndAlso dt.Columns.Contains(g.FieldName) AndAlso dt.Columns.Item(g.FieldName).DataType Is GetType(System.Byte()) Then
                ' Returns the names of the source columns carried into the feature table; only
                ' these are copied per row below, and ubc stays -1 when none are returned.
                Dim listOfColumnNames As List(Of String) = GetAndTransferColumnsOfDataTable(unEdFeatureTable, dt)
                'IMPORTUJEME DATA
                Dim ub As Integer = dt.Rows.Count - 1
                Dim ubc As Integer = -1
                If (Not listOfColumnNames Is Nothing) Then ubc = listOfColumnNames.Count - 1

                Dim gr_value As Integer = 0
                unEdService.ProgressValue(gr_value)
                For i As Integer = 0 To ub
                    If CInt((100 * i) / (ub + 1)) <> gr_value Then
                        gr_value = CInt((100 * i) / (ub + 1))
                        unEdService.ProgressValue(gr_value)
                    End If

                    ' Rows with a null shape are skipped, as are rows whose blob does not decode
                    ' (r is Nothing), so features are not created for them.
                    If Not TypeOf dt.Rows.Item(i).Item(g.FieldName) Is System.DBNull Then
                        Dim r As sellaTia.TypeLib.IGraphicObject = GetGraphicObjectFromArcGISMDBByteArray(CType(dt.Rows(i).Item(g.FieldName), Byte()))
                        If r Is Nothing Then Continue For
                        ' Each feature gets a fresh style object made for its geometry type, and
                        ' the table's default style is passed through Copy with it and assigned
                        ' back before the feature takes that style.
                        Dim s As sellaTia.TypeLib.IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(r.Type)
                        Dim sd As sellaTia.TypeLib.IGraphicObjectStyle = unEdFeatureTable.DefaultStyle
                        sd.Copy(s)
                        unEdFeatureTable.DefaultStyle = sd
                        Dim f As sellaTia.TypeLib.IFeature = objFactory.GetNewFeature(r)
                        f.Style = s
                        unEdFeatureTable.FeatureAdd(f)

                        If Not f Is Nothing AndAlso ubc > -1 Then
                            Dim dr As DataRow = f.DataRow

                            For j As Integer = 0 To ubc
                                ' Null source values are not written, so those attribute cells
                                ' keep whatever the new feature's DataRow started with.
                                If Not TypeOf dt.Rows.Item(i).Item(listOfColumnNames.Item(j)) Is System.DBNull Then
                                    dr.Item(listOfColumnNames.Item(j)) = dt.Rows.Item(i).Item(listOfColumnNames.Item(j))
                                End If
                            Next
                        End If
                    End If
                Next
            End If

            If Not unEdFeatureTable Is Nothing AndAlso unEdFeatureTable.Features.Count > 0 Then
                unEdService.AddTable(unEdFeatureTable)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportArcGIS:LoadArcGISFeatureTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the feature table kind and its default style from the catalog shape type: point,
    ''' edge for polylines, region for codes 4 and 5, and non-spatial with no default style for any
    ''' other code. If creation throws, the error is logged and the return value may be Nothing.
    ''' </summary>
    Private Function GetNewFeatureTableForArcGISGeometryDefinition(ByVal g As GDB_GeomColumns) As sellaTia.TypeLib.IFeatureTable
        Dim f As sellaTia.TypeLib.IFeatureTable = Nothing
        Try
            Dim std As sellaTia.TypeLib.IGraphicObjectStyle = Nothing
            Select Case g.ShapeType
                Case 1 'GEom_Point = 1
                    f = objFactory.GetNewFeatureTable(sellaTia.TypeLib.enumFeatureType.Point, True)
                    std = objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.POINT)
                Case 3 'Geom_Polyline = 3
                    f = objFactory.GetNewFeatureTable(sellaTia.TypeLib.enumFeatureType.Edge, True)
                    std = objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt)
                Case 4, 5 ' 4 ==> Geom_Polygon = 4
                    f = objFactory.GetNewFeatureTable(sellaTia.TypeLib.enumFeatureType.Region, True)
                    std = objFactory.GetNewGraphicObjectStyle(sellaTia.TypeLib.enumGraphicObjectType.enumPolygon)
                Case Else 'Geom_Null = 0
                    f = objFactory.GetNewFeatureTable(sellaTia.TypeLib.enumFeatureType.ftNonSpatial, True)
                    std = Nothing
            End Select
            f.DefaultStyle = std
        Catch ex As Exception
            GlobalWriteError("unEdImportArcGIS:GetNewFeatureTableForArcGISGeometryDefinition", ex, "")
        End Try
        Return f
    End Function

    Friend Function GetGraphicObjectFromArcGISMDBByteArray(ByVal byte_array() As Byte) As sellaTia.TypeLib.IGraphicObject
        'GEOMETRY={[GEOMCLASS (654-659),][SRID],POINT(X Y),[POINTZ(X),POINTZ(Y),POINTZ(Z)],[POINTM(M)],]
        '[LINESTRING(X Y, X Y [,X Y]*){[LINESTRING(X Y, X Y [,X Y]*)]*}],[POLYGON(X Y, X Y [,X Y]*){[,(X Y, X Y [,X Y]*)]*}]}[,bbox]
        'sources:
        'http://help.cloudmade.com/coverage/tutorials/working-with-spatial-databases-postgis
        Dim graphic_object As sellaTia.TypeLib.IGraphicObject = Nothing
        ' Decodes a shape blob into a graphic object. Only shape types 1, 3, 4 and 5 are handled;
        ' any other type, a header that fails the checks, or an exception yields Nothing.
        Try
            Dim list_points As List(Of sellaTia.TypeLib.unEdPoint) = New List(Of sellaTia.TypeLib.unEdPoint)
            ' ix is the read position handed to every Get...FromByteArray call, so successive
            ' reads continue through the buffer in the order the fields are laid out.
            Dim ix As Integer = 0
            Dim shape_type As Integer = GetIntegerFromByteArray(ix, byte_array)
            Select Case shape_type
                Case 1 'POINT
                    Dim p As New sellaTia.TypeLib.unEdPoint
                    p.X = GetDoubleFromByteArray(ix, byte_array)
                    p.Y = GetDoubleFromByteArray(ix, byte_array)
                    list_points.Add(p)
                    graphic_object = objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.POINT, list_points)
                Case 3 'POLYLINE, 'MULTI POLYLINE
                    ' The bounding box values and total are read only to move past them; their
                    ' values are not used.
                    Dim xmin As Double = GetDoubleFromByteArray(ix, byte_array)
                    Dim ymin As Double = GetDoubleFromByteArray(ix, byte_array)
                    Dim xmax As Double = GetDoubleFromByteArray(ix, byte_array)
                    Dim ymax As Double = GetDoubleFromByteArray(ix, byte_array)
                    Dim numParts As Integer = GetIntegerFromByteArray(ix, byte_array)
                    Dim numPoints As Integer = GetIntegerFromByteArray(ix, byte_array)
                    Dim total As Integer = GetIntegerFromByteArray(ix, byte_array)
                    ' Rejects empty shapes and part counts larger than the number of 4-byte
                    ' integers left in the buffer, before any arrays are sized from numParts.
                    If (numPoints > 0) AndAlso (numParts <> 0) AndAlso numParts <= (byte_array.Length - ix) \ 4 Then
                        ' numPoints becomes the index of the last point, so the inclusive loops
                        ' below read exactly the original count.
                        numPoints = numPoints - 1
                        'MULTILINE PARTS
                        If numParts > 1 Then
                            numParts = numParts - 1
                            ' Each Point holds the first (X) and last (Y) point index of one part.
                            ' Part 0 starts at 0, and each following start read from the buffer
                            ' closes the previous part one index earlier. Example: 3 parts, 10
                            ' points, starts 4 and 7 give (0,3), (4,6), (7,9).
                            Dim parts((numParts)) As System.Drawing.Point
                            parts(0).X = 0
                            For j As Integer = 1 To numParts
                                parts(j).X = GetIntegerFromByteArray(ix, byte_array)
                                parts(j - 1).Y = parts(j).X - 1
                            Next
                            parts(numParts).Y = numPoints
                            For j As Integer = 0 To parts.Length - 1
                                Dim list_p As New List(Of sellaTia.TypeLib.unEdPoint)
                                For i As Integer = parts(j).X To parts(j).Y
                                    Dim p As New sellaTia.TypeLib.unEdPoint
                                    p.X = GetDoubleFromByteArray(ix, byte_array)
                                    p.Y = GetDoubleFromByteArray(ix, byte_array)
                                    list_p.Add(p)
                                Next
                                ' The first part creates the object and later parts are attached
                                ' to it with PartAdd, giving a single multi-part line.
                                If j = 0 Then
                                    graphic_object = objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt, list_p)
                                Else
                                    Dim go As sellaTia.TypeLib.IGraphicObject
                                    go = objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt, list_p)
                                    graphic_object.PartAdd(go)
                                End If
                            Next
                        Else
                            'LINE
                            For i As Integer = 0 To numPoints
                                Dim p As New sellaTia.TypeLib.unEdPoint
                                p.X = GetDoubleFromByteArray(ix, byte_array)
                                p.Y = GetDoubleFromByteArray(ix, byte_array)
                                list_points.Add(p)
                            Next
                            graphic_object = objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.UsekObjekt, list_points)
                        End If
                    End If
                Case 4, 5 'Multi patch Or Polygon
                    Dim xmin As Double = GetDoubleFromByteArray(ix, byte_array)
                    Dim ymin As Double = GetDoubleFromByteArray(ix, byte_array)
                    Dim xmax As Double = GetDoubleFromByteArray(ix, byte_array)
                    Dim ymax As Double = GetDoubleFromByteArray(ix, byte_array)
                    Dim numParts As Integer = GetIntegerFromByteArray(ix, byte_array)
                    Dim numPoints As Integer = GetIntegerFromByteArray(ix, byte_array)
                    Dim total As Integer = GetIntegerFromByteArray(ix, byte_array)
                    ' Same header check and index conversion as the polyline case above.
                    If (numPoints > 0) AndAlso (numParts <> 0) AndAlso numParts <= (byte_array.Length - ix) \ 4 Then
                        numPoints = numPoints - 1
                        If numParts > 1 Then
                            numParts = numParts - 1
                            Dim parts((numParts)) As System.Drawing.Point
                            parts(0).X = 0
                            For j As Integer = 1 To numParts
                                parts(j).X = GetIntegerFromByteArray(ix, byte_array)
                                parts(j - 1).Y = parts(j).X - 1
                            Next
                            parts(numParts).Y = numPoints
                            For j As Integer = 0 To parts.Length - 1
                                Dim list_p As New List(Of sellaTia.TypeLib.unEdPoint)
                                For i As Integer = parts(j).X To parts(j).Y
                                    Dim p As New sellaTia.TypeLib.unEdPoint
                                    p.X = GetDoubleFromByteArray(ix, byte_array)
                                    p.Y = GetDoubleFromByteArray(ix, byte_array)
                                    list_p.Add(p)
                                Next
                                If j = 0 Then
                                    ' Parts with fewer than three points are skipped; if the first
                                    ' part is skipped, graphic_object stays Nothing and the later
                                    ' parts are not attached.
                                    If list_p.Count > 2 Then graphic_object = objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.enumPolygon, list_p)
                                Else
                                    If list_p.Count > 2 Then
                                        Dim go As sellaTia.TypeLib.IGraphicObject
                                        go = objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.enumPolygon, list_p)
                                        If Not graphic_object Is Nothing Then
                                            graphic_object.PartAdd(go)
                                        End If
                                    End If
                                End If
                            Next
                        Else
                            For i As Integer = 0 To numPoints
                                Dim p As New sellaTia.TypeLib.unEdPoint
                                p.X = GetDoubleFromByteArray(ix, byte_array)
                                p.Y = GetDoubleFromByteArray(ix, byte_array)
                                list_points.Add(p)
                            Next
                            ' A single-ring polygon with fewer than three points returns Nothing,
                            ' which the caller treats as a row to skip.
                            If list_points.Count > 2 Then graphic_object = objFactory.GetNewGraphicObject(sellaTia.TypeLib.enumGraphicObjectType.enumPolygon, list_points)
                        End If
                    End If
            End Select
        Catch ex As Exception
            GlobalWriteError("unEdImportMain:GetGraphicObjectFromArcGISMDBByteArray", ex, "")
        End Try
        Return graphic_object
    End Function

End Module
