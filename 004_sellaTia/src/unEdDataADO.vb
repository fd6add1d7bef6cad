Imports System.Data.OleDb

Partial Friend Module unEdDataADO
    '
    Private Sub LoadConnectivityRulesTable(ByVal dbCon As OleDbConnection)
        '
        Try
            Dim rowsStructureDataTable As New DataTable()
            Dim sqlStringSelect As String = "SELECT * FROM unEd_ConnectivityRules order by prim_key"
            Dim daRowsStructure As New OleDbDataAdapter(New OleDbCommand(sqlStringSelect, dbCon))
            Dim current_structConnectivityRules As structConnectivityRules
            Dim i As Integer
            '
            daRowsStructure.FillSchema(rowsStructureDataTable, SchemaType.Source)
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
                    If (RowsStructureDataTable.Columns.Contains("on_edit_apply")) AndAlso
                        RowsStructureDataTable.Rows(i)("on_edit_apply").GetType IsNot GetType(DBNull) Then
                        current_structConnectivityRules.on_edit_apply = CBool(RowsStructureDataTable.Rows(i)("on_edit_apply"))
                    End If
                    ' on_create_apply (default = true)
                    current_structConnectivityRules.on_create_apply = True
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
            GlobalWriteError("unEdDataADO:LoadConnectivityRules", ex, "", "unEd")
        End Try
        '
    End Sub
    '
    Private Sub LoadLayoutGridsTable(ByVal dbCon As OleDbConnection, ByVal f As unEdMDIForm)
        '
        Try
            Dim rowsStructureDataTable As New DataTable()
            Dim sqlStringSelect As String = "SELECT * FROM unEd_Grids order by prim_key"
            Dim daRowsStructure As New OleDbDataAdapter(New OleDbCommand(sqlStringSelect, dbCon))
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
                    Dim sqlStringSelectGrid As String = "SELECT * FROM  unEd_GridObjects"
                    Dim daGridStructure As New OleDbDataAdapter(New OleDbCommand(sqlStringSelectGrid, dbCon))
                    daGridStructure.FillSchema(rowsGridTable, SchemaType.Source)
                    daGridStructure.Fill(rowsGridTable)
                    ' estrae tutte le righe 
                    Dim rowsOfGridObjects() As DataRow = rowsGridTable.Select("grid_prim_key=" & idGrid, "prim_key")
                    If rowsOfGridObjects IsNot Nothing AndAlso rowsOfGridObjects.Count > 0 Then
                        'allochiamo una lista per contenere gli oggetti della griglia
                        current_structGrid.grid = New List(Of structGridObjects)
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
                                GridIndex = 0

                                '
                                ' genera la feature 
                                current_gridObject.graphic_object = unEdWKBGeometry.GetGraphicObjectFromWKBByteArray(GridIndex,
                                                                                                                     byteArray,
                                                                                                 GetDefaultGraphicObjectType(current_structGrid.rect_style.FeatureType))
                                ' 
                            Else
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
            GlobalWriteError("unEdDataADO:LoadLayoutGrids", ex, "", "unEd")
        End Try
        '
    End Sub
    '
    Private Sub LoadReportLayoutsTable(ByVal dbCon As OleDbConnection, ByVal f As unEdMDIForm)
        '
        Try
            Dim layoutsStructureDataTable As New DataTable()
            Dim layoutsStructureString As String = "SELECT * FROM unEd_Layouts order by prim_key"
            Dim layoutsStructureAdapter As New OleDbDataAdapter(New OleDbCommand(layoutsStructureString, dbCon))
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
                        current_reportLayout.GridIndex = 0
                    End If
                    ' PaperSize
                    ' definisce tipo di pagina
                    Dim cPageSize As New System.Drawing.Printing.PaperSize
                    ' Size
                    If layoutsStructureDataTable.Rows(i)("page_size").GetType IsNot GetType(DBNull) Then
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
                    Dim rowsLayoutObjectsString As String = "SELECT * FROM  unEd_LayoutObjects"
                    Dim daLayoutObjects As New OleDbDataAdapter(New OleDbCommand(rowsLayoutObjectsString, dbCon))
                    daLayoutObjects.FillSchema(rowsLayoutObjectsDataTable, SchemaType.Source)
                    daLayoutObjects.Fill(rowsLayoutObjectsDataTable)
                    '
                    ' estrae tutte le righe con iLayout come prim_key
                    Dim rowsOfLayoutsObjects() As DataRow = rowsLayoutObjectsDataTable.Select("layout_prim_key=" & idLayout, "prim_key")
                    If rowsOfLayoutsObjects IsNot Nothing AndAlso rowsOfLayoutsObjects.Count > 0 Then
                        Dim k As Integer
                        Dim indexByte As Integer = 0
                        For k = 0 To rowsOfLayoutsObjects.Count - 1
                            Dim current_LayoutObject As New unEdLayoutObject
                            current_LayoutObject.parent = current_reportLayout
                            ' Type
                            If rowsOfLayoutsObjects(k)("object_type").GetType IsNot GetType(DBNull) Then
                                current_LayoutObject.Type = CInt(rowsOfLayoutsObjects(k)("object_type"))
                            End If
                            ' Rectangle (Position + Size)
                            If rowsOfLayoutsObjects(k)("position_size").GetType IsNot GetType(DBNull) Then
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
                                current_LayoutObject.PlanScale = CInt(rowsOfLayoutsObjects(k)("plan_scale"))
                            End If
                            ' Style
                            If rowsOfLayoutsObjects(k)("STYLE").GetType IsNot GetType(DBNull) Then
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
                                    Case unEdDeclare.enumLayoutObjectType.Plan
                                        ' tratta il plan specificatamente
                                        current_LayoutObject.GraphicObject = unEdWKBGeometry.GetGraphicObjectFromWKBByteArray(indexByte,
                                                                                                                          tmpShape,
                                                                                                                          TypeLib.enumGraphicObjectType.BOX)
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
                                    Case unEdDeclare.enumLayoutObjectType.Image
                                        current_LayoutObject.Image = CType(ByteArrayToObject(tmpFile), Drawing.Image)
                                    Case unEdDeclare.enumLayoutObjectType.Document
                                        Dim fileName As String = String.Format("{0}.{1}", My.Computer.FileSystem.GetTempFileName, current_LayoutObject.ObjName)
                                        If ByteArrayToFile(fileName, tmpFile) = True Then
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
            GlobalWriteError("unEdDataADO:LoadReportLayouts", ex, "", "unEd")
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
                If CreateDataAdoFile() Then
                    ' apre database
                    dbCon = GetOleDBConnection(ApplicationInfo.ProjectName, False)
                    '
                    ' crea struttura del database
                    CreateDatabaseStructure(dbCon, f)
                    ' aggiorna i dati nel database
                    bUpdateAccessDataTables = True
                Else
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
                UpdateDatabaseTables(dbCon, f, False, False)
            End If
            '
        Catch ex As Exception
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
        CreateDataAdoFile = False
        Try

            Dim dbEmptyName As String = My.Application.Info.DirectoryPath & "\empty."
            If ApplicationInfo.ConnectionString.Contains("Provider=Microsoft.ACE.OLEDB.12.0;") Then
                dbEmptyName += "accdb"
            Else
                dbEmptyName += "mdb"
            End If
            If My.Computer.FileSystem.FileExists(dbEmptyName) Then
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
            f.status.Text = UpdateLanguageOfItem("status.creating_db_structure")
            f.StatusStrip.Refresh()
            '
            ' inizializza il progress del aform principale
            f.progress.Value = 0
            ' stanza dei dati versione
            Dim sqlString As String = "CREATE TABLE unEd_Settings (version INTEGER, model SMALLINT, application VARCHAR(50));"
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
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
            f.progress.Value = 16
            sqlString = "CREATE TABLE unEd_PlanTables (plan_prim_key SMALLINT, prim_key SMALLINT, name VARCHAR(50), show BIT DEFAULT True,  snap_mouse BIT DEFAULT False, draw_vertex BIT DEFAULT False, draw_default BIT DEFAULT False, draw_direction_array BIT DEFAULT False, thematic_name VARCHAR(100));"
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 18
            ' stanza delle regole di connettività delle tabelle
            sqlString = "CREATE TABLE unEd_ConnectivityRules (prim_key SMALLINT, from_feature VARCHAR(50), from_feature_type INTEGER,  to_feature VARCHAR(50), to_feature_type INTEGER, via_feature VARCHAR(50), via_feature_type INTEGER, to_edge_feature_action INTEGER, cardinality SMALLINT, on_edit_apply BIT DEFAULT True, on_create_apply BIT DEFAULT True);"
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 20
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
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 26
            sqlString = "CREATE TABLE unEd_LayoutObjects (prim_key SMALLINT, layout_prim_key SMALLINT, object_type SMALLINT, position_size LONGBINARY, show_frame BIT DEFAULT True, STYLE LONGBINARY, SHAPE LONGBINARY, file LONGBINARY, obj_name VARCHAR(50), obj_index SMALLINT, plan_scale INTEGER);"
            newDbCommand = New OleDbCommand(sqlString, dbCon)
            newDbCommand.ExecuteNonQuery()
            f.progress.Value = 28
            ' tabella delle caption delle colonne
            CreateColumnCaptionTable(dbCon)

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
                            sqlString = GetSqlStringOfCreateTable(.Name,
                                                                  .DataTable.Columns,
                                                                  .DataTable.PrimaryKey)
                            newDbCommand = New OleDbCommand(sqlString, dbCon)
                            newDbCommand.ExecuteNonQuery()
                            '
                            ' setta stato "Added" a tutte le righe della tabella
                            For i = 0 To .DataTable.Rows.Count - 1
                                If .DataTable.Rows(i).RowState = DataRowState.Modified Then
                                    .DataTable.Rows(i).AcceptChanges()
                                End If
                                If .DataTable.Rows(i).RowState <> DataRowState.Added Then
                                    .DataTable.Rows(i).SetAdded()
                                End If
                            Next
                            '
                            f.progress.Value = CInt((100 * (j + 1)) / objTables.Count)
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
            GlobalWriteError("unEdDataADO:CreateDatabaseStructure", ex, "", "unEd")
            statusForm = UpdateLanguageOfItem("message.database_structure_fail")
        Finally
            If newDbCommand IsNot Nothing Then
                newDbCommand.Dispose()
            End If
            ' esce aggiornando l'interfaccia grafica
            f.status.Text = statusForm
            f.StatusStrip.Refresh()
        End Try
        '
    End Sub


End Module
