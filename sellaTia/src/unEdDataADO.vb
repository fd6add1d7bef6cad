Imports System.Data.OleDb

Partial Friend Module unEdDataADO
    '
    Private Sub LoadConnectivityRulesTable(ByVal dbCon As Common.DbConnection)
        '
        Try
            ' Reads unEd_ConnectivityRules in prim_key order and appends one rule per row to
            ' objConRules. LoadDatabaseTables calls it after the label definitions. A null field
            ' is replaced by a default: an empty string for names, -999999 for the three feature
            ' types, 0 for the action and the cardinality, and True for the two apply flags.
            Dim rowsStructureDataTable As New DataTable()
            Dim sqlStringSelect As String = "SELECT * FROM unEd_ConnectivityRules order by prim_key"
            Dim daRowsStructure As Common.DbDataAdapter = GetDataAdapter(sqlStringSelect, dbCon)
            ' This one variable is reused for every row. Each iteration assigns all ten of its
            ' fields before the Add, so no value from an earlier row reaches a later rule.
            Dim current_structConnectivityRules As structConnectivityRules
            Dim i As Integer
            '
            daRowsStructure.FillSchema(rowsStructureDataTable, SchemaType.Source)
            ' FillSchema runs before Fill, so the DataTable columns take the source's types and
            ' key before any row arrives. The DBNull checks below then test real column values.
            daRowsStructure.Fill(rowsStructureDataTable)
            If RowsStructureDataTable.Rows.Count > 0 Then
                ' carica tipi di feature grafica,temi e definizioni di etichette
                For i = 0 To RowsStructureDataTable.Rows.Count - 1
                    '
                    ' from_feature
                    If RowsStructureDataTable.Rows(i)("from_feature").GetType IsNot GetType(DBNull) Then
                        current_structConnectivityRules.from_feature = RowsStructureDataTable.Rows(i)("from_feature").ToString
                    Else
                        current_structConnectivityRules.from_feature = ""
                    End If
                    ' from_feature_type
                    If (RowsStructureDataTable.Rows(i)("from_feature_type").GetType IsNot GetType(DBNull)) Then
                        current_structConnectivityRules.from_feature_type = CInt(RowsStructureDataTable.Rows(i)("from_feature_type"))
                    Else
                        ' A null from_feature_type is stored as -999999. to_feature_type and
                        ' via_feature_type below get the same value in the same case.
                        current_structConnectivityRules.from_feature_type = -999999
                    End If
                    ' to_feature
                    If RowsStructureDataTable.Rows(i)("to_feature").GetType IsNot GetType(DBNull) Then
                        current_structConnectivityRules.to_feature = RowsStructureDataTable.Rows(i)("to_feature").ToString
                    Else
                        current_structConnectivityRules.to_feature = ""
                    End If
                    ' to_feature_type
                    If (RowsStructureDataTable.Rows(i)("to_feature_type").GetType IsNot GetType(DBNull)) Then
                        current_structConnectivityRules.to_feature_type = CInt(RowsStructureDataTable.Rows(i)("to_feature_type"))
                    Else
                        current_structConnectivityRules.to_feature_type = -999999
                    End If
                    ' via_feature
                    If RowsStructureDataTable.Rows(i)("via_feature").GetType IsNot GetType(DBNull) Then
                        current_structConnectivityRules.via_feature = RowsStructureDataTable.Rows(i)("via_feature").ToString
                    Else
                        current_structConnectivityRules.via_feature = ""
                    End If
                    ' via_feature_type
                    If (RowsStructureDataTable.Rows(i)("via_feature_type").GetType IsNot GetType(DBNull)) Then
                        current_structConnectivityRules.via_feature_type = CInt(RowsStructureDataTable.Rows(i)("via_feature_type"))
                    Else
                        current_structConnectivityRules.via_feature_type = -999999
                    End If
                    ' to_edge_feature_action
                    If (RowsStructureDataTable.Rows(i)("to_edge_feature_action").GetType IsNot GetType(DBNull)) Then
                        current_structConnectivityRules.to_edge_feature_action = CInt(RowsStructureDataTable.Rows(i)("to_edge_feature_action"))
                    Else
                        ' A null action and a null cardinality both become 0. These mirror the
                        ' unset state of an integer field rather than a value read from the file.
                        current_structConnectivityRules.to_edge_feature_action = 0
                    End If
                    ' cardinality
                    If (RowsStructureDataTable.Rows(i)("cardinality").GetType IsNot GetType(DBNull)) Then
                        current_structConnectivityRules.cardinality = CInt(RowsStructureDataTable.Rows(i)("cardinality"))
                    Else
                        current_structConnectivityRules.cardinality = 0
                    End If
                    ' on_edit_apply (default = true)
                    current_structConnectivityRules.on_edit_apply = True
                    ' The flag is set to True first and only overwritten when the column exists
                    ' and holds a value. A file whose unEd_ConnectivityRules table has no
                    ' on_edit_apply column still loads, and every rule applies on edit.
                    If (RowsStructureDataTable.Columns.Contains("on_edit_apply")) AndAlso
                        RowsStructureDataTable.Rows(i)("on_edit_apply").GetType IsNot GetType(DBNull) Then
                        current_structConnectivityRules.on_edit_apply = CBool(RowsStructureDataTable.Rows(i)("on_edit_apply"))
                    End If
                    ' on_create_apply (default = true)
                    current_structConnectivityRules.on_create_apply = True
                    ' The same default-then-override pattern as on_edit_apply: a missing column or
                    ' a null value leaves on_create_apply at True.
                    If (RowsStructureDataTable.Columns.Contains("on_create_apply")) AndAlso
                        RowsStructureDataTable.Rows(i)("on_create_apply").GetType IsNot GetType(DBNull) Then
                        current_structConnectivityRules.on_create_apply = CBool(RowsStructureDataTable.Rows(i)("on_create_apply"))
                    End If
                    '
                    objConRules.Add(current_structConnectivityRules)
                    '
                Next
            End If
            '
            daRowsStructure.Dispose()
            daRowsStructure = Nothing
            '
            rowsStructureDataTable.Dispose()
            RowsStructureDataTable = Nothing
            '
        Catch ex As Exception
            ' Rules appended before the failing row stay in objConRules. The adapter and table
            ' disposals above are skipped on this path.
            GlobalWriteError("unEdDataADO:LoadConnectivityRules", ex, "", "unEd")
        End Try
        '
    End Sub
    '
    Private Sub LoadLayoutGridsTable(ByVal dbCon As Common.DbConnection, ByVal f As unEdMDIForm)
        '
        Try
            ' Builds one grid per unEd_Grids row, in prim_key order. Each grid takes its rectangle
            ' and text styles from the serialized STYLE and TEXT_STYLE blobs. Its graphic objects
            ' come from the unEd_GridObjects rows whose grid_prim_key matches the grid's prim_key.
            ' The finished grid is stored in objGrids under its name, and the progress bar on f
            ' follows the objects of the current grid.
            Dim rowsStructureDataTable As New DataTable()
            Dim sqlStringSelect As String = "SELECT * FROM unEd_Grids order by prim_key"
            Dim daRowsStructure As Common.DbDataAdapter = GetDataAdapter(sqlStringSelect, dbCon)
            Dim current_structGrid As structGrid
            Dim i As Integer
            '
            daRowsStructure.FillSchema(rowsStructureDataTable, SchemaType.Source)
            daRowsStructure.Fill(rowsStructureDataTable)
            If rowsStructureDataTable.Rows.Count > 0 Then
                ' carica griglie
                For i = 0 To rowsStructureDataTable.Rows.Count - 1
                    '
                    Dim idGrid As Integer = CInt(rowsStructureDataTable.Rows(i)("prim_key"))
                    '
                    current_structGrid = New structGrid
                    ' name
                    If rowsStructureDataTable.Rows(i)("name").GetType IsNot GetType(DBNull) Then
                        current_structGrid.name = rowsStructureDataTable.Rows(i)("name").ToString
                    Else
                        current_structGrid.name = ""
                    End If
                    ' rect_style
                    If rowsStructureDataTable.Rows(i)("STYLE").GetType IsNot GetType(DBNull) Then
                        ' The blob is turned into a style by GetGraphicObjectStyleFromByteArray
                        ' and cast to the region-style interface. A stored style that does not
                        ' implement that interface makes CType throw, which ends the grid load in
                        ' the catch.
                        Dim byteArray() As Byte = rowsStructureDataTable.Rows(i)("STYLE")
                        '
                        ' aggiunge il tipo di configurazione al layer
                        current_structGrid.rect_style = CType(GetGraphicObjectStyleFromByteArray(byteArray), sellaTia.TypeLib.IGraphicObjectRegionStyle)
                        '
                    End If
                    ' text_style
                    If rowsStructureDataTable.Rows(i)("TEXT_STYLE").GetType IsNot GetType(DBNull) Then
                        Dim byteArray() As Byte = rowsStructureDataTable.Rows(i)("TEXT_STYLE")
                        '
                        ' aggiunge il tipo di configurazione al layer
                        current_structGrid.text_style = CType(GetGraphicObjectStyleFromByteArray(byteArray), sellaTia.TypeLib.IGraphicObjectTextStyle)
                        '
                    End If
                    ' carica le features della griglia
                    Dim rowsGridTable As New DataTable()
                    ' The whole unEd_GridObjects table is read again for each grid and then
                    ' narrowed in memory by the Select below. Nothing filters it in SQL.
                    Dim sqlStringSelectGrid As String = "SELECT * FROM  unEd_GridObjects"
                    Dim daGridStructure As Common.DbDataAdapter = GetDataAdapter(sqlStringSelectGrid, dbCon)
                    daGridStructure.FillSchema(rowsGridTable, SchemaType.Source)
                    daGridStructure.Fill(rowsGridTable)
                    ' estrae tutte le righe 
                    Dim rowsOfGridObjects() As DataRow = rowsGridTable.Select("grid_prim_key=" & idGrid, "prim_key")
                    ' Select returns an empty array, not Nothing, when no row has this
                    ' grid_prim_key. In that case the grid's list is never allocated and the grid
                    ' is stored without objects.
                    If rowsOfGridObjects IsNot Nothing AndAlso rowsOfGridObjects.Count > 0 Then
                        'allochiamo una lista per contenere gli oggetti della griglia
                        current_structGrid.grid = New List(Of structGridObjects)
                        ' The bar shows 100 * j / count for the current grid. With 4 objects it
                        ' shows 0, 25, 50 and 75, and it restarts at 0 for the next grid.
                        Dim max_j As Integer = rowsOfGridObjects.Count - 1
                        Dim GridIndex As Integer = 0
                        For j = 0 To max_j
                            ' aumenta il valore del progressbar
                            f.progress.Value = CInt((100 * j) / (max_j + 1))
                            Dim current_gridObject As structGridObjects
                            ' name
                            If rowsOfGridObjects(j)("name").GetType IsNot GetType(DBNull) Then
                                current_gridObject.name = rowsOfGridObjects(j)("name").ToString
                            Else
                                current_gridObject.name = ""
                            End If
                            ' description
                            If rowsOfGridObjects(j)("description").GetType IsNot GetType(DBNull) Then
                                current_gridObject.description = rowsOfGridObjects(j)("description").ToString
                            Else
                                current_gridObject.description = ""
                            End If
                            ' SHAPE
                            If rowsOfGridObjects(j)("SHAPE").GetType IsNot GetType(DBNull) Then
                                Dim byteArray() As Byte = rowsOfGridObjects(j)("SHAPE")
                                ' GridIndex is set back to 0 before every shape, so each WKB blob
                                ' is read with the same starting value whatever an earlier call
                                ' may have left in it.
                                GridIndex = 0

                                '
                                ' genera la feature 
                                current_gridObject.graphic_object = unEdWKBGeometry.GetGraphicObjectFromWKBByteArray(GridIndex,
                                                                                                                     byteArray,
                                                                                                 GetDefaultGraphicObjectType(current_structGrid.rect_style.FeatureType))
                                ' 
                            Else
                                ' An object with a null SHAPE is still added, so the list keeps
                                ' one entry per row in prim_key order.
                                current_gridObject.graphic_object = Nothing
                                '
                            End If
                            '
                            current_structGrid.grid.Add(current_gridObject)
                            '                    
                        Next
                    End If
                    ' aggiunge la griglia alla lista
                    objGrids.Add(current_structGrid.name, current_structGrid)
                    '
                Next
            End If
            '
            daRowsStructure.Dispose()
            daRowsStructure = Nothing
            '
            rowsStructureDataTable.Dispose()
            rowsStructureDataTable = Nothing
            '
        Catch ex As Exception
            ' Grids added before the failure remain in objGrids. The rest of LoadDatabaseTables
            ' goes on, because this catch does not rethrow.
            GlobalWriteError("unEdDataADO:LoadLayoutGrids", ex, "", "unEd")
        End Try
        '
    End Sub
    '
    Private Sub LoadReportLayoutsTable(ByVal dbCon As Common.DbConnection, ByVal f As unEdMDIForm)
        '
        Try
            ' Builds one unEdReportLayout per unEd_Layouts row, in prim_key order. Page size,
            ' margins and folding mark are read back from blobs by ByteArrayToObject. The layout's
            ' objects come from the unEd_LayoutObjects rows whose layout_prim_key equals the
            ' layout's prim_key. Each layout is stored in objReportLayouts under its name.
            Dim layoutsStructureDataTable As New DataTable()
            Dim layoutsStructureString As String = "SELECT * FROM unEd_Layouts order by prim_key"
            Dim layoutsStructureAdapter As Common.DbDataAdapter = GetDataAdapter(layoutsStructureString, dbCon)
            '
            layoutsStructureAdapter.FillSchema(layoutsStructureDataTable, SchemaType.Source)
            layoutsStructureAdapter.Fill(layoutsStructureDataTable)
            '
            If layoutsStructureDataTable.Rows.Count > 0 Then
                ' carica layout
                For i = 0 To layoutsStructureDataTable.Rows.Count - 1
                    ' aumenta il valore del progressbar
                    f.progress.Value = CInt((100 * i) / (layoutsStructureDataTable.Rows.Count))
                    '
                    Dim idLayout As Integer = CInt(layoutsStructureDataTable.Rows(i)("prim_key"))
                    '
                    ' crea la struttura layout
                    Dim current_reportLayout As New unEdReportLayout()
                    ' nome
                    If layoutsStructureDataTable.Rows(i)("name").GetType IsNot GetType(DBNull) Then
                        current_reportLayout.Name = layoutsStructureDataTable.Rows(i)("name").ToString
                    Else
                        current_reportLayout.Name = ""
                    End If
                    ' tipo di layout
                    If layoutsStructureDataTable.Rows(i)("type").GetType IsNot GetType(DBNull) Then
                        ' The stored integer is assigned straight to Type. Only a null field falls
                        ' back to Individual; any other number is kept as it is.
                        current_reportLayout.Type = CInt(layoutsStructureDataTable.Rows(i)("type"))
                    Else
                        current_reportLayout.Type = unEdDeclare.enumLayoutType.Individual
                    End If
                    ' GridName
                    If layoutsStructureDataTable.Rows(i)("grid_name").GetType IsNot GetType(DBNull) Then
                        current_reportLayout.GridName = layoutsStructureDataTable.Rows(i)("grid_name").ToString
                    Else
                        current_reportLayout.GridName = ""
                    End If
                    ' GridIndex
                    If layoutsStructureDataTable.Rows(i)("grid_index").GetType IsNot GetType(DBNull) Then
                        current_reportLayout.GridIndex = CInt(layoutsStructureDataTable.Rows(i)("grid_index"))
                    Else
                        ' A null grid_index becomes 0.
                        current_reportLayout.GridIndex = 0
                    End If
                    ' PaperSize
                    ' definisce tipo di pagina
                    Dim cPageSize As New System.Drawing.Printing.PaperSize
                    ' Size
                    If layoutsStructureDataTable.Rows(i)("page_size").GetType IsNot GetType(DBNull) Then
                        ' page_size holds a System.Drawing.Size serialized with ObjectToByteArray.
                        ' Only its Width and Height are copied into the PaperSize.
                        Dim tmpSize As Size = CType(ByteArrayToObject(layoutsStructureDataTable.Rows(i)("page_size")), System.Drawing.Size)
                        cPageSize.Width = tmpSize.Width
                        cPageSize.Height = tmpSize.Height
                    End If
                    ' PaperName
                    If layoutsStructureDataTable.Rows(i)("page_name").GetType IsNot GetType(DBNull) Then
                        cPageSize.PaperName = layoutsStructureDataTable.Rows(i)("page_name").ToString
                    End If
                    ' RawKind
                    If layoutsStructureDataTable.Rows(i)("page_raw_kind").GetType IsNot GetType(DBNull) Then
                        cPageSize.RawKind = CInt(layoutsStructureDataTable.Rows(i)("page_raw_kind"))
                    End If
                    ' Page
                    current_reportLayout.Page = cPageSize
                    'Landscape
                    If layoutsStructureDataTable.Rows(i)("landscape").GetType IsNot GetType(DBNull) Then
                        current_reportLayout.Landscape = CBool(layoutsStructureDataTable.Rows(i)("landscape"))
                    Else
                        current_reportLayout.Landscape = False
                    End If
                    ' Margins
                    If layoutsStructureDataTable.Rows(i)("margins").GetType IsNot GetType(DBNull) Then
                        Dim tmpMargins() As Byte = layoutsStructureDataTable.Rows(i)("margins")
                        ' margins holds a serialized Rectangle, which is assigned whole. A null
                        ' field leaves Margins as the new layout has it.
                        current_reportLayout.Margins = CType(ByteArrayToObject(tmpMargins), System.Drawing.Rectangle)
                    End If
                    ' ShowMargins
                    If layoutsStructureDataTable.Rows(i)("show_margins").GetType IsNot GetType(DBNull) Then
                        current_reportLayout.ShowMargins = CBool(layoutsStructureDataTable.Rows(i)("show_margins"))
                    Else
                        current_reportLayout.ShowMargins = False
                    End If
                    ' FoldingMark
                    If layoutsStructureDataTable.Rows(i)("folding_mark").GetType IsNot GetType(DBNull) Then
                        Dim tmpFoldingMark() As Byte = layoutsStructureDataTable.Rows(i)("folding_mark")
                        current_reportLayout.FoldingMark = CType(ByteArrayToObject(tmpFoldingMark), System.Drawing.Size)
                    End If
                    ' ShowFoldingMark
                    If layoutsStructureDataTable.Rows(i)("show_folding_marks").GetType IsNot GetType(DBNull) Then
                        current_reportLayout.ShowFoldingMark = CBool(layoutsStructureDataTable.Rows(i)("show_folding_marks"))
                    Else
                        current_reportLayout.ShowFoldingMark = False
                    End If
                    '
                    '
                    Dim rowsLayoutObjectsDataTable As New DataTable()
                    ' All of unEd_LayoutObjects is read for each layout and filtered below by
                    ' layout_prim_key. The adapter and the table are disposed at the end of the
                    ' same iteration.
                    Dim rowsLayoutObjectsString As String = "SELECT * FROM  unEd_LayoutObjects"
                    Dim daLayoutObjects As Common.DbDataAdapter = GetDataAdapter(rowsLayoutObjectsString, dbCon)
                    daLayoutObjects.FillSchema(rowsLayoutObjectsDataTable, SchemaType.Source)
                    daLayoutObjects.Fill(rowsLayoutObjectsDataTable)
                    '
                    ' estrae tutte le righe con iLayout come prim_key
                    Dim rowsOfLayoutsObjects() As DataRow = rowsLayoutObjectsDataTable.Select("layout_prim_key=" & idLayout, "prim_key")
                    ' With no matching rows the layout is still added, but its ListOfLayoutObjects
                    ' stays empty.
                    If rowsOfLayoutsObjects IsNot Nothing AndAlso rowsOfLayoutsObjects.Count > 0 Then
                        Dim k As Integer
                        Dim indexByte As Integer = 0
                        For k = 0 To rowsOfLayoutsObjects.Count - 1
                            ' Each object gets a back-reference to the layout that is being built,
                            ' before any of its fields are read.
                            Dim current_LayoutObject As New unEdLayoutObject
                            current_LayoutObject.parent = current_reportLayout
                            ' Type
                            If rowsOfLayoutsObjects(k)("object_type").GetType IsNot GetType(DBNull) Then
                                ' Type is read first because both the SHAPE and the file branches
                                ' below choose their action by it. A null object_type leaves Type
                                ' as the new object has it.
                                current_LayoutObject.Type = CInt(rowsOfLayoutsObjects(k)("object_type"))
                            End If
                            ' Rectangle (Position + Size)
                            If rowsOfLayoutsObjects(k)("position_size").GetType IsNot GetType(DBNull) Then
                                ' A single serialized Rectangle carries both position and size.
                                ' Rectangle(10, 20, 300, 150) gives Position (10, 20) and Size
                                ' (300, 150).
                                Dim tmpRect As Rectangle = CType(ByteArrayToObject(rowsOfLayoutsObjects(k)("position_size")), System.Drawing.Rectangle)
                                ' Position
                                Dim tmpPoint As New Point(tmpRect.X, tmpRect.Y)
                                current_LayoutObject.Position = tmpPoint
                                ' Size
                                Dim tmpSize As New Size(tmpRect.Width, tmpRect.Height)
                                current_LayoutObject.Size = tmpSize
                            End If
                            ' ShowFrame
                            If rowsOfLayoutsObjects(k)("show_frame").GetType IsNot GetType(DBNull) Then
                                current_LayoutObject.ShowFrame = CBool(rowsOfLayoutsObjects(k)("show_frame"))
                            End If
                            ' ObjName
                            If rowsOfLayoutsObjects(k)("obj_name").GetType IsNot GetType(DBNull) Then
                                current_LayoutObject.ObjName = rowsOfLayoutsObjects(k)("obj_name").ToString
                            End If
                            ' ObjIndex
                            If rowsOfLayoutsObjects(k)("obj_index").GetType IsNot GetType(DBNull) Then
                                current_LayoutObject.ObjIndex = CInt(rowsOfLayoutsObjects(k)("obj_index"))
                            End If
                            ' plan_scale
                            If rowsOfLayoutsObjects(k)("plan_scale").GetType IsNot GetType(DBNull) Then
                                ' CInt rounds a fractional stored value to the nearest integer. A
                                ' value of 2.5 becomes 2 under banker's rounding.
                                current_LayoutObject.PlanScale = CInt(rowsOfLayoutsObjects(k)("plan_scale"))
                            End If
                            ' Style
                            If rowsOfLayoutsObjects(k)("STYLE").GetType IsNot GetType(DBNull) Then
                                ' STYLE is read before SHAPE because the non-plan case below takes
                                ' the graphic type from Style.FeatureType.
                                Dim tmpStyle() As Byte = rowsOfLayoutsObjects(k)("STYLE")
                                '
                                ' aggiunge il tipo di configurazione al layer
                                current_LayoutObject.Style = CType(GetGraphicObjectStyleFromByteArray(tmpStyle), sellaTia.TypeLib.IGraphicObjectStyle)
                                '
                            End If
                            ' SHAPE
                            If rowsOfLayoutsObjects(k)("SHAPE").GetType IsNot GetType(DBNull) Then
                                Dim tmpShape() As Byte = rowsOfLayoutsObjects(k)("SHAPE")
                                '
                                indexByte = 0
                                '
                                Select Case current_LayoutObject.Type
                                    ' A Plan object is always read as a BOX, whatever its style
                                    ' says. Its shape is then the frame in which the plan is drawn
                                    ' at PlanScale.
                                    Case unEdDeclare.enumLayoutObjectType.Plan
                                        ' tratta il plan specificatamente
                                        current_LayoutObject.GraphicObject = unEdWKBGeometry.GetGraphicObjectFromWKBByteArray(indexByte,
                                                                                                                          tmpShape,
                                                                                                                          TypeLib.enumGraphicObjectType.BOX)
                                    ' Every other object type is read as the default graphic type
                                    ' of its own style's feature type.
                                    Case Else
                                        '
                                        ' genera la feature 
                                        current_LayoutObject.GraphicObject = unEdWKBGeometry.GetGraphicObjectFromWKBByteArray(indexByte,
                                                                                                                             tmpShape,
                                                                                                         GetDefaultGraphicObjectType(current_LayoutObject.Style.FeatureType))
                                End Select
                                ' 
                            End If
                            ' File
                            If rowsOfLayoutsObjects(k)("file").GetType IsNot GetType(DBNull) Then
                                Dim tmpFile() As Byte = rowsOfLayoutsObjects(k)("file")
                                '
                                Select Case current_LayoutObject.Type
                                    ' For an Image the file blob is a serialized Drawing.Image,
                                    ' restored by BinaryFormatter.
                                    Case unEdDeclare.enumLayoutObjectType.Image
                                        current_LayoutObject.Image = CType(ByteArrayToObject(tmpFile), Drawing.Image)
                                    Case unEdDeclare.enumLayoutObjectType.Document
                                        ' For a Document the bytes are written to a new name,
                                        ' built from a temp file name plus a dot plus ObjName. A
                                        ' temp name ending in abc.tmp and an ObjName of
                                        ' report.docx give abc.tmp.report.docx.
                                        Dim fileName As String = String.Format("{0}.{1}", My.Computer.FileSystem.GetTempFileName, current_LayoutObject.ObjName)
                                        If ByteArrayToFile(fileName, tmpFile) = True Then
                                            ' OfficeFileName is set only when the write succeeded.
                                            ' On failure ByteArrayToFile has already logged the
                                            ' error and the field keeps its previous value.
                                            current_LayoutObject.OfficeFileName = fileName
                                        End If
                                End Select
                                '
                            End If
                            '
                            '
                            current_reportLayout.ListOfLayoutObjects.Add(current_LayoutObject)
                            '
                        Next
                    End If
                    ' aggiunge il layout
                    objReportLayouts.Add(current_reportLayout.Name, current_reportLayout)
                    '
                    daLayoutObjects.Dispose()
                    ' The object adapter and the object table belong to one layout only and are
                    ' released before the next layout reads them again.
                    daLayoutObjects = Nothing
                    rowsLayoutObjectsDataTable.Dispose()
                    rowsLayoutObjectsDataTable = Nothing
                    '
                Next
                '
            End If
            '
            layoutsStructureAdapter.Dispose()
            layoutsStructureAdapter = Nothing
            layoutsStructureDataTable.Dispose()
            layoutsStructureDataTable = Nothing
            '
        Catch ex As Exception
            ' Layouts added before the error remain in objReportLayouts. LoadDatabaseTables
            ' continues with the plans.
            GlobalWriteError("unEdDataADO:LoadReportLayouts", ex, "", "unEd")
        End Try
        '
    End Sub
    '
    Friend boolReferenceFilesAfterLoading As Boolean = False
    '
    Public Sub LoadDataAdoFile(ByVal strFileName As String)
        '
        Dim dbCon As OleDbConnection = Nothing
        '
        Try
            ' The project objects are cleared before the file is opened. Even a file that cannot
            ' be opened leaves an empty project rather than the previous one.
            NullProjectObjects()
            ' The connection is opened in shared mode (False), so another process can still read
            ' the same file during the load.
            dbCon = GetOleDBConnection(strFileName, False)
            If dbCon IsNot Nothing Then
                LoadDatabaseTables(dbCon)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataADO:LoadDataAdoFile", ex, strFileName, "unEd")
        Finally
            ' The connection is closed and disposed here whether LoadDatabaseTables completed,
            ' logged its own error, or was never called.
            If dbCon IsNot Nothing Then
                dbCon.Close()
                dbCon.Dispose()
            End If
        End Try
        '
    End Sub
    '
    ''' <summary>
    ''' Reads the tables that SaveDataAdoFile (or SaveSQLiteDataFile) writes, in the order of
    ''' LoadFeatureStructureFile, into the emptied project. A file without these tables ends the load
    ''' at the first one, with the error logged.
    ''' </summary>
    Friend Sub LoadDatabaseTables(ByVal dbCon As Common.DbConnection)
        '
        Dim f As unEdMDIForm = CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm)
        '
        Try
            ' The flag is cleared on every load. Below it becomes True only when at least one
            ' table refers to an external FILE source, and it stays readable after this method
            ' returns.
            boolReferenceFilesAfterLoading = False
            ' versione e modello
            For Each r As DataRow In GetDataTable("SELECT * FROM unEd_Settings", dbCon).Rows
                ' If unEd_Settings has several rows, the last one decides. An empty table leaves
                ' ProjectInfo as it was.
                ProjectInfo.Version = CInt(r("version"))
                ProjectInfo.Model = CInt(r("model"))
                ProjectInfo.Application = r("application").ToString
            Next
            ' datasets
            For Each r As DataRow In GetDataTable("SELECT * FROM unEd_DatasetList order by prim_key", dbCon).Rows
                Dim current_dataset As New structDatasets
                current_dataset.name = r("name").ToString
                current_dataset.parent = r("parent").ToString
                current_dataset.description = r("description").ToString
                ' CBool on a null expanded throws. The catch below then logs the error and skips
                ' every later table.
                current_dataset.expanded = CBool(r("expanded"))
                objDataSets.Add(current_dataset)
            Next
            ' tabelle con i loro dati (solo quelle interne)
            For Each r As DataRow In GetDataTable("SELECT * FROM unEd_TableList order by prim_key", dbCon).Rows
                Dim name As String = r("name").ToString
                ' The table is created from its name, dataset, feature type and description, and
                ' is then looked up in objTables by the same name. Every setting in the With block
                ' applies to that new entry.
                CreateNewTable(name, r("dataset").ToString, CInt(r("feature_type")), r("description").ToString)
                With objTables(name)
                    .DataSourceType = CInt(r("source_type"))
                    .DataSourceName = r("source_name").ToString
                    .DataSourceReference = r("source_reference").ToString
                    ' The TypeOf test skips both DBNull and any non-binary value, leaving
                    ' DefaultStyle unset.
                    If TypeOf r("STYLE") Is Byte() Then .DefaultStyle = GetGraphicObjectStyleFromByteArray(r("STYLE"))
                    If .DataSourceType = TypeLib.enumDataSourceType.unEd Then
                        Dim dt As DataTable = .DataTable
                        ' with the key, so that text columns keep their stored length
                        Using da As Common.DbDataAdapter = GetDataAdapter("SELECT * FROM [" & name & "]", dbCon)
                            da.MissingSchemaAction = MissingSchemaAction.AddWithKey
                            ' The rows are filled into the clsFeatureTable's own DataTable, so its
                            ' existing columns are reused and columns missing from it are added
                            ' with their key.
                            da.Fill(dt)
                        End Using
                        ' MEMO text has no length; the file keeps no decimals: 3, as a structure file's column without them
                        For Each c As DataColumn In dt.Columns
                            ' A text column wider than 255 is a MEMO column, and its length is
                            ' made unlimited (-1). GetSqlStringOfCreateTable then writes it back
                            ' as MEMO. A column read with MaxLength 50 keeps 50 and is written as
                            ' VARCHAR(50).
                            If c.DataType Is GetType(String) AndAlso c.MaxLength > 255 Then c.MaxLength = -1
                            If (c.DataType Is GetType(Single) OrElse c.DataType Is GetType(Double)) AndAlso Not c.ExtendedProperties.ContainsKey("decimals") Then c.ExtendedProperties.Add("decimals", 3)
                        Next
                        ' SetDataTable is called only after the column fix-ups, so the table
                        ' receives the final lengths and decimals. The graphics are regenerated
                        ' afterwards from the filled rows.
                        .SetDataTable(dt)
                        .RegenerateGraphicsFromDataTable()
                    ElseIf .DataSourceType = TypeLib.enumDataSourceType.FILE Then
                        ' The rows of a FILE-source table are not read here. The flag tells later
                        ' code that such tables still need their external files.
                        boolReferenceFilesAfterLoading = True
                    End If
                End With
            Next
            For Each r As DataRow In GetDataTable("SELECT * FROM unEd_ColumnCaption", dbCon).Rows
                ' A caption is applied only when both its table and its column exist. Captions for
                ' tables or columns that are not loaded are ignored without error.
                If objTables.ContainsKey(r("table_name").ToString) AndAlso objTables(r("table_name").ToString).DataTable.Columns.Contains(r("column_name").ToString) Then
                    objTables(r("table_name").ToString).DataTable.Columns(r("column_name").ToString).Caption = r("description").ToString
                End If
            Next
            ' relazioni
            For Each r As DataRow In GetDataTable("SELECT * FROM unEd_DataRelation order by prim_key", dbCon).Rows
                Dim current_relation As New structDataRelations
                ' The text fields use ToString, so a null value becomes an empty string rather
                ' than throwing.
                current_relation.src_table = r("src_table").ToString
                current_relation.src_column = r("src_column").ToString
                current_relation.rel_table = r("rel_table").ToString
                current_relation.rel_column = r("rel_column").ToString
                current_relation.show_column = r("show_column").ToString
                current_relation.order_column = r("order_column").ToString
                objDataRelations.Add(current_relation)
            Next
            ' definizioni di etichette
            For Each r As DataRow In GetDataTable("SELECT * FROM unEd_LabelDefinition order by prim_key", dbCon).Rows
                Dim current_label As New structLabelDef
                current_label.description = r("description").ToString
                current_label.source_table = r("source_table").ToString
                current_label.target_table = r("target_table").ToString
                current_label.target_value = r("target_value").ToString
                current_label.Font = New Style.clsFont
                current_label.Font.Name = r("font_name").ToString
                ' CSng and CBool on a null font field throw, which ends the whole load in the
                ' catch. Only the text fields tolerate nulls here.
                current_label.Font.Size = CSng(r("font_size"))
                current_label.Font.Bold = CBool(r("font_bold"))
                current_label.Font.Italic = CBool(r("font_italic"))
                current_label.Font.Orientation = CSng(r("font_orientation"))
                current_label.Font.Alignment = CInt(r("alignment"))
                current_label.Font.LineAlignment = CInt(r("line_alignment"))
                ' The offset is rebuilt as a PointF from its two stored REAL columns.
                current_label.offset = New PointF(CSng(r("offset_x")), CSng(r("offset_y")))
                objLabelDefinition.Add(current_label)
            Next
            ' regole di connettività
            LoadConnectivityRulesTable(dbCon)
            ' temi
            Dim rowsRanges As DataTable = GetDataTable("SELECT * FROM unEd_ThematicMapRanges", dbCon)
            For Each r As DataRow In GetDataTable("SELECT * FROM unEd_ThematicMaps order by prim_key", dbCon).Rows
                Dim current_thema As New structThematicMap
                current_thema.name = r("name").ToString
                current_thema.src_table = r("src_table").ToString
                current_thema.src_column = r("src_column").ToString
                current_thema.thema_type = CInt(r("thema_type"))
                Dim rowsOfRanges() As DataRow = rowsRanges.Select("thematic_map_prim_key=" & r("prim_key").ToString, "prim_key")
                ' num_ranges is the count of matching range rows. The num_ranges column stored in
                ' unEd_ThematicMaps is not read.
                current_thema.num_ranges = rowsOfRanges.Length
                ' With zero ranges this is ReDim RangeArray(-1), which gives an empty array, so
                ' the loop below does not run.
                ReDim current_thema.RangeArray(rowsOfRanges.Length - 1)
                For k As Integer = 0 To rowsOfRanges.Length - 1
                    current_thema.RangeArray(k).description = rowsOfRanges(k)("description").ToString
                    current_thema.RangeArray(k).single_value = rowsOfRanges(k)("single_value").ToString
                    ' CDbl on a null min_value or max_value throws and ends the load. A
                    ' single-value range therefore still needs numbers in both fields.
                    current_thema.RangeArray(k).min_value = CDbl(rowsOfRanges(k)("min_value"))
                    current_thema.RangeArray(k).max_value = CDbl(rowsOfRanges(k)("max_value"))
                    If TypeOf rowsOfRanges(k)("STYLE") Is Byte() Then current_thema.RangeArray(k).Style = GetGraphicObjectStyleFromByteArray(rowsOfRanges(k)("STYLE"))
                Next
                objThematicMaps.Add(current_thema)
            Next
            ' mappe raster
            For Each r As DataRow In GetDataTable("SELECT * FROM unEd_RasterMaps order by prim_key", dbCon).Rows
                Dim current_raster As New unEdGDALRaster
                current_raster.Name = r("name").ToString
                current_raster.DataSourceFileName = r("file_name").ToString
                ' The raster file is loaded before the corners are assigned. The stored ulx, uly,
                ' lrx and lry are the values that remain, whatever the load may set.
                current_raster.LoadRasterFile()
                current_raster.UpperLeftCorner = New TypeLib.unEdPoint(CDbl(r("ulx")), CDbl(r("uly")), 0)
                current_raster.LowerRightCorner = New TypeLib.unEdPoint(CDbl(r("lrx")), CDbl(r("lry")), 0)
                objRasters.Add(current_raster.Name, current_raster)
            Next
            ' griglie e layout
            LoadLayoutGridsTable(dbCon, f)
            LoadReportLayoutsTable(dbCon, f)
            ' piani, aperti nelle finestre se non servono solo ai layout
            Dim rowsPlanTables As DataTable = GetDataTable("SELECT * FROM unEd_PlanTables", dbCon)
            For Each r As DataRow In GetDataTable("SELECT * FROM unEd_OpenForms order by prim_key", dbCon).Rows
                ' Only rows with the plan-window form type are used. Other form types in
                ' unEd_OpenForms are skipped here.
                If CInt(r("form_type")) = enumFormTypes.PLAN_WINDOW Then
                    Dim current_plan As New unEdPlan
                    current_plan.Name = r("caption").ToString
                    current_plan.WindowRect = CType(ByteArrayToObject(r("window_rect")), Rectangle)
                    current_plan.ZoomRect = CType(ByteArrayToObject(r("zoom_rect")), Rectangle)
                    ' A plan that serves only a report layout is registered in objPlans but gets
                    ' no window.
                    current_plan.IsLayoutObjectOnly = CBool(r("is_report_layout_object"))
                    For Each t As DataRow In rowsPlanTables.Select("plan_prim_key=" & r("prim_key").ToString, "prim_key")
                        current_plan.TableAdd(t("name").ToString, CBool(t("show")), CBool(t("snap_mouse")), CBool(t("draw_vertex")), CBool(t("draw_default")), CBool(t("draw_direction_array")), t("thematic_name").ToString)
                    Next
                    objPlans.Add(current_plan.Name, current_plan)
                    If Not current_plan.IsLayoutObjectOnly Then
                        ' GetNewPlanWindow may return Nothing. In that case the plan stays
                        ' registered in objPlans with no window shown.
                        Dim frmPlan As unEdFrmPlan = f.GetNewPlanWindow()
                        If frmPlan IsNot Nothing Then
                            frmPlan.PlanName = current_plan.Name
                            frmPlan.IsShown = True
                        End If
                    End If
                End If
            Next
            For Each kvp As KeyValuePair(Of String, clsFeatureTable) In objTables
                ' The subtype styles of the system feature tables are refreshed last, after all
                ' tables, relations and thematic maps are in place.
                If IsSystemFeatureTable(kvp.Key) Then kvp.Value.RefreshSubTypeStyles()
            Next
            '
        Catch ex As Exception
            ' A failure anywhere in this method stops the remaining steps. Everything loaded
            ' before it stays in the project objects.
            GlobalWriteError("unEdDataADO:LoadDatabaseTables", ex, "", "unEd")
        End Try
        '
    End Sub
    '
    Public Sub SaveDataAdoFile()
        '
        Dim dbCon As OleDb.OleDbConnection = Nothing
        '
        Try
            '
            Dim f As unEdMDIForm = CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm)
            '
            ' in ogni caso dbAccess esiste...
            Dim bUpdateAccessDataTables As Boolean = False
            '
            If My.Computer.FileSystem.FileExists(ApplicationInfo.ProjectName) = False Then
                ' With no project file on disk, the empty template is copied to the project name,
                ' opened, and given the full structure. The data is then written by the same
                ' update call used for an existing file.
                If CreateDataAdoFile() Then
                    ' apre database
                    dbCon = GetOleDBConnection(ApplicationInfo.ProjectName, False)
                    '
                    ' crea struttura del database
                    CreateDatabaseStructure(dbCon, f)
                    ' aggiorna i dati nel database
                    bUpdateAccessDataTables = True
                Else
                    ' When the template is missing or the copy fails, dbCon stays Nothing and the
                    ' update flag stays False, so nothing is written.
                    MessageBox.Show(String.Format(UpdateLanguageOfItem("message.cannot_create_new_database_missing_base_file"), vbCrLf),
                                    UpdateLanguageOfItem("message.error"),
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Else
                ' apre database
                dbCon = GetOleDBConnection(ApplicationInfo.ProjectName, False)
                ' aggiorna i dati nel database
                bUpdateAccessDataTables = True
                '
            End If
            '
            ' aggiorna i dati nel database
            If bUpdateAccessDataTables Then
                ' The same update is reached from both paths. For a new file,
                ' CreateDatabaseStructure has already marked every row as Added.
                UpdateDatabaseTables(dbCon, f, False, False)
            End If
            '
        Catch ex As Exception
            ' CreateDatabaseStructure rethrows its own exception after logging it, so a structure
            ' failure is logged twice and skips the update.
            GlobalWriteError("unEdDataADO:SaveDataAdoFile", ex, "", "unEd")
        Finally
            If dbCon IsNot Nothing Then
                dbCon.Close()
                dbCon.Dispose()
            End If
        End Try
        '
    End Sub
    '
    Private Function CreateDataAdoFile() As Boolean
        ' The function returns False unless the copied file is found at the project name.
        CreateDataAdoFile = False
        Try

            Dim dbEmptyName As String = My.Application.Info.DirectoryPath & "\empty."
            ' The template's extension follows the provider in ApplicationInfo.ConnectionString. A
            ' string naming ACE 12.0 selects empty.accdb; any other selects empty.mdb.
            If ApplicationInfo.ConnectionString.Contains("Provider=Microsoft.ACE.OLEDB.12.0;") Then
                dbEmptyName += "accdb"
            Else
                dbEmptyName += "mdb"
            End If
            If My.Computer.FileSystem.FileExists(dbEmptyName) Then
                ' The copy overwrites (True). The following FileExists check confirms that the
                ' target is present before True is returned.
                My.Computer.FileSystem.CopyFile(dbEmptyName, ApplicationInfo.ProjectName, True)
                If My.Computer.FileSystem.FileExists(ApplicationInfo.ProjectName) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataADO:CreateDataAdoFile", ex, "", "unEd")
        End Try
    End Function
    '
    Private Sub CreateDatabaseStructure(ByVal dbCon As OleDbConnection, ByVal f As unEdMDIForm)
        '
        Dim statusForm As String = f.status.Text
        ' dichiara i comandi
        Dim newDbCommand As OleDbCommand = Nothing
        '
        Try
            ' The previous status text was kept in statusForm. The Finally block writes back
            ' either that text or the success or failure message.
            f.status.Text = UpdateLanguageOfItem("status.creating_db_structure")
            f.StatusStrip.Refresh()
            '
            ' inizializza il progress del aform principale
            f.progress.Value = 0
            ' stanza dei dati versione
            Dim sqlString As String = "CREATE TABLE unEd_Settings (version INTEGER, model SMALLINT, application VARCHAR(50));"
            ' Each system table is created with its own ExecuteNonQuery. The first failing
            ' statement throws into the catch and leaves the file with only the tables created so
            ' far.
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            ' The progress bar climbs in fixed steps, from 0 to 30, across the system tables. It
            ' is recomputed per user table afterwards.
            f.progress.Value = 1
            ' stanza dei datasets
            sqlString = "CREATE TABLE unEd_DatasetList (prim_key SMALLINT PRIMARY KEY, name VARCHAR(50), parent VARCHAR(50), description VARCHAR(255), expanded BIT DEFAULT False);"
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 2
            ' stanza delle tabelle
            sqlString = "CREATE TABLE unEd_TableList (prim_key SMALLINT PRIMARY KEY, name VARCHAR(50), dataset VARCHAR(50), feature_type SMALLINT DEFAULT 0, source_type SMALLINT DEFAULT 0, source_name VARCHAR(250), source_reference VARCHAR(50), description VARCHAR(250), STYLE LONGBINARY);"
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 4
            ' stanza delle relazioni
            sqlString = "CREATE TABLE unEd_DataRelation (prim_key SMALLINT PRIMARY KEY, src_table VARCHAR(50), src_column VARCHAR(50), rel_table VARCHAR(50), rel_column VARCHAR(50), show_column VARCHAR(50), order_column VARCHAR(50));"
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 6
            ' stanza delle label definition
            sqlString = "CREATE TABLE unEd_LabelDefinition (prim_key SMALLINT PRIMARY KEY, description VARCHAR(250), source_table VARCHAR(50), target_table VARCHAR(50), target_value VARCHAR(250), font_name VARCHAR(50) DEFAULT 'Arial', font_size SINGLE DEFAULT 2, font_bold BIT DEFAULT FALSE, font_italic BIT DEFAULT FALSE, font_orientation REAL DEFAULT -1, alignment BYTE DEFAULT 0, line_alignment BYTE DEFAULT 0, offset_x REAL DEFAULT 0, offset_y REAL DEFAULT 0);"
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 8
            ' stanza dei ThematicsMaps
            sqlString = "CREATE TABLE unEd_ThematicMaps (prim_key SMALLINT, name VARCHAR(100), src_table VARCHAR(50), src_column VARCHAR(50), num_ranges INTEGER, thema_type BYTE);"
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 10
            ' Ranges are linked to their map through thematic_map_prim_key, which is the column
            ' LoadDatabaseTables filters on.
            sqlString = "CREATE TABLE unEd_ThematicMapRanges (thematic_map_prim_key SMALLINT, prim_key SMALLINT, description VARCHAR(100), single_value VARCHAR(100), min_value FLOAT, max_value FLOAT, STYLE LONGBINARY);"
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 12
            ' stanza delle mappe raster
            sqlString = "CREATE TABLE unEd_RasterMaps (prim_key SMALLINT, name VARCHAR(50), file_name VARCHAR(250), ulx SINGLE, uly SINGLE, lrx SINGLE, lry SINGLE);"
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 14
            ' stanza delle finestre aperte + tabelle plan aperte sulle finestre 
            CreateOpenFormsTable(dbCon)
            ' CreateOpenFormsTable builds unEd_OpenForms. unEd_PlanTables, created next, links
            ' plans to it through plan_prim_key.
            f.progress.Value = 16
            sqlString = "CREATE TABLE unEd_PlanTables (plan_prim_key SMALLINT, prim_key SMALLINT, name VARCHAR(50), show BIT DEFAULT True,  snap_mouse BIT DEFAULT False, draw_vertex BIT DEFAULT False, draw_default BIT DEFAULT False, draw_direction_array BIT DEFAULT False, thematic_name VARCHAR(100));"
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 18
            ' stanza delle regole di connettività delle tabelle
            sqlString = "CREATE TABLE unEd_ConnectivityRules (prim_key SMALLINT, from_feature VARCHAR(50), from_feature_type INTEGER,  to_feature VARCHAR(50), to_feature_type INTEGER, via_feature VARCHAR(50), via_feature_type INTEGER, to_edge_feature_action INTEGER, cardinality SMALLINT, on_edit_apply BIT DEFAULT True, on_create_apply BIT DEFAULT True);"
            ' The column list matches what LoadConnectivityRulesTable reads, including the two
            ' apply flags that default to True.
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 20
            ' STYLE and TEXT_STYLE are the blobs that LoadLayoutGridsTable casts to region and
            ' text styles.
            sqlString = "CREATE TABLE unEd_Grids (prim_key SMALLINT, name VARCHAR(50), show BIT DEFAULT True, STYLE LONGBINARY, TEXT_STYLE LONGBINARY);"
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 22
            sqlString = "CREATE TABLE unEd_GridObjects (grid_prim_key SMALLINT, prim_key SMALLINT, name VARCHAR(50), description VARCHAR(100), SHAPE LONGBINARY);"
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 24
            ' stanza dei layout
            sqlString = "CREATE TABLE unEd_Layouts (prim_key SMALLINT, name VARCHAR(50), type BYTE, grid_name VARCHAR(50), grid_index SMALLINT, page_size LONGBINARY, page_name VARCHAR(50), page_raw_kind INTEGER, landscape BIT DEFAULT False, margins LONGBINARY, show_margins BIT DEFAULT True, folding_mark LONGBINARY, show_folding_marks BIT DEFAULT True);"
            ' page_size, margins and folding_mark are LONGBINARY because they hold serialized Size
            ' and Rectangle values.
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 26
            sqlString = "CREATE TABLE unEd_LayoutObjects (prim_key SMALLINT, layout_prim_key SMALLINT, object_type SMALLINT, position_size LONGBINARY, show_frame BIT DEFAULT True, STYLE LONGBINARY, SHAPE LONGBINARY, file LONGBINARY, obj_name VARCHAR(50), obj_index SMALLINT, plan_scale INTEGER);"
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 28
            ' tabella delle caption delle colonne
            CreateColumnCaptionTable(dbCon)

            ' From here one user table is created for each feature table that has a DataTable.
            ' Tables without one are skipped and do not advance j.
            f.progress.Value = 30
            '
            If objTables.Count > 0 Then

                Dim j As Integer = 0
                '
                For Each cTable In objTables
                    '
                    If cTable.Value.DataTable IsNot Nothing Then
                        '
                        With cTable.Value
                            ' The CREATE statement comes from the DataTable's columns and primary
                            ' key, so the new table mirrors the in-memory schema.
                            sqlString = GetSqlStringOfCreateTable(.Name,
                                                                  .DataTable.Columns,
                                                                  .DataTable.PrimaryKey)
                            newDbCommand = New OleDbCommand(sqlString, dbCon)
                            newDbCommand.ExecuteNonQuery()
                            '
                            ' setta stato "Added" a tutte le righe della tabella
                            For i = .DataTable.Rows.Count - 1 To 0 Step -1
                                ' The loop runs from the last row backwards. AcceptChanges on a
                                ' Deleted row removes it from the table, and going backwards keeps
                                ' the lower indexes valid.
                                If .DataTable.Rows(i).RowState = DataRowState.Deleted Then
                                    .DataTable.Rows(i).AcceptChanges()
                                    Continue For
                                End If
                                If .DataTable.Rows(i).RowState = DataRowState.Modified Then
                                    ' SetAdded is allowed only on an Unchanged row. A Modified row
                                    ' is therefore accepted first.
                                    .DataTable.Rows(i).AcceptChanges()
                                End If
                                If .DataTable.Rows(i).RowState <> DataRowState.Added Then
                                    ' Every remaining row ends as Added. A later adapter Update
                                    ' then inserts all of them into the newly created, empty
                                    ' table.
                                    .DataTable.Rows(i).SetAdded()
                                End If
                            Next
                            '
                            f.progress.Value = CInt((100 * (j + 1)) / objTables.Count)
                            ' j counts only the tables that were processed. With 4 tables the bar
                            ' shows 25, 50, 75 and 100.
                            j += 1
                            '
                        End With
                    End If
                Next
            End If
            '
            statusForm = UpdateLanguageOfItem("message.database_structure_success")
            '
        Catch ex As Exception
            ' On failure the status shows the failure message, and the exception is passed up to
            ' SaveDataAdoFile.
            GlobalWriteError("unEdDataADO:CreateDatabaseStructure", ex, "", "unEd")
            statusForm = UpdateLanguageOfItem("message.database_structure_fail")
            Throw
        Finally
            ' Only the last command object is disposed here.
            If newDbCommand IsNot Nothing Then
                newDbCommand.Dispose()
            End If
            ' esce aggiornando l'interfaccia grafica
            f.status.Text = statusForm
            ' The status strip is refreshed so the final text shows at once, even while the UI
            ' thread stays busy.
            f.StatusStrip.Refresh()
        End Try
        '
    End Sub
    '
    ''' <summary>
    ''' An adapter of the connection's own provider (OleDb or SQLite) for a SELECT.
    ''' </summary>
    Private Function GetDataAdapter(ByVal sqlString As String, ByVal dbCon As Common.DbConnection) As Common.DbDataAdapter
        ' The factory is taken from the connection itself, so the same code yields an OleDb
        ' adapter for Access files and an SQLite adapter for SQLite connections. The caller
        ' disposes the adapter.
        Dim da As Common.DbDataAdapter = Common.DbProviderFactories.GetFactory(dbCon).CreateDataAdapter()
        da.SelectCommand = dbCon.CreateCommand()
        da.SelectCommand.CommandText = sqlString
        Return da
    End Function
    '
    Friend Function GetDataTable(ByVal sqlString As String, ByVal dbCon As Common.DbConnection) As DataTable
        ' No FillSchema is run, so the columns carry only the types the provider reports, without
        ' key or length information. Callers here read values only.
        Dim dt As New DataTable()
        Using da As Common.DbDataAdapter = GetDataAdapter(sqlString, dbCon)
            da.Fill(dt)
        End Using
        Return dt
    End Function
    '
    ''' <summary>
    ''' Opens an .mdb/.hdb file with Jet 4.0 or an .accdb file with ACE 12.0, exclusively when asked;
    ''' when that fails the other provider is tried once. Nothing when neither opens or the extension
    ''' is another; the errors are logged.
    ''' </summary>
    Friend Function GetOleDBConnection(ByVal strFileName As String, ByVal boolExclusive As Boolean) As OleDbConnection
        ' LastIndexOf must be above 0. A name without a dot, or with its only dot first, returns
        ' Nothing.
        Dim position As Integer = strFileName.LastIndexOf(".")
        If position > 0 Then
            Dim extension As String = strFileName.Substring(position + 1).ToLower
            ' Exclusive mode is added to both the first attempt and the retry.
            Dim strMode As String = If(boolExclusive, "Mode=Share Exclusive;", "")
            Dim dbCon As New OleDbConnection
            If extension.Equals("mdb") OrElse extension.Equals("hdb") Then
                dbCon.ConnectionString = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source='{0}';{1}", strFileName, strMode)
            ElseIf extension.Equals("accdb") Then
                dbCon.ConnectionString = String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source='{0}';{1}", strFileName, strMode)
            End If
            ' An extension other than mdb, hdb or accdb leaves the connection string empty, so no
            ' open is tried and Nothing is returned. The comparison ignores case: Plan.ACCDB
            ' selects ACE.
            If dbCon.ConnectionString.Length > 0 Then
                Try
                    dbCon.Open()
                Catch ex As Exception
                    GlobalWriteError("unEdDataADO:GetOleDBConnection", ex, strFileName, "unEd")
                End Try
                If dbCon.State <> ConnectionState.Open Then
                    Try
                        ' The retry swaps the provider. An .mdb that failed under Jet is tried
                        ' with ACE, and an .accdb that failed under ACE is tried with Jet.
                        If dbCon.ConnectionString.Contains("Microsoft.Jet.OLEDB.4.0") Then
                            dbCon.ConnectionString = String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source='{0}';{1}", strFileName, strMode)
                        Else
                            dbCon.ConnectionString = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source='{0}';{1}", strFileName, strMode)
                        End If
                        dbCon.Open()
                    Catch ex As Exception
                        GlobalWriteError("unEdDataADO:GetOleDBConnection", ex, strFileName, "unEd")
                    End Try
                End If
                ' The connection is returned only when open. A failed connection object is left
                ' undisposed.
                If dbCon.State = ConnectionState.Open Then
                    Return dbCon
                End If
            End If
        End If
        Return Nothing
    End Function
    '
    Friend Function GetListOfUserTables(ByVal dbCon As OleDbConnection) As List(Of String)
        Dim tables As New List(Of String)
        Try
            ' The four restrictions are catalog, schema, table name and table type. Only "TABLE"
            ' entries are listed, which leaves out views and system tables.
            Dim dt As DataTable = dbCon.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            For Each r As DataRow In dt.Rows
                tables.Add(r("TABLE_NAME").ToString)
            Next
        Catch ex As Exception
            GlobalWriteError("unEdDataADO:GetListOfUserTables", ex, "", "unEd")
        End Try
        ' On error the list holds whatever was added before the failure, and it may be empty.
        Return tables
    End Function
    '
    ''' <summary>
    ''' The columns of a table in their order, with OleDbType and text length (0 for other types).
    ''' </summary>
    Private Function GetListOfColumns(ByVal dbCon As OleDbConnection, ByVal table_name As String) As List(Of structColumnInfo)
        Dim columns As New List(Of structColumnInfo)
        ' The third restriction limits the schema rows to the named table. The Select below puts
        ' them in column order.
        Dim dt As DataTable = dbCon.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, table_name})
        For Each r As DataRow In dt.Select("", "ORDINAL_POSITION")
            Dim current_column As New structColumnInfo
            current_column.COLUMN_NAME = r("COLUMN_NAME").ToString
            current_column.DATA_TYPE = CInt(r("DATA_TYPE"))
            ' Non-text columns report a null maximum length, which leaves the field at its
            ' default.
            If r("CHARACTER_MAXIMUM_LENGTH").GetType IsNot GetType(DBNull) Then current_column.CHARACTER_MAXIMUM_LENGTH = CInt(r("CHARACTER_MAXIMUM_LENGTH"))
            columns.Add(current_column)
        Next
        Return columns
    End Function
    '
    Friend Sub FillListsOfColumnNamesAndTypes(ByVal dbCon As OleDbConnection, ByVal table_name As String, ByRef column_names As List(Of String), ByRef column_types As List(Of OleDbType))
        ' Both ByRef lists are replaced with new ones before reading. Callers get parallel lists,
        ' with a name and its type at the same index.
        column_names = New List(Of String)
        column_types = New List(Of OleDbType)
        Try
            For Each c As structColumnInfo In GetListOfColumns(dbCon, table_name)
                column_names.Add(c.COLUMN_NAME)
                column_types.Add(CType(c.DATA_TYPE, OleDbType))
            Next
        Catch ex As Exception
            ' On error the two lists keep the columns read so far and stay the same length.
            GlobalWriteError("unEdDataADO:FillListsOfColumnNamesAndTypes", ex, table_name, "unEd")
        End Try
    End Sub
    '
    ''' <summary>
    ''' The .NET type that UpdateGeneralTable matches with each OleDbType; Object for the others.
    ''' </summary>
    Friend Function GetSystemTypeFromOleDbType(ByVal column_type As OleDbType) As Type
        Select Case column_type
            Case OleDbType.BSTR, OleDbType.Char, OleDbType.WChar, OleDbType.VarChar, _
                 OleDbType.LongVarChar, OleDbType.VarWChar, OleDbType.LongVarWChar
                Return GetType(System.String)
            Case OleDbType.BigInt
                Return GetType(System.Int64)
            Case OleDbType.Integer
                Return GetType(System.Int32)
            Case OleDbType.SmallInt
                Return GetType(System.Int16)
            Case OleDbType.Double
                Return GetType(System.Double)
            Case OleDbType.Single
                Return GetType(System.Single)
            Case OleDbType.Boolean
                Return GetType(System.Boolean)
            Case OleDbType.Date, OleDbType.Filetime, OleDbType.DBDate, OleDbType.DBTimeStamp
                Return GetType(DateTime)
            Case OleDbType.UnsignedTinyInt
                Return GetType(System.Byte)
            Case OleDbType.Binary, OleDbType.VarBinary, OleDbType.LongVarBinary
                Return GetType(System.Byte())
            Case OleDbType.Decimal, OleDbType.Numeric, OleDbType.VarNumeric
                Return GetType(System.Decimal)
        End Select
        ' Types not listed above, such as Currency, TinyInt and Guid, return Object.
        Return GetType(System.Object)
    End Function
    '
    ''' <summary>
    ''' CREATE TABLE for the columns, in type names that Jet and SQLite both read back as the column's
    ''' type; text without a length up to 255 is MEMO.
    ''' </summary>
    Friend Function GetSqlStringOfCreateTable(ByVal table_name As String, ByVal columns As DataColumnCollection, ByVal primary_key() As DataColumn) As String
        Dim listOfColumns As New List(Of String)
        For Each c As DataColumn In columns
            Dim type_name As String
            ' The .NET type's full name picks the SQL type. The load maps it back through the
            ' provider's schema.
            Select Case c.DataType.FullName
                Case "System.String"
                    ' Only a length from 1 to 255 gives VARCHAR. MaxLength -1 (unlimited) and 300
                    ' both give MEMO, and 50 gives VARCHAR(50).
                    type_name = If(c.MaxLength > 0 AndAlso c.MaxLength <= 255, "VARCHAR(" & c.MaxLength & ")", "MEMO")
                Case "System.Int16"
                    type_name = "SMALLINT"
                Case "System.Int32"
                    type_name = "INT"
                Case "System.Int64"
                    type_name = "BIGINT"
                Case "System.Single"
                    type_name = "REAL"
                Case "System.Double"
                    type_name = "FLOAT"
                Case "System.Decimal"
                    type_name = "DECIMAL"
                Case "System.Boolean"
                    type_name = "BIT"
                Case "System.Byte"
                    type_name = "TINYINT"
                Case "System.DateTime"
                    type_name = "DATETIME"
                Case "System.Byte[]"
                    type_name = "IMAGE"
                Case Else
                    ' Any other .NET type, such as Guid or TimeSpan, is stored as MEMO text.
                    type_name = "MEMO"
            End Select
            ' Square brackets let column names with spaces or reserved words pass.
            listOfColumns.Add(String.Format("[{0}] {1}", c.ColumnName, type_name))
        Next
        If primary_key IsNot Nothing AndAlso primary_key.Length > 0 Then
            ' A multi-column key gives one constraint listing all its columns. Keys a and b on
            ' table T give CONSTRAINT [PK_T] PRIMARY KEY ([a], [b]).
            listOfColumns.Add(String.Format("CONSTRAINT [PK_{0}] PRIMARY KEY ([{1}])", table_name, String.Join("], [", primary_key.Select(Function(c) c.ColumnName))))
        End If
        ' The result is a single statement ending with a semicolon, ready for ExecuteNonQuery. A
        ' table named T with one column gives CREATE TABLE [T] ([Name] VARCHAR(50));
        Return String.Format("CREATE TABLE [{0}] ({1});", table_name, String.Join(", ", listOfColumns))
    End Function
    '
    Friend Function ObjectToByteArray(ByVal obj As Object) As Byte()
        Using ms As New IO.MemoryStream()
            ' BinaryFormatter writes the full type identity, so only ByteArrayToObject with the
            ' same types can read the bytes back. The object must be serializable or Serialize
            ' throws.
            Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            bf.Serialize(ms, obj)
            Return ms.ToArray()
        End Using
    End Function
    '
    Private Function ByteArrayToObject(ByVal byteArray() As Byte) As Object
        ' The result is cast by the caller to the expected type. Bytes that do not deserialize
        ' throw, and the caller's own catch handles it.
        Using ms As New IO.MemoryStream(byteArray)
            Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            Return bf.Deserialize(ms)
        End Using
    End Function
    '
    Friend Function FileToByteArray(ByVal strFileName As String) As Byte()
        ' The whole file is read into memory in one call.
        Return My.Computer.FileSystem.ReadAllBytes(strFileName)
    End Function
    '
    Private Function ByteArrayToFile(ByVal strFileName As String, ByVal byteArray() As Byte) As Boolean
        Try
            ' False means that an existing file is overwritten, not appended to. The method
            ' returns True only after the write completed.
            My.Computer.FileSystem.WriteAllBytes(strFileName, byteArray, False)
            Return True
        Catch ex As Exception
            GlobalWriteError("unEdDataADO:ByteArrayToFile", ex, strFileName, "unEd")
        End Try
        Return False
    End Function

End Module
