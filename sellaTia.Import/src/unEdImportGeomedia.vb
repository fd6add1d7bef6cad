' Reads the feature catalogue of an OLE DB database whose tables store geometry as byte blobs, and
' imports the chosen tables as feature tables. OpenGeomediaPersonalGeodatabase either imports one
' table named by a three-part command, or lists the catalogued tables through LoadGeomediaFeatures
' and a selection dialog. Each table then goes through LoadGeomediaFeatureTable, which builds an
' empty feature table, decodes every row's blob with GetGraphicObjectFromGeomediaMDBByteArray and
' copies the attribute columns. The decoder and its nested calls share one ByRef read offset.
' Errors in each step are logged through GlobalWriteError and never rethrown.
Imports sellaTia.TypeLib

Module unEdImportGeomedia
    ''' <summary>
    ''' Fills listGDB_GeomColumns with one entry per catalogue row that names a primary geometry
    ''' field, then sorts it. Progress is reported as a percentage of rows handled.
    ''' </summary>
    Friend Sub LoadGeomediaFeatures(ByVal dbCon As OleDb.OleDbConnection, _
                                    ByRef listGDB_GeomColumns As List(Of GDB_GeomColumns))
        'When overwritting, new thread CALLS back, so need Try Catch
        Try
            ' The Len filter drops catalogue rows that have no geometry field name, so only
            ' spatial tables are listed.
            Dim dt As DataTable = GetDataTable(dbCon, "SELECT * FROM GFeatures WHERE Len(PrimaryGeometryFieldName)>0")
            If dt.Rows.Count > 0 Then
                Dim cnt As Integer = dt.Rows.Count - 1
                Dim percent As Integer = 0
                unEdService.ProgressValue(percent)
                For i As Integer = 0 To cnt
                    ' CInt rounds half to even and the loop index never reaches the row count, so
                    ' the value stays below 100. With 4 rows, i = 0..3 gives 0, 25, 50 and 75, and
                    ' each change triggers one report.
                    If CInt(100 * i / (cnt + 1)) <> percent Then
                        percent = CInt(100 * i / (cnt + 1))
                        unEdService.ProgressValue(percent)
                    End If
                    ' GDB_GeomColumns is used as a value type, so each pass fills a fresh copy
                    ' before it is added.
                    Dim g As GDB_GeomColumns
                    With g
                        .TableName = dt.Rows(i)("Name").ToString
                        .ShapeType = CInt(dt.Rows(i)("GeometryType"))
                        .FieldName = dt.Rows(i)("PrimaryGeometryFieldName").ToString
                        .Description = dt.Rows(i)("Description").ToString
                        ' A blank Description falls back to the table name, so the dialog always
                        ' has text to show.
                        If .Description.Length < 1 Then .Description = .TableName
                    End With
                    'skip multipoint (4) and bag (5)
                    If g.ShapeType <> 4 AndAlso _
                        g.ShapeType <> 5 Then listGDB_GeomColumns.Add(g)
                Next
            End If
            ' The list is sorted after it is filled. The dialog in OpenGeomediaPersonalGeodatabase
            ' shows entries in this sorted order and maps selections back by the same index.
            listGDB_GeomColumns.Sort(AddressOf CompareGDBGeomColumnsByTableName)
        Catch ex As Exception
            GlobalWriteError("unEdImportGeomedia:LoadGeomediaFeatures", ex, "")
        End Try
    End Sub


    ''' <summary>
    ''' Imports either the single table named in sArrCommand or the tables the user picks in a
    ''' dialog, and shows an "importing table" status message before each one.
    ''' </summary>
    Public Sub OpenGeomediaPersonalGeodatabase(ByVal dbCon As OleDb.OleDbConnection, _
                                           Optional ByVal sArrCommand() As String = Nothing)
        Try
            ' The command form needs exactly three elements: the marker "MONET" (compared
            ' case-sensitively), the table name and the geometry field name. Any other array, or
            ' Nothing, falls through to the dialog.
            If Not sArrCommand Is Nothing AndAlso sArrCommand.Length = 3 _
                AndAlso String.Equals(sArrCommand(0), "MONET") Then
                Dim g As GDB_GeomColumns
                g.TableName = sArrCommand(1)
                g.FieldName = sArrCommand(2)
                g.Description = sArrCommand(1)
                ' A ShapeType of -1 tells LoadGeomediaFeatureTable to infer the geometry type from
                ' the table's first row.
                g.ShapeType = -1
                unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_table") & g.TableName) '"Importing table "
                LoadGeomediaFeatureTable(dbCon, g)
            Else
                Dim listGDBGeomCol As New List(Of GDB_GeomColumns)
                'Fills listGDBGeomCol (tables present)
                LoadGeomediaFeatures(dbCon, listGDBGeomCol)
                'Show for limiting choice of tables to import
                Dim listSelectedFeatureTablesToImport As List(Of String) = Nothing
                With New unEdImportList
                    .Text = unEdService.GetLanguageCorrectTextOfItem("unEd.Import.select_tables_to_import") 'Select tables to import
                    .ListAllFeatureTables(listGDBGeomCol)
                    .ShowDialog()
                    ' Nothing is imported unless the dialog returns OK with at least one selected
                    ' item.
                    If .DialogResult = Windows.Forms.DialogResult.OK AndAlso .lstList.SelectedItems.Count > 0 Then
                        listSelectedFeatureTablesToImport = New List(Of String)
                        ' Selections are mapped by position, so item i of lstList is taken to be
                        ' listGDBGeomCol(i). This depends on ListAllFeatureTables adding items in
                        ' list order.
                        For i As Integer = 0 To .lstList.Items.Count - 1
                            If .lstList.GetSelected(i) Then listSelectedFeatureTablesToImport.Add(listGDBGeomCol(i).TableName)
                        Next
                    End If
                    ' The form is closed and disposed here, once its selection has been read.
                    .Close() : .Dispose()
                End With
                If Not listSelectedFeatureTablesToImport Is Nothing AndAlso listSelectedFeatureTablesToImport.Count > 0 Then
                    Dim g As New GDB_GeomColumns
                    For i As Integer = 0 To listSelectedFeatureTablesToImport.Count - 1
                        g = GetTableGDB_GeomColumns(listGDBGeomCol, listSelectedFeatureTablesToImport(i))
                        ' An entry with an empty TableName is skipped instead of imported.
                        If g.TableName.Length > 0 Then
                            unEdService.StatusValue(unEdService.GetLanguageCorrectTextOfItem("unEd.Import.status_importing_table") & listSelectedFeatureTablesToImport(i)) '"Importing table "
                            LoadGeomediaFeatureTable(dbCon, g)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportGeomedia:OpenGeomediaPersonalGeodatabase", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds one feature table from every row of g.TableName and registers it with unEdService
    ''' only if at least one feature was created.
    ''' </summary>
    Private Sub LoadGeomediaFeatureTable(ByVal dbCon As System.Data.OleDb.OleDbConnection, _
                                         ByVal g As GDB_GeomColumns)
        'When overwritting, new thread CALLS back, so need Try Catch
        Try
            Dim tbl As IFeatureTable = Nothing
            Dim dt As DataTable = GetDataTable(dbCon, "SELECT * FROM " & g.TableName)
            ' The import runs only if the table has rows and its geometry column exists and holds
            ' byte arrays. Otherwise tbl stays Nothing and nothing is added.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 AndAlso dt.Columns.Contains(g.FieldName) AndAlso dt.Columns(g.FieldName).DataType Is GetType(Byte()) Then
                'if not set, try to determine
                If g.ShapeType = -1 AndAlso Not TypeOf (dt.Rows(0)(g.FieldName)) Is DBNull Then
                    Dim data() As Byte = DirectCast(dt.Rows(0)(g.FieldName), Byte())
                    Dim position As Integer = 0
                    Dim g1 As IGraphicObject = GetGraphicObjectFromGeomediaMDBByteArray(position, data)
                    If Not g1 Is Nothing Then
                        Select Case g1.Type
                            ' These codes match the cases of
                            ' GetNewFeatureTableForGeomediaGeometryDefinition: 10 for points, 1
                            ' for linear objects, 2 for polygons.
                            Case enumGraphicObjectType.POINT : g.ShapeType = 10
                            Case enumGraphicObjectType.UsekObjekt, enumGraphicObjectType.ELLIPSE, enumGraphicObjectType.BOX : g.ShapeType = 1
                            Case enumGraphicObjectType.enumPolygon : g.ShapeType = 2
                        End Select
                    End If
                End If
                If g.ShapeType > -1 Then
                    tbl = GetNewFeatureTableForGeomediaGeometryDefinition(g)
                    ' When the name is already registered, the new table's generated name is
                    ' appended to the source table name, so the name stays unique and still shows
                    ' where it came from.
                    If unEdService.Tables.ContainsKey(g.TableName) Then
                        'NO NEW table by name, new ID
                        tbl.Name = g.TableName & "_" & tbl.Name
                    Else
                        tbl.Name = g.TableName
                    End If
                    tbl.Description = g.Description
                    If Not tbl Is Nothing Then
                        ' The column names returned here are the attributes copied per row. When
                        ' the result is Nothing, cntDBcolumns stays -1 and the copy loop is
                        ' skipped.
                        Dim listDBfColumnNames As List(Of String) = GetAndTransferColumnsOfDataTable(tbl, dt)
                        Dim cnt As Integer = dt.Rows.Count - 1
                        Dim cntDBcolumns As Integer = -1
                        If Not listDBfColumnNames Is Nothing Then cntDBcolumns = listDBfColumnNames.Count - 1
                        Dim percent As Integer = 0
                        Dim position As Integer = 0
                        unEdService.ProgressValue(percent)
                        For i As Integer = 0 To cnt
                            If CInt(100 * i / (cnt + 1)) <> percent Then
                                percent = CInt(100 * i / (cnt + 1))
                                unEdService.ProgressValue(percent)
                            End If
                            ' Rows with a DBNull geometry produce no feature, and their attributes
                            ' are not imported.
                            If Not TypeOf (dt.Rows(i)(g.FieldName)) Is DBNull Then
                                Dim data() As Byte = DirectCast(dt.Rows(i)(g.FieldName), Byte())
                                position = 0
                                ' position is the read offset for this row's
                                ' geometry. It must be 0 before each row because the decoder
                                ' advances it past every byte it reads.
                                Dim g1 As IGraphicObject = GetGraphicObjectFromGeomediaMDBByteArray(position, data)
                                If Not g1 Is Nothing Then
                                    ' Each feature gets a new style built for its own decoded
                                    ' type, not the table's default style.
                                    Dim s As IGraphicObjectStyle = objFactory.GetNewGraphicObjectStyle(g1.Type)
                                    Dim f As IFeature = objFactory.GetNewFeature(g1)
                                    f.Style = s
                                    tbl.FeatureAdd(f)
                                    If Not f Is Nothing AndAlso cntDBcolumns > -1 Then
                                        Dim dr As DataRow = f.DataRow
                                        For j As Integer = 0 To cntDBcolumns
                                            ' DBNull source values are not copied, so those cells
                                            ' keep whatever the new feature's DataRow already
                                            ' holds.
                                            If Not TypeOf (dt.Rows(i)(listDBfColumnNames(j))) Is DBNull Then
                                                dr(listDBfColumnNames(j)) = dt.Rows(i)(listDBfColumnNames(j))
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
            ' A table that gets no features, for example when every blob failed to decode, is
            ' discarded instead of registered.
            If Not tbl Is Nothing AndAlso tbl.Features.Count > 0 Then
                unEdService.AddTable(tbl)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdImportGeomedia:LoadGeomediaFeatureTable", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Maps a numeric ShapeType to a new feature table and its default style. Codes 4, 5 and any
    ''' unlisted value give a non-spatial table with no style. If an exception occurs, the error is
    ''' logged and the result may be Nothing.
    ''' </summary>
    Private Function GetNewFeatureTableForGeomediaGeometryDefinition(ByVal g As GDB_GeomColumns) As IFeatureTable
        Dim t As IFeatureTable = Nothing
        Try
            Dim s As IGraphicObjectStyle = Nothing
            Select Case g.ShapeType
                Case 1
                    t = objFactory.GetNewFeatureTable(enumFeatureType.Edge, True)
                    s = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.UsekObjekt)
                Case 2
                    t = objFactory.GetNewFeatureTable(enumFeatureType.enumText, True)
                    s = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)
                Case 3
                    t = objFactory.GetNewFeatureTable(enumFeatureType.enumText, True)
                    s = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.enumPolygon)
                Case 4 'Multipoint
                    t = objFactory.GetNewFeatureTable(enumFeatureType.ftNonSpatial, True)
                    s = Nothing
                Case 5 'bag
                    t = objFactory.GetNewFeatureTable(enumFeatureType.ftNonSpatial, True)
                    s = Nothing
                Case 10 'point
                    t = objFactory.GetNewFeatureTable(enumFeatureType.Point, True)
                    s = objFactory.GetNewGraphicObjectStyle(enumGraphicObjectType.POINT)
                Case Else
                    t = objFactory.GetNewFeatureTable(enumFeatureType.ftNonSpatial, True)
                    s = Nothing
            End Select
            t.DefaultStyle = s
        Catch ex As Exception
            GlobalWriteError("unEdImportGeomedia:GetNewFeatureTableForGeomediaGeometryDefinition", ex, "")
        End Try
        Return t
    End Function

    ''' <summary>
    ''' Decodes one geometry, starting at position, from a blob that begins with a type GUID
    ''' followed by that type's payload. position is passed ByRef and moved past every value read,
    ''' so nested calls for bags and multipoints continue from where their parent stopped. GUIDs
    ''' that are not listed, and the cases with empty bodies, return Nothing after reading only the
    ''' GUID.
    ''' </summary>
    Private Function GetGraphicObjectFromGeomediaMDBByteArray(ByRef position As Integer, ByVal byte_array() As Byte) As IGraphicObject
        Dim g As IGraphicObject = Nothing
        Try
            Dim points As New List(Of unEdPoint)
            Dim objectGuid As Guid = GetGUIDFromByteArray(position, byte_array)
            Select Case objectGuid.ToString.ToUpper
                Case "0FD2FFC0-8CBC-11CF-ABDE-08003601B769" 'type = 10 'CSf_Point : : Geom_PointStab
                    Dim p As New unEdPoint
                    p.X = GetDoubleFromByteArray(position, byte_array)
                    p.Y = GetDoubleFromByteArray(position, byte_array)
                    p.Z = GetDoubleFromByteArray(position, byte_array)
                    points.Add(p)
                    g = objFactory.GetNewGraphicObject(enumGraphicObjectType.POINT, points)
                ' Two coordinate triples are read so that position moves past the whole record,
                ' but only the first becomes the point.
                Case "0FD2FFC8-8CBC-11CF-ABDE-08003601B769" 'type = 3 'CSf_Patch : : Geom_Patch
                    Dim p As New unEdPoint
                    p.X = GetDoubleFromByteArray(position, byte_array)
                    p.Y = GetDoubleFromByteArray(position, byte_array)
                    p.Z = GetDoubleFromByteArray(position, byte_array)
                    Dim p1 As New unEdPoint
                    p1.X = GetDoubleFromByteArray(position, byte_array)
                    p1.Y = GetDoubleFromByteArray(position, byte_array)
                    p1.Z = GetDoubleFromByteArray(position, byte_array)
                    points.Add(p)
                    g = objFactory.GetNewGraphicObject(enumGraphicObjectType.POINT, points)
                Case "0FD2FFC9-8CBC-11CF-ABDE-08003601B769" 'type = patch solid inipoint : : Geom_PatchSolidInipoint
                Case "0FD2FFC1-8CBC-11CF-ABDE-08003601B769" 'type = 1
                    ' A fixed record of exactly two coordinate triples, with no count prefix.
                    For i As Integer = 0 To 1
                        Dim p As New unEdPoint
                        p.X = GetDoubleFromByteArray(position, byte_array)
                        p.Y = GetDoubleFromByteArray(position, byte_array)
                        p.Z = GetDoubleFromByteArray(position, byte_array)
                        points.Add(p)
                    Next
                    g = objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, points)
                Case "0FD2FFC2-8CBC-11CF-ABDE-08003601B769" 'type = 11
                    ' A count prefix gives the number of coordinate triples. A count of zero or
                    ' less produces an empty point list.
                    Dim n As Integer = GetIntegerFromByteArray(position, byte_array)
                    For i As Integer = 0 To n - 1
                        Dim p As New unEdPoint
                        p.X = GetDoubleFromByteArray(position, byte_array)
                        p.Y = GetDoubleFromByteArray(position, byte_array)
                        p.Z = GetDoubleFromByteArray(position, byte_array)
                        points.Add(p)
                    Next
                    g = objFactory.GetNewGraphicObject(enumGraphicObjectType.UsekObjekt, points)
                Case "0FD2FFC3-8CBC-11CF-ABDE-08003601B769" 'type = 2
                    Dim n As Integer = GetIntegerFromByteArray(position, byte_array)
                    For i As Integer = 0 To n - 1
                        Dim p As New unEdPoint
                        p.X = GetDoubleFromByteArray(position, byte_array)
                        p.Y = GetDoubleFromByteArray(position, byte_array)
                        p.Z = GetDoubleFromByteArray(position, byte_array)
                        points.Add(p)
                    Next
                    g = objFactory.GetNewGraphicObject(enumGraphicObjectType.enumPolygon, points)
                ' Three triples are read, and the result is built from the first and a corner
                ' derived from it.
                Case "0FD2FFC7-8CBC-11CF-ABDE-08003601B769" 'type = 4 'CSf_BoxRadius : : Geom_BoxRadius
                    Dim p As New unEdPoint
                    p.X = GetDoubleFromByteArray(position, byte_array)
                    p.Y = GetDoubleFromByteArray(position, byte_array)
                    p.Z = GetDoubleFromByteArray(position, byte_array)
                    points.Add(p)
                    Dim p1 As New unEdPoint
                    p1.X = GetDoubleFromByteArray(position, byte_array)
                    p1.Y = GetDoubleFromByteArray(position, byte_array)
                    p1.Z = GetDoubleFromByteArray(position, byte_array)
                    Dim p2 As New unEdPoint
                    p2.X = GetDoubleFromByteArray(position, byte_array)
                    p2.Y = GetDoubleFromByteArray(position, byte_array)
                    p2.Z = GetDoubleFromByteArray(position, byte_array)

                    Dim p3 As New unEdPoint
                    ' The corner is p offset by p1's X and Y, scaled by the cosine and sine of
                    ' p1.Z. For p = (10, 20) and p1 = (2, 3, 0), cos 0 = 1 and sin 0 = 0, so p3 =
                    ' (12, 20).
                    p3.X = p.X + p1.X * Math.Cos(p1.Z)
                    p3.Y = p.Y + p1.Y * Math.Sin(p1.Z)
                    p3.Z = p.Z
                    points.Add(p3)
                    g = objFactory.GetNewGraphicObject(enumGraphicObjectType.BOX, points)
                Case "0FD2FFC5-8CBC-11CF-ABDE-08003601B769" 'type = 5 'CSf_GeometryBag : : Geom_GeoBag
                    ' The record is read in this order: an integer, the first nested geometry
                    ' (which becomes the result), an integer, a GUID, then a count of (integer,
                    ' geometry) pairs. Each later geometry is added as a part of the first.
                    Dim type As enumGraphicObjectType = GetIntegerFromByteArray(position, byte_array)
                    g = GetGraphicObjectFromGeomediaMDBByteArray(position, byte_array)
                    Dim t As Integer = GetIntegerFromByteArray(position, byte_array)
                    Dim g_guid As Guid = GetGUIDFromByteArray(position, byte_array)
                    ' VB evaluates a For loop's upper bound once, so the count is read from the
                    ' blob exactly once, before the first pair.
                    For i As Integer = 0 To GetIntegerFromByteArray(position, byte_array) - 1
                        Dim t1 As Integer = GetIntegerFromByteArray(position, byte_array)
                        Dim g1 As IGraphicObject = GetGraphicObjectFromGeomediaMDBByteArray(position, byte_array)
                        g.PartAdd(g1)
                    Next
                Case "0FD2FFC6-8CBC-11CF-ABDE-08003601B769" 'GeoMultipoint
                    ' Each element is an integer followed by a nested geometry. The first element
                    ' becomes the result and later ones are added as its parts. A count of zero
                    ' leaves the result as Nothing.
                    For i As Integer = 0 To GetIntegerFromByteArray(position, byte_array) - 1
                        Dim t As Integer = GetIntegerFromByteArray(position, byte_array)
                        If i = 0 Then
                            g = GetGraphicObjectFromGeomediaMDBByteArray(position, byte_array)
                        Else
                            Dim g1 As IGraphicObject = GetGraphicObjectFromGeomediaMDBByteArray(position, byte_array)
                            g.PartAdd(g1)
                        End If
                    Next
                Case "0FD2FFCA-8CBC-11CF-ABDE-08003601B769" 'type = pipe solid end
                Case "0FD2FFCB-8CBC-11CF-ABDE-08003601B769" 'type = pipe solid start
                Case "0FD2FFCC-8CBC-11CF-ABDE-08003601B769" 'type = cone solid
                Case "C653947E-DA9A-11CF-825A-080036FE2802" 'ellipse
            End Select

        Catch ex As Exception
            ' After an exception, the error is logged and whatever g held at that moment is
            ' returned, which may be Nothing or a partly built object.
            GlobalWriteError("unEdImportGeomedia:GetGraphicObjectFromGeomediaMDBByteArray", ex, "")
        End Try
        Return g
    End Function

End Module
