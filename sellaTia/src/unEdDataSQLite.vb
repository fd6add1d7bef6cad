Imports Mono.Data.Sqlite
Imports sellaTia.TypeLib

''' <summary>
''' The SQLite project file (.h4db, .db): the tables of unEdDataADO.CreateDatabaseStructure, each
''' feature table with its geometry (WKB in SHAPE) and styles, written in one transaction and read
''' back by unEdDataADO.LoadDatabaseTables as an Access project is.
''' </summary>
Module unEdDataSQLite

    ''' <summary>
    ''' The system tables as CreateDatabaseStructure creates them, binary columns as BLOB.
    ''' </summary>
    Private ReadOnly SystemTables() As String = {
        "unEd_Settings (version INTEGER, model SMALLINT, application VARCHAR(50))",
        "unEd_DatasetList (prim_key SMALLINT PRIMARY KEY, name VARCHAR(50), parent VARCHAR(50), description VARCHAR(255), expanded BIT DEFAULT False)",
        "unEd_TableList (prim_key SMALLINT PRIMARY KEY, name VARCHAR(50), dataset VARCHAR(50), feature_type SMALLINT DEFAULT 0, source_type SMALLINT DEFAULT 0, source_name VARCHAR(250), source_reference VARCHAR(50), description VARCHAR(250), STYLE BLOB)",
        "unEd_DataRelation (prim_key SMALLINT PRIMARY KEY, src_table VARCHAR(50), src_column VARCHAR(50), rel_table VARCHAR(50), rel_column VARCHAR(50), show_column VARCHAR(50), order_column VARCHAR(50))",
        "unEd_LabelDefinition (prim_key SMALLINT PRIMARY KEY, description VARCHAR(250), source_table VARCHAR(50), target_table VARCHAR(50), target_value VARCHAR(250), font_name VARCHAR(50) DEFAULT 'Arial', font_size SINGLE DEFAULT 2, font_bold BIT DEFAULT FALSE, font_italic BIT DEFAULT FALSE, font_orientation REAL DEFAULT -1, alignment BYTE DEFAULT 0, line_alignment BYTE DEFAULT 0, offset_x REAL DEFAULT 0, offset_y REAL DEFAULT 0)",
        "unEd_ThematicMaps (prim_key SMALLINT, name VARCHAR(100), src_table VARCHAR(50), src_column VARCHAR(50), num_ranges INTEGER, thema_type BYTE)",
        "unEd_ThematicMapRanges (thematic_map_prim_key SMALLINT, prim_key SMALLINT, description VARCHAR(100), single_value VARCHAR(100), min_value FLOAT, max_value FLOAT, STYLE BLOB)",
        "unEd_RasterMaps (prim_key SMALLINT, name VARCHAR(50), file_name VARCHAR(250), ulx SINGLE, uly SINGLE, lrx SINGLE, lry SINGLE)",
        "unEd_OpenForms (prim_key SMALLINT, form_type SMALLINT, caption VARCHAR(250), window_rect BLOB, zoom_rect BLOB, is_report_layout_object BIT DEFAULT False)",
        "unEd_PlanTables (plan_prim_key SMALLINT, prim_key SMALLINT, name VARCHAR(50), show BIT DEFAULT True,  snap_mouse BIT DEFAULT False, draw_vertex BIT DEFAULT False, draw_default BIT DEFAULT False, draw_direction_array BIT DEFAULT False, thematic_name VARCHAR(100))",
        "unEd_ConnectivityRules (prim_key SMALLINT, from_feature VARCHAR(50), from_feature_type INTEGER,  to_feature VARCHAR(50), to_feature_type INTEGER, via_feature VARCHAR(50), via_feature_type INTEGER, to_edge_feature_action INTEGER, cardinality SMALLINT, on_edit_apply BIT DEFAULT True, on_create_apply BIT DEFAULT True)",
        "unEd_Grids (prim_key SMALLINT, name VARCHAR(50), show BIT DEFAULT True, STYLE BLOB, TEXT_STYLE BLOB)",
        "unEd_GridObjects (grid_prim_key SMALLINT, prim_key SMALLINT, name VARCHAR(50), description VARCHAR(100), SHAPE BLOB)",
        "unEd_Layouts (prim_key SMALLINT, name VARCHAR(50), type BYTE, grid_name VARCHAR(50), grid_index SMALLINT, page_size BLOB, page_name VARCHAR(50), page_raw_kind INTEGER, landscape BIT DEFAULT False, margins BLOB, show_margins BIT DEFAULT True, folding_mark BLOB, show_folding_marks BIT DEFAULT True)",
        "unEd_LayoutObjects (prim_key SMALLINT, layout_prim_key SMALLINT, object_type SMALLINT, position_size BLOB, show_frame BIT DEFAULT True, STYLE BLOB, SHAPE BLOB, file BLOB, obj_name VARCHAR(50), obj_index SMALLINT, plan_scale INTEGER)",
        "unEd_ColumnCaption (prim_key SMALLINT, table_name VARCHAR(50), column_name VARCHAR(50), description VARCHAR(100))"}

    ''' <summary>
    ''' Writes the project to ApplicationInfo.ProjectName, creating the file and its tables when
    ''' missing. The system tables are emptied and written again, each internal feature table is
    ''' written anew; on an error nothing of this save is kept.
    ''' </summary>
    Public Sub SaveSQLiteDataFile()
        ' The main MDI form is looked up by name so that its status bar can show the save in
        ' progress and, from the Finally block, its outcome.
        Dim f As unEdMDIForm = CType(My.Application.OpenForms.Item("unEdMDIForm"), unEdMDIForm)
        Dim dbCon As SqliteConnection = Nothing
        ' Starts as the success message and only the Catch replaces it, so the Finally block shows
        ' whichever applies.
        Dim sStatusTemp As String = UpdateLanguageOfItem("message.data_save_success")
        Try
            f.status.Text = UpdateLanguageOfItem("status.saving_db")
            f.StatusStrip.Refresh()
            ' ProjectName serves as the file path. The connection is opened before the transaction
            ' because BeginTransaction needs an open connection.
            dbCon = New SqliteConnection("Data Source=" & ApplicationInfo.ProjectName)
            dbCon.Open()
            ' Every statement below runs on this connection while the transaction is open, so all
            ' of them belong to it; the Commit at the end is the only point where they become
            ' permanent.
            Using tr As SqliteTransaction = dbCon.BeginTransaction()
                For Each t As String In SystemTables
                    ' Creating each table only when it is missing lets the same save both set up a
                    ' new file and refresh an existing one.
                    ExecuteSQL(dbCon, "CREATE TABLE IF NOT EXISTS " & t)
                    ' The table name is the text before the first space of the definition, e.g.
                    ' "unEd_Settings (version INTEGER, ...)" gives unEd_Settings, so every
                    ' definition must start with its name followed by a space. Emptying and then
                    ' inserting means that entries removed in memory also disappear from the file.
                    ExecuteSQL(dbCon, "DELETE FROM " & t.Substring(0, t.IndexOf(" ")))
                Next
                ' A single settings row; the model enum is stored as its integer value.
                InsertRow(dbCon, "unEd_Settings (version, model, application)", ProjectInfo.Version, CInt(ProjectInfo.Model), ProjectInfo.Application)
                For i As Integer = 0 To objDataSets.Count - 1
                    With objDataSets(i)
                        ' prim_key is the list position plus one, so the first dataset gets 1 and
                        ' the order of objDataSets is kept in the keys.
                        InsertRow(dbCon, "unEd_DatasetList (prim_key, name, parent, description, expanded)", i + 1, .name, .parent, .description, .expanded)
                    End With
                Next
                ' c numbers the feature tables in the dictionary's enumeration order. index
                ' numbers column captions across all tables without restarting, e.g. tables of 3
                ' and 2 columns get captions 1 to 3 and 4 to 5.
                Dim c As Integer = 1
                Dim index As Integer = 1
                For Each kvp As KeyValuePair(Of String, clsFeatureTable) In objTables
                    With kvp.Value
                        Dim style As Object = DBNull.Value
                        ' Non-spatial tables have no default style, so their STYLE stays null.
                        If .FeatureType <> enumFeatureType.ftNonSpatial Then style = GetByteArrayFromGraphicObjectStyle(.DefaultStyle)
                        InsertRow(dbCon, "unEd_TableList (prim_key, name, dataset, feature_type, source_type, source_name, source_reference, description, STYLE)",
                                  c, .Name, .DataSet, CInt(.FeatureType), CInt(.DataSourceType), .DataSourceName, .DataSourceReference, .Description, style)
                        ' The bracketed names are collected in DataTable column order, which is
                        ' also the order of each row's ItemArray; the row insert relies on this to
                        ' pair values with columns.
                        Dim columnNames As New List(Of String)
                        For Each col As DataColumn In .DataTable.Columns
                            InsertRow(dbCon, "unEd_ColumnCaption (prim_key, table_name, column_name, description)", index, .Name, col.ColumnName, col.Caption)
                            columnNames.Add("[" & col.ColumnName & "]")
                            index += 1
                        Next
                        ' only internal tables keep their data in the project, as in UpdateDatabaseTables
                        If .DataSourceType = enumDataSourceType.unEd Then
                            ' Dropping and recreating the table, rather than emptying it, lets the
                            ' file follow any column changes made to the DataTable since the last
                            ' save.
                            ExecuteSQL(dbCon, "DROP TABLE IF EXISTS [" & .Name & "]")
                            ExecuteSQL(dbCon, GetSqlStringOfCreateTable(.Name, .DataTable.Columns, .DataTable.PrimaryKey))
                            For Each r As DataRow In .DataTable.Rows
                                ' ItemArray is passed to the ParamArray as the whole array, so
                                ' each column value becomes one parameter. Rows marked Deleted are
                                ' skipped because ADO.NET throws when their current values are
                                ' read.
                                If r.RowState <> DataRowState.Deleted Then InsertRow(dbCon, String.Format("[{0}] ({1})", .Name, String.Join(", ", columnNames)), r.ItemArray)
                            Next
                        End If
                    End With
                    ' Counted for every table, internal or not, so it stays equal to the prim_key
                    ' of the TableList row written above.
                    c += 1
                Next
                For i As Integer = 0 To objDataRelations.Count - 1
                    With objDataRelations(i)
                        InsertRow(dbCon, "unEd_DataRelation (prim_key, src_table, src_column, rel_table, rel_column, show_column, order_column)",
                                  i + 1, .src_table, .src_column, .rel_table, .rel_column, .show_column, .order_column)
                    End With
                Next
                For i As Integer = 0 To objLabelDefinition.Count - 1
                    With objLabelDefinition(i)
                        ' The font alignments are enums and are stored as integers; the offset is
                        ' split into its X and Y columns.
                        InsertRow(dbCon, "unEd_LabelDefinition (prim_key, description, source_table, target_table, target_value, font_name, font_size, font_bold, font_italic, font_orientation, alignment, line_alignment, offset_x, offset_y)",
                                  i + 1, .description, .source_table, .target_table, .target_value, .Font.Name, .Font.Size, .Font.Bold, .Font.Italic, .Font.Orientation, CInt(.Font.Alignment), CInt(.Font.LineAlignment), .offset.X, .offset.Y)
                    End With
                Next
                For i As Integer = 0 To objThematicMaps.Count - 1
                    Dim tm As structThematicMap = objThematicMaps(i)
                    InsertRow(dbCon, "unEd_ThematicMaps (prim_key, name, src_table, src_column, num_ranges, thema_type)", i + 1, tm.name, tm.src_table, tm.src_column, tm.num_ranges, tm.thema_type)
                    ' num_ranges, not the array length, decides how many ranges are written, so
                    ' RangeArray must hold at least that many. Each range is keyed by its map's
                    ' position and its own, e.g. the third range of the second map gets (2, 3).
                    For r As Integer = 0 To tm.num_ranges - 1
                        With tm.RangeArray(r)
                            InsertRow(dbCon, "unEd_ThematicMapRanges (thematic_map_prim_key, prim_key, description, single_value, min_value, max_value, STYLE)",
                                      i + 1, r + 1, .description, .single_value, .min_value, .max_value, GetByteArrayFromGraphicObjectStyle(.Style))
                        End With
                    Next
                Next
                ' c restarts at 1 for each collection, so prim_key values repeat across tables and
                ' only mean something within one table.
                c = 1
                For Each kvp As KeyValuePair(Of String, unEdGDALRaster) In objRasters
                    With kvp.Value
                        InsertRow(dbCon, "unEd_RasterMaps (prim_key, name, file_name, ulx, uly, lrx, lry)", c, .Name, .DataSourceFileName, .UpperLeftCorner.X, .UpperLeftCorner.Y, .LowerRightCorner.X, .LowerRightCorner.Y)
                    End With
                    c += 1
                Next
                ' every plan is a plan window, its canvas tables keyed by its prim_key
                c = 1
                For Each kvp As KeyValuePair(Of String, unEdPlan) In objPlans
                    With kvp.Value
                        ' The window and zoom rectangles are serialized by ObjectToByteArray into
                        ' the BLOB columns.
                        InsertRow(dbCon, "unEd_OpenForms (prim_key, form_type, caption, window_rect, zoom_rect, is_report_layout_object)",
                                  c, CInt(enumFormTypes.PLAN_WINDOW), .Name, ObjectToByteArray(.WindowRect), ObjectToByteArray(.ZoomRect), .IsLayoutObjectOnly)
                        For i As Integer = 0 To .Canvas.Tables.Count - 1
                            Dim ct As structCanvasTable = .Canvas.Tables(i)
                            InsertRow(dbCon, "unEd_PlanTables (plan_prim_key, prim_key, name, show, snap_mouse, draw_vertex, draw_default, draw_direction_array, thematic_name)",
                                      c, i + 1, ct.Name, ct.Show, ct.SnapMouse, ct.DrawVertexes, ct.DrawAsDefault, ct.DrawDirectionArrow, ct.ThematicMapName)
                        Next
                    End With
                    c += 1
                Next
                ' -999999 (no type) is stored as null
                For i As Integer = 0 To objConRules.Count - 1
                    With objConRules(i)
                        ' CObj gives both branches of If the type Object, so either DBNull or the
                        ' Integer can be passed.
                        InsertRow(dbCon, "unEd_ConnectivityRules (prim_key, from_feature, from_feature_type, to_feature, to_feature_type, via_feature, via_feature_type, to_edge_feature_action, cardinality, on_edit_apply, on_create_apply)",
                                  i + 1, .from_feature, If(.from_feature_type = -999999, DBNull.Value, CObj(.from_feature_type)),
                                  .to_feature, If(.to_feature_type = -999999, DBNull.Value, CObj(.to_feature_type)),
                                  .via_feature, If(.via_feature_type = -999999, DBNull.Value, CObj(.via_feature_type)),
                                  .to_edge_feature_action, .cardinality, .on_edit_apply, .on_create_apply)
                    End With
                Next
                c = 1
                For Each kvp As KeyValuePair(Of String, structGrid) In objGrids
                    Dim grid As structGrid = kvp.Value
                    ' The show column is not listed, so each grid row takes its default of True.
                    InsertRow(dbCon, "unEd_Grids (prim_key, name, STYLE, TEXT_STYLE)", c, grid.name, GetByteArrayFromGraphicObjectStyle(grid.rect_style), GetByteArrayFromGraphicObjectStyle(grid.text_style))
                    For i As Integer = 0 To grid.grid.Count - 1
                        ' Each cell's geometry is stored as WKB in SHAPE, keyed by the grid's c
                        ' and the cell's position in the list.
                        InsertRow(dbCon, "unEd_GridObjects (grid_prim_key, prim_key, name, description, SHAPE)", c, i + 1, grid.grid(i).name, grid.grid(i).description, GetWKBByteArrayFromGraphicObject(grid.grid(i).graphic_object))
                    Next
                    c += 1
                Next
                c = 1
                For Each kvp As KeyValuePair(Of String, unEdReportLayout) In objReportLayouts
                    With kvp.Value
                        ' The page size is kept as a serialized Size of the page's width and
                        ' height, alongside its paper name and raw kind.
                        InsertRow(dbCon, "unEd_Layouts (prim_key, name, type, grid_name, grid_index, page_size, page_name, page_raw_kind, landscape, margins, show_margins, folding_mark, show_folding_marks)",
                                  c, .Name, CInt(.Type), .GridName, .GridIndex, ObjectToByteArray(New Size(.Page.Width, .Page.Height)), .Page.PaperName, .Page.RawKind,
                                  .Landscape, ObjectToByteArray(.Margins), .ShowMargins, ObjectToByteArray(.FoldingMark), .ShowFoldingMark)
                        For i As Integer = 0 To .ListOfLayoutObjects.Count - 1
                            Dim lo As unEdLayoutObject = .ListOfLayoutObjects(i)
                            ' the image, or a blank one; the document file only with its image, as SaveReportLayoutsTable
                            Dim file As Object = DBNull.Value
                            If lo.Type = enumLayoutObjectType.Image Then
                                file = ObjectToByteArray(If(lo.Image, New Bitmap(10, 10)))
                            ElseIf lo.Type = enumLayoutObjectType.Document AndAlso lo.OfficeFileName.Length > 0 AndAlso lo.Image IsNot Nothing Then
                                file = FileToByteArray(lo.OfficeFileName)
                            End If
                            ' In this table prim_key comes before layout_prim_key, so the object
                            ' position i + 1 is passed first and the layout's c second, the
                            ' reverse of the plan and grid child rows.
                            InsertRow(dbCon, "unEd_LayoutObjects (prim_key, layout_prim_key, object_type, position_size, show_frame, STYLE, SHAPE, file, obj_name, obj_index, plan_scale)",
                                      i + 1, c, CInt(lo.Type), ObjectToByteArray(New Rectangle(lo.Position, lo.Size)), lo.ShowFrame, GetByteArrayFromGraphicObjectStyle(lo.Style),
                                      GetWKBByteArrayFromGraphicObject(lo.GraphicObject), file, lo.ObjName, lo.ObjIndex, lo.PlanScale)
                        Next
                    End With
                    c += 1
                Next
                ' Tables removed from the project are dropped inside the same transaction, so a
                ' failed save keeps them in the file.
                For Each t As String In objTablesToDelete
                    ExecuteSQL(dbCon, "DROP TABLE IF EXISTS [" & t & "]")
                Next
                tr.Commit()
            End Using
            ' The list is cleared only after Commit; on a failure the names stay listed and the
            ' next save drops them again.
            objTablesToDelete.Clear()
        Catch ex As Exception
            ' The exception is logged and not rethrown, so callers learn of a failed save only
            ' through the status text.
            GlobalWriteError("unEdDataSQLite:SaveSQLiteDataFile", ex, ApplicationInfo.ProjectName, "unEd")
            sStatusTemp = UpdateLanguageOfItem("message.data_save_fail")
        Finally
            ' Closing in Finally releases the file whether or not the save succeeded.
            If dbCon IsNot Nothing Then
                dbCon.Close()
                dbCon.Dispose()
            End If
            f.status.Text = sStatusTemp
            f.StatusStrip.Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' Empties the project and loads the file; a file that is no project leaves it empty, with the
    ''' error logged.
    ''' </summary>
    Public Sub LoadSQLiteDataFile(ByVal strFileName As String)
        Dim dbCon As SqliteConnection = Nothing
        Try
            ' The project is emptied before the file is opened, so nothing of the previous project
            ' survives a failed open.
            NullProjectObjects()
            dbCon = New SqliteConnection("Data Source=" & strFileName)
            dbCon.Open()
            LoadDatabaseTables(dbCon)
        Catch ex As Exception
            ' Errors from opening or reading are logged with the file name and not rethrown to the
            ' caller.
            GlobalWriteError("unEdDataSQLite:LoadSQLiteDataFile", ex, strFileName, "unEd")
        Finally
            If dbCon IsNot Nothing Then
                dbCon.Close()
                dbCon.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Removes the deleted features (ENABLED = False) of the internal feature tables from the file
    ''' for good and compacts it.
    ''' </summary>
    Public Sub ClearSQLiteDatabase()
        Dim dbCon As SqliteConnection = Nothing
        Try
            dbCon = New SqliteConnection("Data Source=" & ApplicationInfo.ProjectName)
            dbCon.Open()
            ' The table list comes from the file's unEd_TableList, not from objTables, so the
            ' cleanup acts on the last saved state.
            For Each r As DataRow In GetDataTable("SELECT * FROM unEd_TableList", dbCon).Rows
                ' Only internal spatial tables are cleaned; non-spatial and external tables are
                ' skipped.
                If CInt(r("source_type")) = enumDataSourceType.unEd AndAlso CInt(r("feature_type")) <> enumFeatureType.ftNonSpatial Then
                    ' False is bound as a parameter. With no transaction open, each DELETE commits
                    ' on its own, so a later failure keeps the deletions already made.
                    ExecuteSQL(dbCon, "DELETE FROM [" & r("name").ToString & "] WHERE ENABLED = ?", False)
                End If
            Next
            ' VACUUM rebuilds the file without the pages freed by the deletions. SQLite refuses it
            ' inside a transaction, and none is open here.
            ExecuteSQL(dbCon, "VACUUM")
        Catch ex As Exception
            GlobalWriteError("unEdDataSQLite:ClearSQLiteDatabase", ex, ApplicationInfo.ProjectName, "unEd")
        Finally
            If dbCon IsNot Nothing Then
                dbCon.Close()
                dbCon.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs the SQL with the values bound in order to its "?" marks.
    ''' </summary>
    Private Sub ExecuteSQL(ByVal dbCon As SqliteConnection, ByVal sqlString As String, ByVal ParamArray values() As Object)
        ' The parameters are unnamed and added in order, so the nth value fills the nth ? mark;
        ' the count must match the number of marks.
        Using cmd As New SqliteCommand(sqlString, dbCon)
            For Each v As Object In values
                ' Nothing becomes DBNull.Value so that it is written as SQL NULL.
                cmd.Parameters.Add(New SqliteParameter() With {.Value = If(v, DBNull.Value)})
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' INSERT INTO "table (columns)" of one row, the values as parameters.
    ''' </summary>
    Private Sub InsertRow(ByVal dbCon As SqliteConnection, ByVal tableAndColumns As String, ByVal ParamArray values() As Object)
        ' One ? is generated per value, e.g. InsertRow(con, "T (a, b)", 1, "x") runs INSERT INTO T
        ' (a, b) VALUES (?, ?) with 1 and "x". The column list must name as many columns as values
        ' are given.
        ExecuteSQL(dbCon, String.Format("INSERT INTO {0} VALUES ({1})", tableAndColumns, String.Join(", ", Enumerable.Repeat("?", values.Length))), values)
    End Sub

End Module
