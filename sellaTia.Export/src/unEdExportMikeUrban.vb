' Writes the editor's drainage network data (materials, profiles, manholes, pipes, pumps, weirs,
' orifices, catchments and point inflows) into a personal Access database. It either exports into
' a fresh copy of an empty template or synchronizes an existing file.
' SaveMikeUrbanPersonalDatabaseFile opens one OleDb connection through GetOleDBConnection and
' passes it to per-table save routines, each switched on by a module-level flag. Every save
' routine loads its target table with GetDataTableAdapter, which ensures a primary key and builds
' commands narrowed by CorrectDeleteAndUpdateCommand. It then matches domain rows to table rows by
' name to update, insert or delete them, and writes back with one adapter Update. The flags must
' be set before the entry point runs, because they decide which tables are touched and whether
' disabled entries are removed.
Imports sellaTia.Common
Imports sellaTia.TypeLib
Imports Microsoft
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports unEd.Elements
Partial Module unEdExportMikeUrban
    ''' <summary>
    ''' Selects the mode for the whole run. False means export into a template copy, with a prompt
    ''' before overwriting. True means write into the existing file, where the save routines also
    ''' delete rows whose domain entries are disabled.
    ''' </summary>
    Friend boolSynchronization As Boolean = False
    ''' <summary>
    ''' Per-table switches checked by SaveMikeUrbanPersonalDatabaseFile. When a flag is False, that
    ''' save routine is never called and the matching database rows stay as they are.
    ''' </summary>
    Friend ExpSynch_Material As Boolean = False
    Friend ExpSynch_Profile As Boolean = False
    Friend ExpSynch_Node As Boolean = False
    Friend ExpSynch_NodeTopo As Boolean = False
    Friend ExpSynch_NodeGeometry As Boolean = False
    Friend ExpSynch_Link As Boolean = False
    Friend ExpSynch_LinkTopo As Boolean = False
    Friend ExpSynch_Weir As Boolean = False
    Friend ExpSynch_WeirTopo As Boolean = False
    Friend ExpSynch_WeirCurve As Boolean = False
    Friend ExpSynch_Orifice As Boolean = False
    Friend ExpSynch_OrificeTopo As Boolean = False
    Friend ExpSynch_Pump As Boolean = False
    Friend ExpSynch_PumpTopo As Boolean = False
    Friend ExpSynch_PumpCurve As Boolean = False
    Friend ExpSynch_Catchment As Boolean = False
    Friend ExpSynch_CatchmentTopo As Boolean = False
    Friend ExpSynch_PointInflow As Boolean = False
    Friend ExpSynch_PointInflowTopo As Boolean = False
    ''' <summary>
    ''' Read by UpdateMaterial to decide which way a roughness value n is normalized before it is
    ''' stored in the Manning column.
    ''' </summary>
    Private boolIsManningM As Boolean = False

#Region "SaveMikeUrbanPersonalDatabaseFile"
    ''' <summary>
    ''' Save data from input MDB file into personal mike urban file
    ''' </summary>
    ''' <param name="strMDBFile"> full file name - path+name of file where personalized data is to be saved</param>
    <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1809")> _
    Public Sub SaveMikeUrbanPersonalDatabaseFile(ByVal strMDBFile As String)
        ' Declared outside the Try so the Finally block can close and dispose the connection even
        ' when a save step throws.
        Dim dbCon As OleDbConnection = Nothing
        Try

            Dim dict_node As Dictionary(Of String, DataColumn) = Nothing
            Dim dict_link As Dictionary(Of String, DataColumn) = Nothing
            Dim dict_pump As Dictionary(Of String, DataColumn) = Nothing
            Dim dict_weir As Dictionary(Of String, DataColumn) = Nothing
            Dim dict_orifice As Dictionary(Of String, DataColumn) = Nothing
            Dim dict_catchment As Dictionary(Of String, DataColumn) = Nothing
            Dim dict_inflow As Dictionary(Of String, DataColumn) = Nothing

            ' Fills the seven column dictionaries through ByRef. Each one is later passed to the
            ' matching table save routine.
            LoadOptionalAttributesStructureFile(dict_node, dict_link, dict_pump, dict_weir, dict_orifice, dict_catchment, dict_inflow)

            ' In export mode the target must start as a template copy. In synchronization mode the
            ' existing file is written as found, and nothing is created or copied.
            If unEdExportMikeUrban.boolSynchronization = False Then   'if not synchronization then create copy of empty template file and save data in this file 
                ' If the user answers No, the existing file is kept. The template is then not
                ' copied, and the export writes into the old file.
                If My.Computer.FileSystem.FileExists(strMDBFile) = True Then   'if file already exists then ask user if he really wants delete it
                    If (MessageBox.Show(String.Format(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.prompt_mu_1"), vbCrLf, strMDBFile), "POZOR", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes) Then
                        My.Computer.FileSystem.DeleteFile(strMDBFile)
                    End If
                End If
                ' This check is repeated because the file may have just been deleted above. If the
                ' template mu_empty.mdb is missing next to the executable, no file is created, and
                ' the check further down skips every save step without reporting anything.
                If My.Computer.FileSystem.FileExists(strMDBFile) = False Then      'if file must be created then copy empty template file
                    Dim empty_mdb_file As String = My.Application.Info.DirectoryPath + "\mu_empty.mdb"
                    If (My.Computer.FileSystem.FileExists(empty_mdb_file) = True) Then
                        My.Computer.FileSystem.CopyFile(empty_mdb_file, strMDBFile, True)
                    End If
                End If
            End If

            ' Everything below needs the file to exist. Otherwise the method ends with no
            ' connection opened.
            If (My.Computer.FileSystem.FileExists(strMDBFile) = True) Then    'if mdb file exists then save data in this file
                ' GetOleDBConnection picks the Jet or ACE provider from the file extension, and
                ' returns Nothing if neither provider can open the file.
                dbCon = GetOleDBConnection(strMDBFile)
                CheckEnvironmentalVariablesConfig(dbCon)
                ' The tables are written in a fixed order: materials, profiles, manholes, pipes,
                ' pumps, weirs, orifices, catchments, inflows. Each step shows its own status text
                ' and progress, chosen by mode, and StartProgress/EndProgress bracket each save
                ' call.
                If unEdExportMikeUrban.ExpSynch_Material = True Then
                    If boolSynchronization = True Then
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_sychronizing_material_tables"))
                    Else
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_material_tables"))
                    End If
                    unEdExportMain.unEdService.StartProgress()
                    SaveMaterialTable(dbCon)
                    unEdExportMain.unEdService.EndProgress()
                End If

                If unEdExportMikeUrban.ExpSynch_Profile = True Then
                    If boolSynchronization = True Then
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_sychronizing_profile_tables"))
                    Else
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_profile_tables"))
                    End If
                    unEdExportMain.unEdService.StartProgress()
                    SaveProfileTable(dbCon)
                    unEdExportMain.unEdService.EndProgress()
                End If

                If unEdExportMikeUrban.ExpSynch_Node = True Then
                    If boolSynchronization = True Then
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_sychronizing_manhole_table"))
                    Else
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_manhole_table"))
                    End If
                    unEdExportMain.unEdService.StartProgress()
                    SaveNodeTable(dbCon, dict_node)
                    unEdExportMain.unEdService.EndProgress()
                End If

                If unEdExportMikeUrban.ExpSynch_Link = True Then
                    If boolSynchronization = True Then
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_sychronizing_pipe_table"))
                    Else
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_pipe_table"))
                    End If
                    unEdExportMain.unEdService.StartProgress()
                    SaveLinkTable(dbCon, dict_link)
                    unEdExportMain.unEdService.EndProgress()
                End If

                If unEdExportMikeUrban.ExpSynch_Pump = True Then
                    If boolSynchronization = True Then
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_sychronizing_pump_table"))
                    Else
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_pump_table"))
                    End If
                    unEdExportMain.unEdService.StartProgress()
                    SavePumpTable(dbCon, dict_pump)
                    unEdExportMain.unEdService.EndProgress()
                End If

                If unEdExportMikeUrban.ExpSynch_Weir = True Then
                    If boolSynchronization = True Then
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_sychronizing_weir_table"))
                    Else
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_weir_table"))
                    End If
                    unEdExportMain.unEdService.StartProgress()
                    SaveWeirTable(dbCon, dict_weir)
                    unEdExportMain.unEdService.EndProgress()
                End If

                If unEdExportMikeUrban.ExpSynch_Orifice = True Then
                    If boolSynchronization = True Then
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_sychronizing_orifice_table"))
                    Else
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_orifice_table"))
                    End If
                    unEdExportMain.unEdService.StartProgress()
                    SaveOrificeTable(dbCon, dict_orifice)
                    unEdExportMain.unEdService.EndProgress()
                End If

                If unEdExportMikeUrban.ExpSynch_Catchment = True Then
                    If boolSynchronization = True Then
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_sychronizing_catchment_table"))
                    Else
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_catchment_table"))
                    End If
                    unEdExportMain.unEdService.StartProgress()
                    SaveCatchmentTable(dbCon, dict_catchment)
                    unEdExportMain.unEdService.EndProgress()
                End If

                If ExpSynch_PointInflow = True Then
                    If boolSynchronization = True Then
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_sychronizing_node_inflow_tables"))
                    Else
                        unEdExportMain.unEdService.StatusValue(unEdExportMain.unEdService.GetLanguageCorrectTextOfItem("unEd.Export.status_exporting_node_inflow_tables"))
                    End If
                    unEdExportMain.unEdService.StartProgress()
                    ' Point inflows are written to two places in one progress bracket: the load
                    ' allocation data, using the inflow column dictionary, and the boundary data.
                    SavePointInflowToLoadAllocation(dbCon, dict_inflow)
                    SavePointInflowToBoundary(dbCon)
                    unEdExportMain.unEdService.EndProgress()
                End If

                ' These four update steps run whenever the file exists, whichever flags were set.
                UpdateFeatureTablesExtends(dbCon)
                UpdateDomainTables(dbCon)
                UpdateTable_msm_HParA(dbCon)
                UpdateTable_msm_PasReg(dbCon)
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:SaveMikeUrbanPersonalDatabaseFile", ex, "")
        Finally
            ' dbCon stays Nothing if the file never existed, so the check prevents a null call
            ' here. An open connection is always closed and disposed.
            If dbCon IsNot Nothing Then
                dbCon.Close()
                dbCon.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Create copy of empty template project
    ''' </summary>
    <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1809")> _
    Private Function CreateCopyOfTemplateProject(ByVal strMup As String) As String
        ' The function returns String.Empty unless the template database is found and copied. The
        ' Catch block sets the same value.
        CreateCopyOfTemplateProject = String.Empty
        Try
            ' Copies the template project file over strMup, overwriting it. If the template is
            ' missing, strMup is left as it is and is still loaded below.
            Dim empty_mup_file As String = My.Application.Info.DirectoryPath + "\mu_empty.mup"
            If My.Computer.FileSystem.FileExists(empty_mup_file) = True Then
                My.Computer.FileSystem.CopyFile(empty_mup_file, strMup, True)
            End If
            empty_mup_file = My.Application.Info.DirectoryPath + "\mu_empty.mdb"
            ' This is the first, case-sensitive occurrence of ".mup". If strMup does not contain
            ' it, the position is -1, Substring throws, and the Catch block logs the error and
            ' returns an empty string.
            Dim file_extension_pos As Integer = strMup.IndexOf(".mup")
            If My.Computer.FileSystem.FileExists(empty_mup_file) = True Then
                ' The database path is the project path with its extension swapped. For example,
                ' C:\p\a.mup gives C:\p\a.mdb.
                CreateCopyOfTemplateProject = strMup.Substring(0, file_extension_pos) + ".mdb"
                My.Computer.FileSystem.CopyFile(empty_mup_file, CreateCopyOfTemplateProject, True)
                Dim xml_doc As XmlDocument = New XmlDocument()
                xml_doc.Load(strMup)
                Dim root_node As XmlNode = xml_doc.DocumentElement
                ' ActiveDatabase is looked up as a direct child of the root element. If it is
                ' missing, the database copy is still made, but the project file is not changed.
                Dim active_db_node As XmlNode = xml_doc.DocumentElement.SelectSingleNode("ActiveDatabase")
                If (active_db_node Is Nothing = False) Then
                    Dim mdb_file_info_new As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(CreateCopyOfTemplateProject)
                    ' Only the file name is stored, such as a.mdb, not the full path.
                    active_db_node.InnerText = mdb_file_info_new.Name
                    xml_doc.Save(strMup)
                End If
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:CreateCopyOfTemplateProject", ex, "")
            CreateCopyOfTemplateProject = String.Empty
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Get optional database connection to file personalized database file
    ''' </summary>
    ''' <param name="strFileName">full file name of mdb or accdb file</param>
    Public Function GetOleDBConnection(ByVal strFileName As String) As OleDbConnection
        ' The dot must come after the first character. A name with no dot, or one that starts with
        ' its only dot, returns Nothing.
        Dim dot_pos As Integer = strFileName.LastIndexOf(".")
        If dot_pos > 0 Then
            ' Extension matching ignores case, so .MDB and .mdb choose the same provider. Any
            ' extension other than mdb or accdb leaves the connection string empty, and Nothing is
            ' returned.
            Dim file_extension As String = strFileName.Substring(dot_pos + 1).ToLower()
            Dim dbCon As New OleDbConnection
            If file_extension.Equals("mdb") = True Then
                dbCon.ConnectionString = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source='{0}';", strFileName)
            ElseIf file_extension.Equals("accdb") = True Then
                dbCon.ConnectionString = String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source='{0}';", strFileName)
            End If
            If dbCon.ConnectionString.Length > 0 Then
                Try
                    dbCon.Open()
                Catch ex As Exception
                    unEdExportMain.GlobalWriteError("unEdDataADO:GetOleDBConnection", ex, "")
                End Try
                ' If the first provider fails, the other one is tried once. An .mdb file is
                ' retried with ACE 12.0 and an .accdb file with Jet 4.0. Both failures are logged.
                If dbCon.State <> ConnectionState.Open Then 'open doesn't work try other provider
                    Try
                        If dbCon.ConnectionString.Contains("Microsoft.Jet.OLEDB.4.0") = True Then
                            dbCon.ConnectionString = String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source='{0}';", strFileName)
                        ElseIf dbCon.ConnectionString.Contains("Microsoft.ACE.OLEDB.12.0") = True Then
                            dbCon.ConnectionString = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source='{0}';", strFileName)
                        End If
                        dbCon.Open()
                    Catch ex As Exception
                        unEdExportMain.GlobalWriteError("unEdDataADO:GetOleDBConnection", ex, "")
                    End Try
                End If
                ' The caller gets only a connection that is already open. On every other path
                ' Nothing is returned.
                If dbCon.State = ConnectionState.Open Then
                    Return dbCon
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Get table adapter on data table for insert, update and delete features and objects
    ''' </summary>
    ''' <param name="dbCon">database connection</param>
    ''' <param name="sql">sql command for select</param>
    ''' <param name="sDataTable">data table</param>
    ''' <param name="oleAdapter">data adapter</param>
    ''' <remarks>
    ''' IndexedObjectId column name is used also for naming PrimaryKey
    ''' </remarks>
    <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1809")> _
    Private Sub GetDataTableAdapter(ByVal dbCon As OleDbConnection, ByVal sql As String, ByRef sDataTable As DataTable, ByRef oleAdapter As OleDbDataAdapter)
        ' The caller always gets a new DataTable, even when loading fails. oleAdapter is assigned
        ' only once the schema and data have been loaded.
        sDataTable = New DataTable()
        Try
            Dim selectAdapter As OleDbDataAdapter = New OleDbDataAdapter(New OleDbCommand(sql, dbCon))
            selectAdapter.MissingSchemaAction = MissingSchemaAction.Add
            ' FillSchema runs before Fill so the table gets the source's primary key and column
            ' constraints. The key lets later Select and adapter commands identify rows.
            selectAdapter.FillSchema(sDataTable, SchemaType.Source)
            selectAdapter.Fill(sDataTable)
            selectAdapter.Dispose()

            ' When the source table has no primary key, one is added to the database table itself,
            ' not just to the in-memory copy. The column is chosen in this order: IndexedObjectId,
            ' OBJECTID, MUID, and otherwise the first column.
            If sDataTable.PrimaryKey Is Nothing OrElse sDataTable.PrimaryKey.Length = 0 Then
                Dim primary_key_name As String = String.Empty
                If sDataTable.Columns.Contains("IndexedObjectId") Then
                    primary_key_name = "IndexedObjectId"
                ElseIf sDataTable.Columns.Contains("OBJECTID") Then
                    primary_key_name = "OBJECTID"
                ElseIf sDataTable.Columns.Contains("MUID") Then
                    primary_key_name = "MUID"
                Else
                    primary_key_name = sDataTable.Columns(0).ColumnName
                End If
                Dim table_name As String = sDataTable.TableName
                ' A DataTable filled this way usually has an empty TableName, so the name is taken
                ' from the SELECT text. For example, "SELECT * FROM ms_Material order by OBJECTID"
                ' gives ms_Material.
                If table_name.Length = 0 Then table_name = GetTableNameFromSelect(sql)
                Dim cmd_add_primary_key As String = String.Format("ALTER TABLE {0} ADD PRIMARY KEY ({1})", table_name, primary_key_name)
                Dim altercmd As New OleDbCommand(cmd_add_primary_key, dbCon)
                ' This changes the database schema. On the next run the key already exists, and
                ' this branch is skipped.
                altercmd.ExecuteNonQuery()
                'if there is no primary key then execute command for Select data again
                Dim selectAdapterAgain As OleDbDataAdapter = New OleDbDataAdapter(New OleDbCommand(sql, dbCon))
                selectAdapterAgain.MissingSchemaAction = MissingSchemaAction.Add
                selectAdapterAgain.FillSchema(sDataTable, SchemaType.Source)
                ' The table already holds the rows from the first Fill. Because FillSchema has now
                ' set the primary key, this Fill merges rows by key instead of appending
                ' duplicates.
                selectAdapterAgain.Fill(sDataTable)
                selectAdapterAgain.Dispose()
            End If

            ' The update adapter uses its own command, built from the same SELECT.
            ' OleDbCommandBuilder derives insert, delete and update statements from it.
            oleAdapter = New OleDbDataAdapter(New OleDbCommand(sql, dbCon))
            oleAdapter.MissingSchemaAction = MissingSchemaAction.Add
            Dim oleBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(oleAdapter)
            oleBuilder.SetAllValues = False
            Try
                oleAdapter.InsertCommand = oleBuilder.GetInsertCommand()
                ' The delete and update commands are narrowed to match on the first primary key
                ' column only, instead of the builder's compare-all-original-values WHERE clause.
                oleAdapter.DeleteCommand = CorrectDeleteAndUpdateCommand(oleBuilder.GetDeleteCommand(), sDataTable.PrimaryKey(0).ColumnName)
                oleAdapter.UpdateCommand = CorrectDeleteAndUpdateCommand(oleBuilder.GetUpdateCommand(), sDataTable.PrimaryKey(0).ColumnName)
            Catch ex As Exception
                ex = Nothing
            End Try
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:GetDataTableAdapter", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Change parameters in DeleteCommand or UpdateCommand to work with primary key only
    ''' </summary>
    ''' <param name="cmd">delete or update command</param>
    ''' <param name="primary_key_name">name of column with primary key</param>
    ''' <returns>corrected command</returns>
    ''' <remarks>   
    ''' All primary keys are used in WHERE joined by AND (PRIMARY KEY NAME = ?), primary key parameters are moved to the end
    ''' There must be correct order in Parameters list. Primary key in order like in table definition
    ''' </remarks>
    <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1809")> _
    Private Function CorrectDeleteAndUpdateCommand(ByVal cmd As OleDbCommand, ByVal ParamArray primary_key_name() As String) As OleDbCommand
        Try
            ' Everything from WHERE onward is cut off and replaced. For an update, "UPDATE T SET a
            ' = ?, b = ? WHERE ((...))" becomes "UPDATE T SET a = ?, b = ? WHERE OBJECTID = ?".
            Dim old_command_text As String = cmd.CommandText
            Dim where_pos As Integer = old_command_text.IndexOf("WHERE")
            'set new command text only with primary key
            For i As Integer = 0 To primary_key_name.Length - 1
                If i = 0 Then
                    old_command_text = old_command_text.Substring(0, where_pos) + "WHERE " + primary_key_name(i) + " = ?"
                Else
                    old_command_text = old_command_text + "AND " + primary_key_name(i) + " = ?"
                End If
            Next
            cmd.CommandText = old_command_text
            ' where_pos is reused here as a count of the ? markers in the new text. After the
            ' subtraction below, it is the number of leading SET parameters to keep.
            Dim char_array As Char() = old_command_text.ToCharArray()
            where_pos = 0
            For i As Integer = 0 To char_array.Length - 1
                If char_array(i) = "?" Then
                    where_pos += 1
                End If
            Next
            Dim primary_key_param As List(Of OleDbParameter) = Nothing
            ' For each key column, the first builder parameter bound to that SourceColumn is
            ' copied. OleDb binds ? markers by position, so these copies must end up last, in key
            ' order.
            For j As Integer = 0 To primary_key_name.Length - 1
                For i As Integer = 0 To cmd.Parameters.Count - 1
                    If String.Equals(cmd.Parameters(i).SourceColumn, primary_key_name(j)) Then
                        If primary_key_param Is Nothing Then
                            primary_key_param = New List(Of OleDbParameter)
                        End If
                        ' Copies are used because an OleDbParameter can belong to only one
                        ' parameter collection, and the originals are removed from cmd below.
                        primary_key_param.Add(GetCopyOfOleDbParameter("p_" + j.ToString() + "_primary_key", cmd.Parameters(i)))
                        Exit For
                    End If
                Next
            Next
            ' Worked example: an update with SET a, b and one key has 3 markers, so 3 - 1 = 2
            ' parameters are kept. A delete has 1 marker, so 0 are kept. If no key parameter was
            ' found, one marker is still subtracted.
            If Not primary_key_param Is Nothing Then
                where_pos -= primary_key_param.Count
            Else
                where_pos -= 1
            End If
            ' Parameters are removed from the end down to index where_pos. This drops all of the
            ' builder's WHERE parameters and leaves the SET parameters in their original order.
            For i As Integer = cmd.Parameters.Count - 1 To where_pos Step -1
                cmd.Parameters.RemoveAt(i)
            Next
            If Not primary_key_param Is Nothing Then
                For i As Integer = 0 To primary_key_name.Length - 1
                    ' The key parameters are renamed to follow on from the parameters left in the
                    ' command. For example, after two SET parameters the key parameter becomes p3.
                    primary_key_param(i).ParameterName = "p" + (cmd.Parameters.Count + 1).ToString()
                    ' The key value is read from the row's Original version. An update that
                    ' changes a key column therefore still finds the stored row.
                    primary_key_param(i).SourceVersion = DataRowVersion.Original
                    cmd.Parameters.Add(primary_key_param(i))
                Next
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:CorrectDeleteAndUpdateCommand", ex, "")
        End Try
        ' The same command object is returned, changed in place. On an exception it is returned as
        ' far as it had been changed.
        Return cmd
    End Function

    ''' <summary>
    ''' Makes a new parameter with the given name, the source's current value and every binding
    ''' property, so it can be added to another command's collection.
    ''' </summary>
    Private Function GetCopyOfOleDbParameter(ByVal param_name As String, ByVal src_param As OleDbParameter) As OleDbParameter
        Dim ret_parameter As OleDbParameter = New OleDbParameter(param_name, src_param.Value)
        With src_param
            ret_parameter.DbType = .DbType
            ret_parameter.Direction = .Direction
            ret_parameter.IsNullable = .IsNullable
            ret_parameter.OleDbType = .OleDbType
            ret_parameter.Precision = .Precision
            ret_parameter.Scale = .Scale
            ret_parameter.Size = .Size
            ret_parameter.SourceColumn = .SourceColumn
            ret_parameter.SourceColumnNullMapping = .SourceColumnNullMapping
            ret_parameter.SourceVersion = .SourceVersion
        End With
        Return ret_parameter
    End Function

    ''' <summary>
    ''' Returns the word that follows FROM in a select command, or an empty string.
    ''' </summary>
    Private Function GetTableNameFromSelect(ByVal sql As String) As String
        ' Splits on single spaces only, dropping empty entries. Tabs or line breaks around FROM
        ' stop it from being found.
        Dim sql_words As String() = sql.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        ' The loop stops one word before the end, so a FROM in the last word returns an empty
        ' string instead of indexing past the array.
        For i As Integer = 0 To sql_words.Length - 2
            If String.Equals(sql_words(i), "FROM", StringComparison.OrdinalIgnoreCase) Then Return sql_words(i + 1)
        Next
        Return String.Empty
    End Function

#Region "SaveMaterialTable"
    ''' <summary>
    ''' Save data to Material Table
    ''' </summary>
    ''' <param name="dbCon">OleConnection</param>
    <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1809")> _
    Private Sub SaveMaterialTable(ByVal dbCon As OleDbConnection)
        Try
            ' get material from unEd domains table
            Dim c_material_table As IFeatureTable = unEdExportMain.unEdService.Table("c_material")
            ' select enabled row
            Dim c_material_rows As DataRow() = c_material_table.DataTable.Select("ENABLED=True")
            ' With no enabled materials nothing is written, unless synchronization removes the
            ' disabled ones.
            If c_material_rows.Length > 0 OrElse boolSynchronization = True Then
                Dim sDataTable As DataTable = Nothing
                Dim dbAdapter As OleDbDataAdapter = Nothing
                ' The rows come back in OBJECTID order. sDataTable is the in-memory copy that the
                ' matching, inserting and deleting below work against.
                GetDataTableAdapter(dbCon, "SELECT * FROM ms_Material order by OBJECTID", sDataTable, dbAdapter)

                ' The delete pass runs before the insert/update pass, so the database gets a
                ' removal for each disabled material whose name is present.
                If boolSynchronization = True Then      'SYNCH
                    'first remove all disabled materials from material table
                    Dim c_material_rows_disabled As DataRow() = c_material_table.DataTable.Select("ENABLED=False")
                    If c_material_rows_disabled.Length > 0 Then
                        For i As Integer = 0 To c_material_rows_disabled.Length - 1
                            ' Domain rows with a null nazev are skipped, because nazev is the only
                            ' link to the table's MUID.
                            If Not c_material_rows_disabled(i)("nazev").GetType() Is GetType(DBNull) Then
                                ' Single quotes are doubled for the DataTable filter syntax. For
                                ' example, O'B becomes MUID='O''B'.
                                Dim rows As DataRow() = sDataTable.Select(String.Format("MUID='{0}'", c_material_rows_disabled(i)("nazev").ToString().Replace("'", "''")))
                                If rows.Length > 0 Then
                                    ' DeleteMaterial only marks the row as Deleted. The adapter
                                    ' Update below sends the DELETE, keyed by the primary key from
                                    ' GetDataTableAdapter.
                                    DeleteMaterial(c_material_rows_disabled(i), rows(0))
                                End If
                            End If
                        Next
                    End If
                End If

                Dim last_row_index As Integer = c_material_rows.Length - 1
                Dim progress_value As Integer = 0
                unEdExportMain.unEdService.ProgressValue(progress_value)
                For i As Integer = 0 To last_row_index
                    ' Progress is reported only when the rounded percentage changes. With 4 rows,
                    ' i = 0..3 gives 0, 25, 50 and 75, and the final value is left to EndProgress.
                    If CInt(100 * i / (last_row_index + 1)) <> progress_value Then
                        progress_value = CInt(100 * i / (last_row_index + 1))
                        unEdExportMain.unEdService.ProgressValue(progress_value)
                    End If
                    If Not c_material_rows(i)("nazev").GetType() Is GetType(DBNull) Then
                        Dim rows As DataRow() = sDataTable.Select(String.Format("MUID='{0}'", c_material_rows(i)("nazev").ToString().Replace("'", "''")))
                        ' Inserted rows are added to sDataTable right away. A later enabled row
                        ' with the same nazev therefore finds that row and updates it instead of
                        ' inserting a second one.
                        If rows.Length > 0 Then
                            UpdateMaterial(c_material_rows(i), rows(0))
                        Else
                            InsertNewMaterial(c_material_rows(i), sDataTable)
                        End If
                    End If
                Next
                Try
                    ' Save errors are logged here. AcceptChanges runs only after a successful
                    ' save.
                    dbAdapter.Update(sDataTable)
                    sDataTable.AcceptChanges()
                Catch ex As Exception
                    GlobalWriteError("unEdExportMikeUrban:SaveMaterialTable", ex, "")
                End Try

                ' Both objects are disposed after the save attempt, whether the Update succeeded
                ' or was logged as failed.
                sDataTable.Dispose()
                sDataTable = Nothing
                dbAdapter.Dispose()
                dbAdapter = Nothing
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:SaveMaterialTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new ms_Material row for a domain entry not yet in the table, sets its key and
    ''' name, fills its coefficients, and only then adds it to the table.
    ''' </summary>
    Private Sub InsertNewMaterial(ByVal data_to_insert As DataRow, ByRef sDataTable As DataTable)
        Try
            Dim row As DataRow = sDataTable.NewRow()
            ' The new OBJECTID is one more than the current maximum in the in-memory table, which
            ' includes rows added earlier in this run. An empty table gives 1. If the maximum is
            ' 7, two inserts get 8 and 9.
            If IsDBNull(sDataTable.Compute("MAX(OBJECTID)", "")) Then
                row("OBJECTID") = 1
            Else
                row("OBJECTID") = CInt(sDataTable.Compute("MAX(OBJECTID)", "")) + 1
            End If
            row("MUID") = data_to_insert("nazev")
            ' The coefficients are filled while the row is still detached. If UpdateMaterial logs
            ' an error, the row is added with whatever it managed to set.
            UpdateMaterial(data_to_insert, row)
            sDataTable.Rows.Add(row)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:InsertNewMaterial", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Copies roughness from a domain row into a material row. n becomes Manning and HWCoef, and k
    ''' becomes EQRough. A value that does not parse leaves its column untouched.
    ''' </summary>
    Private Sub UpdateMaterial(ByVal data_to_insert As DataRow, ByRef row As DataRow)
        Try
            Dim string_value As Double = 0
            If Double.TryParse(data_to_insert("n").ToString(), string_value) Then
                ' When the flag is True, values below 1 are inverted into the large-number form,
                ' so 0.013 becomes about 76.9. When it is False, values above 1 are inverted into
                ' the small form, so 75 becomes about 0.0133. The value 1 is never changed.
                If boolIsManningM = True Then
                    If string_value < 1 Then
                        string_value = 1.0 / string_value
                    End If
                Else
                    If string_value > 1 Then
                        string_value = 1.0 / string_value
                    End If
                End If
                row("Manning") = string_value
                ' The HWCoef factor follows the form of the stored value. A small value is
                ' multiplied by 156, so 0.013 gives 2.028. A value of 1 or more is multiplied by
                ' 1.56, so 76.9 gives about 120.
                If string_value < 1 Then
                    row("HWCoef") = string_value * 156
                Else
                    row("HWCoef") = string_value * 1.56
                End If
            End If
            ' string_value is reused here. If k does not parse, EQRough keeps its previous value,
            ' or DBNull on a new row.
            If Double.TryParse(data_to_insert("k").ToString(), string_value) Then row("EQRough") = string_value
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateMaterial", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Marks the matching table row as Deleted. data_to_delete is not read. The database removal
    ''' happens only when the caller's adapter Update runs.
    ''' </summary>
    Private Sub DeleteMaterial(ByVal data_to_delete As DataRow, ByRef row As DataRow)
        Try
            row.Delete()
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:DeleteMaterial", ex, "")
        End Try
    End Sub
#End Region

#Region "SaveProfileTable"
    ''' <summary>
    ''' Save data to Profile table
    ''' </summary>
    ''' <param name="dbCon">OleConnection</param>
    <CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1809")> _
    Private Sub SaveProfileTable(ByVal dbCon As OleDbConnection)
        Try
            ' get profile from unEd domains table
            Dim c_profile_table As IFeatureTable = unEdExportMain.unEdService.Table("c_profil_nazev")
            ' select enabled row
            Dim c_profil_rows As DataRow() = c_profile_table.DataTable.Select("ENABLED=True")
            If c_profil_rows.Length > 0 OrElse boolSynchronization = True Then
                Dim sDataTable As DataTable = Nothing
                Dim dbAdapter As OleDbDataAdapter = Nothing
                ' Profiles use two tables: ms_CRS for the profile headers matched by MUID, and
                ' ms_CRSD, which is passed along as sDT to the shape and delete helpers.
                GetDataTableAdapter(dbCon, "SELECT * FROM ms_CRS order by OBJECTID", sDataTable, dbAdapter)
                Dim sDT As DataTable = Nothing
                Dim dbAdapterD As OleDbDataAdapter = Nothing
                GetDataTableAdapter(dbCon, "SELECT * FROM ms_CRSD order by OBJECTID", sDT, dbAdapterD)

                If boolSynchronization = True Then      'SYNCH
                    'first remove all disabled profiles from profile table
                    Dim c_profil_rows_disabled As DataRow() = c_profile_table.DataTable.Select("ENABLED=False")
                    If c_profil_rows_disabled.Length > 0 Then
                        For i As Integer = 0 To c_profil_rows_disabled.Length - 1
                            If Not c_profil_rows_disabled(i)("nazev").GetType() Is GetType(DBNull) Then
                                Dim rows As DataRow() = sDataTable.Select(String.Format("MUID='{0}'", c_profil_rows_disabled(i)("nazev").ToString().Replace("'", "''")))
                                If rows.Length > 0 Then
                                    ' DeleteProfile also receives the ms_CRSD table, so the
                                    ' removal can extend to rows in that second table.
                                    DeleteProfile(c_profil_rows_disabled(i), rows(0), sDT)
                                End If
                            End If
                        Next
                    End If
                End If

                Dim last_row_index As Integer = c_profil_rows.Length - 1
                Dim progress_value As Integer = 0
                unEdExportMain.unEdService.ProgressValue(progress_value)
                For i As Integer = 0 To last_row_index
                    If CInt(100 * i / (last_row_index + 1)) <> progress_value Then
                        progress_value = CInt(100 * i / (last_row_index + 1))
                        unEdExportMain.unEdService.ProgressValue(progress_value)
                    End If
                    If Not c_profil_rows(i)("nazev").GetType() Is GetType(DBNull) Then
                        Dim rows As DataRow() = sDataTable.Select(String.Format("MUID='{0}'", c_profil_rows(i)("nazev").ToString().Replace("'", "''")))
                        If rows.Length > 0 Then
                            ' Existing profiles are updated in place. New ones get an OBJECTID and
                            ' MUID in InsertNewProfile and then go through the same UpdateProfile
                            ' path.
                            UpdateProfile(c_profil_rows(i), rows(0), sDT)
                        Else
                            InsertNewProfile(c_profil_rows(i), sDataTable, sDT)
                        End If
                    End If
                Next
                ' ms_CRS is saved before ms_CRSD. Each save is in its own Try, so a failure in one
                ' is logged and does not stop the other from being written.
                Try
                    dbAdapter.Update(sDataTable)
                    sDataTable.AcceptChanges()
                Catch ex As Exception
                    GlobalWriteError("unEdExportMikeUrban:SaveProfileTable", ex, "")
                End Try
                Try
                    dbAdapterD.Update(sDT)
                    sDT.AcceptChanges()
                Catch ex As Exception
                    GlobalWriteError("unEdExportMikeUrban:SaveProfileTable", ex, "")
                End Try

                sDataTable.Dispose()
                sDataTable = Nothing
                dbAdapter.Dispose()
                dbAdapter = Nothing
                sDT.Dispose()
                sDT = Nothing
                dbAdapterD.Dispose()
                dbAdapterD = Nothing
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:SaveProfileTable", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new ms_CRS row with OBJECTID = current maximum + 1 (or 1 in an empty table) and
    ''' MUID from nazev. It fills the row through UpdateProfile, which may also change sDT, and then
    ''' adds it to the table.
    ''' </summary>
    Private Sub InsertNewProfile(ByVal data_to_insert As DataRow, ByRef sDataTable As DataTable, ByRef sDT As DataTable)
        Try
            Dim row As DataRow = sDataTable.NewRow()
            If IsDBNull(sDataTable.Compute("MAX(OBJECTID)", "")) Then
                row("OBJECTID") = 1
            Else
                row("OBJECTID") = CInt(sDataTable.Compute("MAX(OBJECTID)", "")) + 1
            End If
            row("MUID") = data_to_insert("nazev")
            UpdateProfile(data_to_insert, row, sDT)
            sDataTable.Rows.Add(row)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:InsertNewProfile", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the description and type of one ms_CRS row. A null popis is written as DBNull instead
    ''' of being skipped, so a cleared description also clears the stored one.
    ''' </summary>
    Private Sub UpdateProfile(ByVal data_to_insert As DataRow, ByRef row As DataRow, ByRef sDT As DataTable)
        Try
            If Not data_to_insert("popis").GetType() Is GetType(DBNull) Then
                row("Description") = data_to_insert("popis")
            Else
                row("Description") = DBNull.Value
            End If
            ' UpdateProfileShape works on the ms_CRSD table and returns a type number. The value
            ' -1 is stored as a null TypeNo.
            Dim type_no As Integer = UpdateProfileShape(data_to_insert, sDT)
            If type_no <> -1 Then
                row("TypeNo") = type_no
            Else
                row("TypeNo") = DBNull.Value
            End If
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrban:UpdateProfile", ex, "")
        End Try
    End Sub

#End Region

End Module
