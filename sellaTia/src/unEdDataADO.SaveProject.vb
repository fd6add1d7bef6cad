' Writes the in-memory project state (settings, dataset and table lists, data relations, label
' definitions, thematic maps, raster maps, open windows and plan tables) into the project database
' over an OLE DB connection. UpdateDatabaseTables runs the save in a fixed order, calling one Save
' routine per system table, then dropping the tables queued in objTablesToDelete, then saving
' column captions and finally the user table data. Most Save routines first empty their target
' table with DELETE and then rewrite every row, numbering prim_key from 1 in collection order, so
' keys are reassigned on each save. Text values go in as positional OLE DB parameters, while
' numbers and flags are concatenated into the SQL text. Every routine logs its exceptions through
' GlobalWriteError instead of raising them, so a failing table does not stop the ones saved after
' it.
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.OleDb
Imports WeifenLuo.WinFormsUI.Docking
Imports sellaTia.TypeLib

Partial Module unEdDataADO

    ''' <summary>
    ''' Creates the empty unEd_ColumnCaption table with a small integer key and the table_name,
    ''' column_name and description text columns. Any failure of the CREATE, for example when the
    ''' table is already present, is only logged.
    ''' </summary>
    Private Sub CreateColumnCaptionTable(dbCon As OleDb.OleDbConnection)
        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Try
            Dim sCommand As String
            sCommand = "CREATE TABLE unEd_ColumnCaption (" & _
                "prim_key SMALLINT, " & _
                "table_name VARCHAR(50), " & _
                "column_name VARCHAR(50), " & _
                "description VARCHAR(100));"
            dbCmd = New OleDb.OleDbCommand(sCommand, dbCon)
            dbCmd.ExecuteNonQuery()
        Catch ex As Exception
            '...error handler
            unEdMain.GlobalWriteError("unEdDataADO:CreateColumnCaptionTable", ex, "", "unEd")
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Creates unEd_OpenForms, whose window_rect and zoom_rect columns are LONGBINARY because
    ''' SavePlanFormObject stores the rectangles as byte arrays from ObjectToByteArray. Afterwards
    ''' it drops unEd_PlanWindows. If the CREATE throws, the outer Catch is reached first, so the
    ''' DROP is skipped.
    ''' </summary>
    Private Sub CreateOpenFormsTable(dbCon As OleDb.OleDbConnection)
        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Try
            Dim sCommand As String
            sCommand = "CREATE TABLE unEd_OpenForms (" & _
                "prim_key SMALLINT, " & _
                "form_type SMALLINT, " & _
                "caption VARCHAR(250), " & _
                "window_rect LONGBINARY, " & _
                "zoom_rect LONGBINARY, " & _
                "is_report_layout_object BIT DEFAULT False);"
            dbCmd = New OleDb.OleDbCommand(sCommand, dbCon)
            dbCmd.ExecuteNonQuery()

            '...drop old version table
            sCommand = "DROP TABLE unEd_PlanWindows;"
            dbCmd = New OleDb.OleDbCommand(sCommand, dbCon)
            ' The empty inner Catch ignores a failing DROP, so a database that never had
            ' unEd_PlanWindows finishes this routine without a logged error.
            Try
                dbCmd.ExecuteNonQuery()
            Catch ex As Exception

            End Try
        Catch ex As Exception
            '...error handler
            unEdMain.GlobalWriteError("unEdDataADO:CreateOpenFormsTable", ex, "", "unEd")
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' boolJustSystemTables = True saves only the unEd_ system tables and skips the per-table data
    ''' loop. boolIsAfterGlobalDataUpdate = True additionally skips open forms, layout grids and
    ''' report layouts, so those stored rows stay as they were.
    ''' </summary>
    Private Sub UpdateDatabaseTables(dbCon As OleDb.OleDbConnection, f As unEdMDIForm, _
                                     Optional ByVal boolJustSystemTables As Boolean = False, _
                                     Optional ByVal boolIsAfterGlobalDataUpdate As Boolean = False)
        ' Holds the text shown in the status bar once saving ends; both the normal path and the
        ' Catch overwrite it with a result message before Finally shows it.
        Dim sStatusTemp As String = f.status.Text
        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Try
            f.status.Text = UpdateLanguageOfItem("status.saving_db")
            ' Repaints the status strip now, because the saving below runs synchronously and the
            ' new text would otherwise not be drawn until it finished.
            f.StatusStrip.Refresh()

            '00...Project Settings
            Call SaveProjectSettings(dbCon)

            '0...save DatasetList table data
            Call SaveDatasetListTable(dbCon)

            '1...save TableList table data
            Call SaveTableListTable(dbCon)

            '2...Data relation table
            Call SaveDataRelationTable(dbCon)

            '4...LabelDefinition
            Call SaveLabelDefinitionTable(dbCon)

            '5...ThematicMaps
            Call SaveThematicMapsTable(dbCon)

            '7...RasterMaps
            Call SaveRasterMapsTable(dbCon)

            '8...OpenForms and PlanDataTables
            If boolIsAfterGlobalDataUpdate = False Then
                ' Also rewrites unEd_PlanTables, since SaveOpenFormsTable clears and refills both
                ' tables together.
                Call SaveOpenFormsTable(dbCon)
            End If

            '10...Connectivity rules
            Call SaveConnectivityRulesTable(dbCon)

            '11...Layout grid settings
            If boolIsAfterGlobalDataUpdate = False Then
                Call SaveLayoutGridsTable(dbCon)
            End If

            '12...Report layouts
            If boolIsAfterGlobalDataUpdate = False Then
                Call SaveReportLayoutsTable(dbCon)
            End If

            '...finally delete table that are not anymore necessary
            If objTablesToDelete.Count > 0 Then
                Dim sCommand As String
                ' Each queued name is concatenated directly into a DROP statement. A failing drop
                ' is ignored, so the remaining tables are still dropped.
                For i As Integer = 0 To objTablesToDelete.Count - 1
                    sCommand = "DROP TABLE " & objTablesToDelete.Item(i)
                    dbCmd = New OleDbCommand(sCommand, dbCon)
                    Try
                        dbCmd.ExecuteNonQuery()
                    Catch ex As Exception
                    End Try
                Next
                ' Emptying the queue keeps the next save from trying the same drops again.
                objTablesToDelete.Clear()
            End If

            '...Modify Column captions
            Call SaveColumnCaptionTable(dbCon)

            '...save table data
            Dim success As Boolean = False
            If boolJustSystemTables = False Then
                If objTables.Count > 0 Then
                    ' The restriction {Nothing, Nothing, Nothing, "TABLE"} filters only on table
                    ' type, so views and system tables are left out of the list of names handed to
                    ' UpdateGeneralTable.
                    Dim dt As DataTable = dbCon.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New String() {Nothing, Nothing, Nothing, "TABLE"})
                    ' With no user tables, the upper bound is -1 and VB creates an empty array, so
                    ' the loop below does not run.
                    Dim sTables(dt.Rows.Count - 1) As String
                    For i As Integer = 0 To dt.Rows.Count - 1
                        sTables(i) = dt.Rows(i)("TABLE_NAME").ToString()
                    Next
                    dt.Dispose()

                    Dim counter As Integer = 1
                    For Each kvp In objTables
                        Dim ds As Boolean = False
                        ' Only tables whose source type is unEd are written here; tables from
                        ' other sources are skipped but still advance the progress bar.
                        If kvp.Value.DataSourceType = enumDataSourceType.unEd Then
                            ds = UpdateGeneralTable(kvp.Value, sTables, dbCon)
                        End If
                        If ds = True Then
                            success = True
                        End If
                        ' Progress is a percentage of the tables handled so far. With 3 tables the
                        ' Double results 33.33, 66.67 and 100 become 33, 67 and 100 when assigned
                        ' to the Integer Value.
                        f.progress.Value = 100 / objTables.Count * counter
                        counter += 1
                    Next
                End If
            End If

            ' success becomes True when at least one UpdateGeneralTable call returned True; that
            ' case selects the data_save_fail message and otherwise data_save_success is shown.
            If success = True Then
                sStatusTemp = UpdateLanguageOfItem("message.data_save_fail")
            Else
                sStatusTemp = UpdateLanguageOfItem("message.data_save_success")
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataADO:UpdateDatabase", ex, "", "unEd")
            ' Any exception escaping the steps above ends the save early, and the status then
            ' shows the failure message.
            sStatusTemp = UpdateLanguageOfItem("message.data_save_fail")
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            f.status.Text = sStatusTemp
            f.StatusStrip.Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' OLE DB parameters are bound by position, not by name, so callers must add them in the same
    ''' order as the ? marks in their SQL. A Nothing string is stored as an empty string, so these
    ''' columns receive "" rather than NULL.
    ''' </summary>
    Private Sub AddSqlTextParameter(dbCmd As OleDb.OleDbCommand, sValue As String)
        dbCmd.Parameters.AddWithValue("?", If(sValue, String.Empty))
    End Sub

    ''' <summary>
    ''' Keeps unEd_Settings at its current row count by trying an UPDATE without a WHERE clause
    ''' first, which changes every existing row. Only when that affects no rows, as on an empty
    ''' table, or throws, does it INSERT a single new row.
    ''' </summary>
    Private Sub SaveProjectSettings(dbCon As OleDb.OleDbConnection)
        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Try
            Dim sCommand As String = _
                "UPDATE unEd_Settings SET " & _
                "version={0}, model={1}, application=?"
            ' Version and the integer value of Model are formatted into the SQL text, while
            ' Application is bound to the single ? parameter.
            dbCmd = New OleDb.OleDbCommand( _
                String.Format(sCommand, _
                              ProjectInfo.Version, _
                              CInt(ProjectInfo.Model)), _
                              dbCon)
            AddSqlTextParameter(dbCmd, ProjectInfo.Application)

            Dim lRowAffacted As Integer = 0
            Try
                lRowAffacted = dbCmd.ExecuteNonQuery()
            Catch ex As Exception
                ' A failing UPDATE is treated like an empty table, so the INSERT below is still
                ' attempted. An INSERT failure is logged by the outer Catch.
                lRowAffacted = 0
            End Try
            If lRowAffacted = 0 Then
                sCommand = "INSERT INTO unEd_Settings (" & _
                "version, model, application) VALUES " & _
                "({0}, {1}, ?)"
                dbCmd = New OleDb.OleDbCommand( _
                    String.Format(sCommand, _
                                  ProjectInfo.Version, _
                                  CInt(ProjectInfo.Model)), _
                                  dbCon)
                AddSqlTextParameter(dbCmd, ProjectInfo.Application)
                lRowAffacted = dbCmd.ExecuteNonQuery()
            End If
        Catch ex As Exception
            GlobalWriteError("unEdDataADO:SaveProjectSettings", ex, "", "unEd")
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites unEd_DatasetList from objDataSets. Row i gets prim_key i + 1, the name, parent and
    ''' description as parameters in that order, and expanded concatenated as text.
    ''' </summary>
    Private Sub SaveDatasetListTable(dbCon As OleDb.OleDbConnection)
        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Try
            '...delete table first
            Dim sCommand As String = "DELETE FROM unEd_DatasetList;"
            dbCmd = New OleDbCommand(sCommand, dbCon)
            dbCmd.ExecuteNonQuery()

            If objDataSets.Count > 0 Then
                '...save properties
                Dim f As unEdMDIForm = CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm)
                For i As Integer = 0 To objDataSets.Count - 1
                    With objDataSets(i)
                        sCommand = "INSERT INTO unEd_DatasetList " & _
                            "(prim_key, name, parent, description, expanded) VALUES (" & _
                            CStr(i + 1) & ", ?, ?, ?, " & _
                            .expanded & ");"
                        dbCmd = New OleDb.OleDbCommand(sCommand, dbCon)
                        AddSqlTextParameter(dbCmd, .name)
                        AddSqlTextParameter(dbCmd, .parent)
                        AddSqlTextParameter(dbCmd, .description)
                        dbCmd.ExecuteNonQuery()
                        ' The first dataset of 4 sets the bar to 100 / 4 * 1 = 25, and the last
                        ' one sets it to 100.
                        f.progress.Value = 100 / objDataSets.Count * CInt(i + 1)
                    End With
                Next
            End If
        Catch ex As Exception
            '...error handler
            GlobalWriteError("unEdDataADO:UpdateDatabase", ex, "", "unEd")
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites unEd_TableList through a data adapter rather than INSERT text, because the STYLE
    ''' column holds binary data. The command builder generates the adapter's InsertCommand, which
    ''' Update needs.
    ''' </summary>
    Private Sub SaveTableListTable(dbCon As OleDb.OleDbConnection)
        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Dim tblADO As DataTable = Nothing
        Dim dbDataAdapter As OleDbDataAdapter = Nothing
        Dim dbCmdBuilder As OleDbCommandBuilder = Nothing
        Try
            '...delete table first
            Dim sCommand As String = "DELETE FROM unEd_TableList;"
            dbCmd = New OleDbCommand(sCommand, dbCon)
            dbCmd.ExecuteNonQuery()

            If objTables.Count > 0 Then
                sCommand = "SELECT * FROM unEd_TableList order by prim_key"
                dbDataAdapter = New OleDb.OleDbDataAdapter(sCommand, dbCon)
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapter)
                tblADO = New DataTable()
                ' Because the table was just emptied, Fill only loads the column schema into
                ' tblADO. Every row added below is therefore new and is inserted by Update.
                dbDataAdapter.Fill(tblADO)

                '...save properties
                Dim c As Integer = 1
                Dim f As unEdMDIForm = CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm)
                For Each kvp In objTables
                    With kvp.Value
                        Dim dr As DataRow = tblADO.NewRow()
                        dr.Item("prim_key") = c
                        dr.Item("name") = .Name
                        dr.Item("dataset") = .DataSet
                        dr.Item("feature_type") = CInt(.FeatureType)
                        dr.Item("source_type") = .DataSourceType
                        ' source_name is filled only for dstNone and dstDATABASE, and
                        ' source_reference only for dstDATABASE. For any other source type both
                        ' stay unset in the new row.
                        If .DataSourceType = enumDataSourceType.dstNone Then
                            dr.Item("source_name") = .DataSourceName
                        ElseIf .DataSourceType = enumDataSourceType.dstDATABASE Then
                            dr.Item("source_name") = .DataSourceName
                            dr.Item("source_reference") = .DataSourceReference
                        End If
                        dr.Item("description") = .Description
                        ' Only spatial tables carry a default style, which is serialized to bytes.
                        ' Non-spatial tables get no style value.
                        If .FeatureType <> sellaTia.TypeLib.enumFeatureType.ftNonSpatial Then
                            dr.Item("STYLE") = GetByteArrayFromGraphicObjectStyle(.DefaultStyle)
                        Else
                            dr.Item("STYLE") = Nothing
                        End If
                        tblADO.Rows.Add(dr)
                        ' CInt rounds the percentage explicitly, for example 100 / 3 * 2 = 66.67
                        ' becomes 67.
                        f.progress.Value = CInt(100 / objTables.Count * c)
                        c += 1
                    End With
                Next
                ' A single Update sends one INSERT per row added above. A failure here is logged,
                ' and none of the table list is confirmed as saved.
                dbDataAdapter.Update(tblADO)
            End If
        Catch ex As Exception
            '...error handler
            GlobalWriteError("unEdDataADO:SaveTableListTable", ex, "", "unEd")
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            If Not dbCmdBuilder Is Nothing Then
                dbCmdBuilder.Dispose()
            End If
            If Not dbDataAdapter Is Nothing Then
                dbDataAdapter.Dispose()
            End If
            If Not tblADO Is Nothing Then
                tblADO.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites unEd_DataRelation from objDataRelations with prim_key i + 1. The six text columns
    ''' are bound in the order src_table, src_column, rel_table, rel_column, show_column,
    ''' order_column, matching the ? marks.
    ''' </summary>
    Private Sub SaveDataRelationTable(dbCon As OleDb.OleDbConnection)
        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Try
            '...delete table first
            Dim sCommand As String = "DELETE FROM unEd_DataRelation;"
            dbCmd = New OleDbCommand(sCommand, dbCon)
            dbCmd.ExecuteNonQuery()

            If objDataRelations.Count > 0 Then
                '...save properties
                Dim f As unEdMDIForm = CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm)
                For i As Integer = 0 To objDataRelations.Count - 1
                    With objDataRelations(i)
                        sCommand = "INSERT INTO unEd_DataRelation " & _
                            "(prim_key, src_table, src_column, rel_table, rel_column, show_column, order_column) VALUES (" & _
                            CStr(i + 1) & ", ?, ?, ?, ?, ?, ?);"
                        dbCmd = New OleDb.OleDbCommand(sCommand, dbCon)
                        AddSqlTextParameter(dbCmd, .src_table)
                        AddSqlTextParameter(dbCmd, .src_column)
                        AddSqlTextParameter(dbCmd, .rel_table)
                        AddSqlTextParameter(dbCmd, .rel_column)
                        AddSqlTextParameter(dbCmd, .show_column)
                        AddSqlTextParameter(dbCmd, .order_column)
                        dbCmd.ExecuteNonQuery()
                        f.progress.Value = 100 / objDataRelations.Count * CInt(i + 1)
                    End With
                Next
            End If
        Catch ex As Exception
            '...error handler
            GlobalWriteError("unEdDataADO:SaveDataRelationTable", ex, "", "unEd")
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites unEd_LabelDefinition. The five text values (description, source_table,
    ''' target_table, target_value, font name) are parameters in column order. Sizes, orientation
    ''' and offsets pass through GetSQLFormOfNumber, and the alignment values are written as their
    ''' integer values.
    ''' </summary>
    Private Sub SaveLabelDefinitionTable(dbCon As OleDb.OleDbConnection)
        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Try
            '...delete table first
            Dim sCommand As String = "DELETE FROM unEd_LabelDefinition;"
            dbCmd = New OleDbCommand(sCommand, dbCon)
            dbCmd.ExecuteNonQuery()

            If objLabelDefinition.Count > 0 Then
                '...save properties
                Dim f As unEdMDIForm = CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm)
                For i As Integer = 0 To objLabelDefinition.Count - 1
                    With objLabelDefinition(i)
                        sCommand = "INSERT INTO unEd_LabelDefinition " & _
                            "(prim_key, description, source_table, target_table, target_value, font_name, font_size, font_bold, font_italic, font_orientation, alignment, line_alignment, offset_x, offset_y) VALUES (" & _
                            CStr(i + 1) & ", ?, ?, ?, ?, ?, " & _
                            GetSQLFormOfNumber(.Font.Size) & ", " & _
                            .Font.Bold.ToString & ", " & _
                            .Font.Italic.ToString & ", " & _
                            GetSQLFormOfNumber(.Font.Orientation) & ", " & _
                            CInt(.Font.Alignment) & ", " & _
                            CInt(.Font.LineAlignment) & ", " & _
                            GetSQLFormOfNumber(.offset.X) & ", " & _
                            GetSQLFormOfNumber(.offset.Y) & ");"
                        dbCmd = New OleDb.OleDbCommand(sCommand, dbCon)
                        AddSqlTextParameter(dbCmd, .description)
                        AddSqlTextParameter(dbCmd, .source_table)
                        AddSqlTextParameter(dbCmd, .target_table)
                        AddSqlTextParameter(dbCmd, .target_value)
                        AddSqlTextParameter(dbCmd, .Font.Name)
                        dbCmd.ExecuteNonQuery()
                        f.progress.Value = 100 / objLabelDefinition.Count * CInt(i + 1)
                    End With
                Next
            End If
        Catch ex As Exception
            '...error handler
            GlobalWriteError("unEdDataADO:SaveLabelDefinitionTable", ex, "", "unEd")
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Empties unEd_ThematicMaps and unEd_ThematicMapRanges, then writes each map by direct INSERT
    ''' and collects its ranges in a data adapter table. Range rows point back to their map through
    ''' thematic_map_prim_key, which equals the map's prim_key i + 1.
    ''' </summary>
    Private Sub SaveThematicMapsTable(dbCon As OleDb.OleDbConnection)
        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Dim tblADO As DataTable = Nothing
        Dim dbDataAdapter As OleDbDataAdapter = Nothing
        Dim dbCmdBuilder As OleDbCommandBuilder = Nothing
        Try
            '...delete table first
            Dim sCommand As String = "DELETE FROM unEd_ThematicMaps;"
            dbCmd = New OleDbCommand(sCommand, dbCon)
            dbCmd.ExecuteNonQuery()
            sCommand = "DELETE FROM unEd_ThematicMapRanges;"
            dbCmd = New OleDbCommand(sCommand, dbCon)
            dbCmd.ExecuteNonQuery()

            If objThematicMaps.Count > 0 Then
                sCommand = "SELECT * FROM unEd_ThematicMapRanges order by prim_key"
                dbDataAdapter = New OleDb.OleDbDataAdapter(sCommand, dbCon)
                dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapter)
                tblADO = New DataTable()
                ' Fill runs after the DELETE, so tblADO starts empty and only carries the range
                ' table's columns.
                dbDataAdapter.Fill(tblADO)

                '...save properties
                Dim f As unEdMDIForm = CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm)
                For i As Integer = 0 To objThematicMaps.Count - 1
                    Dim tm As structThematicMap = objThematicMaps.Item(i)
                    ' num_ranges and thema_type are concatenated as text, while name, src_table
                    ' and src_column are bound as parameters in that order.
                    sCommand = "INSERT INTO unEd_ThematicMaps " & _
                        "(prim_key, name, src_table, src_column, num_ranges, thema_type) VALUES (" & _
                        CStr(i + 1) & ", ?, ?, ?, " & _
                        CStr(tm.num_ranges) & ", " & _
                        CStr(tm.thema_type) & ");"
                    dbCmd = New OleDb.OleDbCommand(sCommand, dbCon)
                    AddSqlTextParameter(dbCmd, tm.name)
                    AddSqlTextParameter(dbCmd, tm.src_table)
                    AddSqlTextParameter(dbCmd, tm.src_column)
                    dbCmd.ExecuteNonQuery()
                    tm = Nothing

                    '...save thematic ranges
                    For r As Integer = 0 To objThematicMaps.Item(i).num_ranges - 1
                        ' One range row is added for each index below num_ranges, so RangeArray
                        ' must hold at least that many entries; num_ranges = 0 adds none. The
                        ' range prim_key restarts at 1 for every map, so map 2 with 3 ranges gives
                        ' the key pairs (2,1), (2,2) and (2,3).
                        Dim dr As DataRow = tblADO.NewRow()
                        With objThematicMaps.Item(i).RangeArray(r)
                            dr.Item("thematic_map_prim_key") = CInt(i + 1)
                            dr.Item("prim_key") = CInt(r + 1)
                            dr.Item("description") = .description
                            dr.Item("single_value") = .single_value
                            dr.Item("min_value") = .min_value
                            dr.Item("max_value") = .max_value
                            dr.Item("STYLE") = unEdFeatures.GetByteArrayFromGraphicObjectStyle(.Style)
                        End With
                        tblADO.Rows.Add(dr)
                    Next
                    f.progress.Value = 100 / objThematicMaps.Count * CInt(i + 1)
                Next
                ' All range rows are inserted at once, after every map row already exists. A
                ' failure before this line leaves maps without ranges.
                dbDataAdapter.Update(tblADO)
            End If
        Catch ex As Exception
            '...error handler
            GlobalWriteError("unEdDataADO:SaveThematicMapsTable", ex, "", "unEd")
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            If Not dbCmdBuilder Is Nothing Then
                dbCmdBuilder.Dispose()
            End If
            If Not dbDataAdapter Is Nothing Then
                dbDataAdapter.Dispose()
            End If
            If Not tblADO Is Nothing Then
                tblADO.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites unEd_RasterMaps from objRasters in enumeration order, with prim_key counted by c.
    ''' The name and file name are parameters, and both corner coordinates go through
    ''' GetSQLFormOfNumber.
    ''' </summary>
    Private Sub SaveRasterMapsTable(dbCon As OleDb.OleDbConnection)
        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Try
            '...delete table first
            Dim sCommand As String = "DELETE FROM unEd_RasterMaps;"
            dbCmd = New OleDbCommand(sCommand, dbCon)
            dbCmd.ExecuteNonQuery()

            If objRasters.Count > 0 Then
                '...save properties
                Dim c As Integer = 1
                Dim f As unEdMDIForm = CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm)
                For Each kvp In objRasters
                    With kvp.Value
                        sCommand = "INSERT INTO unEd_RasterMaps " & _
                            "(prim_key, name, file_name, ulx, uly, lrx, lry) VALUES (" & _
                            CStr(c) & ", ?, ?, " & _
                            GetSQLFormOfNumber(.UpperLeftCorner.X) & ", " & _
                            GetSQLFormOfNumber(.UpperLeftCorner.Y) & ", " & _
                            GetSQLFormOfNumber(.LowerRightCorner.X) & ", " & _
                            GetSQLFormOfNumber(.LowerRightCorner.Y) & ");"
                        dbCmd = New OleDb.OleDbCommand(sCommand, dbCon)
                        AddSqlTextParameter(dbCmd, .Name)
                        AddSqlTextParameter(dbCmd, .DataSourceFileName)
                        dbCmd.ExecuteNonQuery()
                        f.progress.Value = 100 / objRasters.Count * c
                    End With
                    c += 1
                Next
            End If
        Catch ex As Exception
            '...error handler
            GlobalWriteError("unEdDataADO:SaveRasterMapsTable", ex, "", "unEd")
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Empties unEd_OpenForms and unEd_PlanTables, then writes one row per docked document,
    ''' followed by one row per plan that has no open window. The running counter c is both the
    ''' OpenForms prim_key and the plan_prim_key that links plan table rows to their plan row.
    ''' </summary>
    Private Sub SaveOpenFormsTable(dbCon As OleDb.OleDbConnection)
        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Dim tblADO As DataTable = Nothing
        Dim dbDataAdapter As OleDbDataAdapter = Nothing
        Dim dbCmdBuilder As OleDbCommandBuilder = Nothing
        Try
            '...delete OpenForms table first
            Dim sCommand As String = "DELETE FROM unEd_OpenForms;"
            dbCmd = New OleDbCommand(sCommand, dbCon)
            dbCmd.ExecuteNonQuery()

            '...delete PlanTables table first
            sCommand = "DELETE FROM unEd_PlanTables;"
            dbCmd = New OleDbCommand(sCommand, dbCon)
            dbCmd.ExecuteNonQuery()

            sCommand = "SELECT * FROM unEd_OpenForms order by prim_key"
            dbDataAdapter = New OleDb.OleDbDataAdapter(sCommand, dbCon)
            dbCmdBuilder = New OleDb.OleDbCommandBuilder(dbDataAdapter)
            tblADO = New DataTable()
            dbDataAdapter.Fill(tblADO)
            Dim c As Integer = 1
            Dim f As unEdMDIForm = CType(My.Application.OpenForms("unEdMDIForm"), unEdMDIForm)

            '...save opened Plan forms
            Dim arr As New List(Of String)
            ' A row is added for every document. Documents of other types, and plan windows whose
            ' name is not in objPlans, get a row holding only prim_key.
            If f.dockPanel.DocumentsCount > 0 Then
                For i As Integer = 0 To f.dockPanel.DocumentsCount - 1
                    Dim dr As DataRow = tblADO.NewRow()
                    dr.Item("prim_key") = c
                    If f.dockPanel.Documents(i).GetType Is GetType(unEdFrmPlan) Then
                        ' Open plan names are kept in arr so that the second pass can skip them.
                        Dim n As String = CType(f.dockPanel.Documents(i), unEdFrmPlan).PlanName
                        If objPlans.ContainsKey(n) = True Then
                            ' Passing c lets SavePlanFormObject write the plan's canvas tables
                            ' under the same key as this row.
                            Call SavePlanFormObject(dr, c, objPlans.Item(n), dbCon, dbCmd)
                            arr.Add(n)
                        End If
                    ElseIf f.dockPanel.Documents(i).GetType Is GetType(unEdFrmLayout) Then
                        dr.Item("form_type") = CInt(enumFormTypes.LAYOUT_WINDOW)
                        dr.Item("caption") = CType(f.dockPanel.Documents(i), unEdFrmLayout).ReportLayoutName
                    ElseIf f.dockPanel.Documents(i).GetType Is GetType(unEdFrmTableEdit) Then
                        dr.Item("form_type") = CInt(enumFormTypes.TABLE_WINDOW)
                        dr.Item("caption") = CType(f.dockPanel.Documents(i), unEdFrmTableEdit).TableName
                    End If
                    tblADO.Rows.Add(dr)
                    c += 1
                Next
            End If

            '...save unopened Plan forms
            If objPlans.Count > 0 Then
                Dim dbAdd As Boolean = False
                ' This is the last valid index into arr, and -1 when no plan window is open.
                Dim numPlanWindowsDocuments As Integer = arr.Count - 1
                For Each kvp In objPlans
                    dbAdd = True
                    If numPlanWindowsDocuments > -1 Then
                        For i As Integer = 0 To numPlanWindowsDocuments
                            ' String.Equals compares ordinally and is case-sensitive. With plans
                            ' A, B and C where only B is open as the single document, B gets key
                            ' 1, and A and C get keys 2 and 3 in objPlans order.
                            If String.Equals(kvp.Value.Name, arr.Item(i)) Then
                                dbAdd = False
                            End If
                        Next
                    End If
                    If dbAdd = True Then
                        Dim dr As DataRow = tblADO.NewRow()
                        dr.Item("prim_key") = c
                        Call SavePlanFormObject(dr, c, kvp.Value, dbCon, dbCmd)
                        tblADO.Rows.Add(dr)
                        c += 1
                    End If
                Next
            End If
            ' OpenForms rows are written in one Update. Their unEd_PlanTables rows were already
            ' inserted by direct commands during the loops.
            dbDataAdapter.Update(tblADO)
        Catch ex As Exception
            '...error handler
            GlobalWriteError("unEdDataADO:SaveOpenFormsTable", ex, "", "unEd")
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
            If Not dbCmdBuilder Is Nothing Then
                dbCmdBuilder.Dispose()
            End If
            If Not dbDataAdapter Is Nothing Then
                dbDataAdapter.Dispose()
            End If
            If Not tblADO Is Nothing Then
                tblADO.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills the OpenForms row for one plan and inserts each canvas table into unEd_PlanTables with
    ''' plan_prim_key = c and prim_key i + 1 in canvas order. Errors are logged here, so the caller
    ''' still adds the row even when some inserts failed. cmd is passed by value, so commands
    ''' created here do not replace the caller's variable.
    ''' </summary>
    Private Sub SavePlanFormObject(dr As DataRow, _
                                   c As Integer, _
                                   obj As unEdPlan, _
                                   dbCon As OleDb.OleDbConnection, _
                                   cmd As OleDb.OleDbCommand)

        Try

            With obj
                dr.Item("form_type") = CInt(enumFormTypes.PLAN_WINDOW)
                dr.Item("caption") = .Name
                ' The window and zoom rectangles are serialized with ObjectToByteArray to fit the
                ' LONGBINARY columns.
                dr.Item("window_rect") = ObjectToByteArray(.WindowRect)
                dr.Item("zoom_rect") = ObjectToByteArray(.ZoomRect)
                dr.Item("is_report_layout_object") = .IsLayoutObjectOnly

                '...Plan canvas tables
                Dim arrT As List(Of structCanvasTable) = .Canvas.Tables
                ' A plan without canvas tables writes only its OpenForms row.
                If arrT.Count > 0 Then
                    Dim sCommand As String
                    For i As Integer = 0 To arrT.Count - 1
                        With arrT.Item(i)
                            ' Show and the four drawing flags are concatenated into the SQL, while
                            ' the table name and thematic map name are bound as the two ?
                            ' parameters in that order.
                            sCommand = "INSERT INTO unEd_PlanTables " & _
                                "(plan_prim_key, prim_key, name, show, snap_mouse, draw_vertex, draw_default, draw_direction_array,thematic_name) VALUES (" & _
                                CStr(c) & ", " & _
                                CStr(i + 1) & ", ?, " & _
                                CStr(.Show) & ", " & _
                                .SnapMouse & ", " & _
                                .DrawVertexes & ", " & _
                                .DrawAsDefault & ", " & _
                                .DrawDirectionArrow & ", ?);"

                            cmd = New OleDb.OleDbCommand(sCommand, dbCon)
                            AddSqlTextParameter(cmd, .Name)
                            AddSqlTextParameter(cmd, .ThematicMapName)
                            cmd.ExecuteNonQuery()
                        End With
                    Next
                End If
            End With

        Catch ex As Exception
            '...error handler
            GlobalWriteError("unEdDataADO:SavePlanFormObject", ex, "", "unEd")
        End Try

    End Sub

End Module
